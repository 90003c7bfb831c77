<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDBNomicsMain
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
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.SearchLabel = New System.Windows.Forms.Label()
        Me.SearchTB = New System.Windows.Forms.TextBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.ProvidersLabel = New System.Windows.Forms.Label()
        Me.ProvidersGridView = New System.Windows.Forms.DataGridView()
        Me.TotalFoundLabel = New System.Windows.Forms.Label()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.ProvidersGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.Location = New System.Drawing.Point(12, 10)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Text = "DBnomics"
        '
        'SearchLabel
        '
        Me.SearchLabel.AutoSize = True
        Me.SearchLabel.Location = New System.Drawing.Point(12, 48)
        Me.SearchLabel.Name = "SearchLabel"
        Me.SearchLabel.Text = "Search datasets:"
        '
        'SearchTB
        '
        Me.SearchTB.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.SearchTB.Location = New System.Drawing.Point(130, 45)
        Me.SearchTB.Name = "SearchTB"
        Me.SearchTB.Size = New System.Drawing.Size(580, 22)
        Me.SearchTB.TabIndex = 0
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Location = New System.Drawing.Point(720, 44)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(105, 24)
        Me.btnSearch.TabIndex = 1
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'ProvidersLabel
        '
        Me.ProvidersLabel.AutoSize = True
        Me.ProvidersLabel.Location = New System.Drawing.Point(12, 84)
        Me.ProvidersLabel.Name = "ProvidersLabel"
        Me.ProvidersLabel.Text = "Or pick a provider:"
        '
        'ProvidersGridView
        '
        Me.ProvidersGridView.AllowUserToAddRows = False
        Me.ProvidersGridView.AllowUserToDeleteRows = False
        Me.ProvidersGridView.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ProvidersGridView.BackgroundColor = System.Drawing.SystemColors.Window
        Me.ProvidersGridView.Location = New System.Drawing.Point(15, 105)
        Me.ProvidersGridView.MultiSelect = False
        Me.ProvidersGridView.Name = "ProvidersGridView"
        Me.ProvidersGridView.ReadOnly = True
        Me.ProvidersGridView.RowHeadersVisible = False
        Me.ProvidersGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ProvidersGridView.Size = New System.Drawing.Size(810, 380)
        Me.ProvidersGridView.TabIndex = 2
        '
        'TotalFoundLabel
        '
        Me.TotalFoundLabel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
        Me.TotalFoundLabel.AutoSize = True
        Me.TotalFoundLabel.Location = New System.Drawing.Point(12, 500)
        Me.TotalFoundLabel.Name = "TotalFoundLabel"
        '
        'btnNext
        '
        Me.btnNext.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.btnNext.Location = New System.Drawing.Point(720, 495)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(105, 24)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'ucDBNomicsMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.SearchLabel)
        Me.Controls.Add(Me.SearchTB)
        Me.Controls.Add(Me.btnSearch)
        Me.Controls.Add(Me.ProvidersLabel)
        Me.Controls.Add(Me.ProvidersGridView)
        Me.Controls.Add(Me.TotalFoundLabel)
        Me.Controls.Add(Me.btnNext)
        Me.Name = "ucDBNomicsMain"
        Me.Size = New System.Drawing.Size(845, 530)
        CType(Me.ProvidersGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TitleLabel As Label
    Friend WithEvents SearchLabel As Label
    Friend WithEvents SearchTB As TextBox
    Friend WithEvents btnSearch As Button
    Friend WithEvents ProvidersLabel As Label
    Friend WithEvents ProvidersGridView As DataGridView
    Friend WithEvents TotalFoundLabel As Label
    Friend WithEvents btnNext As Button
    Friend WithEvents Timer1 As Timer
End Class
