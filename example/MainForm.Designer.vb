<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.NetResize1 = New Brarevia.NetResize.NetResize(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.LabName = New System.Windows.Forms.Label()
        Me.TxtName = New System.Windows.Forms.TextBox()
        Me.LabFruit = New System.Windows.Forms.Label()
        Me.TxtFruit = New System.Windows.Forms.TextBox()
        Me.ButFontScale = New System.Windows.Forms.Button()
        Me.PanOptions = New System.Windows.Forms.Panel()
        Me.ChkOption = New System.Windows.Forms.CheckBox()
        Me.ButOption = New System.Windows.Forms.Button()
        Me.TabPages = New System.Windows.Forms.TabControl()
        Me.TabGrid = New System.Windows.Forms.TabPage()
        Me.GrdRows = New System.Windows.Forms.DataGridView()
        Me.ColName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColCount = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabList = New System.Windows.Forms.TabPage()
        Me.LstRows = New System.Windows.Forms.ListView()
        Me.ColItem = New System.Windows.Forms.ColumnHeader()
        Me.ColValue = New System.Windows.Forms.ColumnHeader()
        CType(Me.NetResize1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.PanOptions.SuspendLayout()
        Me.TabPages.SuspendLayout()
        Me.TabGrid.SuspendLayout()
        CType(Me.GrdRows, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabList.SuspendLayout()
        Me.SuspendLayout()
        '
        'NetResize1
        '
        ' The font cache keys are hidden strings that read empty here, so all scaled fonts would
        ' share one key: the cache is turned off.
        Me.NetResize1.DisableFontsCache = True
        ' The registry key names are hidden strings that read empty here, and an empty key throws
        ' on Load: the font scale is not saved.
        Me.NetResize1.FontScaleSaveRestore = False
        Me.NetResize1.ParentControl = Me
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(560, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Text = "Tools"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Text = "Button"
        '
        'LabName
        '
        Me.LabName.Location = New System.Drawing.Point(12, 40)
        Me.LabName.Name = "LabName"
        Me.LabName.Size = New System.Drawing.Size(80, 20)
        Me.LabName.TabIndex = 1
        Me.LabName.Text = "Name"
        '
        'TxtName
        '
        Me.TxtName.Location = New System.Drawing.Point(100, 37)
        Me.TxtName.Name = "TxtName"
        Me.TxtName.Size = New System.Drawing.Size(180, 20)
        Me.TxtName.TabIndex = 2
        '
        'LabFruit
        '
        Me.LabFruit.Location = New System.Drawing.Point(12, 70)
        Me.LabFruit.Name = "LabFruit"
        Me.LabFruit.Size = New System.Drawing.Size(80, 20)
        Me.LabFruit.TabIndex = 3
        Me.LabFruit.Text = "Fruit"
        '
        'TxtFruit
        '
        Me.TxtFruit.AutoCompleteCustomSource.AddRange(New String() {"Apple", "Apricot", "Avocado", "Banana", "Blueberry", "Cherry"})
        Me.TxtFruit.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.TxtFruit.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.TxtFruit.Location = New System.Drawing.Point(100, 67)
        Me.TxtFruit.Multiline = True
        Me.TxtFruit.Name = "TxtFruit"
        Me.TxtFruit.Size = New System.Drawing.Size(180, 40)
        Me.TxtFruit.TabIndex = 4
        '
        'ButFontScale
        '
        Me.ButFontScale.Location = New System.Drawing.Point(100, 117)
        Me.ButFontScale.Name = "ButFontScale"
        Me.ButFontScale.Size = New System.Drawing.Size(180, 24)
        Me.ButFontScale.TabIndex = 5
        Me.ButFontScale.Text = "Font scale..."
        '
        'PanOptions
        '
        Me.PanOptions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanOptions.Controls.Add(Me.ChkOption)
        Me.PanOptions.Controls.Add(Me.ButOption)
        Me.PanOptions.Location = New System.Drawing.Point(300, 37)
        Me.PanOptions.Name = "PanOptions"
        Me.PanOptions.Size = New System.Drawing.Size(248, 104)
        Me.PanOptions.TabIndex = 6
        '
        'ChkOption
        '
        Me.ChkOption.Location = New System.Drawing.Point(10, 10)
        Me.ChkOption.Name = "ChkOption"
        Me.ChkOption.Size = New System.Drawing.Size(220, 24)
        Me.ChkOption.TabIndex = 0
        Me.ChkOption.Text = "An option in a panel"
        '
        'ButOption
        '
        Me.ButOption.Location = New System.Drawing.Point(10, 60)
        Me.ButOption.Name = "ButOption"
        Me.ButOption.Size = New System.Drawing.Size(120, 24)
        Me.ButOption.TabIndex = 1
        Me.ButOption.Text = "In the panel"
        '
        'TabPages
        '
        Me.TabPages.Controls.Add(Me.TabGrid)
        Me.TabPages.Controls.Add(Me.TabList)
        Me.TabPages.Location = New System.Drawing.Point(12, 155)
        Me.TabPages.Name = "TabPages"
        Me.TabPages.SelectedIndex = 0
        Me.TabPages.Size = New System.Drawing.Size(536, 200)
        Me.TabPages.TabIndex = 7
        '
        'TabGrid
        '
        Me.TabGrid.Controls.Add(Me.GrdRows)
        Me.TabGrid.Location = New System.Drawing.Point(4, 22)
        Me.TabGrid.Name = "TabGrid"
        Me.TabGrid.Size = New System.Drawing.Size(528, 174)
        Me.TabGrid.TabIndex = 0
        Me.TabGrid.Text = "Grid"
        '
        'GrdRows
        '
        Me.GrdRows.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColName, Me.ColCount})
        Me.GrdRows.Location = New System.Drawing.Point(8, 8)
        Me.GrdRows.Name = "GrdRows"
        Me.GrdRows.Size = New System.Drawing.Size(512, 158)
        Me.GrdRows.TabIndex = 0
        '
        'ColName
        '
        Me.ColName.HeaderText = "Name"
        Me.ColName.Name = "ColName"
        '
        'ColCount
        '
        Me.ColCount.HeaderText = "Count"
        Me.ColCount.Name = "ColCount"
        '
        'TabList
        '
        Me.TabList.Controls.Add(Me.LstRows)
        Me.TabList.Location = New System.Drawing.Point(4, 22)
        Me.TabList.Name = "TabList"
        Me.TabList.Size = New System.Drawing.Size(528, 174)
        Me.TabList.TabIndex = 1
        Me.TabList.Text = "List"
        '
        'LstRows
        '
        Me.LstRows.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColItem, Me.ColValue})
        Me.LstRows.Items.AddRange(New System.Windows.Forms.ListViewItem() {New System.Windows.Forms.ListViewItem(New String() {"First", "1"}), New System.Windows.Forms.ListViewItem(New String() {"Second", "2"}), New System.Windows.Forms.ListViewItem(New String() {"Third", "3"})})
        Me.LstRows.Location = New System.Drawing.Point(8, 8)
        Me.LstRows.Name = "LstRows"
        Me.LstRows.Size = New System.Drawing.Size(512, 158)
        Me.LstRows.TabIndex = 0
        Me.LstRows.View = System.Windows.Forms.View.Details
        '
        'ColItem
        '
        Me.ColItem.Text = "Item"
        Me.ColItem.Width = 160
        '
        'ColValue
        '
        Me.ColValue.Text = "Value"
        Me.ColValue.Width = 80
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(560, 367)
        Me.Controls.Add(Me.TabPages)
        Me.Controls.Add(Me.PanOptions)
        Me.Controls.Add(Me.ButFontScale)
        Me.Controls.Add(Me.TxtFruit)
        Me.Controls.Add(Me.LabFruit)
        Me.Controls.Add(Me.TxtName)
        Me.Controls.Add(Me.LabName)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "MainForm"
        Me.Text = "NetResize example"
        CType(Me.NetResize1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.PanOptions.ResumeLayout(False)
        Me.TabPages.ResumeLayout(False)
        Me.TabGrid.ResumeLayout(False)
        CType(Me.GrdRows, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabList.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents NetResize1 As Brarevia.NetResize.NetResize
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabName As System.Windows.Forms.Label
    Friend WithEvents TxtName As System.Windows.Forms.TextBox
    Friend WithEvents LabFruit As System.Windows.Forms.Label
    Friend WithEvents TxtFruit As System.Windows.Forms.TextBox
    Friend WithEvents ButFontScale As System.Windows.Forms.Button
    Friend WithEvents PanOptions As System.Windows.Forms.Panel
    Friend WithEvents ChkOption As System.Windows.Forms.CheckBox
    Friend WithEvents ButOption As System.Windows.Forms.Button
    Friend WithEvents TabPages As System.Windows.Forms.TabControl
    Friend WithEvents TabGrid As System.Windows.Forms.TabPage
    Friend WithEvents GrdRows As System.Windows.Forms.DataGridView
    Friend WithEvents ColName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCount As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TabList As System.Windows.Forms.TabPage
    Friend WithEvents LstRows As System.Windows.Forms.ListView
    Friend WithEvents ColItem As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColValue As System.Windows.Forms.ColumnHeader

End Class
