<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucTradingEconomics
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Indicators = New System.Windows.Forms.TabPage()
        Me.MktCurrencies = New System.Windows.Forms.TabPage()
        Me.MktStocks = New System.Windows.Forms.TabPage()
        Me.MktCommodities = New System.Windows.Forms.TabPage()
        Me.MktBonds = New System.Windows.Forms.TabPage()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.Indicators)
        Me.TabControl1.Controls.Add(Me.MktCurrencies)
        Me.TabControl1.Controls.Add(Me.MktStocks)
        Me.TabControl1.Controls.Add(Me.MktCommodities)
        Me.TabControl1.Controls.Add(Me.MktBonds)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(900, 680)
        Me.TabControl1.TabIndex = 2
        '
        'Indicators
        '
        Me.Indicators.Location = New System.Drawing.Point(4, 29)
        Me.Indicators.Name = "Indicators"
        Me.Indicators.Padding = New System.Windows.Forms.Padding(3)
        Me.Indicators.Size = New System.Drawing.Size(892, 647)
        Me.Indicators.TabIndex = 0
        Me.Indicators.Text = "Indicators"
        Me.Indicators.UseVisualStyleBackColor = True
        '
        'MktCurrencies
        '
        Me.MktCurrencies.BackColor = System.Drawing.SystemColors.Window
        Me.MktCurrencies.Location = New System.Drawing.Point(4, 29)
        Me.MktCurrencies.Name = "MktCurrencies"
        Me.MktCurrencies.Padding = New System.Windows.Forms.Padding(3)
        Me.MktCurrencies.Size = New System.Drawing.Size(892, 647)
        Me.MktCurrencies.TabIndex = 1
        Me.MktCurrencies.Text = "Market Currencies"
        '
        'MktStocks
        '
        Me.MktStocks.BackColor = System.Drawing.SystemColors.Control
        Me.MktStocks.Location = New System.Drawing.Point(4, 29)
        Me.MktStocks.Name = "MktStocks"
        Me.MktStocks.Size = New System.Drawing.Size(892, 647)
        Me.MktStocks.TabIndex = 2
        Me.MktStocks.Text = "Market Stocks"
        '
        'MktCommodities
        '
        Me.MktCommodities.Location = New System.Drawing.Point(4, 29)
        Me.MktCommodities.Name = "MktCommodities"
        Me.MktCommodities.Size = New System.Drawing.Size(892, 647)
        Me.MktCommodities.TabIndex = 3
        Me.MktCommodities.Text = "Market Commodities"
        Me.MktCommodities.UseVisualStyleBackColor = True
        '
        'MktBonds
        '
        Me.MktBonds.Location = New System.Drawing.Point(4, 29)
        Me.MktBonds.Name = "MktBonds"
        Me.MktBonds.Size = New System.Drawing.Size(892, 647)
        Me.MktBonds.TabIndex = 4
        Me.MktBonds.Text = "Market Bonds"
        Me.MktBonds.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 652)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(900, 28)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 21)
        '
        'ucTradingEconomics
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "ucTradingEconomics"
        Me.Size = New System.Drawing.Size(900, 680)
        Me.TabControl1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents Indicators As TabPage
    Friend WithEvents MktCurrencies As TabPage
    Friend WithEvents MktStocks As TabPage
    Friend WithEvents MktCommodities As TabPage
    Friend WithEvents MktBonds As TabPage
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
End Class
