''' <summary>
''' Base of the test classes: helpers to drive forms, and the closing of every form a test left
''' open, licence notices included.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Private ReadOnly _errors As New List(Of Exception)
    Private ReadOnly _onError As Threading.ThreadExceptionEventHandler = Sub(s, e) _errors.Add(e.Exception)

    ''' <summary>
    ''' An exception thrown in an event handler of a form is caught by the message loop and handed
    ''' to Application.ThreadException: it is recorded and fails the test.
    ''' </summary>
    Protected Sub New()
        AddHandler Application.ThreadException, _onError
    End Sub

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
        RemoveHandler Application.ThreadException, _onError
        Assert.Empty(_errors)
    End Sub

End Class
