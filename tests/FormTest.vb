''' <summary>
''' Base of the test classes: helpers to drive forms, and the closing of every form a test left
''' open, licence notices included.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Protected Shared Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Calls a protected On... method, as the framework does when the event happens.
    ''' </summary>
    Protected Shared Sub Raise(target As Control, method As String, e As EventArgs)
        target.GetType().GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, New Type() {e.GetType()}, Nothing).Invoke(target, New Object() {e})
    End Sub

    Protected Shared Function OpenForm(Of T As Form)() As T
        For Each oForm As Form In Application.OpenForms
            If TypeOf oForm Is T Then Return DirectCast(oForm, T)
        Next
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            oForm.Dispose()
        Next
    End Sub

End Class
