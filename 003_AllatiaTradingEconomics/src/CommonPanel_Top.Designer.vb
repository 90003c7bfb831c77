<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CommonPanel_Top
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.SelectionPickCB = New AllatiaTradingEconomics.ComboBoxEx()
        Me.SearchLbl = New System.Windows.Forms.Label()
        Me.SearchTB = New System.Windows.Forms.TextBox()
        Me.CountriesComboBox = New AllatiaTradingEconomics.ComboBoxEx()
        Me.IndicatorsComboBox = New AllatiaTradingEconomics.ComboBoxEx()
        Me.SearchTypeCB = New AllatiaTradingEconomics.ComboBoxEx()
        Me.SearchBtn = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.DD_DataGridView1 = New AllatiaTradingEconomics.DD_DataGridView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TopPanel.SuspendLayout()
        CType(Me.DD_DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.Controls.Add(Me.SelectionPickCB)
        Me.TopPanel.Controls.Add(Me.SearchLbl)
        Me.TopPanel.Controls.Add(Me.SearchTB)
        Me.TopPanel.Controls.Add(Me.CountriesComboBox)
        Me.TopPanel.Controls.Add(Me.IndicatorsComboBox)
        Me.TopPanel.Controls.Add(Me.SearchTypeCB)
        Me.TopPanel.Controls.Add(Me.SearchBtn)
        Me.TopPanel.Controls.Add(Me.LinkLabel1)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(880, 46)
        Me.TopPanel.TabIndex = 0
        '
        'SelectionPickCB
        '
        Me.SelectionPickCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SelectionPickCB.Items.AddRange(New Object() {"Search", "By Country", "By Indicator"})
        Me.SelectionPickCB.Location = New System.Drawing.Point(6, 8)
        Me.SelectionPickCB.Name = "SelectionPickCB"
        Me.SelectionPickCB.Size = New System.Drawing.Size(130, 28)
        Me.SelectionPickCB.TabIndex = 0
        '
        'SearchLbl
        '
        Me.SearchLbl.AutoSize = True
        Me.SearchLbl.Location = New System.Drawing.Point(144, 12)
        Me.SearchLbl.Name = "SearchLbl"
        Me.SearchLbl.Size = New System.Drawing.Size(60, 20)
        Me.SearchLbl.TabIndex = 1
        Me.SearchLbl.Text = "Search:"
        '
        'SearchTB
        '
        Me.SearchTB.Location = New System.Drawing.Point(210, 8)
        Me.SearchTB.Name = "SearchTB"
        Me.SearchTB.Size = New System.Drawing.Size(260, 26)
        Me.SearchTB.TabIndex = 2
        '
        'CountriesComboBox
        '
        Me.CountriesComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CountriesComboBox.Location = New System.Drawing.Point(144, 8)
        Me.CountriesComboBox.Name = "CountriesComboBox"
        Me.CountriesComboBox.Size = New System.Drawing.Size(326, 28)
        Me.CountriesComboBox.Sorted = True
        Me.CountriesComboBox.TabIndex = 3
        Me.CountriesComboBox.Visible = False
        '
        'IndicatorsComboBox
        '
        Me.IndicatorsComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.IndicatorsComboBox.Location = New System.Drawing.Point(144, 8)
        Me.IndicatorsComboBox.Name = "IndicatorsComboBox"
        Me.IndicatorsComboBox.Size = New System.Drawing.Size(326, 28)
        Me.IndicatorsComboBox.Sorted = True
        Me.IndicatorsComboBox.TabIndex = 4
        Me.IndicatorsComboBox.Visible = False
        '
        'SearchTypeCB
        '
        Me.SearchTypeCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SearchTypeCB.Items.AddRange(New Object() {"All"})
        Me.SearchTypeCB.Location = New System.Drawing.Point(478, 8)
        Me.SearchTypeCB.Name = "SearchTypeCB"
        Me.SearchTypeCB.Size = New System.Drawing.Size(130, 28)
        Me.SearchTypeCB.TabIndex = 5
        Me.SearchTypeCB.Visible = False
        '
        'SearchBtn
        '
        Me.SearchBtn.Location = New System.Drawing.Point(616, 4)
        Me.SearchBtn.Name = "SearchBtn"
        Me.SearchBtn.Size = New System.Drawing.Size(80, 36)
        Me.SearchBtn.TabIndex = 6
        Me.SearchBtn.Text = "Search"
        Me.SearchBtn.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.Location = New System.Drawing.Point(700, 12)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(176, 20)
        Me.LinkLabel1.TabIndex = 7
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'DD_DataGridView1
        '
        Me.DD_DataGridView1.AllowUserToAddRows = False
        Me.DD_DataGridView1.AllowUserToDeleteRows = False
        Me.DD_DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.DD_DataGridView1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.DD_DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DD_DataGridView1.Location = New System.Drawing.Point(0, 44)
        Me.DD_DataGridView1.Name = "DD_DataGridView1"
        Me.DD_DataGridView1.ReadOnly = True
        Me.DD_DataGridView1.RowHeadersVisible = False
        Me.DD_DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DD_DataGridView1.Size = New System.Drawing.Size(880, 556)
        Me.DD_DataGridView1.TabIndex = 8
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.CopyToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(120, 52)
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(119, 24)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(119, 24)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'CommonPanel_Top
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DD_DataGridView1)
        Me.Controls.Add(Me.TopPanel)
        Me.Name = "CommonPanel_Top"
        Me.Size = New System.Drawing.Size(880, 600)
        Me.TopPanel.ResumeLayout(False)
        Me.TopPanel.PerformLayout()
        CType(Me.DD_DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TopPanel As Panel
    Friend WithEvents SelectionPickCB As ComboBoxEx
    Friend WithEvents SearchLbl As Label
    Friend WithEvents SearchTB As TextBox
    Friend WithEvents CountriesComboBox As ComboBoxEx
    Friend WithEvents IndicatorsComboBox As ComboBoxEx
    Friend WithEvents SearchTypeCB As ComboBoxEx
    Friend WithEvents SearchBtn As Button
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents DD_DataGridView1 As DD_DataGridView
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
End Class
