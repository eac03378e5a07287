' Rescales a form's controls after the form changes size, and computes a DPI-based font scale
' factor. ResizeControlTree walks one parent's Controls and looks up each control's recorded
' AnchorInfo. From those original values it computes new bounds, font sizes, tab sizes, grid fonts
' and list column widths, using the height, width and font factors passed in. BeforeControlResize
' handlers can change whether bounds and font are scaled, and the AfterControlResize values decide
' whether the walk recurses into children. A set of registered font, height and width properties
' is scaled once, guarded by a shared flag.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports App.AutoComplete

Namespace Brarevia.NetResize
Partial Public Class NetResize
    Inherits System.ComponentModel.Component

    ''' <summary>
    ''' Scales each direct child of parent from its recorded original geometry rather than its
    ''' current one, so repeated resizes start from the same baseline each time. oldArea and newArea
    ''' are the parent's original and current client areas, and positions are mapped relative to
    ''' their origins. keepHorizontal and keepVertical freeze an axis and are passed on to deeper
    ''' levels.
    ''' </summary>
    Private Sub ResizeControlTree(ByVal parent As Control, ByVal heightScale As Single, ByVal widthScale As Single, ByVal fontScale As Single, ByVal oldArea As Rectangle, ByVal newArea As Rectangle, ByVal keepHorizontal As Boolean, ByVal keepVertical As Boolean)
        For Each ctl As Control In parent.Controls
            ' Controls with no recorded settings are skipped entirely, and so are their children.
            Dim info As AnchorInfo = FindSettings(ctl)
            If info IsNot Nothing Then
                ' Settings whose OriginalControl is a different instance than ctl are ignored.
                If info.OriginalControl Is ctl Then
                    Dim canMove As Boolean = info.ResizeLocation
                    Dim canResize As Boolean = info.ResizeSize
                    Dim ctrlResize As Boolean = canMove OrElse canResize
                    ' A recorded font size of zero gives no baseline to scale from, so font
                    ' scaling is off for that control.
                    Dim fontResize As Boolean = info.ResizeFont AndAlso info.OriginalFontSize <> 0
                    Dim keepX As Boolean = keepHorizontal
                    Dim keepY As Boolean = keepVertical
                    Dim newFont As Font = Nothing
                    Dim oldFontSize As Single = 0
                    Dim newFontSize As Single = 0
                    Dim newTop As Integer = 0
                    Dim newLeft As Integer = 0
                    Dim newWidth As Integer = 0
                    Dim newHeight As Integer = 0

                    ' Layout stays suspended while bounds, fonts and the AfterControlResize
                    ' handlers run, and is resumed before children are processed.
                    ctl.SuspendLayout()

                    ' In a TableLayoutPanel, a column or row that is not percent-sized does not
                    ' stretch with the table, so that axis is frozen for this control and for
                    ' everything below it.
                    If ctl.Parent IsNot Nothing AndAlso TypeOf ctl.Parent Is TableLayoutPanel Then
                        Dim table As TableLayoutPanel = DirectCast(ctl.Parent, TableLayoutPanel)
                        Dim column As Integer = table.GetColumn(ctl)
                        ' GetColumn and GetRow return -1 when the control has no column or row,
                        ' and the style lookup is then skipped.
                        If column > -1 Then
                            If table.ColumnStyles(column).SizeType <> SizeType.Percent Then
                                keepX = True
                            End If
                        End If
                        Dim row As Integer = table.GetRow(ctl)
                        If row > -1 Then
                            If table.RowStyles(row).SizeType <> SizeType.Percent Then
                                keepY = True
                            End If
                        End If
                    End If

                    ' Undocked controls are left in place when excluded or position-locked. Docked
                    ' controls are placed by their parent's layout, so without ResizeItems their
                    ' bounds are not set here. The dock edge then freezes the axis it fixes: Top
                    ' or Bottom keeps Y, Left or Right keeps X, and Fill freezes nothing.
                    If ctl.Dock = DockStyle.None Then
                        If _excludedResizeControls.Contains(ctl) OrElse info.LockPosition Then
                            ctrlResize = False
                        End If
                    ElseIf Not info.ResizeItems Then
                        ctrlResize = False
                        Select Case ctl.Dock
                            Case DockStyle.Fill
                            Case DockStyle.Top, DockStyle.Bottom
                                keepY = True
                            Case DockStyle.Left, DockStyle.Right
                                keepX = True
                        End Select
                    End If

                    ' Font scaling follows the vertical axis, so a control with Y frozen keeps its
                    ' font size. Grids and list views follow their own auto-resize switches
                    ' instead of the recorded ResizeFont setting.
                    If Not _resizeFont Then
                        fontResize = False
                    ElseIf keepY Then
                        fontResize = False
                    ElseIf _excludedResizeFonts.Contains(ctl) Then
                        fontResize = False
                    ElseIf TypeOf ctl Is DataGridView Then
                        fontResize = _dataGridViewAutoResize
                    ElseIf TypeOf ctl Is ListView Then
                        fontResize = _listViewAutoSizeEnabled
                    End If

                    ' Handlers may change CtrlResize and FontResize, and only the values left in
                    ' the args are used afterwards.
                    Dim beforeArgs As New BeforeControlResizeEventArgs(ctl, ctrlResize, fontResize, heightScale, widthScale, widthScale)
                    RaiseEvent BeforeControlResize(Me, beforeArgs)

                    ' The new size comes from the stored original font size, not the current one.
                    ' For example, an original 8.25 pt font with fontScale 1.5 becomes
                    ' ScaleValue(8.25, 1.5) no matter how often the form was resized before.
                    ' oldFontSize keeps the size from before the change for the ToolStrip ratio
                    ' below.
                    If beforeArgs.FontResize Then
                        If ctl.Font IsNot Nothing Then
                            oldFontSize = ctl.Font.Size
                            Dim textScale As Single = fontScale
                            ' For borderless text boxes the scale is reduced by the ratio of
                            ' client height minus two to client height. For a 20-pixel client
                            ' height and fontScale 1.5 this gives 1.5 * 18 / 20 = 1.35.
                            If TypeOf ctl Is TextBox AndAlso DirectCast(ctl, TextBox).BorderStyle = BorderStyle.None Then
                                Dim clientHeight As Integer = ctl.ClientRectangle.Height
                                Dim innerHeight As Integer = ctl.ClientRectangle.Height - 2
                                textScale = CSng(textScale * (innerHeight / clientHeight))
                            End If
                            newFontSize = ScaleValue(info.OriginalFontSize, textScale)
                            newFont = GetScaledFont(ctl.Font, newFontSize)
                            If newFont IsNot Nothing Then
                                ' The font change is bracketed by SuspendTracking and
                                ' ResumeTracking on the settings, the same bracket used around
                                ' SetBounds below.
                                info.SuspendTracking()
                                SetNewFont(ctl, newFont)
                                info.ResumeTracking()
                            End If

                            ' Tab sizes use the larger of the font factor and the axis factor. For
                            ' example, fontScale 1.2 and widthScale 1.5 scale the horizontal
                            ' padding by 1.5. Normal and FillToRight modes are sized through
                            ' padding, which is sent to the native control only once its handle
                            ' exists. Other modes set ItemSize from the stored original.
                            If TypeOf ctl Is TabControl Then
                                Dim tabs As TabControl = DirectCast(ctl, TabControl)
                                Dim tabScaleX As Single = Math.Max(fontScale, widthScale)
                                Dim tabScaleY As Single = Math.Max(fontScale, heightScale)
                                If tabs.SizeMode = TabSizeMode.Normal OrElse tabs.SizeMode = TabSizeMode.FillToRight Then
                                    ' CInt rounds to the nearest integer, and negative results are
                                    ' clamped to zero before the values are packed as shorts into
                                    ' the message parameter.
                                    Dim padX As Integer = CInt(info.TabPadding.X * tabScaleX)
                                    Dim padY As Integer = CInt(info.TabPadding.Y * tabScaleY)
                                    If padX < 0 Then
                                        padX = 0
                                    End If
                                    If padY < 0 Then
                                        padY = 0
                                    End If
                                    If tabs.IsHandleCreated Then
                                        ' TCM_SETPADDING
                                        NativeMethods.SendMessage(tabs.Handle, &H132B, IntPtr.Zero, New IntPtr(NativeMethods.MakeLParam(CShort(padX), CShort(padY))))
                                    End If
                                Else
                                    Dim itemWidth As Integer = CInt(info.TabItemSize.Width * tabScaleX)
                                    Dim itemHeight As Integer = CInt(info.TabItemSize.Height * tabScaleY)
                                    If itemWidth < 0 Then
                                        itemWidth = 0
                                    End If
                                    If itemHeight < 0 Then
                                        itemHeight = 0
                                    End If
                                    tabs.ItemSize = New Size(itemWidth, itemHeight)
                                End If
                            ElseIf TypeOf ctl Is DataGridView AndAlso _dataGridViewAutoResize Then
                                With DirectCast(ctl, DataGridView)
                                    ' Cell, column-header and row-header fonts each scale from
                                    ' their own stored original size, rounded to two decimals. A
                                    ' cell editor that is currently open gets the cell font too.
                                    newFont = GetScaledFont(.DefaultCellStyle.Font, CSng(Math.Round(info.CellFontSize * fontScale, 2)))
                                    If newFont IsNot Nothing Then
                                        .DefaultCellStyle.Font = newFont
                                        If .EditingControl IsNot Nothing Then
                                            .EditingControl.Font = newFont
                                        End If
                                    End If
                                    newFont = GetScaledFont(.ColumnHeadersDefaultCellStyle.Font, CSng(Math.Round(info.ColumnHeaderFontSize * fontScale, 2)))
                                    If newFont IsNot Nothing Then
                                        .ColumnHeadersDefaultCellStyle.Font = newFont
                                    End If
                                    newFont = GetScaledFont(.RowHeadersDefaultCellStyle.Font, CSng(Math.Round(info.RowHeaderFontSize * fontScale, 2)))
                                    If newFont IsNot Nothing Then
                                        .RowHeadersDefaultCellStyle.Font = newFont
                                    End If
                                    ' After the fonts change, header height, rows and columns are
                                    ' re-autosized only in the modes configured on the component,
                                    ' and a setting of None skips that step.
                                    If _autoSizeDataGridHeaderHeight Then
                                        .AutoResizeColumnHeadersHeight()
                                    End If
                                    If _dataGridRowsAutoSize <> DataGridViewAutoSizeRowsMode.None Then
                                        .AutoResizeRows(_dataGridRowsAutoSize)
                                    End If
                                    If _dataGridColumnsAutoSize <> DataGridViewAutoSizeColumnsMode.None Then
                                        .AutoResizeColumns(_dataGridColumnsAutoSize)
                                    End If
                                End With
                            End If
                        End If
                    End If

                    ' With AutoScroll on, each position computed below has the scroll offset from
                    ' the minimum subtracted, because a scrolled container reports child locations
                    ' relative to its visible area while the stored originals are unscrolled.
                    Dim scrollX As Integer = 0
                    Dim scrollY As Integer = 0
                    If TypeOf ctl Is ScrollableControl Then
                        Dim scrollable As ScrollableControl = DirectCast(ctl, ScrollableControl)
                        If scrollable.AutoScroll Then
                            If m_ParentForm.HorizontalScroll IsNot Nothing Then
                                scrollX = scrollable.HorizontalScroll.Value - scrollable.HorizontalScroll.Minimum
                            End If
                            If m_ParentForm.VerticalScroll IsNot Nothing Then
                                scrollY = scrollable.VerticalScroll.Value - scrollable.VerticalScroll.Minimum
                            End If
                        End If
                    End If

                    If beforeArgs.CtrlResize Then
                        ' Only undocked controls get new bounds, but docked ones still reach the
                        ' type-specific handling below.
                        If ctl.Dock = DockStyle.None Then
                            newLeft = info.OriginalLeft
                            newTop = info.OriginalTop
                            newWidth = info.OriginalWidth
                            newHeight = info.OriginalHeight
                            ' Direct children of the form are mapped on both axes regardless of
                            ' keepX and keepY, while deeper controls keep their original
                            ' coordinate on a frozen axis. Example: original left 100,
                            ' oldArea.Left 10, widthScale 1.5 and newArea.Left 10 give (100 - 10)
                            ' * 1.5 + 10 = 145.
                            If ctl.Parent Is m_ParentForm Then
                                newLeft = DblToInt((newLeft - oldArea.Left) * widthScale + newArea.Left)
                                newTop = DblToInt((newTop - oldArea.Top) * heightScale + newArea.Top)
                            Else
                                If Not keepX Then
                                    newLeft = DblToInt((newLeft - oldArea.Left) * widthScale + newArea.Left)
                                End If
                                If Not keepY Then
                                    newTop = DblToInt((newTop - oldArea.Top) * heightScale + newArea.Top)
                                End If
                            End If
                            ' Width and height are scaled even on an axis that is frozen for
                            ' position.
                            newHeight = DblToInt(newHeight * heightScale)
                            newWidth = DblToInt(newWidth * widthScale)
                            newLeft = newLeft - scrollX
                            newTop = newTop - scrollY

                            ' Location is applied only when it differs from the current value and
                            ' moving is allowed, and size only when it differs and resizing is
                            ' allowed. SetBounds changes only the parts flagged in bounds.
                            Dim bounds As BoundsSpecified = BoundsSpecified.None
                            If ctl.Left <> newLeft OrElse ctl.Top <> newTop Then
                                If canMove Then
                                    bounds = BoundsSpecified.Location
                                End If
                            End If
                            If ctl.Width <> newWidth OrElse ctl.Height <> newHeight Then
                                If canResize Then
                                    bounds = bounds Or BoundsSpecified.Size
                                End If
                            End If
                            If bounds <> BoundsSpecified.None Then
                                info.SuspendTracking()
                                ctl.SetBounds(newLeft, newTop, newWidth, newHeight, bounds)
                                info.ResumeTracking()
                            End If
                        End If

                        ' Text boxes, tool strips and list views get their own follow-up handling,
                        ' and the ResizeItems branch runs only for controls that are none of
                        ' these.
                        If TypeOf ctl Is TextBox Then
                            info.AdjustTextBox()
                        ElseIf TypeOf ctl Is ToolStrip Then
                            ' Tool strip items are scaled by the ratio of new to old font size.
                            ' (new - old) * 100 / old, then (100 + that) / 100, equals new / old,
                            ' so 9 to 12 pt gives 1.333. The step is skipped when no font change
                            ' happened, since oldFontSize then stays 0.
                            If oldFontSize > 0 Then
                                Dim ratio As Single = (ctl.Font.Size - oldFontSize) * 100.0F / oldFontSize
                                ratio = (100.0F + ratio) / 100.0F
                                ScaleToolStripFonts(ctl.Font, DirectCast(ctl, ToolStrip).Items, ratio)
                            End If
                        ElseIf TypeOf ctl Is ListView Then
                            If _listViewAutoSizeEnabled Then
                                With DirectCast(ctl, ListView)
                                    If .View = View.Details Then
                                        ' A configured auto-resize style takes precedence.
                                        ' Otherwise columns scale by the ratio of the current
                                        ' width to the width recorded at the end of the previous
                                        ' pass, so going from 400 to 600 multiplies each column
                                        ' width by 1.5. A last width of zero or less gives a ratio
                                        ' of 1, which leaves the columns unchanged.
                                        If _columnHeaderAutoResizeStyle <> ColumnHeaderAutoResizeStyle.None Then
                                            .AutoResizeColumns(_columnHeaderAutoResizeStyle)
                                        Else
                                            Try
                                                ' Redraw stays paused while the columns change, and
                                                ' the Finally block resumes it even if setting a
                                                ' width throws.
                                                .BeginUpdate()
                                                Dim widthRatio As Double = If(info.LastSize.Width <= 0, 1.0, ctl.Size.Width / info.LastSize.Width)
                                                If widthRatio <> 1.0 Then
                                                    For col As Integer = 0 To .Columns.Count - 1
                                                        .Columns(col).Width = DblToInt(.Columns(col).Width * widthRatio)
                                                    Next
                                                End If
                                            Finally
                                                .EndUpdate()
                                            End Try
                                        End If
                                    End If
                                End With
                            End If
                        ElseIf info.ResizeItems Then
                            ' Items are reached through late-bound property access on
                            ' resource-named members, so no compile-time type is needed for the
                            ' control or its collection. The loop runs from zero to the reported
                            ' count minus one.
                            For itemIndex As Integer = 0 To CInt(CallByName(CallByName(ctl, ResourceStrings.ReadString(750), CallType.Get), ResourceStrings.ReadString(763), CallType.Get) - 1)
                                ' Each item's recorded originals are looked up by item, and an
                                ' item with no recorded placement is left alone.
                                Dim placement As ControlPlacement = info.FindItemPlacement(CallByName(CallByName(ctl, ResourceStrings.ReadString(750), CallType.Get), ResourceStrings.ReadString(774), CallType.Get, itemIndex))
                                If placement IsNot Nothing Then
                                    newLeft = placement.OriginalLeft
                                    newTop = placement.OriginalTop
                                    newWidth = placement.OriginalWidth
                                    newHeight = placement.OriginalHeight
                                    ' Unlike the control's own bounds, item position and size are
                                    ' scaled only on an axis that is not frozen. Positions are
                                    ' scaled from zero without the area offsets.
                                    If Not keepX Then
                                        newLeft = CInt(newLeft * widthScale)
                                        newWidth = CInt(newWidth * widthScale)
                                    End If
                                    If Not keepY Then
                                        newTop = CInt(newTop * heightScale)
                                        newHeight = CInt(newHeight * heightScale)
                                    End If
                                    ' Items of one named type get four separate coordinate
                                    ' properties set unconditionally. Other items are compared
                                    ' with their current values first and receive a Point or Size
                                    ' only when something changed. The scroll offset is subtracted
                                    ' from positions in both branches.
                                    If TypeName(placement.Item) = ResourceStrings.ReadString(811) Then
                                        CallByName(placement.Item, ResourceStrings.ReadString(830), CallType.Let, newLeft - scrollX)
                                        CallByName(placement.Item, ResourceStrings.ReadString(835), CallType.Let, newTop - scrollY)
                                        CallByName(placement.Item, ResourceStrings.ReadString(840), CallType.Let, newWidth)
                                        CallByName(placement.Item, ResourceStrings.ReadString(845), CallType.Let, newHeight)
                                    Else
                                        If CInt(CallByName(placement.Item, ResourceStrings.ReadString(850), CallType.Get)) <> newLeft OrElse CInt(CallByName(placement.Item, ResourceStrings.ReadString(859), CallType.Get)) <> newTop Then
                                            CallByName(placement.Item, ResourceStrings.ReadString(1670), CallType.Let, New Point(newLeft - scrollX, newTop - scrollY))
                                        End If
                                        If CInt(CallByName(placement.Item, ResourceStrings.ReadString(866), CallType.Get)) <> newWidth OrElse CInt(CallByName(placement.Item, ResourceStrings.ReadString(877), CallType.Get)) <> newHeight Then
                                            CallByName(placement.Item, ResourceStrings.ReadString(1687), CallType.Let, New Size(newWidth, newHeight))
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' The registered font, height and width properties are scaled only once,
                    ' during the first control processed, because the flag is component-level
                    ' state. Font originals are stored times 100: 825 becomes 8.25 pt, is
                    ' multiplied by fontScale and is rounded to two decimals.
                    If Not _controlPropertiesScaled Then
                        _controlPropertiesScaled = True
                        For index As Integer = 0 To _fontProperties.Length - 1
                            If _fontProperties(index).OriginalValue <> 0 Then
                                newFontSize = CSng(_fontProperties(index).OriginalValue / 100.0)
                                newFontSize = CSng(Math.Round(newFontSize * fontScale, 2))
                                newFont = DirectCast(GetPropertyValue(_fontProperties(index).Target, _fontProperties(index).Name), Font)
                                SetNestedObject(_fontProperties(index).Target, _fontProperties(index).Name, GetScaledFont(newFont, newFontSize))
                            End If
                        Next
                        ' Heights and widths follow the frozen-axis flags of whichever control is
                        ' being processed when the flag is first set. Originals of zero are
                        ' skipped.
                        If Not keepY Then
                            For index As Integer = 0 To _heightProperties.Length - 1
                                If _heightProperties(index).OriginalValue <> 0 Then
                                    newHeight = _heightProperties(index).OriginalValue
                                    newHeight = CInt(newHeight * heightScale)
                                    SetNestedValue(_heightProperties(index).Target, _heightProperties(index).Name, newHeight)
                                End If
                            Next
                        End If
                        If Not keepX Then
                            For index As Integer = 0 To _widthProperties.Length - 1
                                If _widthProperties(index).OriginalValue <> 0 Then
                                    newWidth = _widthProperties(index).OriginalValue
                                    newWidth = CInt(newWidth * widthScale)
                                    SetNestedValue(_widthProperties(index).Target, _widthProperties(index).Name, newWidth)
                                End If
                            Next
                        End If
                    End If

                    ' Handlers see the values that were actually used, and their CtrlResize and
                    ' FontResize decide below whether the children are visited.
                    Dim afterArgs As New AfterControlResizeEventArgs(ctl, beforeArgs.CtrlResize, beforeArgs.FontResize, heightScale, widthScale, widthScale)
                    RaiseEvent AfterControlResize(Me, afterArgs)

                    ' LastSize records the size after this pass, and the next pass uses it as the
                    ' denominator of the list view column ratio.
                    info.LastSize = ctl.Size
                    ctl.ResumeLayout()

                    If afterArgs.CtrlResize OrElse afterArgs.FontResize Then
                        ' Children are visited only when a bounds or font resize was allowed, the
                        ' settings permit it and the control has children. Before the client area
                        ' is measured, a tab page is synced to its tab control and one
                        ' resource-named type is fitted to its parent's client size.
                        If info.ResizeChildren AndAlso ctl.Controls IsNot Nothing AndAlso ctl.HasChildren Then
                            If TypeOf ctl Is TabPage Then
                                SyncTabPageSize(DirectCast(ctl, TabPage))
                            ElseIf TypeName(ctl) = ResourceStrings.ReadString(563) Then
                                FitToParentClientSize(ctl)
                            End If
                            ' Children use the ratio of this control's current client area to its
                            ' original one, so an original 200x100 and a current 300x150 give 1.5
                            ' for both factors. The font factor takes the smaller of the two, so
                            ' text is limited by the tighter direction. The caller's factors are
                            ' put back afterwards for the remaining siblings in this loop.
                            Dim savedHeightScale As Single = heightScale
                            Dim savedWidthScale As Single = widthScale
                            Dim savedFontScale As Single = fontScale
                            Dim clientArea As Rectangle = GetClientArea(ctl, ctl.ClientRectangle, False)
                            If info.OriginalClientArea.Height <> 0 Then
                                heightScale = CSng(clientArea.Height / info.OriginalClientArea.Height)
                            Else
                                heightScale = 0
                            End If
                            If info.OriginalClientArea.Width <> 0 Then
                                widthScale = CSng(clientArea.Width / info.OriginalClientArea.Width)
                            Else
                                widthScale = 0
                            End If
                            fontScale = Math.Min(heightScale, widthScale)
                            ResizeControlTree(ctl, heightScale, widthScale, fontScale, info.OriginalClientArea, clientArea, keepX, keepY)
                            heightScale = savedHeightScale
                            widthScale = savedWidthScale
                            fontScale = savedFontScale
                        End If
                    End If

                    ' On auto-scroll controls, a non-public instance method found by a
                    ' resource-named lookup is invoked with True. Any exception from the lookup or
                    ' the call is swallowed, so it cannot stop the loop over the remaining
                    ' controls.
                    If TypeOf ctl Is ScrollableControl Then
                        If DirectCast(ctl, ScrollableControl).AutoScroll Then
                            Try
                                ctl.GetType().GetMethod(ResourceStrings.ReadString(1696), BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctl, New Object() {True})
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets _baseFontScale to the design DPI divided by the system DPI, so a 96 design DPI on a 144
    ''' DPI system gives 0.667. A system DPI of 0 falls back to the design DPI, which gives 1. If
    ''' both are zero the scale is set to 1 directly, which avoids dividing by zero.
    ''' </summary>
    Private Sub UpdateScaleFactor()
        Dim dpi As Integer = NativeMethods.GetSystemDpi()
        If dpi = 0 Then
            dpi = _designDpi
        End If
        If dpi = 0 Then
            _baseFontScale = 1.0F
            Return
        End If
        _baseFontScale = CSng(_designDpi / dpi)
    End Sub

End Class
End Namespace
