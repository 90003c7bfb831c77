<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParameteroptions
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.FindTextBox = New System.Windows.Forms.TextBox()
        Me.ParameterOptionsCLB = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SelectAllCB = New System.Windows.Forms.CheckBox()
        Me.SelectionsLabel = New System.Windows.Forms.Label()
        Me.TotalFoundLabel = New System.Windows.Forms.Label()
        Me.cmdGet = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SelectedItemsText = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnFilter
        '
        Me.btnFilter.Location = New System.Drawing.Point(23, 76)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(61, 20)
        Me.btnFilter.TabIndex = 117
        Me.btnFilter.Text = "Filter"
        Me.btnFilter.UseVisualStyleBackColor = True
        '
        'FindTextBox
        '
        Me.FindTextBox.Location = New System.Drawing.Point(91, 76)
        Me.FindTextBox.Name = "FindTextBox"
        Me.FindTextBox.Size = New System.Drawing.Size(291, 20)
        Me.FindTextBox.TabIndex = 116
        '
        'ParameterOptionsCLB
        '
        Me.ParameterOptionsCLB.CheckOnClick = True
        Me.ParameterOptionsCLB.FormattingEnabled = True
        Me.ParameterOptionsCLB.HorizontalScrollbar = True
        Me.ParameterOptionsCLB.Location = New System.Drawing.Point(23, 124)
        Me.ParameterOptionsCLB.Name = "ParameterOptionsCLB"
        Me.ParameterOptionsCLB.Size = New System.Drawing.Size(460, 154)
        Me.ParameterOptionsCLB.Sorted = True
        Me.ParameterOptionsCLB.TabIndex = 115
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 55
        Me.Label1.Visible = False
        '
        'SelectAllCB
        '
        Me.SelectAllCB.AutoSize = True
        Me.SelectAllCB.Location = New System.Drawing.Point(2, 3)
        Me.SelectAllCB.Name = "SelectAllCB"
        Me.SelectAllCB.Size = New System.Drawing.Size(70, 17)
        Me.SelectAllCB.TabIndex = 3
        Me.SelectAllCB.Text = "Select All"
        Me.SelectAllCB.UseVisualStyleBackColor = True
        '
        'SelectionsLabel
        '
        Me.SelectionsLabel.Location = New System.Drawing.Point(23, 299)
        Me.SelectionsLabel.Name = "SelectionsLabel"
        Me.SelectionsLabel.Size = New System.Drawing.Size(154, 17)
        Me.SelectionsLabel.TabIndex = 121
        '
        'TotalFoundLabel
        '
        Me.TotalFoundLabel.Location = New System.Drawing.Point(23, 284)
        Me.TotalFoundLabel.Name = "TotalFoundLabel"
        Me.TotalFoundLabel.Size = New System.Drawing.Size(154, 17)
        Me.TotalFoundLabel.TabIndex = 122
        '
        'cmdGet
        '
        Me.cmdGet.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdGet.Location = New System.Drawing.Point(323, 293)
        Me.cmdGet.Name = "cmdGet"
        Me.cmdGet.Size = New System.Drawing.Size(75, 23)
        Me.cmdGet.TabIndex = 119
        Me.cmdGet.Text = "OK"
        Me.cmdGet.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(408, 293)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 120
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.SelectAllCB)
        Me.Panel1.Location = New System.Drawing.Point(23, 100)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(460, 22)
        Me.Panel1.TabIndex = 118
        '
        'Timer1
        '
        '
        'SelectedItemsText
        '
        Me.SelectedItemsText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SelectedItemsText.Location = New System.Drawing.Point(23, 8)
        Me.SelectedItemsText.Multiline = True
        Me.SelectedItemsText.Name = "SelectedItemsText"
        Me.SelectedItemsText.ReadOnly = True
        Me.SelectedItemsText.Size = New System.Drawing.Size(460, 53)
        Me.SelectedItemsText.TabIndex = 123
        '
        'frmParameteroptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(507, 324)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.FindTextBox)
        Me.Controls.Add(Me.ParameterOptionsCLB)
        Me.Controls.Add(Me.SelectionsLabel)
        Me.Controls.Add(Me.TotalFoundLabel)
        Me.Controls.Add(Me.cmdGet)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.SelectedItemsText)
        Me.Name = "frmParameteroptions"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnFilter As Button
    Friend WithEvents FindTextBox As TextBox
    Friend WithEvents ParameterOptionsCLB As CheckedListBox
    Friend WithEvents Label1 As Label
    Friend WithEvents SelectAllCB As CheckBox
    Friend WithEvents SelectionsLabel As Label
    Friend WithEvents TotalFoundLabel As Label
    Friend WithEvents cmdGet As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Timer1 As Timer
    Friend WithEvents SelectedItemsText As TextBox
End Class
