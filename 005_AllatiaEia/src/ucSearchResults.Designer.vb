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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSearchResults))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.LastPage = New System.Windows.Forms.Button()
        Me.NextPage = New System.Windows.Forms.Button()
        Me.FirstPage = New System.Windows.Forms.Button()
        Me.PreviousPage = New System.Windows.Forms.Button()
        Me.TotalPagesTB = New System.Windows.Forms.TextBox()
        Me.PageCountLB = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.searchByCB = New System.Windows.Forms.ComboBox()
        Me.searchTB = New System.Windows.Forms.TextBox()
        Me.SearchBtn = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ShowChartCB = New System.Windows.Forms.CheckBox()
        Me.BrowseLink = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SearchListView = New System.Windows.Forms.ListView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.WebViewCompatible1 = New Microsoft.Toolkit.Forms.UI.Controls.WebViewCompatible()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownloadBulkFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel5, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 69.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(951, 664)
        Me.TableLayoutPanel1.TabIndex = 2
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 3
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.TableLayoutPanel6, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.PageCountLB, 2, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 553)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 1
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(945, 42)
        Me.TableLayoutPanel5.TabIndex = 3
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 5
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.24!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.24!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 27.04!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.24!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.24!))
        Me.TableLayoutPanel6.Controls.Add(Me.LastPage, 4, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.NextPage, 3, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.FirstPage, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.PreviousPage, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.TotalPagesTB, 2, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(314, 3)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(315, 36)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'LastPage
        '
        Me.LastPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LastPage.Location = New System.Drawing.Point(260, 5)
        Me.LastPage.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.LastPage.Name = "LastPage"
        Me.LastPage.Size = New System.Drawing.Size(51, 26)
        Me.LastPage.TabIndex = 71
        Me.LastPage.Text = ">|"
        Me.LastPage.UseVisualStyleBackColor = True
        '
        'NextPage
        '
        Me.NextPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NextPage.Location = New System.Drawing.Point(203, 5)
        Me.NextPage.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.NextPage.Name = "NextPage"
        Me.NextPage.Size = New System.Drawing.Size(49, 26)
        Me.NextPage.TabIndex = 69
        Me.NextPage.Text = ">"
        Me.NextPage.UseVisualStyleBackColor = True
        '
        'FirstPage
        '
        Me.FirstPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FirstPage.Location = New System.Drawing.Point(4, 5)
        Me.FirstPage.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.FirstPage.Name = "FirstPage"
        Me.FirstPage.Size = New System.Drawing.Size(49, 26)
        Me.FirstPage.TabIndex = 66
        Me.FirstPage.Text = "|<"
        Me.FirstPage.UseVisualStyleBackColor = True
        '
        'PreviousPage
        '
        Me.PreviousPage.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PreviousPage.Location = New System.Drawing.Point(61, 5)
        Me.PreviousPage.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.PreviousPage.Name = "PreviousPage"
        Me.PreviousPage.Size = New System.Drawing.Size(49, 26)
        Me.PreviousPage.TabIndex = 67
        Me.PreviousPage.Text = "<"
        Me.PreviousPage.UseVisualStyleBackColor = True
        '
        'TotalPagesTB
        '
        Me.TotalPagesTB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TotalPagesTB.Location = New System.Drawing.Point(118, 5)
        Me.TotalPagesTB.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TotalPagesTB.Name = "TotalPagesTB"
        Me.TotalPagesTB.Size = New System.Drawing.Size(77, 26)
        Me.TotalPagesTB.TabIndex = 70
        Me.TotalPagesTB.Text = "0"
        Me.TotalPagesTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PageCountLB
        '
        Me.PageCountLB.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PageCountLB.AutoSize = True
        Me.PageCountLB.Location = New System.Drawing.Point(635, 11)
        Me.PageCountLB.Name = "PageCountLB"
        Me.PageCountLB.Size = New System.Drawing.Size(0, 20)
        Me.PageCountLB.TabIndex = 1
        Me.PageCountLB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(945, 63)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 27.26281!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 72.73719!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 106.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.searchByCB, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.searchTB, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.SearchBtn, 2, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 22)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(939, 38)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'searchByCB
        '
        Me.searchByCB.Dock = System.Windows.Forms.DockStyle.Fill
        Me.searchByCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.searchByCB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.searchByCB.FormattingEnabled = True
        Me.searchByCB.Items.AddRange(New Object() {"Keyword(s)", "Series ID", "Category ID"})
        Me.searchByCB.Location = New System.Drawing.Point(4, 5)
        Me.searchByCB.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.searchByCB.Name = "searchByCB"
        Me.searchByCB.Size = New System.Drawing.Size(219, 28)
        Me.searchByCB.TabIndex = 19
        '
        'searchTB
        '
        Me.searchTB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.searchTB.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.searchTB.Location = New System.Drawing.Point(230, 16)
        Me.searchTB.Name = "searchTB"
        Me.searchTB.Size = New System.Drawing.Size(599, 19)
        Me.searchTB.TabIndex = 20
        '
        'SearchBtn
        '
        Me.SearchBtn.Dock = System.Windows.Forms.DockStyle.Left
        Me.SearchBtn.Location = New System.Drawing.Point(835, 3)
        Me.SearchBtn.Name = "SearchBtn"
        Me.SearchBtn.Size = New System.Drawing.Size(74, 32)
        Me.SearchBtn.TabIndex = 21
        Me.SearchBtn.Text = "Search"
        Me.SearchBtn.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ShowChartCB)
        Me.Panel1.Controls.Add(Me.BrowseLink)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 601)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(945, 39)
        Me.Panel1.TabIndex = 17
        '
        'ShowChartCB
        '
        Me.ShowChartCB.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowChartCB.AutoSize = True
        Me.ShowChartCB.Location = New System.Drawing.Point(817, 6)
        Me.ShowChartCB.Name = "ShowChartCB"
        Me.ShowChartCB.Size = New System.Drawing.Size(118, 24)
        Me.ShowChartCB.TabIndex = 17
        Me.ShowChartCB.Text = "Show Chart"
        Me.ShowChartCB.UseVisualStyleBackColor = True
        Me.ShowChartCB.Visible = False
        '
        'BrowseLink
        '
        Me.BrowseLink.ActiveLinkColor = System.Drawing.Color.PaleGreen
        Me.BrowseLink.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BrowseLink.AutoSize = True
        Me.BrowseLink.Location = New System.Drawing.Point(3, 8)
        Me.BrowseLink.Name = "BrowseLink"
        Me.BrowseLink.Size = New System.Drawing.Size(110, 20)
        Me.BrowseLink.TabIndex = 16
        Me.BrowseLink.TabStop = True
        Me.BrowseLink.Text = "Open Browser"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.SplitContainer1, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 72)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(945, 475)
        Me.TableLayoutPanel3.TabIndex = 18
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SearchListView)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.SplitContainer1.Panel2.Controls.Add(Me.WebViewCompatible1)
        Me.SplitContainer1.Size = New System.Drawing.Size(939, 469)
        Me.SplitContainer1.SplitterDistance = 613
        Me.SplitContainer1.SplitterWidth = 2
        Me.SplitContainer1.TabIndex = 18
        '
        'SearchListView
        '
        Me.SearchListView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SearchListView.ContextMenuStrip = Me.ContextMenuStrip1
        Me.SearchListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchListView.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.SearchListView.FullRowSelect = True
        Me.SearchListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.SearchListView.HideSelection = False
        Me.SearchListView.LabelWrap = False
        Me.SearchListView.Location = New System.Drawing.Point(0, 0)
        Me.SearchListView.Name = "SearchListView"
        Me.SearchListView.Size = New System.Drawing.Size(613, 469)
        Me.SearchListView.SmallImageList = Me.ImageList1
        Me.SearchListView.TabIndex = 0
        Me.SearchListView.UseCompatibleStateImageBehavior = False
        Me.SearchListView.View = System.Windows.Forms.View.List
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.CopyToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(129, 64)
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(128, 30)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(128, 30)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'ImageList1
        '
        Me.ImageList1.Images.AddRange(CategoryBrowserControl.ListIcons())
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "folder.ico")
        Me.ImageList1.Images.SetKeyName(1, "Series.ico")
        Me.ImageList1.Images.SetKeyName(2, "search.ico")
        '
        'WebViewCompatible1
        '
        Me.WebViewCompatible1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebViewCompatible1.Location = New System.Drawing.Point(0, 0)
        Me.WebViewCompatible1.Name = "WebViewCompatible1"
        Me.WebViewCompatible1.Size = New System.Drawing.Size(324, 469)
        Me.WebViewCompatible1.TabIndex = 1
        Me.WebViewCompatible1.Text = "WebViewCompatible1"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem2, Me.DownloadBulkFileToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(248, 64)
        '
        'OpenToolStripMenuItem2
        '
        Me.OpenToolStripMenuItem2.Name = "OpenToolStripMenuItem2"
        Me.OpenToolStripMenuItem2.Size = New System.Drawing.Size(247, 30)
        Me.OpenToolStripMenuItem2.Text = "Open"
        '
        'DownloadBulkFileToolStripMenuItem
        '
        Me.DownloadBulkFileToolStripMenuItem.Name = "DownloadBulkFileToolStripMenuItem"
        Me.DownloadBulkFileToolStripMenuItem.Size = New System.Drawing.Size(247, 30)
        Me.DownloadBulkFileToolStripMenuItem.Text = "Download Bulk File..."
        '
        'ucSearchResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ucSearchResults"
        Me.Size = New System.Drawing.Size(951, 664)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents SearchListView As ListView
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Timer1 As Timer
    Friend WithEvents ContextMenuStrip2 As ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents DownloadBulkFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents searchByCB As ComboBox
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents searchTB As TextBox
    Friend WithEvents SearchBtn As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel5 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As TableLayoutPanel
    Friend WithEvents NextPage As Button
    Friend WithEvents TotalPagesTB As TextBox
    Friend WithEvents FirstPage As Button
    Friend WithEvents PreviousPage As Button
    Friend WithEvents PageCountLB As Label
    Friend WithEvents Timer2 As Timer
    Friend WithEvents BrowseLink As LinkLabel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ShowChartCB As CheckBox
    Friend WithEvents WebViewCompatible1 As Microsoft.Toolkit.Forms.UI.Controls.WebViewCompatible
    Friend WithEvents Timer3 As Timer
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents LastPage As Button
    Friend WithEvents TableLayoutPanel3 As TableLayoutPanel
End Class
