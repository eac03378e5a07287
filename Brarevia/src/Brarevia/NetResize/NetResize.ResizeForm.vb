Imports System.ComponentModel
Imports App.AutoComplete

Namespace Brarevia.NetResize
Partial Public Class NetResize
    Inherits Component


#Region " Private Methods "

  'Recursive functions which add a control and its children to a list or remove them from it
    Private Sub AddControlsToList(ByVal oControlList As List(Of Control), ByVal oControl As Control, ByVal enumCommand As ExcludedResizeEnum)
        ' Only erAll adds the control itself; its children are always added, so erChildren
        ' leaves the control out and takes its children. The Contains check keeps the list free of
        ' duplicates.
        If enumCommand = ExcludedResizeEnum.erAll Then
            If Not oControlList.Contains(oControl) Then oControlList.Add(oControl)
        End If
        If HasResizableChildren(oControl) Then
            Dim oChild As Control = Nothing
            For Each oChild In oControl.Controls
                AddControlsToList(oControlList, oChild, ExcludedResizeEnum.erAll)
            Next
        End If
    End Sub
    Private Sub RemoveControlsFromList(ByVal oControlList As List(Of Control), ByVal oControl As Control)
        ' Removal also recurses into children, but only when HasResizableChildren returns True for
        ' the parent.
        If oControlList.Contains(oControl) Then oControlList.Remove(oControl)
        If HasResizableChildren(oControl) Then
            Dim oChild As Control = Nothing
            For Each oChild In oControl.Controls
                RemoveControlsFromList(oControlList, oChild)
            Next
        End If
    End Sub

  'Disables autoscaling, autosize and autoscroll of the form on first call and stores its layout,
  'then suspends layout to attach the form controls if needed
    Private Sub LockFormLayout(ByVal bReset As Boolean, ByVal bSuspend As Boolean)
        If Not DesignMode Then
            If Not (m_ParentForm Is Nothing) Then
                ' The first call switches off the form's own autoscaling, autosize and autoscroll
                ' so only this component changes sizes, then takes a layout pass before saving the
                ' state. Later calls only resave, and only when bReset is set.
                If Not _isResizeActive Then
                    _isResizeActive = True
                    'Reset variables which stores original width, height and layout
                    ResetControls(False, False)
                    With m_ParentForm
                        If .AutoScaleMode <> AutoScaleMode.None Then .AutoScaleMode = AutoScaleMode.None
                        If .AutoSize Then .AutoSize = False
                        If .AutoSizeMode <> AutoSizeMode.GrowOnly Then .AutoSizeMode = AutoSizeMode.GrowOnly
                        If .AutoScroll Then .AutoScroll = False
                        .ResumeLayout(False)
                        .PerformLayout()
                    End With
                    SaveFormState(True, True)
                Else
                    SaveFormState(True, bReset)
                End If
                If _isResizeActive AndAlso _isConstructed Then
                    ' Controls are attached only after construction, when the state was saved
                    ' before or bSuspend asks for it, and only on a reset; bSuspend also marks the
                    ' state as saved.
                    If _clientRectangleSaved OrElse bSuspend Then
                        If bReset Then
                            If bSuspend Then _clientRectangleSaved = True
                            m_ParentForm.SuspendLayout()
                            For Each oControl As Control In m_ParentForm.Controls
                                AttachControl(oControl)
                            Next
                            m_ParentForm.ResumeLayout()
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub ResizeForm(ByVal bResetParams As Boolean)
        'Resize form and its controls and fonts
        Dim bLayoutSuspended As Boolean = False
        Dim bHoldPainting As Boolean = False
        If canResizeForm() Then
            ' A minimized window has an empty client area, which would give ratios of zero and
            ' shrink every control.
            If m_ParentForm.WindowState <> FormWindowState.Minimized AndAlso Not DesignMode Then
                Try
                    'Disable painting during resize only if the form is loaded, has a handle and is visible
                    bHoldPainting = (_resizeMode = ResizeModeEnum.rmAdvanced OrElse _resizeMode = ResizeModeEnum.rmExtended) AndAlso _formLoaded AndAlso _
                                       Not m_ParentForm.InvokeRequired AndAlso m_ParentForm.IsHandleCreated AndAlso m_ParentForm.Visible
                    'Get original form size on first resize
                    If _originalClientArea.IsEmpty Then
                        _originalClientArea = GetClientArea(m_ParentForm, _originalClientRectangle, False)
                        'When the form has no ControlBox the caption height is removed from the original size
                        If Not m_ParentForm.ControlBox Then
                            ' Without a ControlBox the saved height is reduced by the caption
                            ' height minus one border, but only once the form has a non-empty
                            ' location.
                            If Not m_ParentForm.Location.IsEmpty Then _originalClientArea.Height -= SystemInformation.CaptionHeight - SystemInformation.BorderSize.Height
                        End If
                    End If
                    Dim bCollectHosts As Boolean = (_resizeMode = ResizeModeEnum.rmExtended) AndAlso m_ParentForm.Visible
                    'Get current form client area
                    Dim rClientArea As Rectangle = GetClientArea(m_ParentForm, m_ParentForm.ClientRectangle, bCollectHosts)
                    'Verify that the resize will be necessary, check is on client area of the form
                    _heightScale = CSng(If(_originalClientArea.Height <> 0, rClientArea.Height / _originalClientArea.Height, 0))
                    _widthScale = CSng(If(_originalClientArea.Width <> 0, rClientArea.Width / _originalClientArea.Width, 0))
                    ' The smaller of the two ratios is what CurrentRatioFont
                    ' returns, so text never grows past the tighter dimension.
                    _fontScale = Math.Min(_heightScale, _widthScale)

                    _controlPropertiesScaled = False
                    'Each ratio is compared with its previous value, because a change of width
                    'can also change height and so the other ratio
                    If bResetParams OrElse
                       _heightScale <> _lastHeightScale OrElse _widthScale <> _lastWidthScale OrElse
                       _fontScale <> _lastFontScale Then
                        If _enabled Then

                            'Raise event if exists handler
                            RaiseEvent BeforeFormResize(Me, EventArgs.Empty)
                            'Suspend layout to resize controls and child controls
                            m_ParentForm.SuspendLayout() : bLayoutSuspended = True

                            'Disable painting to reduce flickering only if form is visible
                            'Drawing offscreen avoids visual artifacts seen when controls are resized (particularly in the primary dimension).
                            If bHoldPainting Then Call NativeMethods.SendMessage(m_ParentForm.Handle, 11, IntPtr.Zero, IntPtr.Zero)

                            'Resize all rootchild controls
                            'Raise an event before resizing the form ands its controls to (possibly) perform
                            'some operations that may be necessary (e.g maximize a panel in order to have more space )
                            'before the resizing begins
                            RaiseEvent BeforeFormResizing(Me, EventArgs.Empty)
                            If Not (m_ParentForm.Controls Is Nothing) Then
                                If m_ParentForm.Controls.Count > 0 Then
                                    ResizeControlTree(m_ParentForm, _heightScale, _widthScale, _fontScale, _
                                                    _originalClientArea, rClientArea, False, False)
                                End If
                            End If
                        End If
                        _lastHeightScale = _heightScale
                        _lastWidthScale = _widthScale
                        _lastFontScale = _fontScale

                        If bLayoutSuspended Then
                            'Raise event if exists handler
                            RaiseEvent AfterFormResizing(Me, EventArgs.Empty)
                            m_ParentForm.ResumeLayout(False)

                            'Resume painting
                            If bHoldPainting Then
                                Dim hWnd As IntPtr = m_ParentForm.Handle
                                Call NativeMethods.SendMessage(hWnd, 11, New IntPtr(1), IntPtr.Zero)
                                Call NativeMethods.RedrawWindow(hWnd)
                                ' Controls collected during an extended pass get their composited
                                ' style reset once and the list is emptied, so no control is
                                ' processed twice.
                                If bCollectHosts Then
                                    For Each oControl As Control In _compositedHosts
                                        Call SetCompositedStyle(oControl, False, False, True)
                                    Next
                                    _compositedHosts.Clear()
                                End If
                            End If
                            bLayoutSuspended = False

                            'Raise event if exists handler
                            RaiseEvent AfterFormResize(Me, EventArgs.Empty)
                        End If
                        'When ratios did not change the stored visible controls are still updated
                    ElseIf bCollectHosts Then
                        For Each oControl As Control In _compositedHosts
                            Call SetCompositedStyle(oControl, False, False, True)
                        Next
                        _compositedHosts.Clear()
                    End If
                Finally
                    If Not m_ParentForm Is Nothing Then
                        If bLayoutSuspended Then
                            If bHoldPainting Then
                                Dim hWnd As IntPtr = m_ParentForm.Handle
                                Call NativeMethods.SendMessage(hWnd, 11, New IntPtr(1), IntPtr.Zero)
                                Call NativeMethods.RedrawWindow(hWnd)
                            End If
                            m_ParentForm.ResumeLayout()
                            bLayoutSuspended = False
                            'Raise event if exists handler
                            RaiseEvent AfterFormResize(Me, EventArgs.Empty)
                        End If
                    End If
                End Try
            End If
        End If
    End Sub
    'Store current form layout
    Private Sub SaveFormState(ByVal bSetAutoScroll As Boolean, ByVal bReset As Boolean)
        'Save form layout when autoscroll was disabled (just one time)
        If Not m_ParentForm Is Nothing Then
            If _isResizeActive AndAlso _isConstructed Then
                ' A call with bSetAutoScroll False marks the form as minimized, so later calls
                ' with False are skipped until one with True arrives.
                If Not _isMinimized OrElse bSetAutoScroll Then
                    ' The layout is saved once unless bReset asks for a new save.
                    If Not _clientRectangleSaved OrElse bReset Then
                        If Not bSetAutoScroll Then _isMinimized = True
                        With m_ParentForm
                            _savedLeft = .Left
                            _savedTop = .Top
                            _originalFormWidth = .RestoreBounds.Width
                            _originalFormHeight = .RestoreBounds.Height
                            _formWindowState = .WindowState
                        End With
                        _originalClientRectangle = m_ParentForm.ClientRectangle
                        'Reset variables that stores ratios used for resize
                        _lastHeightScale = 1
                        _lastWidthScale = 1
                        _lastFontScale = 1
                        _heightScale = 1
                        _widthScale = 1
                        _fontScale = 1
                        'Set form to max ever value
                        With m_ParentForm
                            If _originalMinimumSize Then
                                ' MinimumSize is the saved restore size; otherwise any minimum is
                                ' cleared. Any maximum is always cleared.
                                .MinimumSize = New Size(_originalFormWidth, _originalFormHeight)
                            ElseIf Not .MinimumSize.Equals(Size.Empty) Then
                                .MinimumSize = New Size(0, 0)
                            End If
                            If Not .MaximumSize.Equals(Size.Empty) Then .MaximumSize = New Size(0, 0)
                        End With
                    End If
                End If
            End If
        End If
    End Sub

    'Set value for a nested property or field of controls/components
    Private Sub SetNestedValue(ByVal oTarget As Object, ByVal sPropAndInd As String, ByVal oValue As Object)
        Dim arrPropList() As String = New String() {}
        Dim nIndex As Integer = -1
        Dim oNestingObject As Object = Nothing
        Dim i As Integer = 0
        Try
            ' The path is split on a separator read from resources; every segment but the last is
            ' walked as a member, and the last one is assigned.
            arrPropList = Split(sPropAndInd, ResourceStrings.ReadString(1300))
            nIndex = arrPropList.GetUpperBound(0)
            oNestingObject = oTarget
            If nIndex > -1 Then
                For i = 0 To nIndex - 1
                    oNestingObject = InvokeMemberPath(oNestingObject, arrPropList(i))
                Next
            End If
            ' CallType.Let assigns a value; SetNestedObject uses CallType.Set for object
            ' references.
            Call CallByName(oNestingObject, arrPropList(nIndex), CallType.Let, oValue)
        Finally
            If Not oNestingObject Is Nothing Then oNestingObject = Nothing
        End Try
    End Sub
    'Set an object reference for a nested property or field of controls/components
    Private Sub SetNestedObject(ByVal oTarget As Object, ByVal sPropAndInd As String, ByVal oValue As Object)
        Dim arrPropList() As String = New String() {}
        Dim nIndex As Integer = -1
        Dim oNestingObject As Object = Nothing
        Dim i As Integer = 0
        Try
            arrPropList = Split(sPropAndInd, ResourceStrings.ReadString(1300))
            nIndex = arrPropList.GetUpperBound(0)
            oNestingObject = oTarget
            If nIndex > -1 Then
                For i = 0 To nIndex - 1
                    oNestingObject = InvokeMemberPath(oNestingObject, arrPropList(i))
                Next
            End If
            Call CallByName(oNestingObject, arrPropList(nIndex), CallType.Set, oValue)
        Finally

            If Not oNestingObject Is Nothing Then oNestingObject = Nothing
        End Try
    End Sub
    'Scale fonts of tool strip items (and of their drop down items) which differ from the given font
    Private Sub ScaleToolStripFonts(ByVal oFont As Font, ByVal oItems As ToolStripItemCollection, ByVal fRatio As Single)
        For Each oItem As ToolStripItem In oItems
            ' Only these item types are scaled; any other item, including its drop down items, is
            ' left as it is.
            If TypeOf oItem Is ToolStripButton OrElse TypeOf oItem Is ToolStripLabel OrElse _
               TypeOf oItem Is ToolStripSplitButton OrElse TypeOf oItem Is ToolStripDropDownButton OrElse _
               TypeOf oItem Is ToolStripComboBox OrElse TypeOf oItem Is ToolStripTextBox Then
                If Not oItem.Font Is Nothing Then
                    ' Items whose font equals the given font are skipped.
                    If Not oItem.Font.Equals(oFont) Then
                        ' The new size is rounded to two decimals, for example 8 x 1.1 = 8.8.
                        Dim fSize As Single = CSng(Math.Round(oItem.Font.Size * fRatio, 2))
                        Dim oNewFont As Font = GetScaledFont(oItem.Font, fSize)
                        ' When no scaled font is returned the item keeps its current font.
                        If Not oNewFont Is Nothing Then oItem.Font = oNewFont
                    End If
                End If
                ' Drop down items of split and drop down buttons are scaled recursively with the
                ' same ratio.
                If TypeOf oItem Is ToolStripSplitButton Then
                    ScaleToolStripFonts(oFont, CType(oItem, ToolStripSplitButton).DropDownItems, fRatio)
                ElseIf TypeOf oItem Is ToolStripDropDownButton Then
                    ScaleToolStripFonts(oFont, CType(oItem, ToolStripDropDownButton).DropDownItems, fRatio)
                End If
            End If
        Next
    End Sub
