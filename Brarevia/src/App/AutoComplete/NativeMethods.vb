Namespace App.AutoComplete
''' <summary>
''' The Win32 calls of the library, with the small helpers its callers use beside them.
''' </summary>
Friend NotInheritable Class NativeMethods

    Private Const RDW_INVALIDATE As Integer = &H1
    Private Const RDW_ERASE As Integer = &H4
    Private Const RDW_ALLCHILDREN As Integer = &H80
    Private Const RDW_FRAME As Integer = &H400
    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOZORDER As Integer = &H4
    Private Const SWP_FRAMECHANGED As Integer = &H20

    <DllImport("user32.dll")>
    Friend Shared Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function PostMessage(hWnd As IntPtr, msg As Integer, wParam As IntPtr, lParam As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function ShowWindow(hWnd As IntPtr, nCmdShow As Integer) As Boolean
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function SetProp(hWnd As IntPtr, lpString As String, hData As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function RemoveProp(hWnd As IntPtr, lpString As String) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function GetWindowLong(hWnd As IntPtr, nIndex As Integer) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function SetWindowLong(hWnd As IntPtr, nIndex As Integer, dwNewLong As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function ClientToScreen(hWnd As IntPtr, ByRef lpPoint As Point) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="RedrawWindow")>
    Private Shared Function RedrawWindowCore(hWnd As IntPtr, lprcUpdate As IntPtr, hrgnUpdate As IntPtr, flags As Integer) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Shared Function SetWindowPos(hWnd As IntPtr, hWndInsertAfter As IntPtr, x As Integer, y As Integer, cx As Integer, cy As Integer, flags As Integer) As Boolean
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function GetActiveWindow() As IntPtr
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function IsChild(hWndParent As IntPtr, hWnd As IntPtr) As Boolean
    End Function

    <DllImport("user32.dll")>
    Friend Shared Function SetFocus(hWnd As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Erases, redraws the frame of and invalidates the window and all its children.
    ''' </summary>
    Friend Shared Sub RedrawWindow(hWnd As IntPtr)
        RedrawWindowCore(hWnd, IntPtr.Zero, IntPtr.Zero, RDW_ERASE Or RDW_FRAME Or RDW_INVALIDATE Or RDW_ALLCHILDREN)
    End Sub

    ''' <summary>
    ''' Applies a changed window style: the frame is recalculated, and position, size and z-order
    ''' are kept.
    ''' </summary>
    Friend Shared Sub RefreshWindowStyle(hWnd As IntPtr)
        SetWindowPos(hWnd, IntPtr.Zero, 0, 0, 0, 0, SWP_FRAMECHANGED Or SWP_NOMOVE Or SWP_NOSIZE Or SWP_NOZORDER)
    End Sub

    ''' <summary>
    ''' Packs low into the low word and high into the high word.
    ''' </summary>
    Friend Shared Function MakeLParam(low As Short, high As Short) As Integer
        Return (CInt(high) << 16) Or (CInt(low) And &HFFFF)
    End Function

    ''' <summary>
    ''' The screen's horizontal DPI.
    ''' </summary>
    Friend Shared Function GetSystemDpi() As Integer
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            Return CInt(g.DpiX)
        End Using
    End Function

    ''' <summary>
    ''' The MdiClient that hosts form, an MDI child; Nothing when there is none.
    ''' </summary>
    Friend Shared Function GetMDIClient(form As Form) As MdiClient
        For Each oControl As Control In form.MdiParent.Controls
            If TypeOf oControl Is MdiClient Then
                Return DirectCast(oControl, MdiClient)
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
