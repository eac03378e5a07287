' Carries the control that gained focus. Only code in this assembly can create it, and the control
' is fixed at construction.
Namespace Brarevia.NetResize
Public Class ControlChangedFocusEventArgs
    Inherits EventArgs

    Private _control As Control

    Private Sub New()
    End Sub


    Friend Sub New(focusedControl As Control)
        _control = focusedControl
    End Sub

    Public ReadOnly Property Control As Control
        Get
            Return _control
        End Get
    End Property
End Class
End Namespace
