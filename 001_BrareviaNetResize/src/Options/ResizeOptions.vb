Namespace Options
Friend Class ResizeOptions

    ''' <summary>
    ''' Every option defaults to True, so the parameterless constructor leaves width, height, focus
    ''' tracking and auto sizing on.
    ''' </summary>
    Public ResizeWidthEnabled As Boolean = True
    Public ResizeHeightEnabled As Boolean = True
    Public FocusTrackingEnabled As Boolean = True
    Public AutoSizeEnabled As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(ByVal resizeWidth As Boolean, ByVal resizeHeight As Boolean, ByVal focusTracking As Boolean, ByVal autoSize As Boolean)
        ResizeWidthEnabled = resizeWidth
        ResizeHeightEnabled = resizeHeight
        FocusTrackingEnabled = focusTracking
        AutoSizeEnabled = autoSize
    End Sub

End Class
End Namespace
