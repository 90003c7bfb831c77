''' <summary>
''' Asks for the API key that every request carries.
''' </summary>
Public Class ServerPreferencesDialog
    Inherits Form

    Friend WithEvents ApiKeyTextBox As New TextBox With {.Location = New Point(12, 30), .Width = 300}
    ''' <summary>
    ''' Setting DialogResult on each button lets a click close a modal ShowDialog with OK or Cancel,
    ''' without any click handler.
    ''' </summary>
    Friend WithEvents OkButton As New Button With {.Text = "OK", .Location = New Point(156, 64), .DialogResult = DialogResult.OK}
    Friend WithEvents CancelButton1 As New Button With {.Text = "Cancel", .Location = New Point(237, 64), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "FRED Preferences"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(324, 99)
        Controls.Add(New Label With {.Text = "FRED API key:", .Location = New Point(12, 10), .AutoSize = True})
        Controls.AddRange(New Control() {ApiKeyTextBox, OkButton, CancelButton1})
        ' AcceptButton maps Enter to OK and CancelButton maps Escape to Cancel. The field is named
        ' CancelButton1 because the form already has a CancelButton property.
        AcceptButton = OkButton
        CancelButton = CancelButton1
    End Sub
End Class
