Namespace Brarevia.NetResize
''' <summary>
''' Lets the user set the font scale percent of a NetResize; the form re-fonts as the track bar
''' moves.
''' </summary>
Friend Class FontScaleDialog

    Private m_NetResize As NetResize = Nothing

    ''' <summary>
    ''' The component whose FontScalePercent the track bar shows and sets.
    ''' </summary>
    Friend Property NetResize As NetResize
        Get
            Return m_NetResize
        End Get
        Set(value As NetResize)
            m_NetResize = value
            If m_NetResize IsNot Nothing Then
                TrkScale.Value = m_NetResize.FontScalePercent
            End If
        End Set
    End Property

    Private Sub TrkScale_ValueChanged(sender As Object, e As EventArgs) Handles TrkScale.ValueChanged
        If m_NetResize IsNot Nothing Then
            m_NetResize.FontScalePercent = TrkScale.Value
        End If
    End Sub

    Private Sub ButOK_Click(sender As Object, e As EventArgs) Handles ButOK.Click
        Me.Close()
    End Sub

End Class
End Namespace
