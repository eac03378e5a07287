Partial Friend Class AutoCompleteDropDown
    Inherits System.Windows.Forms.Form

    Private Components As System.ComponentModel.IContainer = Nothing
    Friend WithEvents Suggestions As System.Windows.Forms.ListBox

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Components IsNot Nothing Then
            Components.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.Suggestions = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'Suggestions
        '
        Me.Suggestions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Suggestions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Suggestions.FormattingEnabled = True
        Me.Suggestions.Location = New System.Drawing.Point(0, 0)
        Me.Suggestions.Name = "Lst"
        Me.Suggestions.Size = New System.Drawing.Size(150, 150)
        Me.Suggestions.TabIndex = 0
        '
        'AutoCompleteDropDown
        '
        Me.ClientSize = New System.Drawing.Size(150, 150)
        Me.ControlBox = False
        Me.Controls.Add(Me.Suggestions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoCompleteDropDown"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub

End Class
