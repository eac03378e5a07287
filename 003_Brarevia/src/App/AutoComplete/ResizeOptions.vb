Namespace App.AutoComplete
''' <summary>
''' Per-control layout flags; the parameterless constructor leaves all four True.
''' </summary>
Friend Class ResizeOptions
    Public Enabled As Boolean = True
    Public Visible As Boolean = True
    Public Resizable As Boolean = True
    Public Movable As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(isEnabled As Boolean, isVisible As Boolean, isResizable As Boolean, isMovable As Boolean)
        Enabled = isEnabled
        Visible = isVisible
        Resizable = isResizable
        Movable = isMovable
    End Sub

End Class
End Namespace
