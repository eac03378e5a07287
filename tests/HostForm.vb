''' <summary>
''' A form that hosts NetResize the way the Windows Forms designer writes it.
''' </summary>
Friend Class HostForm
    Inherits Form

    Friend components As System.ComponentModel.IContainer
    Friend NetResize1 As NetResize
    Friend Button1 As Button
    Friend Label1 As Label
    Friend Panel1 As Panel
    Friend TextBox1 As TextBox

    Public Sub New()
        Me.components = New System.ComponentModel.Container()
        ' Passing the container means components.Dispose in Dispose also releases NetResize with
        ' the form.
        Me.NetResize1 = New NetResize(Me.components)
        Me.Button1 = New Button()
        Me.Label1 = New Label()
        Me.Panel1 = New Panel()
        Me.TextBox1 = New TextBox()
        ' Everything up to EndInit counts as setup: the layout tests show no resize pass runs
        ' before EndInit, so the bounds and sizes set here become the originals.
        CType(Me.NetResize1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        Me.Button1.Location = New Point(40, 30)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New Size(80, 24)
        Me.Button1.Text = "Button1"
        Me.Label1.Location = New Point(40, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New Size(100, 20)
        Me.Label1.Text = "Label1"
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Location = New Point(200, 100)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New Size(160, 120)
        Me.TextBox1.Location = New Point(10, 10)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New Size(100, 20)
        Me.NetResize1.DisableFontsCache = True
        Me.NetResize1.FontScaleSaveRestore = False
        ' The host is assigned before the controls are added and the client size is set, yet
        ' inside BeginInit neither change triggers a pass.
        Me.NetResize1.ParentControl = Me
        ' 400x300 is the base the tests' ratios refer to, e.g. a client size of 800x600 gives
        ' ratios of 2.0.
        Me.ClientSize = New Size(400, 300)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.Name = "HostForm"
        CType(Me.NetResize1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Disposes the container first, and with it NetResize, and then the form and its controls.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
