Namespace Brarevia.NetResize

''' <summary>
''' Handed to handlers after a control has been rescaled. It reports what was done, so every value
''' is read-only: after the resize there is nothing left to veto.
''' </summary>
Public Class AfterControlResizeEventArgs
    Inherits EventArgs

    Private mControl As Control
    Private mCtrlResize As Boolean
    Private mFontResize As Boolean
    Private mRatioHeight As Single
    Private mRatioWidth As Single
    Private mRatioFont As Single

    ''' <summary>
    ''' Friend, so only this assembly can create it; the order is that of
    ''' BeforeControlResizeEventArgs.
    ''' </summary>
    Friend Sub New(ctrl As Control,
                   ctrlResize As Boolean, fontResize As Boolean,
                   ratioHeight As Single, ratioWidth As Single,
                   ratioFont As Single)

        mControl = ctrl
        mCtrlResize = ctrlResize
        mFontResize = fontResize
        mRatioHeight = ratioHeight
        mRatioWidth = ratioWidth
        mRatioFont = ratioFont

    End Sub

    Public ReadOnly Property Control() As Control
        Get
            Return mControl
        End Get
    End Property

    Public ReadOnly Property CtrlResize() As Boolean
        Get
            Return mCtrlResize
        End Get
    End Property

    Public ReadOnly Property FontResize() As Boolean
        Get
            Return mFontResize
        End Get
    End Property

    Public ReadOnly Property RatioHeight() As Single
        Get
            Return mRatioHeight
        End Get
    End Property

    Public ReadOnly Property RatioWidth() As Single
        Get
            Return mRatioWidth
        End Get
    End Property

    Public ReadOnly Property RatioFont() As Single
        Get
            Return mRatioFont
        End Get
    End Property

End Class

End Namespace
