Namespace Brarevia.NetResize
''' <summary>
''' The original bounds of one item of an item container, taken when its AnchorInfo was made.
''' </summary>
Friend Class ControlPlacement
    Public Item As Object
    Public OriginalLeft As Integer
    Public OriginalTop As Integer
    Public OriginalWidth As Integer
    Public OriginalHeight As Integer
End Class
End Namespace
