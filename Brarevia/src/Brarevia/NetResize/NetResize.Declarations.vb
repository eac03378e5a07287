' Declares the delegates, enums and helper structure of the NetResize component, along with
' helpers that switch the WS_EX_COMPOSITED extended window style on a control. SetCompositedStyle
' reads the control's extended style through NativeMethods, changes only the composited bit and
' writes it back when the control already has a handle. When the control has no handle yet, it can
' defer the change by subscribing OnControlHandleCreated to HandleCreated. That handler
' unsubscribes itself and calls SetCompositedStyle again, now with a handle and a refresh
' requested, so the style is applied once the window exists.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports App.AutoComplete

Namespace Brarevia.NetResize
Partial Public Class NetResize
    Inherits Component

    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    ' EVENTS DELEGATES
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Public Delegate Sub AfterControlResizeEventHandler(ByVal sender As Object, ByVal e As AfterControlResizeEventArgs)
    Public Delegate Sub AfterFormResizeEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub AfterFormResizingEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub BeforeControlResizeEventHandler(ByVal sender As Object, ByVal e As BeforeControlResizeEventArgs)
    Public Delegate Sub BeforeFormResizeEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub BeforeFormResizingEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub ControlChangeFocusEventHandler(ByVal sender As Object, ByVal e As ControlChangedFocusEventArgs)

    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    ' PROPERTIES ENUMERATIONS
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    <DescriptionAttribute("Enumeration constants of resizing method used by the component")> _
    Public Enum ResizeModeEnum As Integer
        ''' <summary>
        ''' rmStandard is 0, so it is the value a field of this enum holds until it is set.
        ''' </summary>
        <DescriptionAttribute("The component use a standard resizing method")> rmStandard = 0
        <DescriptionAttribute("The component uses an advanced resizing method more faster than Standard method")> rmAdvanced = 1
        <DescriptionAttribute("The component uses an extended resizing method more faster than Advanced method")> rmExtended = 2
    End Enum
    <DescriptionAttribute("Enumeration constants of excluded control resize")> _
    Public Enum ExcludedResizeEnum As Integer
        ''' <summary>
        ''' erAll is 0, so it is the default value of a field of this enum.
        ''' </summary>
        <DescriptionAttribute("The control and its children is not included in the resize process")> erAll = 0
        <DescriptionAttribute("The control's children are not included in the resize process")> erChildren = 1
    End Enum

    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    ' PRIVATE VARIABLES
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    Private Structure ControlResizeInfo
        Dim Target As Object
        Dim Name As String
        Dim OriginalValue As Integer
    End Structure

    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    ' PRIVATE METHODS AND FUNCTIONS
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
    '' Set the composited style of the control after the control is created
    Private Sub OnControlHandleCreated(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The cast only succeeds because this handler is attached solely to Control instances by
        ' SetCompositedStyle.
        Dim ctlControl As Control = DirectCast(sender, Control)

        ' Remove this handler 
        RemoveHandler ctlControl.HandleCreated, AddressOf OnControlHandleCreated

        ' Deferral is passed as False because the handle now exists, so this call applies the
        ' style directly instead of subscribing again.
        SetCompositedStyle(ctlControl, True, False, True)

    End Sub

    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    ' SET OR REMOVE THE COMPOSITED STYLE OF THE CONTROL
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    Private Function SetCompositedStyle(ByVal p_ctlControl As Control, _
                   ByVal p_Composited As Boolean, _
                   ByVal p_SetOnHandleCreated As Boolean, _
                   ByVal p_RefreshWindow As Boolean) As Boolean

        Const c_GWL_EXSTYLE As Integer = (-20)
        Const c_WS_EX_COMPOSITED As Integer = &H2000000

        Dim blnChanged As Boolean = False

        '' If the window handle has been created
        If p_ctlControl.IsHandleCreated Then
            ' Handle is read only after IsHandleCreated is confirmed, since reading it on a
            ' control without a handle would force one to be created.
            Dim hWnd As IntPtr = p_ctlControl.Handle
            Dim lngWindowStyle As Integer = NativeMethods.GetWindowLong(hWnd, c_GWL_EXSTYLE).ToInt32
            ' The test masks out every bit except WS_EX_COMPOSITED, so other extended style bits
            ' do not affect the result.
            Dim blnIsComposited As Boolean = (lngWindowStyle And c_WS_EX_COMPOSITED) = c_WS_EX_COMPOSITED

            If p_Composited Then
                If Not blnIsComposited Then
                    ' For example, a style of &H10 becomes &H2000010, and all other bits are kept.
                    lngWindowStyle = lngWindowStyle Or c_WS_EX_COMPOSITED

                    NativeMethods.SetWindowLong(hWnd, c_GWL_EXSTYLE, lngWindowStyle)
                    If p_RefreshWindow Then NativeMethods.RefreshWindowStyle(hWnd)
                    blnChanged = True
                End If
            Else
                If blnIsComposited Then
                    ' Xor -1 inverts the mask, so And clears only the composited bit: &H2000010
                    ' becomes &H10.
                    lngWindowStyle = lngWindowStyle And (c_WS_EX_COMPOSITED Xor -1)

                    NativeMethods.SetWindowLong(hWnd, c_GWL_EXSTYLE, lngWindowStyle)
                    If p_RefreshWindow Then NativeMethods.RefreshWindowStyle(hWnd)
                    blnChanged = True
                End If
            End If
        Else
            ' Only enabling is deferred, so removing the style from a control without a handle
            ' does nothing. Repeated calls before the handle exists attach the handler again, but
            ' the later runs find the bit already set and change nothing.
            If p_Composited And p_SetOnHandleCreated Then
                AddHandler p_ctlControl.HandleCreated, AddressOf OnControlHandleCreated

            End If
        End If

        ' True only when the style was actually written. An unchanged style or a deferred change
        ' returns False.
        Return blnChanged

    End Function

End Class
End Namespace
