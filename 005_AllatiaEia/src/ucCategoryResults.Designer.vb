<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCategoryResults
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucCategoryResults))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ShowChartCB = New System.Windows.Forms.CheckBox()
        Me.BrowseLink = New System.Windows.Forms.LinkLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ChildListView = New System.Windows.Forms.ListView()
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
        Me.Panel1.SuspendLayout()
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
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.SplitContainer1, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(951, 664)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ShowChartCB)
        Me.Panel1.Controls.Add(Me.BrowseLink)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 595)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(945, 42)
        Me.Panel1.TabIndex = 19
        '
        'ShowChartCB
        '
        Me.ShowChartCB.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShowChartCB.AutoSize = True
        Me.ShowChartCB.Location = New System.Drawing.Point(824, 12)
        Me.ShowChartCB.Name = "ShowChartCB"
        Me.ShowChartCB.Size = New System.Drawing.Size(118, 24)
        Me.ShowChartCB.TabIndex = 16
        Me.ShowChartCB.Text = "Show Chart"
        Me.ShowChartCB.UseVisualStyleBackColor = True
        Me.ShowChartCB.Visible = False
        '
        'BrowseLink
        '
        Me.BrowseLink.ActiveLinkColor = System.Drawing.Color.PaleGreen
        Me.BrowseLink.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.BrowseLink.AutoSize = True
        Me.BrowseLink.Location = New System.Drawing.Point(14, 16)
        Me.BrowseLink.Name = "BrowseLink"
        Me.BrowseLink.Size = New System.Drawing.Size(110, 20)
        Me.BrowseLink.TabIndex = 15
        Me.BrowseLink.TabStop = True
        Me.BrowseLink.Text = "Open Browser"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ChildListView)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.WebViewCompatible1)
        Me.SplitContainer1.Size = New System.Drawing.Size(945, 586)
        Me.SplitContainer1.SplitterDistance = 473
        Me.SplitContainer1.TabIndex = 18
        '
        'ChildListView
        '
        Me.ChildListView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ChildListView.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ChildListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChildListView.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ChildListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.ChildListView.HideSelection = False
        Me.ChildListView.LabelWrap = False
        Me.ChildListView.Location = New System.Drawing.Point(0, 0)
        Me.ChildListView.Name = "ChildListView"
        Me.ChildListView.Size = New System.Drawing.Size(473, 586)
        Me.ChildListView.SmallImageList = Me.ImageList1
        Me.ChildListView.TabIndex = 0
        Me.ChildListView.UseCompatibleStateImageBehavior = False
        Me.ChildListView.View = System.Windows.Forms.View.List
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
        Me.WebViewCompatible1.Size = New System.Drawing.Size(468, 586)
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
        'ucCategoryResults
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ucCategoryResults"
        Me.Size = New System.Drawing.Size(951, 664)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents ChildListView As ListView
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents Timer1 As Timer
    Friend WithEvents ContextMenuStrip2 As ContextMenuStrip
    Friend WithEvents OpenToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents DownloadBulkFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WebViewCompatible1 As Microsoft.Toolkit.Forms.UI.Controls.WebViewCompatible
    Friend WithEvents Timer2 As Timer
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ShowChartCB As CheckBox
    Friend WithEvents BrowseLink As LinkLabel
    Friend WithEvents Timer3 As Timer
End Class
