' Saves and restores a form's window state, position and size through the Visual Basic
' GetSetting/SaveSetting store, keyed by the assembly's file name and the form's Name. It also
' reacts to the parent form's life-cycle events. Load restores the layout, font scale and fade-in,
' and Closing saves them in the same order. ControlAdded, ControlRemoved and the recursive
' Register/Unregister helpers keep the per-control AnchorInfo dictionary in step with the form's
' control tree. Disposal releases those tables, and it skips the per-control release once
' FormClosed has set _formClosed.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports App.AutoComplete

Namespace Brarevia.NetResize
    '''<summary>Soft layout / resize engine for windows forms Net</summary>
    Partial Public Class NetResize
        Inherits Component

        <Description("Restore state, position and size of form previously saved with LayoutSave method")>
        Public Sub LayoutRestore()
            ' Nothing is read unless both the application name and the form name are non-empty.
            ' The marker key must also hold exactly the value LayoutSave writes, so a form that
            ' was never saved keeps its designer layout.
            If m_ParentForm Is Nothing Then Exit Sub
            Dim appName As String = Path.GetFileNameWithoutExtension(Assembly.GetAssembly(m_ParentForm.GetType()).Location)
            Dim sectionName As String = m_ParentForm.Name
            Dim hasSaved As Boolean = False
            If appName.Length > 0 AndAlso sectionName.Length > 0 Then
                hasSaved = GetSetting(appName, sectionName, ResourceStrings.ReadString(1372), ResourceStrings.ReadString(1405)) = ResourceStrings.ReadString(1408)
            End If
            If Not hasSaved Then Exit Sub
            ' The stored text goes through Val before CInt, so a missing or non-numeric value
            ' becomes 0 instead of throwing. Minimized and other states fall through both branches
            ' and leave the form untouched.
            Dim state As FormWindowState = CType(CInt(Val(GetSetting(appName, sectionName, ResourceStrings.ReadString(1411), ResourceStrings.ReadString(1405)))), FormWindowState)
            If state = FormWindowState.Normal Then
                With m_ParentForm
                    ' Starts from the primary screen and widens to the bounding box of every
                    ' screen's working area. With a primary at 0..1920 and a second monitor at
                    ' -1280..0, the usable range becomes -1280..1920.
                    Dim workTop As Integer = Screen.PrimaryScreen.WorkingArea.Top
                    Dim workLeft As Integer = Screen.PrimaryScreen.WorkingArea.Left
                    Dim workBottom As Integer = Screen.PrimaryScreen.WorkingArea.Bottom
                    Dim workRight As Integer = Screen.PrimaryScreen.WorkingArea.Right
                    For Each scr As Screen In Screen.AllScreens
                        workTop = Math.Min(workTop, scr.WorkingArea.Top)
                        workLeft = Math.Min(workLeft, scr.WorkingArea.Left)
                        workBottom = Math.Max(workBottom, scr.WorkingArea.Bottom)
                        workRight = Math.Max(workRight, scr.WorkingArea.Right)
                    Next
                    ' This flag is read from a section shared by the whole application, not from
                    ' the form's own section. Its default is the current field value, so an absent
                    ' key keeps that value.
                    _restoreSizeOnly = Val(GetSetting(appName, ResourceStrings.ReadString(1442), ResourceStrings.ReadString(1455), CInt(_restoreSizeOnly).ToString())) <> 0
                    If Not _restoreSizeOnly Then
                        Dim x As Integer = CInt(Val(GetSetting(appName, sectionName, ResourceStrings.ReadString(1486), .Left.ToString())))
                        Dim y As Integer = CInt(Val(GetSetting(appName, sectionName, ResourceStrings.ReadString(1515), .Top.ToString())))
                        ' Each coordinate is checked on its own against the combined range, and
                        ' only the top-left corner is tested. In the example above, a saved x of
                        ' 2500 falls outside -1280..1920 and is reset to -1280.
                        If x < workLeft OrElse x >= workRight Then x = workLeft
                        If y < workTop OrElse y >= workBottom Then y = workTop
                        .Location = New Point(x, y)
                    End If
                    ' Size is applied only to resizable border styles, so fixed dialogs keep their
                    ' designed size. A stored width or height of 0, which is also what Val gives
                    ' for unreadable text, falls back to the current dimension.
                    If .FormBorderStyle = FormBorderStyle.Sizable Or .FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                        Dim newWidth As Integer = CInt(Val(GetSetting(appName, sectionName, ResourceStrings.ReadString(1542), .Width.ToString())))
                        Dim newHeight As Integer = CInt(Val(GetSetting(appName, sectionName, ResourceStrings.ReadString(1573), .Height.ToString())))
                        If newWidth = 0 Then newWidth = .Width
                        If newHeight = 0 Then newHeight = .Height
                        .Size = New Size(newWidth, newHeight)
                    End If
                End With
            ElseIf state = FormWindowState.Maximized Then
                ' For a maximized form only the state is applied; its saved bounds are not used.
                m_ParentForm.WindowState = FormWindowState.Maximized
            End If
        End Sub

        <Description("Save the actual form window state, position and size of form to be restored with the LayoutRestore method.")>
        Public Sub LayoutSave()
            If m_ParentForm Is Nothing Then Exit Sub
            With m_ParentForm
                Dim appName As String = Path.GetFileNameWithoutExtension(Assembly.GetAssembly(m_ParentForm.GetType()).Location)
                Dim sectionName As String = m_ParentForm.Name
                If appName.Length > 0 AndAlso sectionName.Length > 0 Then
                    ' A minimized form is first passed to the native ShowWindow call, so the state
                    ' and bounds written below are read after that call.
                    If .WindowState = FormWindowState.Minimized Then NativeMethods.ShowWindow(.Handle, 9)
                    ' The marker written here is the value LayoutRestore compares against before
                    ' it trusts any other key.
                    SaveSetting(appName, sectionName, ResourceStrings.ReadString(1372), ResourceStrings.ReadString(1408))
                    SaveSetting(appName, sectionName, ResourceStrings.ReadString(1411), CInt(.WindowState).ToString())
                    SaveSetting(appName, sectionName, ResourceStrings.ReadString(1486), .Left.ToString())
                    SaveSetting(appName, sectionName, ResourceStrings.ReadString(1515), .Top.ToString())
                    SaveSetting(appName, sectionName, ResourceStrings.ReadString(1542), .Width.ToString())
                    SaveSetting(appName, sectionName, ResourceStrings.ReadString(1573), .Height.ToString())
                End If
            End With
        End Sub

        Private Sub OnParentResize(sender As Object, e As EventArgs) Handles m_ParentForm.ClientSizeChanged
            If m_ParentForm Is Nothing Then Exit Sub
            If DesignMode Then Exit Sub
            ' Each client-size change first calls LockFormLayout and then ResizeForm, in that
            ' order.
            LockFormLayout(False, False)
            ResizeForm(False)
        End Sub
        ''' <summary>Trap for new or removed Controls on form</summary>
        Private Sub OnControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles m_ParentForm.ControlAdded
            If m_ParentForm Is Nothing Then Exit Sub
            ' The name is upper-cased before the comparison, so a control whose name matches this
            ' resource string in any casing is never attached. In design mode nothing is attached.
            If e.Control.Name.ToUpper <> ResourceStrings.ReadString(1606) Then
                If DesignMode Then Exit Sub
                Me.AttachControl(e.Control)
            End If
        End Sub
        Private Sub OnControlRemoved(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles m_ParentForm.ControlRemoved
            If m_ParentForm Is Nothing Then Exit Sub
            If DesignMode Then Exit Sub
            DetachControl(e.Control)
        End Sub
        Private Sub OnFormClosed(sender As Object, e As FormClosedEventArgs) Handles m_ParentForm.FormClosed
            ' The flag is set before the null check so that OnDisposed skips per-control cleanup
            ' after a close, even if the parent reference is already gone.
            _formClosed = True
            If m_ParentForm Is Nothing Then Exit Sub
            ' Removes the window property that OnParentHandleCreated stores under the same
            ' resource key.
            If m_ParentForm.IsHandleCreated = True Then NativeMethods.RemoveProp(m_ParentForm.Handle, ResourceStrings.ReadString(1631))
        End Sub

        '''<summary>To put in resizing logics before closing form</summary>
        Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles m_ParentForm.FormClosing
            If DesignMode Then Exit Sub
            ' If an earlier handler has already cancelled the close, nothing is saved and the
            ' fade-out is not played.
            If e.Cancel Then Exit Sub
            'Remember Form Location and State
            If _autoSaveLayout Then LayoutSave()
            'Remember Font sizes
            SaveFontScale()
            '
            If Me._fadeEnabled Then FormFadeOut()
        End Sub

        Private Sub OnParentHandleCreated(sender As Object, e As EventArgs) Handles m_ParentForm.HandleCreated
            If m_ParentForm Is Nothing Then Exit Sub
            ' Runs on every handle creation, so a recreated handle gets the property again,
            ' holding 1 when the engine is enabled and 0 otherwise.
            If m_ParentForm.IsHandleCreated = True Then NativeMethods.SetProp(m_ParentForm.Handle, ResourceStrings.ReadString(1631), New IntPtr(If(_enabled, 1, 0)))
        End Sub

        Private Sub OnParentKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_ParentForm.KeyDown
            If Me._fontScaleDialogEnabled Then
                ' KeyData includes the modifier keys, so the dialog opens only on an exact match
                ' of the configured combination.
                If e.KeyData = _fontScaleShortcutKeys Then Me.FontScaleShowDialog()
            End If
        End Sub

        Private Sub OnParentLoad(sender As Object, e As System.EventArgs) Handles m_ParentForm.Load
            If DesignMode Then Exit Sub
            ' The flag is set before LayoutRestore moves the form. The LocationChanged event
            ' raised by that move therefore no longer overwrites the recorded start location.
            _formLoaded = True
            'restore position and size from saved value in the application settings
            If _autoSaveLayout Then LayoutRestore()
            ' Font scale is loaded after the layout restore, mirroring the save order in
            ' OnFormClosing.
            LoadFontScale()
            'fade in effect
            If Me._fadeEnabled Then FormFadeIn()
        End Sub

        Private Sub OnParentMove(sender As Object, e As EventArgs) Handles m_ParentForm.LocationChanged
            If m_ParentForm Is Nothing Then Exit Sub
            ' Only moves before Load are recorded, so _savedLeft and _savedTop keep the form's
            ' start position.
            If Not _formLoaded Then
                'remember start location
                _savedLeft = m_ParentForm.Left
                _savedTop = m_ParentForm.Top
            End If
        End Sub

        Private Sub OnParentPaint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles m_ParentForm.Paint
            If DesignMode Then Exit Sub
            If _gradientEnabled = True Then
                Dim FormRectangle As Rectangle = New Rectangle(m_ParentForm.ClientRectangle.Location, m_ParentForm.ClientRectangle.Size)
                'sicherheitsabfrage auf rechteck grösse
                If FormRectangle.Width <= 0 OrElse FormRectangle.Height <= 0 Then Exit Sub
                'Rechteck grössenkorrektur
                FormRectangle.Inflate(2, 2)
                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Using LGBrush As New System.Drawing.Drawing2D.LinearGradientBrush(FormRectangle, _gradientStartColor, _gradientEndColor, _gradientMode)
                    e.Graphics.FillRectangle(LGBrush, FormRectangle)
                End Using ' Vaporizes the brush.
            End If
        End Sub

        Private Sub ValidateLicense(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ParentForm.Shown
            '>>> check runtime license
            License.Validate()
        End Sub
        Private Sub OnParentStyleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ParentForm.StyleChanged
            ' Any style change of the parent calls SaveFormState with both arguments False.
            SaveFormState(False, False)
        End Sub
        Private Sub OnDisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
            ' The guard makes the handler idempotent, so a repeated Disposed notification does no
            ' further work.
            If _isDisposed Then Exit Sub
            _isDisposed = True
            'remove all objects on form
            If Not _formClosed Then
                'remove all resize controls
                If Me._controlAnchors IsNot Nothing Then
                    ' Both flags are True, so every AnchorInfo is released and the dictionary is
                    ' cleared before it is dropped.
                    ResetControls(True, True)
                    _controlAnchors = Nothing
                End If
                'delete the font list
                If _fontCache IsNot Nothing Then
                    _fontCache.Clear()
                    _fontCache = Nothing
                End If
            End If
            'erase all fields and releaseles
            _parentContainer = Nothing
            m_ParentForm = Nothing

            ' These property tables are only dereferenced, not cleared, unlike the lists below.
            If _fontProperties IsNot Nothing Then
                _fontProperties = Nothing
            End If
            If _heightProperties IsNot Nothing Then
                _heightProperties = Nothing
            End If
            If _widthProperties IsNot Nothing Then
                _widthProperties = Nothing
            End If
            If _compositedHosts IsNot Nothing Then
                _compositedHosts.Clear()
                _compositedHosts = Nothing
            End If
            If _excludedResizeControls IsNot Nothing Then
                _excludedResizeControls.Clear()
                _excludedResizeControls = Nothing
            End If
            If _excludedResizeFonts IsNot Nothing Then
                _excludedResizeFonts.Clear()
                _excludedResizeFonts = Nothing
            End If
            If _settingsByTypeName IsNot Nothing Then
                _settingsByTypeName.Clear()
                _settingsByTypeName = Nothing
            End If
        End Sub

        Private Sub RemoveControlState(ctrl As Control)
            ' Controls without registered settings are ignored, so removing an unknown control is
            ' a no-op.
            Dim info As AnchorInfo = FindSettings(ctrl)
            If info Is Nothing Then Exit Sub
            If _excludedResizeControls IsNot Nothing AndAlso _excludedResizeControls.Contains(ctrl) Then _excludedResizeControls.Remove(ctrl)
            If _excludedResizeFonts IsNot Nothing AndAlso _excludedResizeFonts.Contains(ctrl) Then _excludedResizeFonts.Remove(ctrl)
            _controlAnchors.Remove(ctrl)
            ' The entry leaves the exclusion lists and the dictionary before Release is called on
            ' it.
            info.Release()
        End Sub

        Private Sub RegisterControls(controls As Control.ControlCollection)
            ' Registration is depth-first with each parent before its children, and it descends
            ' only into containers that HasResizableChildren accepts.
            For Each c As Control In controls
                GetOrAddSettings(c)
                If HasResizableChildren(c) Then RegisterControls(c.Controls)
            Next
        End Sub
        Private Sub ResetControls(resetAll As Boolean, releaseAll As Boolean)
            ' Without both flags False, an existing dictionary is emptied after each AnchorInfo is
            ' released. With both flags False, entries are kept. When no dictionary exists yet,
            ' fresh empty collections are created whatever the flags.
            If _controlAnchors IsNot Nothing Then
                If resetAll OrElse releaseAll Then
                    For Each info As AnchorInfo In _controlAnchors.Values
                        info.Release()
                    Next
                    'delete all Entrys
                    _controlAnchors.Clear()
                    If _compositedHosts IsNot Nothing Then _compositedHosts.Clear()
                End If
            Else
                _controlAnchors = New Dictionary(Of Control, AnchorInfo)
                _compositedHosts = New List(Of Control)
            End If
            ' Only a full reset clears the loaded and active flags. For example,
            ' ResetControls(False, True) releases all entries but leaves _formLoaded as it was.
            If resetAll Then
                'do this only if layout request is fully
                _isResizeActive = False
                _formLoaded = False
            End If
        End Sub
        Private Sub UnregisterControls(controls As Control.ControlCollection)
            For Each c As Control In controls
                ' Children are removed before their parent, the reverse of RegisterControls, using
                ' the same HasResizableChildren test to decide where to descend.
                If HasResizableChildren(c) Then UnregisterControls(c.Controls)
                RemoveControlState(c)
            Next
        End Sub

    End Class

End Namespace
