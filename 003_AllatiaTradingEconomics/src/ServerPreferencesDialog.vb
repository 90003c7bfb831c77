''' <summary>
''' Dialog where the user enters the Trading Economics API key. On OK it trims the typed key and
''' builds a preferences object with a reader for the fixed server. It closes with an OK result only
''' when the trimmed key is not empty, and otherwise asks for a key. The link label opens its own
''' text through the shell.
''' </summary>
Public Class ServerPreferencesDialog
    Dim server As String = "https://api.tradingeconomics.com"

    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        ApiKeyTextBox.Text = Trim(ApiKeyTextBox.Text)
        Dim prefs As New TradingEconomicsPrefs()
        prefs.ServerURL = "https://api.tradingeconomics.com"
        Dim _parser As New jsonResponseReader(prefs.ServerURL, ApiKeyTextBox.Text)
        prefs.parser = _parser
        prefs.APIKey = ApiKeyTextBox.Text
        If Len(ApiKeyTextBox.Text) > 0 Then
            Try
                DialogResult = DialogResult.OK
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, "Error")
            End Try
        Else : MsgBox("Please enter your API key.")
        End If
    End Sub

    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs) Handles LinkLabel1.Click
        System.Diagnostics.Process.Start(LinkLabel1.Text)
    End Sub
End Class