#End Region
#Region " Public Methods "
    'Forces the NetResize control to verify if the form has been horizontally or vertically 
    'resized (based on the current resolution ) and in that case it resizes all form controls.
    <Description("Force a resize refresh of controls in the form")> _
    Public Sub Refresh()
        If Not m_ParentForm Is Nothing Then
            ' Passing True forces a full pass even when the ratios have not changed.
            If _isResizeActive Then ResizeForm(True)
        End If
    End Sub
    'Gets/Sets if only form size (and not location) will be restored
    <Description("Gets/Sets if only form size (and not location) will be restored when form layout will be restored (during FormRestore or LayoutRestore methods).")> _
    <DefaultValue(False)> _
    <Category("NetResize")> _
    Public Property RestoreSizeOnly() As Boolean
        Get
            Return _restoreSizeOnly
        End Get
        Set(ByVal Value As Boolean)
            _restoreSizeOnly = Value
        End Set
    End Property

    'This method is for internal use only
    <Description("This method is for internal use only")> _
    Public Sub SetResizeChildren(ByVal oControl As Control, ByVal bResizeChildren As Boolean)
        'Used for internal use only (work as a limited access property and may be used only by form's InitializeComponent.)
        GetOrAddSettings(oControl).ResizeChildren = bResizeChildren
    End Sub
    'This method is for internal use only
    <Description("This method is for internal use only")> _
    Public Sub SetResizeControl(ByVal oControl As Control, ByVal bResize As Boolean)
        'Used for internal use only (work as a limited access property and may be used only by form's InitializeComponent.)
        With GetOrAddSettings(oControl)
            ' ResizeControlOverrided records that the value was set explicitly; at design time
            ' with a parent form, children and font follow the same value.
            .ResizeControlOverrided = bResize
            .ResizeControl = bResize
            If Not m_ParentForm Is Nothing Then
                If DesignMode Then
                    .ResizeChildren = bResize
                    .ResizeFont = bResize
                End If
            End If
        End With
    End Sub
    'This method is for internal use only
    <Description("This method is for internal use only")> _
    Public Sub SetResizeFont(ByVal oControl As Control, ByVal bResize As Boolean)
        'Used for internal use only (work as a limited access property and may be used only by form's InitializeComponent.)
        GetOrAddSettings(oControl).ResizeFont = bResize
    End Sub

    'This method is for internal use only
    <Description("This method is for internal use only")> _
    Public Sub SetResizeTextBoxMultiline(ByVal oTextBox As Control, ByVal bAllowMultiline As Boolean)
        'Used for internal use only (work as a limited access property and may be used only by form's InitializeComponent.)
        GetOrAddSettings(oTextBox).ResizeTextBoxMultiline = bAllowMultiline
    End Sub

    'ShowForm substitutes Show and SelectForm substitutes Select method of a form when
    'it is an MDI child: painting of the MDI client is disabled while the form is
    'shown or selected, so it is repainted only one time.
    Public Shared Sub ShowForm(ByVal oForm As Form)
        If oForm.IsMdiChild Then
            Dim oMDIClient As MdiClient = NativeMethods.GetMDIClient(oForm)
            ' Painting of the MDI client is suspended only when its handle exists; otherwise the
            ' form is shown normally.
            If Not oMDIClient Is Nothing AndAlso oMDIClient.IsHandleCreated Then
                Dim hWnd As IntPtr = oMDIClient.Handle
                Call NativeMethods.SendMessage(hWnd, 11, IntPtr.Zero, IntPtr.Zero)
                oForm.Show()
                Call NativeMethods.SendMessage(hWnd, 11, New IntPtr(1), IntPtr.Zero)
                Call NativeMethods.RedrawWindow(hWnd)
                ' Return keeps the form from being shown a second time by the call below.
                Return
            End If
        End If
        oForm.Show()
    End Sub

    Public Shared Sub SelectForm(ByVal oForm As Form)
        If oForm.IsMdiChild Then
            Dim oMDIClient As MdiClient = NativeMethods.GetMDIClient(oForm)
            If Not oMDIClient Is Nothing Then
                If oMDIClient.IsHandleCreated Then
                    Dim hWnd As IntPtr = oMDIClient.Handle
                    Call NativeMethods.SendMessage(hWnd, 11, IntPtr.Zero, IntPtr.Zero)
                    oForm.Select()
                    Call NativeMethods.SendMessage(hWnd, 11, New IntPtr(1), IntPtr.Zero)
                    Call NativeMethods.RedrawWindow(hWnd)
                    Return
                End If
            End If
        End If
        oForm.Select()
    End Sub

