Imports System.ComponentModel
Imports System.IO
Imports System.Net

''' <summary>
''' Saves a category's bulk file: the user picks where (the server's file name is proposed), then
''' the download runs with a progress bar and can be cancelled.
''' </summary>
Public Class DownloadDialog
    Inherits Form

    Private ReadOnly url As String
    ''' <summary>
    ''' Nothing except while a download runs. CancelDownloadButton_Click relies on this: a live
    ''' client means cancel the transfer, and Nothing means close the dialog.
    ''' </summary>
    Private client As WebClient
    Friend WithEvents PathTextBox As New TextBox
    Friend WithEvents BrowseButton As New Button With {.Text = "..."}
    Friend WithEvents DownloadButton As New Button With {.Text = "Download"}
    Friend WithEvents CancelDownloadButton As New Button With {.Text = "Cancel"}
    Friend ProgressBar1 As New ProgressBar
    Friend StatusLabel As New Label With {.AutoSize = True}

    Public Sub New(url As String, fileName As String, created As Date)
        Me.url = url
        Text = "Download Bulk File"
        ClientSize = New Size(460, 150)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Dim fileLabel As New Label With {.AutoSize = True, .Location = New Point(12, 12),
            .Text = fileName & "   (created " & created.ToString("yyyy-MM-dd HH:mm") & ")"}
        PathTextBox.SetBounds(12, 38, 390, 24)
        ' Proposes the server's file name in the user's Documents folder. BrowseButton_Click
        ' splits this path back into folder and name to seed the save dialog.
        PathTextBox.Text = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), fileName)
        BrowseButton.SetBounds(408, 37, 40, 26)
        ProgressBar1.SetBounds(12, 72, 436, 20)
        StatusLabel.Location = New Point(12, 122)
        DownloadButton.SetBounds(272, 112, 85, 28)
        CancelDownloadButton.SetBounds(363, 112, 85, 28)
        Controls.AddRange({fileLabel, PathTextBox, BrowseButton, ProgressBar1, StatusLabel, DownloadButton, CancelDownloadButton})
        AcceptButton = DownloadButton
    End Sub

    Private Sub BrowseButton_Click(sender As Object, e As EventArgs) Handles BrowseButton.Click
        Using dialog As New SaveFileDialog With {.FileName = Path.GetFileName(PathTextBox.Text), .InitialDirectory = Path.GetDirectoryName(PathTextBox.Text)}
            If dialog.ShowDialog(Me) = DialogResult.OK Then PathTextBox.Text = dialog.FileName
        End Using
    End Sub

    Private Sub DownloadButton_Click(sender As Object, e As EventArgs) Handles DownloadButton.Click
        ' The inputs stay locked while the file is written because Completed reads
        ' PathTextBox.Text to delete a cancelled download, so the box must still name the file
        ' being written.
        DownloadButton.Enabled = False
        PathTextBox.Enabled = False
        BrowseButton.Enabled = False
        StatusLabel.Text = "Downloading..."
        client = New WebClient
        ' Clamps the percentage to the bar's default 0 to 100 range, since ProgressBar.Value
        ' throws outside it. For example, a reported 120 shows as 100.
        AddHandler client.DownloadProgressChanged, Sub(s, a) ProgressBar1.Value = Math.Max(0, Math.Min(100, a.ProgressPercentage))
        AddHandler client.DownloadFileCompleted, AddressOf Completed
        ' Returns at once, and the transfer continues in the background. Every outcome (success,
        ' error or cancellation) ends in Completed.
        client.DownloadFileAsync(New Uri(url), PathTextBox.Text)
    End Sub

    Private Sub Completed(sender As Object, e As AsyncCompletedEventArgs)
        ' The client is released first in every outcome, so a later Cancel click finds Nothing and
        ' closes the dialog instead of calling a disposed client.
        client.Dispose()
        client = Nothing
        If e.Cancelled Then
            ' Removes whatever was written at the target path, then setting DialogResult closes
            ' the modal dialog as cancelled.
            File.Delete(PathTextBox.Text)
            DialogResult = DialogResult.Cancel
        ElseIf e.Error IsNot Nothing Then
            ' On failure the dialog stays open with the error text and unlocked inputs, so the
            ' user can change the path and press Download again.
            StatusLabel.Text = e.Error.Message
            DownloadButton.Enabled = True
            PathTextBox.Enabled = True
            BrowseButton.Enabled = True
        Else
            ' Shows the bar full before closing, then the dialog returns OK.
            ProgressBar1.Value = 100
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub CancelDownloadButton_Click(sender As Object, e As EventArgs) Handles CancelDownloadButton.Click
        If client IsNot Nothing Then
            ' CancelAsync only requests a stop. The dialog closes later, when Completed sees
            ' e.Cancelled.
            client.CancelAsync()
        Else
            DialogResult = DialogResult.Cancel
        End If
    End Sub
End Class
