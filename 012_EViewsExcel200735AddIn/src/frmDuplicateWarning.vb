''' <summary>
''' Remembers the user's opt-out of the duplicate warning: when the form closes, including through
''' the OK button, a ticked checkbox sets SuppressDuplicateWarning in the application settings and
''' saves them at once.
''' </summary>
Public Class frmDuplicateWarning

    Private Sub frmDuplicateWarning_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        modEV_Utils.Trace("frmDuplicateWarning_FormClosing")
        If cbxDoNotShow.Checked Then
            My.Settings.SuppressDuplicateWarning = True
            My.Settings.Save()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        modEV_Utils.Trace("cmdOK_Click")
        Me.Close()
    End Sub
End Class
