' Holds the data passed with a notification raised before one control is resized: the control
' itself, its height, width and font ratios, and two flags. The control and ratios are set once by
' the assembly-only constructor and are read-only afterwards, while whoever receives the arguments
' can overwrite both flags.
Imports System.Windows.Forms

Namespace Brarevia.NetResize

Public Class BeforeControlResizeEventArgs
    Inherits EventArgs

    Private mControl As Control
    Private mCtrlResize As Boolean = False
    Private mFontResize As Boolean = False
    Private mRatioHeight As Single
    Private mRatioWidth As Single
    Private mRatioFont As Single

    ''' <summary>
    ''' Being private, this parameterless constructor stops outside code from creating empty
    ''' instances.
    ''' </summary>
    Private Sub New()

        ' Ne sert pas, présente juste pour preciser que le constructeur "standard" de cette classe est le suivant

    End Sub

    ''' <summary>
    ''' Only code in the same assembly can call this; all six values are stored exactly as given,
    ''' with no checks on the ratios' ranges.
    ''' </summary>
    Friend Sub New(ctrl As Control,
                   ctrlResize As Boolean, fontResize As Boolean,
                   ratioHeight As Single, ratioWidth As Single,
                   ratioFont As Single)

        MyBase.New()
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

    Public Property CtrlResize() As Boolean
        Get
            Return mCtrlResize
        End Get
        Set(ByVal value As Boolean)
            mCtrlResize = value
        End Set
    End Property

    Public Property FontResize() As Boolean
        Get
            Return mFontResize
        End Get
        Set(ByVal value As Boolean)
            mFontResize = value
        End Set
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
