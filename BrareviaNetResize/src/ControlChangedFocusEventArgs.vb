''' <summary>
''' Event data carrying the control whose focus changed; only code in this assembly can create it.
''' </summary>
Public Class ControlChangedFocusEventArgs
    Inherits EventArgs
    Private _control As Windows.Forms.Control
    ''' <summary>
    ''' Private, so no instance can exist without a control.
    ''' </summary>
    Private Sub New()

    End Sub
    Friend Sub New(ByVal control As Windows.Forms.Control)
        _control = control
    End Sub
    Public ReadOnly Property Control As Windows.Forms.Control
        Get
            Return _control
        End Get
    End Property
End Class
