<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSearchResults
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SearchPanel = New System.Windows.Forms.Panel()
        Me.SearchLabel = New System.Windows.Forms.Label()
        Me.searchTB = New System.Windows.Forms.TextBox()
        Me.SearchBtn = New System.Windows.Forms.Button()
        Me.SearchListView = New System.Windows.Forms.ListView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchPanel.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SearchPanel
        '
        Me.SearchPanel.Controls.Add(Me.SearchBtn)
        Me.SearchPanel.Controls.Add(Me.searchTB)
        Me.SearchPanel.Controls.Add(Me.SearchLabel)
        Me.SearchPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchPanel.Name = "SearchPanel"
        Me.SearchPanel.Size = New System.Drawing.Size(845, 36)
        Me.SearchPanel.TabIndex = 0
        '
        'SearchLabel
        '
        Me.SearchLabel.AutoSize = True
        Me.SearchLabel.Location = New System.Drawing.Point(8, 10)
        Me.SearchLabel.Name = "SearchLabel"
        Me.SearchLabel.Text = "Keyword(s):"
        '
        'searchTB
        '
        Me.searchTB.Location = New System.Drawing.Point(100, 6)
        Me.searchTB.Name = "searchTB"
        Me.searchTB.Size = New System.Drawing.Size(400, 24)
        Me.searchTB.TabIndex = 1
        '
        'SearchBtn
        '
        Me.SearchBtn.Location = New System.Drawing.Point(510, 5)
        Me.SearchBtn.Name = "SearchBtn"
        Me.SearchBtn.Size = New System.Drawing.Size(80, 26)
        Me.SearchBtn.TabIndex = 2
        Me.SearchBtn.Text = "Search"
        '
        'SearchListView
        '
        Me.SearchListView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SearchListView.ContextMenuStrip = Me.ContextMenuStrip1
        Me.SearchListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchListView.HideSelection = False
        Me.SearchListView.Name = "SearchListView"
        Me.SearchListView.TabIndex = 3
        Me.SearchListView.UseCompatibleStateImageBehavior = False
        Me.SearchListView.View = System.Windows.Forms.View.Details
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.CopyToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'ucSearchResults
        '
        Me.Controls.Add(Me.SearchListView)
        Me.Controls.Add(Me.SearchPanel)
        Me.Name = "ucSearchResults"
        Me.Size = New System.Drawing.Size(845, 531)
        Me.SearchPanel.ResumeLayout(False)
        Me.SearchPanel.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SearchPanel As System.Windows.Forms.Panel
    Friend WithEvents SearchLabel As System.Windows.Forms.Label
    Friend WithEvents searchTB As System.Windows.Forms.TextBox
    Friend WithEvents SearchBtn As System.Windows.Forms.Button
    Friend WithEvents SearchListView As System.Windows.Forms.ListView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
