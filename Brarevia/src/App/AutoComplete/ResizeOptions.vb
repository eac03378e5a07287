Namespace App.AutoComplete
''' <summary>
''' Per-type layout flags; the parameterless constructor leaves all four True.
''' </summary>
Friend Class ResizeOptions
    ''' <summary>
    ''' Read by NetResize's GetDefault getters; SetControlSettings overwrites these in place when a
    ''' type name is registered again.
    ''' </summary>
    Public ResizeChildren As Boolean = True
    Public ResizeFont As Boolean = True
    ''' <summary>
    ''' A single flag here; AnchorInfo's ResizeControl setter copies it to both width and height.
    ''' </summary>
    Public ResizeControl As Boolean = True
    Public ResizeTextBoxMultiline As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(bResizeChildren As Boolean, bResizeFont As Boolean, bResizeControl As Boolean, bResizeTextBoxMultiline As Boolean)
        ResizeChildren = bResizeChildren
        ResizeFont = bResizeFont
        ResizeControl = bResizeControl
        ResizeTextBoxMultiline = bResizeTextBoxMultiline
    End Sub

End Class
End Namespace
