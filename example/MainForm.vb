''' <summary>
''' A form that hosts NetResize: drag its border and every control and font follows.
''' </summary>
Public Class MainForm

    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New MainForm())
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GrdRows.Rows.Add("First", 1)
        GrdRows.Rows.Add("Second", 2)
        GrdRows.Rows.Add("Third", 3)
    End Sub

    Private Sub ButFontScale_Click(sender As Object, e As EventArgs) Handles ButFontScale.Click
        NetResize1.FontScaleShowDialog()
    End Sub

End Class
