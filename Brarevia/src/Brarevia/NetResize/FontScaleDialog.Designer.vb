Namespace Brarevia.NetResize
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FontScaleDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If _components IsNot Nothing Then
                    _components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TrkScale = New System.Windows.Forms.TrackBar()
        Me.ButOK = New System.Windows.Forms.Button()
        CType(Me.TrkScale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TrkScale
        '
        Me.TrkScale.Location = New System.Drawing.Point(12, 12)
        Me.TrkScale.Maximum = 100
        Me.TrkScale.Minimum = 0
        Me.TrkScale.Name = "TrkScale"
        Me.TrkScale.Size = New System.Drawing.Size(240, 45)
        Me.TrkScale.TabIndex = 0
        Me.TrkScale.TickFrequency = 10
        Me.TrkScale.Value = 100
        '
        'ButOK
        '
        Me.ButOK.Location = New System.Drawing.Point(156, 63)
        Me.ButOK.Name = "ButOK"
        Me.ButOK.Size = New System.Drawing.Size(96, 24)
        Me.ButOK.TabIndex = 1
        Me.ButOK.Text = "OK"
        Me.ButOK.UseVisualStyleBackColor = True
        '
        'FontScaleDialog
        '
        Me.AcceptButton = Me.ButOK
        Me.ClientSize = New System.Drawing.Size(264, 99)
        Me.Controls.Add(Me.ButOK)
        Me.Controls.Add(Me.TrkScale)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FontScaleDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Font Scale"
        CType(Me.TrkScale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TrkScale As System.Windows.Forms.TrackBar
    Friend WithEvents ButOK As System.Windows.Forms.Button

End Class
End Namespace
