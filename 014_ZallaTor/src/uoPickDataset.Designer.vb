<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uoPickDataset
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
        Me.FindToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.NextBtn = New System.Windows.Forms.Button()
        Me.DateRangeTB = New System.Windows.Forms.TextBox()
        Me.DateRangeLabel = New System.Windows.Forms.Label()
        Me.DataSetsCB = New System.Windows.Forms.ComboBox()
        Me.DatasrtLabel = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.PasteBtn = New System.Windows.Forms.Button()
        Me.EnterStationIdsRB = New System.Windows.Forms.RadioButton()
        Me.StationIdsRichEditBox = New System.Windows.Forms.RichTextBox()
        Me.SelectLocCategoryRB = New System.Windows.Forms.RadioButton()
        Me.LocationCategoriesCB = New System.Windows.Forms.ComboBox()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'FindToolStripMenuItem
        '
        Me.FindToolStripMenuItem.Name = "FindToolStripMenuItem"
        Me.FindToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.FindToolStripMenuItem.Text = "Find"
        Me.FindToolStripMenuItem.Visible = False
        '
        'ClearToolStripMenuItem
        '
        Me.ClearToolStripMenuItem.Name = "ClearToolStripMenuItem"
        Me.ClearToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.ClearToolStripMenuItem.Text = "Clear"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ClearToolStripMenuItem, Me.FindToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(103, 92)
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(102, 22)
        Me.PasteToolStripMenuItem.Text = "Paste"
        '
        'Timer1
        '
        '
        'NextBtn
        '
        Me.NextBtn.Location = New System.Drawing.Point(436, 401)
        Me.NextBtn.Name = "NextBtn"
        Me.NextBtn.Size = New System.Drawing.Size(75, 23)
        Me.NextBtn.TabIndex = 11
        Me.NextBtn.Text = "Next >"
        Me.NextBtn.UseVisualStyleBackColor = True
        '
        'DateRangeTB
        '
        Me.DateRangeTB.BackColor = System.Drawing.SystemColors.Control
        Me.DateRangeTB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DateRangeTB.Location = New System.Drawing.Point(171, 43)
        Me.DateRangeTB.Name = "DateRangeTB"
        Me.DateRangeTB.ReadOnly = True
        Me.DateRangeTB.Size = New System.Drawing.Size(231, 13)
        Me.DateRangeTB.TabIndex = 3
        Me.DateRangeTB.TabStop = False
        '
        'DateRangeLabel
        '
        Me.DateRangeLabel.AutoSize = True
        Me.DateRangeLabel.Location = New System.Drawing.Point(100, 43)
        Me.DateRangeLabel.Name = "DateRangeLabel"
        Me.DateRangeLabel.Size = New System.Drawing.Size(65, 13)
        Me.DateRangeLabel.TabIndex = 2
        Me.DateRangeLabel.Text = "Date Range"
        '
        'DataSetsCB
        '
        Me.DataSetsCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DataSetsCB.FormattingEnabled = True
        Me.DataSetsCB.Location = New System.Drawing.Point(171, 14)
        Me.DataSetsCB.Name = "DataSetsCB"
        Me.DataSetsCB.Size = New System.Drawing.Size(251, 21)
        Me.DataSetsCB.Sorted = True
        Me.DataSetsCB.TabIndex = 1
        '
        'DatasrtLabel
        '
        Me.DatasrtLabel.AutoSize = True
        Me.DatasrtLabel.Location = New System.Drawing.Point(121, 17)
        Me.DatasrtLabel.Name = "DatasrtLabel"
        Me.DatasrtLabel.Size = New System.Drawing.Size(44, 13)
        Me.DatasrtLabel.TabIndex = 0
        Me.DatasrtLabel.Text = "Dataset"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.PasteBtn)
        Me.GroupBox3.Controls.Add(Me.EnterStationIdsRB)
        Me.GroupBox3.Controls.Add(Me.StationIdsRichEditBox)
        Me.GroupBox3.Controls.Add(Me.SelectLocCategoryRB)
        Me.GroupBox3.Controls.Add(Me.LocationCategoriesCB)
        Me.GroupBox3.Location = New System.Drawing.Point(19, 70)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(501, 288)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        '
        'PasteBtn
        '
        Me.PasteBtn.Location = New System.Drawing.Point(417, 252)
        Me.PasteBtn.Name = "PasteBtn"
        Me.PasteBtn.Size = New System.Drawing.Size(75, 23)
        Me.PasteBtn.TabIndex = 10
        Me.PasteBtn.Text = "Paste"
        Me.PasteBtn.UseVisualStyleBackColor = True
        '
        'EnterStationIdsRB
        '
        Me.EnterStationIdsRB.AutoSize = True
        Me.EnterStationIdsRB.Location = New System.Drawing.Point(14, 57)
        Me.EnterStationIdsRB.Name = "EnterStationIdsRB"
        Me.EnterStationIdsRB.Size = New System.Drawing.Size(246, 17)
        Me.EnterStationIdsRB.TabIndex = 7
        Me.EnterStationIdsRB.TabStop = True
        Me.EnterStationIdsRB.Text = "Enter station id(s) (i.e.  GHCND:KG000038619)"
        Me.EnterStationIdsRB.UseVisualStyleBackColor = True
        '
        'StationIdsRichEditBox
        '
        Me.StationIdsRichEditBox.BackColor = System.Drawing.SystemColors.Control
        Me.StationIdsRichEditBox.ContextMenuStrip = Me.ContextMenuStrip1
        Me.StationIdsRichEditBox.Location = New System.Drawing.Point(33, 91)
        Me.StationIdsRichEditBox.Name = "StationIdsRichEditBox"
        Me.StationIdsRichEditBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.StationIdsRichEditBox.Size = New System.Drawing.Size(370, 184)
        Me.StationIdsRichEditBox.TabIndex = 9
        Me.StationIdsRichEditBox.Text = ""
        '
        'SelectLocCategoryRB
        '
        Me.SelectLocCategoryRB.AutoSize = True
        Me.SelectLocCategoryRB.Location = New System.Drawing.Point(14, 23)
        Me.SelectLocCategoryRB.Name = "SelectLocCategoryRB"
        Me.SelectLocCategoryRB.Size = New System.Drawing.Size(99, 17)
        Me.SelectLocCategoryRB.TabIndex = 5
        Me.SelectLocCategoryRB.TabStop = True
        Me.SelectLocCategoryRB.Text = "Select Location"
        Me.SelectLocCategoryRB.UseVisualStyleBackColor = True
        '
        'LocationCategoriesCB
        '
        Me.LocationCategoriesCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.LocationCategoriesCB.Enabled = False
        Me.LocationCategoriesCB.FormattingEnabled = True
        Me.LocationCategoriesCB.Location = New System.Drawing.Point(152, 19)
        Me.LocationCategoriesCB.Name = "LocationCategoriesCB"
        Me.LocationCategoriesCB.Size = New System.Drawing.Size(251, 21)
        Me.LocationCategoriesCB.Sorted = True
        Me.LocationCategoriesCB.TabIndex = 6
        '
        'InitialSelection_Frm1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.DateRangeTB)
        Me.Controls.Add(Me.DateRangeLabel)
        Me.Controls.Add(Me.DataSetsCB)
        Me.Controls.Add(Me.DatasrtLabel)
        Me.Controls.Add(Me.NextBtn)
        Me.Name = "InitialSelection_Frm1"
        Me.Size = New System.Drawing.Size(539, 434)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FindToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ClearToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer1 As Timer
    Friend WithEvents NextBtn As Button
    Friend WithEvents DateRangeTB As TextBox
    Friend WithEvents DateRangeLabel As Label
    Friend WithEvents DataSetsCB As ComboBox
    Friend WithEvents DatasrtLabel As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents PasteBtn As Button
    Friend WithEvents EnterStationIdsRB As RadioButton
    Friend WithEvents StationIdsRichEditBox As RichTextBox
    Friend WithEvents SelectLocCategoryRB As RadioButton
    Friend WithEvents LocationCategoriesCB As ComboBox
End Class
