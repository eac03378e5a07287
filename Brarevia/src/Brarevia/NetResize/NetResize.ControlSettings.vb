' Holds a table of per-name resize defaults and answers flag lookups against it.
' InitializeControlSettings fills the table through SetControlSettings. The four GetDefault
' getters read it through FindControlSettings, which tries the exact name first and then shorter
' dotted prefixes joined to a fixed suffix; when nothing matches, each getter returns True. The
' remaining helpers copy the selected tab's size to another tab page, fit a control to its
' parent's client area, raise the focus-change event, and, once a form's handle is destroyed,
' reset the controls and dispose cached fonts. _settingsByTypeName must exist before
' initialization runs.
Imports System.ComponentModel
Imports App.AutoComplete

Namespace Brarevia.NetResize
Partial Public Class NetResize
    Inherits Component

#Region "Method"

    ''' <summary>
    ''' Arguments are in the order children, font, control, multiline text box, the four flags the
    ''' getters below read. A name added twice keeps only the values from its later call.
    ''' </summary>
    Private Sub InitializeControlSettings()
        ' FindControlSettings looks these entries up later, either by exact name or by a shortened
        ' dotted prefix plus a fixed suffix, so one entry here can cover several names.
        SetControlSettings(ResourceStrings.ReadString(1737), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(1788), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(1849), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(1916), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(1985), True, True, False, True)
        ' This entry and the eight after it set resizeControl True and resizeTextBoxMultiline
        ' False, the reverse of the five entries above.
        SetControlSettings(ResourceStrings.ReadString(2052), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2113), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2174), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2231), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2296), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2357), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2432), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2497), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2554), True, True, True, False)
        SetControlSettings(ResourceStrings.ReadString(2641), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(2658), True, True, False, False)
        ' Children and font are both off here, while control and multiline text box resizing stay
        ' on.
        SetControlSettings(ResourceStrings.ReadString(2705), False, False, True, True)
        SetControlSettings(ResourceStrings.ReadString(2766), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(2829), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(2906), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(2979), False, False, True, True)
        SetControlSettings(ResourceStrings.ReadString(3066), False, False, True, True)
        SetControlSettings(ResourceStrings.ReadString(3153), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(3196), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(3243), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(3290), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(3365), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(3428), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(3495), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(3558), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(3637), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(3706), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(3791), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(3856), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(3945), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4010), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4083), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4146), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4217), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4296), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4369), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4438), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4501), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4576), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4649), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4712), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4787), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(4878), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(4945), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5018), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5099), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(5164), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5249), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(5336), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5407), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5482), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5549), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5646), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(5709), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(5776), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5837), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(5916), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(5981), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(6050), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6119), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6202), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6269), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6340), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6419), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6492), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6555), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6618), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6681), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6752), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6829), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6908), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(6991), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7058), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(7143), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(7202), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7243), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7296), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7347), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7404), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7457), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7508), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7567), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7618), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(7685), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(7792), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(7875), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(7964), True, True, False, True)
        ' Only children is off for this entry; font, unlike in the entries where children is off
        ' above, stays on.
        SetControlSettings(ResourceStrings.ReadString(8029), False, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(8110), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(8181), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(8256), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(8311), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(8394), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(8459), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(8530), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(8611), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(8674), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(8743), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(8812), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(8887), True, True, False, True)
        SetControlSettings(ResourceStrings.ReadString(8964), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(9035), True, True, False, False)
        SetControlSettings(ResourceStrings.ReadString(9108), True, True, False, False)
        ' The last entry turns off only children and leaves the other three flags on.
        SetControlSettings(ResourceStrings.ReadString(9181), False, True, True, True)
    End Sub

    ''' <summary>
    ''' Returns whether children of a control registered under this name are resized, using the same
    ''' lookup as the other getters.
    ''' </summary>
    Friend Function GetDefaultResizeChildren(ByVal name As String) As Boolean
        Dim result As Boolean
        Dim settings As ResizeOptions = FindControlSettings(name)
        If settings IsNot Nothing Then
            result = settings.ResizeChildren
        Else
            ' An unregistered name resizes everything by default, and each getter falls back to
            ' True in the same way.
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same lookup as the other getters, but this one reads the ResizeFont flag.
    ''' </summary>
    Friend Function GetDefaultResizeFont(ByVal name As String) As Boolean
        Dim result As Boolean
        Dim settings As ResizeOptions = FindControlSettings(name)
        If settings IsNot Nothing Then
            result = settings.ResizeFont
        Else
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same lookup as the other getters, but this one reads the ResizeTextBoxMultiline flag.
    ''' </summary>
    Friend Function GetDefaultResizeTextBoxMultiline(ByVal name As String) As Boolean
        Dim result As Boolean
        Dim settings As ResizeOptions = FindControlSettings(name)
        If settings IsNot Nothing Then
            result = settings.ResizeTextBoxMultiline
        Else
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same lookup as the other getters, but this one reads the ResizeControl flag.
    ''' </summary>
    Friend Function GetDefaultResizeControl(ByVal name As String) As Boolean
        Dim result As Boolean
        Dim settings As ResizeOptions = FindControlSettings(name)
        If settings IsNot Nothing Then
            result = settings.ResizeControl
        Else
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when no entry matches, which is what lets the getters apply their True
    ''' default.
    ''' </summary>
    Friend Function FindControlSettings(ByVal name As String) As ResizeOptions
        ' An exact match always wins over any prefix entry.
        If _settingsByTypeName.ContainsKey(name) Then
            Return _settingsByTypeName(name)
        End If
        ' Each pass drops the last dotted segment and tries that prefix plus the suffix. For
        ' "A.B.C" the keys tried are "A.B" plus suffix, then "A" plus suffix, and the loop then
        ' ends because "A" has no dot.
        Do
            Dim index As Integer = name.LastIndexOf("."c)
            ' This exit is the only way the loop ends without a match, and it is reached once no
            ' dot is left.
            If index = -1 Then
                Return Nothing
            End If
            name = name.Substring(0, index)
            ' The suffix read here is the same on every pass, so only the prefix length varies
            ' between keys.
            Dim key As String = name & ResourceStrings.ReadString(9292)
            If _settingsByTypeName.ContainsKey(key) Then
                Return _settingsByTypeName(key)
            End If
        Loop
    End Function

    ''' <summary>
    ''' An existing entry is updated in place instead of being added again, because Dictionary.Add
    ''' throws on a duplicate key. _settingsByTypeName must already exist before this is called.
    ''' </summary>
    Private Sub SetControlSettings(ByVal name As String, ByVal resizeChildren As Boolean, ByVal resizeFont As Boolean, ByVal resizeControl As Boolean, ByVal resizeTextBoxMultiline As Boolean)
        If _settingsByTypeName.ContainsKey(name) Then
            Dim settings As ResizeOptions = _settingsByTypeName(name)
            settings.ResizeChildren = resizeChildren
            settings.ResizeFont = resizeFont
            settings.ResizeControl = resizeControl
            settings.ResizeTextBoxMultiline = resizeTextBoxMultiline
            Return
        End If
        _settingsByTypeName.Add(name, New ResizeOptions(resizeChildren, resizeFont, resizeControl, resizeTextBoxMultiline))
    End Sub

    ''' <summary>
    ''' Copies the selected tab's size onto a page that is not selected, so pages in the same
    ''' TabControl share one size.
    ''' </summary>
    Friend Sub SyncTabPageSize(ByVal page As TabPage)
        If page.Parent IsNot Nothing Then
            ' The parent is assumed to be a TabControl; any other parent type makes CType throw
            ' InvalidCastException.
            Dim selected As TabPage = CType(page.Parent, TabControl).SelectedTab
            ' Nothing is copied when no tab is selected or when the page is itself the selected
            ' tab, since it would only be compared with itself.
            If selected IsNot Nothing AndAlso selected IsNot page Then
                ' For example, if the selected tab is 200x100 and the page is 180x90, the page
                ' becomes 200x100; with equal sizes no assignment is made.
                If Not selected.Size.Equals(page.Size) Then
                    page.Size = New Size(selected.Width, selected.Height)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sizes the control to fill its parent's client area, not the parent's outer bounds, so
    ''' borders and scroll bars are left out.
    ''' </summary>
    Friend Sub FitToParentClientSize(ByVal ctrl As Control)
        If ctrl.Parent IsNot Nothing Then
            Dim parentControl As Control = ctrl.Parent
            If parentControl IsNot Nothing Then
                Dim clientSize As Size = parentControl.ClientSize
                ' Assigns only when the sizes differ. A parent client area of 300x200 with a
                ' control of 310x220 gives 300x200, and a second call then changes nothing.
                If Not clientSize.Equals(ctrl.Size) Then
                    ctrl.Size = New Size(clientSize.Width, clientSize.Height)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Notifies subscribers of the ControlChangeFocus event about the given control, with this
    ''' component as the sender.
    ''' </summary>
    Friend Sub RaiseControlChangeFocus(ByVal ctrl As Control)
        ' Copying the event's backing delegate into a local first means a handler removed between
        ' the check and the call cannot leave a null reference to invoke.
        Dim handler As ControlChangeFocusEventHandler = ControlChangeFocusEvent
        If handler IsNot Nothing Then
            handler.Invoke(Me, New ControlChangedFocusEventArgs(ctrl))
        End If
    End Sub

    ''' <summary>
    ''' Tears down state tied to a form once its window handle is gone.
    ''' </summary>
    Private Sub OnFormHandleDestroyed(ByVal sender As Object, ByVal e As EventArgs)
        ' The handler unsubscribes itself, so each subscription runs it once and the form no
        ' longer holds a reference back to this component.
        RemoveHandler CType(sender, Form).HandleDestroyed, AddressOf OnFormHandleDestroyed
        ' _formClosed is cleared here rather than set, returning it to its starting value.
        _formClosed = False
        If _controlAnchors IsNot Nothing Then
            ' ResetControls runs while _controlAnchors is still assigned, and the field is cleared
            ' only afterwards.
            ResetControls(True, True)
            _controlAnchors = Nothing
        End If
        If _fontCache IsNot Nothing Then
            ' Each cached font is disposed before the cache is cleared, because clearing alone
            ' would drop the references without releasing the font handles.
            For Each cachedFont As Font In _fontCache.Values
                cachedFont.Dispose()
            Next
            _fontCache.Clear()
            ' Setting the cache to Nothing lets the null checks above skip this cleanup on a later
            ' call.
            _fontCache = Nothing
        End If
    End Sub

#End Region

End Class
End Namespace
