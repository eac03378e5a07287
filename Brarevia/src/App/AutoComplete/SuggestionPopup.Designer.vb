Namespace App.AutoComplete
Partial Class SuggestionPopup
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing) Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub 'Dispose

    Private components As System.ComponentModel.IContainer = Nothing

    Private Sub InitializeComponent()
        Me.Lst = New ListBox()

        Me.SuspendLayout()
        '
        'Lst
        '
        Me.Lst.BorderStyle = BorderStyle.FixedSingle
        Me.Lst.Dock = DockStyle.Fill
        Me.Lst.FormattingEnabled = True
        Me.Lst.Location = New System.Drawing.Point(0, 0)
        Me.Lst.Name = ResourceStrings.ReadString(60)
        Me.Lst.Size = New System.Drawing.Size(150, 150)
        Me.Lst.TabIndex = 0
        '
        'SuggestionPopup
        '
        Me.ClientSize = New System.Drawing.Size(150, 150)
        Me.ControlBox = False
        Me.Controls.Add(Me.Lst)
        Me.FormBorderStyle = FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = ResourceStrings.ReadString(67)
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = SizeGripStyle.Hide
        Me.StartPosition = FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub 'InitializeComponent

    Friend WithEvents Lst As ListBox
End Class 'SuggestionPopup
End Namespace
