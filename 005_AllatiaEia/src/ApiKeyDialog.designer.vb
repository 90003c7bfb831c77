<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ServerPreferencesDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ServerPreferencesDialog))
        Me.ApiKeyTextBox = New System.Windows.Forms.TextBox()
        Me.ApiKeyLabel = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ProxyServerLabel = New System.Windows.Forms.Label()
        Me.ProxyServerTextBox = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ApiKeyTextBox
        '
        Me.ApiKeyTextBox.Location = New System.Drawing.Point(161, 156)
        Me.ApiKeyTextBox.Name = "ApiKeyTextBox"
        Me.ApiKeyTextBox.Size = New System.Drawing.Size(148, 20)
        Me.ApiKeyTextBox.TabIndex = 5
        '
        'ApiKeyLabel
        '
        Me.ApiKeyLabel.AutoSize = True
        Me.ApiKeyLabel.Location = New System.Drawing.Point(27, 162)
        Me.ApiKeyLabel.Name = "ApiKeyLabel"
        Me.ApiKeyLabel.Size = New System.Drawing.Size(103, 13)
        Me.ApiKeyLabel.TabIndex = 4
        Me.ApiKeyLabel.Text = "EIA API Registration"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(27, 135)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "<Link>"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(231, 196)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(68, 23)
        Me.OkButton.TabIndex = 19
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ProxyServerLabel
        '
        Me.ProxyServerLabel.AutoSize = True
        Me.ProxyServerLabel.Location = New System.Drawing.Point(27, 65)
        Me.ProxyServerLabel.Name = "ProxyServerLabel"
        Me.ProxyServerLabel.Size = New System.Drawing.Size(78, 13)
        Me.ProxyServerLabel.TabIndex = 4
        Me.ProxyServerLabel.Text = "Proxy Server "
        '
        'ProxyServerTextBox
        '
        Me.ProxyServerTextBox.Location = New System.Drawing.Point(161, 62)
        Me.ProxyServerTextBox.Name = "ProxyServerTextBox"
        Me.ProxyServerTextBox.Size = New System.Drawing.Size(148, 20)
        Me.ProxyServerTextBox.TabIndex = 5
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(30, 187)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(274, 1)
        Me.GroupBox3.TabIndex = 24
        Me.GroupBox3.TabStop = False
        '
        'ApiKeyDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 236)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.ProxyServerTextBox)
        Me.Controls.Add(Me.ProxyServerLabel)
        Me.Controls.Add(Me.ApiKeyTextBox)
        Me.Controls.Add(Me.ApiKeyLabel)
        Me.Controls.Add(Me.Label4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "ApiKeyDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OpenDB from EIA"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents ApiKeyTextBox As System.Windows.Forms.TextBox
    Private WithEvents ApiKeyLabel As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents OkButton As System.Windows.Forms.Button
    Private WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Private WithEvents ProxyServerLabel As Label
    Public WithEvents ProxyServerTextBox As TextBox
    Private WithEvents GroupBox3 As GroupBox
End Class
