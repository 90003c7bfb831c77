<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class uoPickLocations
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SelectAllCB = New System.Windows.Forms.CheckBox()
        Me.SelectionsLabel = New System.Windows.Forms.Label()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.FoundLB = New System.Windows.Forms.Label()
        Me.ApplyFilter = New System.Windows.Forms.Button()
        Me.FirstPage = New System.Windows.Forms.Button()
        Me.LastPage = New System.Windows.Forms.Button()
        Me.TotalPagesTB = New System.Windows.Forms.TextBox()
        Me.PreviousPage = New System.Windows.Forms.Button()
        Me.NextPage = New System.Windows.Forms.Button()
        Me.LocationsListBox = New System.Windows.Forms.CheckedListBox()
        Me.FilterTB = New System.Windows.Forms.TextBox()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.CrumbLabel = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ClearFilter = New System.Windows.Forms.Button()
        Me.SelectedOnly = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 55
        Me.Label1.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.SelectAllCB)
        Me.Panel1.Location = New System.Drawing.Point(12, 107)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(499, 25)
        Me.Panel1.TabIndex = 69
        '
        'SelectAllCB
        '
        Me.SelectAllCB.AutoSize = True
        Me.SelectAllCB.Location = New System.Drawing.Point(2, 5)
        Me.SelectAllCB.Name = "SelectAllCB"
        Me.SelectAllCB.Size = New System.Drawing.Size(70, 17)
        Me.SelectAllCB.TabIndex = 3
        Me.SelectAllCB.Text = "Select All"
        Me.SelectAllCB.UseVisualStyleBackColor = True
        '
        'SelectionsLabel
        '
        Me.SelectionsLabel.Location = New System.Drawing.Point(12, 401)
        Me.SelectionsLabel.Name = "SelectionsLabel"
        Me.SelectionsLabel.Size = New System.Drawing.Size(196, 13)
        Me.SelectionsLabel.TabIndex = 10
        '
        'Timer3
        '
        '
        'Timer2
        '
        '
        'Timer1
        '
        '
        'FoundLB
        '
        Me.FoundLB.Location = New System.Drawing.Point(12, 373)
        Me.FoundLB.Name = "FoundLB"
        Me.FoundLB.Size = New System.Drawing.Size(154, 17)
        Me.FoundLB.TabIndex = 11
        Me.FoundLB.Visible = False
        '
        'ApplyFilter
        '
        Me.ApplyFilter.Location = New System.Drawing.Point(306, 78)
        Me.ApplyFilter.Name = "ApplyFilter"
        Me.ApplyFilter.Size = New System.Drawing.Size(61, 23)
        Me.ApplyFilter.TabIndex = 2
        Me.ApplyFilter.Text = "Filter"
        Me.ApplyFilter.UseVisualStyleBackColor = True
        '
        'FirstPage
        '
        Me.FirstPage.Location = New System.Drawing.Point(172, 367)
        Me.FirstPage.Name = "FirstPage"
        Me.FirstPage.Size = New System.Drawing.Size(29, 23)
        Me.FirstPage.TabIndex = 5
        Me.FirstPage.Text = "|<"
        Me.FirstPage.UseVisualStyleBackColor = True
        '
        'LastPage
        '
        Me.LastPage.Location = New System.Drawing.Point(338, 367)
        Me.LastPage.Name = "LastPage"
        Me.LastPage.Size = New System.Drawing.Size(29, 23)
        Me.LastPage.TabIndex = 9
        Me.LastPage.Text = ">|"
        Me.LastPage.UseVisualStyleBackColor = True
        '
        'TotalPagesTB
        '
        Me.TotalPagesTB.Location = New System.Drawing.Point(236, 370)
        Me.TotalPagesTB.Name = "TotalPagesTB"
        Me.TotalPagesTB.ReadOnly = True
        Me.TotalPagesTB.Size = New System.Drawing.Size(67, 20)
        Me.TotalPagesTB.TabIndex = 7
        Me.TotalPagesTB.Text = "1/1"
        Me.TotalPagesTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PreviousPage
        '
        Me.PreviousPage.Location = New System.Drawing.Point(204, 367)
        Me.PreviousPage.Name = "PreviousPage"
        Me.PreviousPage.Size = New System.Drawing.Size(29, 23)
        Me.PreviousPage.TabIndex = 6
        Me.PreviousPage.Text = "<"
        Me.PreviousPage.UseVisualStyleBackColor = True
        '
        'NextPage
        '
        Me.NextPage.Location = New System.Drawing.Point(306, 367)
        Me.NextPage.Name = "NextPage"
        Me.NextPage.Size = New System.Drawing.Size(29, 23)
        Me.NextPage.TabIndex = 8
        Me.NextPage.Text = ">"
        Me.NextPage.UseVisualStyleBackColor = True
        '
        'LocationsListBox
        '
        Me.LocationsListBox.CheckOnClick = True
        Me.LocationsListBox.FormattingEnabled = True
        Me.LocationsListBox.Location = New System.Drawing.Point(12, 131)
        Me.LocationsListBox.Name = "LocationsListBox"
        Me.LocationsListBox.Size = New System.Drawing.Size(499, 229)
        Me.LocationsListBox.Sorted = True
        Me.LocationsListBox.TabIndex = 4
        '
        'FilterTB
        '
        Me.FilterTB.AcceptsReturn = True
        Me.FilterTB.Location = New System.Drawing.Point(12, 80)
        Me.FilterTB.Name = "FilterTB"
        Me.FilterTB.Size = New System.Drawing.Size(291, 20)
        Me.FilterTB.TabIndex = 0
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(355, 401)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(75, 23)
        Me.btnBack.TabIndex = 12
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(436, 401)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(75, 23)
        Me.btnNext.TabIndex = 13
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'CrumbLabel
        '
        Me.CrumbLabel.Location = New System.Drawing.Point(12, 8)
        Me.CrumbLabel.Name = "CrumbLabel"
        Me.CrumbLabel.Size = New System.Drawing.Size(499, 51)
        Me.CrumbLabel.TabIndex = 14
        Me.CrumbLabel.Text = "Crumb"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(361, 14)
        Me.Label3.TabIndex = 70
        Me.Label3.Text = "Filter By:"
        '
        'ClearFilter
        '
        Me.ClearFilter.Location = New System.Drawing.Point(373, 78)
        Me.ClearFilter.Name = "ClearFilter"
        Me.ClearFilter.Size = New System.Drawing.Size(61, 23)
        Me.ClearFilter.TabIndex = 71
        Me.ClearFilter.Text = "All"
        Me.ClearFilter.UseVisualStyleBackColor = True
        Me.ClearFilter.Visible = False
        '
        'SelectedOnly
        '
        Me.SelectedOnly.Location = New System.Drawing.Point(440, 78)
        Me.SelectedOnly.Name = "SelectedOnly"
        Me.SelectedOnly.Size = New System.Drawing.Size(61, 23)
        Me.SelectedOnly.TabIndex = 72
        Me.SelectedOnly.Text = "Selected"
        Me.SelectedOnly.UseVisualStyleBackColor = True
        Me.SelectedOnly.Visible = False
        '
        'FilterLocations_Frm3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SelectedOnly)
        Me.Controls.Add(Me.ClearFilter)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CrumbLabel)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.SelectionsLabel)
        Me.Controls.Add(Me.FoundLB)
        Me.Controls.Add(Me.ApplyFilter)
        Me.Controls.Add(Me.FirstPage)
        Me.Controls.Add(Me.LastPage)
        Me.Controls.Add(Me.TotalPagesTB)
        Me.Controls.Add(Me.PreviousPage)
        Me.Controls.Add(Me.NextPage)
        Me.Controls.Add(Me.LocationsListBox)
        Me.Controls.Add(Me.FilterTB)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.btnNext)
        Me.Name = "FilterLocations_Frm3"
        Me.Size = New System.Drawing.Size(539, 434)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents SelectAllCB As CheckBox
    Friend WithEvents SelectionsLabel As Label
    Friend WithEvents Timer3 As Timer
    Friend WithEvents Timer2 As Timer
    Friend WithEvents Timer1 As Timer
    Friend WithEvents FoundLB As Label
    Friend WithEvents ApplyFilter As Button
    Friend WithEvents FirstPage As Button
    Friend WithEvents LastPage As Button
    Friend WithEvents TotalPagesTB As TextBox
    Friend WithEvents PreviousPage As Button
    Friend WithEvents NextPage As Button
    Friend WithEvents LocationsListBox As CheckedListBox
    Friend WithEvents FilterTB As TextBox
    Friend WithEvents btnBack As Button
    Friend WithEvents btnNext As Button
    Friend WithEvents CrumbLabel As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents ClearFilter As Button
    Friend WithEvents SelectedOnly As Button
End Class
