<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPickDatasetParameters
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CrumbLabel = New System.Windows.Forms.Label()
        Me.ParametersGridView = New System.Windows.Forms.DataGridView()
        Me.ButtonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.ParametersGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ButtonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CrumbLabel
        '
        Me.CrumbLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.CrumbLabel.Name = "CrumbLabel"
        Me.CrumbLabel.Padding = New System.Windows.Forms.Padding(30, 10, 30, 0)
        Me.CrumbLabel.Size = New System.Drawing.Size(529, 49)
        Me.CrumbLabel.TabIndex = 0
        '
        'ParametersGridView
        '
        Me.ParametersGridView.AllowUserToAddRows = False
        Me.ParametersGridView.AllowUserToDeleteRows = False
        Me.ParametersGridView.AllowUserToResizeRows = False
        Me.ParametersGridView.BackgroundColor = System.Drawing.SystemColors.ButtonFace
        Me.ParametersGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ParametersGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParametersGridView.MultiSelect = False
        Me.ParametersGridView.Name = "ParametersGridView"
        Me.ParametersGridView.ReadOnly = True
        Me.ParametersGridView.RowHeadersVisible = False
        Me.ParametersGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ParametersGridView.TabIndex = 1
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Controls.Add(Me.btnNext)
        Me.ButtonPanel.Controls.Add(Me.btnOptions)
        Me.ButtonPanel.Controls.Add(Me.btnBack)
        Me.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ButtonPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.ButtonPanel.Name = "ButtonPanel"
        Me.ButtonPanel.Padding = New System.Windows.Forms.Padding(0, 10, 27, 0)
        Me.ButtonPanel.Size = New System.Drawing.Size(529, 60)
        Me.ButtonPanel.TabIndex = 2
        '
        'btnNext
        '
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(90, 27)
        Me.btnNext.TabIndex = 3
        Me.btnNext.Text = "Get Series"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnOptions
        '
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.Size = New System.Drawing.Size(90, 27)
        Me.btnOptions.TabIndex = 4
        Me.btnOptions.Text = "Options..."
        Me.btnOptions.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(90, 27)
        Me.btnBack.TabIndex = 5
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'frmPickDatasetParameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(529, 398)
        Me.Controls.Add(Me.ParametersGridView)
        Me.Controls.Add(Me.ButtonPanel)
        Me.Controls.Add(Me.CrumbLabel)
        Me.Name = "frmPickDatasetParameters"
        Me.Text = "Bureau of Economic Analysis"
        CType(Me.ParametersGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ButtonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CrumbLabel As Label
    Friend WithEvents ParametersGridView As DataGridView
    Friend WithEvents ButtonPanel As FlowLayoutPanel
    Friend WithEvents btnNext As Button
    Friend WithEvents btnOptions As Button
    Friend WithEvents btnBack As Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
