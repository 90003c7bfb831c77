' Shows the progress of a BaseJob that runs on a background thread. The first Timer1 tick starts
' the thread, which calls DownloadTask. The job's events run on that thread and only write the
' count, text and done fields. Every 500 ms Timer2 copies these fields to the controls on the UI
' thread. On completion the form hides with OK, and Stop aborts the thread and hides with Cancel.
Imports System.Threading
Imports System.Windows.Forms
Public Class FrmJobProgress
    Private WithEvents mJob As BaseJob
    Private mThrd As Thread
    Private mProgressCount As Integer
    Private mbDone As Boolean
    Private msProgressString As String
    Private miWorkUnits As Integer = 0

    Private Sub FrmDownloadProgress_Load(sender As Object, e As EventArgs) Handles Me.Load
        miWorkUnits = mJob.GetWorkUnits()
        Timer1.Interval = 100
        Timer1.Enabled = True
        Me.Text = mJob.GetTitle()
    End Sub

    Public Sub New(ByRef rJob As BaseJob)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mJob = rJob
        mThrd = Nothing
        mProgressCount = 0
        msProgressString = "Please Wait ..."
        mbDone = False
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Runs every 100 ms, so a new unit count from ResetProgress resizes the bar and restarts
        ' it at zero.
        If miWorkUnits <> ProgressBar1.Maximum Then
            ProgressBar1.Maximum = miWorkUnits
            ProgressBar1.Minimum = 0
            ProgressBar1.Value = 0
        End If


        ' The thread is started only once, on the first tick after Load, so the form is already
        ' showing.
        If mThrd Is Nothing Then
            mThrd = New Threading.Thread(AddressOf StartTask)
            ' Define it as a background thread:
            mThrd.IsBackground = True

            ' Start that thread:
            mThrd.Start()
            Timer2.Interval = 500
            Timer2.Enabled = True
        End If
    End Sub
    Private Sub StartTask(data As Object)
        mJob.DownloadTask(data)

    End Sub

    Private Sub mJob_ChangeProgressText(ByVal vsText As String) Handles mJob.ChangeProgressText
        msProgressString = vsText
    End Sub

    Private Sub mJob_JobCompleted() Handles mJob.JobCompleted
        mbDone = True
    End Sub

    ''' <summary>
    ''' This can change the maximum at any time, and Timer1 applies it on its next tick.
    ''' </summary>
    Private Sub mJob_ResetProgress(ByVal viWorkUnits As Integer) Handles mJob.ResetProgress
        mProgressCount = 0
        miWorkUnits = viWorkUnits
    End Sub

    Private Sub mJob_UpdateProgress() Handles mJob.UpdateProgress
        mProgressCount += 1
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        ' The clamp keeps Value within range. For example, 12 updates against a maximum of 10 show
        ' 10 and do not throw.
        ProgressBar1.Value = Math.Min(mProgressCount, ProgressBar1.Maximum)
        ProgressLabel.Text = msProgressString

        If mbDone Then
            Timer2.Enabled = False
            DialogResult = DialogResult.OK
            Me.Hide()
        End If

    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        msProgressString = "Cancelling..."
        Timer2.Enabled = False
        If mThrd IsNot Nothing AndAlso mThrd.IsAlive Then
            mThrd.Abort()
        End If

        DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub
End Class
