''' <summary>
''' Closes the warning on OK; on any close, a checked do-not-show box stores
''' SuppressDuplicateWarning as True.
''' </summary>
Public Class frmDuplicateWarning

    Private Sub frmDuplicateWarning_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Trace("frmDuplicateWarning_FormClosing")

        If cbxDoNotShow.Checked Then

            My.Settings.SuppressDuplicateWarning = True

            ' Saving at once keeps the choice across later sessions.
            My.Settings.Save()
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Trace("cmdOK_Click")
        Me.Close()
    End Sub
End Class