#End Region
#Region " Public Properties "
    <DefaultValue(False)> _
    <Description("Gets/Sets automatic save and restore of form state and position")> _
    <Category("NetResize")> _
    Public Property AutoSaveLayout() As Boolean
        Get
            Return _autoSaveLayout
        End Get
        Set(ByVal Value As Boolean)
            _autoSaveLayout = Value
        End Set
    End Property

    <Browsable(False)> _
    <Description("Gets the current ratio resolution used to resize Font of controls")> _
    <Category("NetResize")> _
    Public ReadOnly Property CurrentRatioFont() As Single
        Get
            ' This is the smaller of the height and width ratios.
            Return _fontScale
        End Get
    End Property
    <Browsable(False)> _
    <Description("Gets the current vertical ratio resolution used to resize Height of controls")> _
    <Category("NetResize")> _
    Public ReadOnly Property CurrentRatioHeight() As Single
        'Read only property to get current Height (vertical) ratio
        Get
            Return _heightScale
        End Get
    End Property

    <Browsable(False)> _
    <Description("Gets the current horizontal ratio resolution used to resize Widht of controls")> _
    <Category("NetResize")> _
    Public ReadOnly Property CurrentRatioWidth() As Single
        'Read only property to get current Width (horizontal) ratio
        Get
            ' This is the width ratio, the current client width divided by the saved one.
            Return _widthScale
        End Get
    End Property

    <DefaultValue(False)> _
    <Description("Gets/Sets if NetResize control apply font resize and call automatically AutoResizeRows and AutoResizeColumnHeadersHeight methods of DataGridView control when resized.")> _
    <Category("NetResize")> _
    Public Property DataGridViewAutoResize() As Boolean
        Get
            Return _dataGridViewAutoResize
        End Get
        Set(ByVal Value As Boolean)
            ' The form is refreshed only on an actual change, at run time, with a parent form and
            ' once the component has been enabled.
            If _dataGridViewAutoResize <> Value Then
                _dataGridViewAutoResize = Value
                If Not DesignMode Then
                    If Not m_ParentForm Is Nothing Then
                        If _isResizeActive Then Refresh()
                    End If
                End If
            End If
        End Set
    End Property
    <DefaultValue(GetType(DataGridViewAutoSizeColumnsMode), "AllCells")> _
    <Description("Gets/Sets if NetResize must adjusts the width of all columns to fit the contents of their cells when DataGridView control will resized")> _
    <Category("NetResize")> _
    Public Property DataGridViewAutoResizeCols() As DataGridViewAutoSizeColumnsMode
        Get
            Return _dataGridColumnsAutoSize
        End Get
        Set(ByVal Value As DataGridViewAutoSizeColumnsMode)
            If _dataGridColumnsAutoSize <> Value Then
                _dataGridColumnsAutoSize = Value
                If Not DesignMode Then
                    If Not m_ParentForm Is Nothing Then
                        If _isResizeActive Then Refresh()
                    End If
                End If
            End If
        End Set
    End Property
    <DefaultValue(True)> _
    <Description("Gets/Sets if NetResize must adjusts the height of the column headers to fit the header contents when DataGridView control will resized")> _
    <Category("NetResize")> _
    Public Property DataGridViewAutoResizeHeaders() As Boolean
        Get
            Return _autoSizeDataGridHeaderHeight
        End Get
        Set(ByVal Value As Boolean)
            If _autoSizeDataGridHeaderHeight <> Value Then
                _autoSizeDataGridHeaderHeight = Value
                If Not DesignMode Then
                    If Not m_ParentForm Is Nothing Then
                        If _isResizeActive Then Refresh()
                    End If
                End If
            End If
        End Set
    End Property
    <Category("NetResize")> _
    <DefaultValue(GetType(DataGridViewAutoSizeRowsMode), "AllCellsExceptHeaders")> _
    <Description("Gets/Sets if NetResize must adjusts the heights of some or all rows to fit their contents when DataGridView control will resized")> _
    Public Property DataGridViewAutoResizeRows() As DataGridViewAutoSizeRowsMode
        Get
            Return _dataGridRowsAutoSize
        End Get
        Set(ByVal Value As DataGridViewAutoSizeRowsMode)
            If _dataGridRowsAutoSize <> Value Then
                _dataGridRowsAutoSize = Value
                If Not DesignMode Then
                    If Not m_ParentForm Is Nothing Then
                        If _isResizeActive Then Refresh()
                    End If
                End If
            End If
        End Set
    End Property

    <Description("Gets/Sets if NetResize control apply font resize and call automatically AutoResizeColumnHeight methods of ListView control when resized.")> _
    <Category("NetResize")> _
    <DefaultValue(False)> _
    Public Property ListViewAutoResize() As Boolean
        Get
            Return _listViewAutoSizeEnabled
        End Get
        Set(ByVal Value As Boolean)
            If _listViewAutoSizeEnabled <> Value Then
                _listViewAutoSizeEnabled = Value
                If Not DesignMode Then
                    If Not m_ParentForm Is Nothing Then
                        If _isResizeActive Then Refresh()
                    End If
                End If
            End If
        End Set
    End Property

#End Region
End Class
End Namespace
