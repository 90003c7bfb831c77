''' <summary>
''' Closes the preferences dialog with an OK result when OK is clicked.
''' </summary>
Public Class ServerPreferencesDialog
    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        DialogResult = DialogResult.OK
    End Sub
End Class
