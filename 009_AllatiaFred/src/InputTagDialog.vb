''' <summary>
''' Asks for the name of a tag to filter by ("Other..." in the Add Filter menu).
''' </summary>
Public Class InputTagDialog
    Inherits Form

    ''' <summary>
    ''' The text is not validated here, so OK can close the dialog with an empty or blank name.
    ''' </summary>
    Friend WithEvents TextBox1 As New TextBox With {.Location = New Point(12, 30), .Width = 260}
    ''' <summary>
    ''' The buttons' DialogResult values close the modal dialog by themselves, so no click handlers
    ''' are needed.
    ''' </summary>
    Friend WithEvents OkButton As New Button With {.Text = "OK", .Location = New Point(116, 64), .DialogResult = DialogResult.OK}
    Friend WithEvents CancelButton1 As New Button With {.Text = "Cancel", .Location = New Point(197, 64), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Add Tag Filter"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(284, 99)
        Controls.Add(New Label With {.Text = "Tag name:", .Location = New Point(12, 10), .AutoSize = True})
        Controls.AddRange(New Control() {TextBox1, OkButton, CancelButton1})
        ' Enter presses OK and Escape presses Cancel. The button is named CancelButton1 because
        ' CancelButton is the form property set on the next line.
        AcceptButton = OkButton
        CancelButton = CancelButton1
    End Sub
End Class
