' Runs a BaseJob's DownloadTask on a background thread while this dialog shows its title and
' progress text. On load it reads the job's work units and title and starts Timer1. Timer1 sizes
' the progress bar and starts the worker thread and Timer2. The job's event handlers only store
' values in fields. Timer2 copies them to the UI every 500 ms and, once the job reports
' completion, sets DialogResult and hides the form. Stop aborts the worker and returns Cancel.
Imports System.Threading
Public Class FrmJobProgress
    Private WithEvents mJob As BaseJob
    Private mThrd As Thread
    Private mProgressCount As Integer
    Private mbDone As Boolean
    Private msProgressString As String
    Private miWorkUnits As Integer = 0

    Private Sub FrmDownloadProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        miWorkUnits = mJob.GetWorkUnits()
        Timer1.Interval = 100
        Timer1.Enabled = True
        Me.Text = mJob.GetTitle()

    End Sub
    Public Sub New(ByRef rJob As BaseJob)
        InitializeComponent()
        mJob = rJob
        mThrd = Nothing
        mProgressCount = 0
        msProgressString = "Please Wait ..."
        mbDone = False
        ProgressBar1.MarqueeAnimationSpeed = 60
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes this a one-shot tick, and the Nothing check also guards
        ' against starting a second worker.
        Timer1.Enabled = False
        If miWorkUnits <> ProgressBar1.Maximum Then
            ProgressBar1.Maximum = miWorkUnits
            ProgressBar1.Minimum = 0
            ProgressBar1.Value = 0
        End If
        If mThrd Is Nothing Then
            ' Start is called with no argument, so StartTask receives Nothing as data.
            mThrd = New Thread(AddressOf StartTask)
            mThrd.IsBackground = True
            mThrd.Start()
            Timer2.Interval = 500
            Timer2.Enabled = True
        End If
    End Sub
    Private Sub StartTask(ByVal data As Object)
        mJob.DownloadTask(data)
    End Sub
    Private Sub mJob_ChangeProgressText(ByVal vsText As String) Handles mJob.ChangeProgressText
        msProgressString = vsText
    End Sub
    Private Sub mJob_JobCompleted() Handles mJob.JobCompleted
        mbDone = True
    End Sub
    Private Sub mJob_ResetProgress(ByVal viWorkUnits As Integer) Handles mJob.ResetProgress
        mProgressCount = 0
        ' The bar picks up a new maximum only in Timer1_Tick.
        miWorkUnits = viWorkUnits
    End Sub
    Private Sub mJob_UpdateProgress() Handles mJob.UpdateProgress

    End Sub
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        ' The label is set here on the UI thread, from the text the job's handler stored.
        ProgressLabel.Text = msProgressString
        If mbDone Then
            Timer2.Enabled = False
            ' A nonempty error message makes the result Abort; otherwise OK.
            If mJob.GetErrorMsg.Length > 0 Then
                Me.DialogResult = Windows.Forms.DialogResult.Abort
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
            Me.Hide()
        End If
    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        msProgressString = "Cancelling..."
        Timer2.Enabled = False
        If mThrd.IsAlive Then
            mThrd.Abort()
        End If

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()

    End Sub
End Class
