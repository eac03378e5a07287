Namespace Options
Friend Class ResizeOptions

    ''' <summary>
    ''' Every option defaults to True, so the parameterless constructor leaves the resizing of
    ''' children, font, control and multiline text box on.
    ''' </summary>
    Public ResizeChildren As Boolean = True
    Public ResizeFont As Boolean = True
    Public ResizeControl As Boolean = True
    Public ResizeTextBoxMultiline As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(ByVal bResizeChildren As Boolean, ByVal bResizeFont As Boolean, ByVal bResizeControl As Boolean, ByVal bResizeTextBoxMultiline As Boolean)
        ResizeChildren = bResizeChildren
        ResizeFont = bResizeFont
        ResizeControl = bResizeControl
        ResizeTextBoxMultiline = bResizeTextBoxMultiline
    End Sub

End Class
End Namespace
