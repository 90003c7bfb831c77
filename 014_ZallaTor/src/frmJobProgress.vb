' Shows a progress dialog for a BaseJob that runs on a background thread. The job's events only
' store values in fields, and two timers carry them to the screen. Timer1 starts the worker on its
' first tick and keeps the bar's range matched to the job's unit count. Timer2 copies the count
' and message to the controls every half second and closes the dialog with OK once the job signals
' completion. Stop aborts the worker and closes with Cancel.
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class FrmJobProgress
    Dim WithEvents mJob As BaseJob
    Dim mThrd As Threading.Thread = Nothing
    Dim mProgressCount As Integer
    Dim mbDone As Boolean
    Dim msProgressString As String

    Private miWorkUnits As Integer = 0

    Private Sub FrmDownloadProgress_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The unit count is read here so that Timer1 can size the bar on its first tick.
        miWorkUnits = mJob.GetWorkUnits()
        Timer1.Interval = 100
        Timer1.Enabled = True

        Me.Text = mJob.GetTitle
    End Sub

    Public Sub New(ByRef rJob As BaseJob)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mJob = rJob
        ' Add any initialization after the InitializeComponent() call.
        mThrd = Nothing
        mProgressCount = 0
        msProgressString = "Please Wait ..."
        mbDone = False
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' This check runs on every tick, not just the first, so a new count from ResetProgress
        ' resizes the bar and sets it back to zero.
        If miWorkUnits <> Me.ProgressBar1.Maximum Then
            Me.ProgressBar1.Maximum = miWorkUnits
            Me.ProgressBar1.Minimum = 0
            Me.ProgressBar1.Value = 0
        End If

        If mThrd Is Nothing Then
            ' Start is called with no argument, so the job's DownloadTask receives Nothing as its
            ' data.
            mThrd = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf StartTask))
            mThrd.IsBackground = True
            mThrd.Start()

            Timer2.Interval = 500
            Timer2.Enabled = True
        End If

    End Sub
    Private Sub StartTask(ByVal data As Object)
        mJob.DownloadTask(data)
    End Sub

    ' Handles event messages from the BaseJob asynchronous thread/task/

    Private Sub mJob_ChangeProgressText(ByVal vsText As String) Handles mJob.ChangeProgressText
        ' The event handlers only store values; the controls are updated only in Timer2_Tick.
        msProgressString = vsText
    End Sub
    Private Sub mJob_JobCompleted() Handles mJob.JobCompleted
        mbDone = True

    End Sub

    Private Sub mJob_ResetProgress(ByVal viWorkUnits As Integer) Handles mJob.ResetProgress
        mProgressCount = 0
        miWorkUnits = viWorkUnits
    End Sub

    Private Sub mJob_UpdateProgress() Handles mJob.UpdateProgress
        mProgressCount += 1
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        ' The value is clamped because setting it above Maximum throws; for example, 12 updates
        ' against a maximum of 10 show a full bar.
        Me.ProgressBar1.Value = Math.Min(mProgressCount, Me.ProgressBar1.Maximum)
        Me.ProgressLabel.Text = msProgressString
        If mbDone Then
            Me.Timer2.Enabled = False
            DialogResult = DialogResult.OK
            Me.Hide()
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        msProgressString = "Cancelling..."
        Me.Timer2.Enabled = False

        If mThrd.IsAlive Then
            mThrd.Abort()
        End If
        DialogResult = DialogResult.Cancel
        Me.Hide()

    End Sub
End Class
