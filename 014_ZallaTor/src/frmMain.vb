''' <summary>
''' The browse wizard's window. It starts with the dataset step; each step adds the next one to
''' Controls and hides itself, and the last step hands the chosen ids to PrepareCurrentSelection.
''' </summary>
Public Class frmMain
    Public Shared sbDisplayed As Boolean = False

    Public mSelectedSeriesIds As New List(Of String)
    Public mDatasetAttrs As New Hashtable
    Private mManager As NOAADatabaseMgr

    Public Sub New(mgr As NOAADatabaseMgr)
        InitializeComponent()
        mManager = mgr
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        sbDisplayed = True
        Controls.Add(New uoPickDataset(Me, mManager.mPrefs))
    End Sub

    ' A modal window is only hidden when it closes, so FormClosed ends the shown state too.
    Private Sub frmMain_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed, Me.FormClosed
        sbDisplayed = False
    End Sub

    ' The window grows to the newest step, which fills it and lies on top.
    Private Sub frmMain_ControlAdded(sender As Object, e As ControlEventArgs) Handles Me.ControlAdded
        If e.Control.Width > ClientSize.Width OrElse e.Control.Height > ClientSize.Height Then ClientSize = e.Control.Size
        e.Control.Dock = DockStyle.Fill
        e.Control.BringToFront()
    End Sub

    Public Sub PrepareCurrentSelection(ids As List(Of String), datasetAttrs As Hashtable)
        mSelectedSeriesIds = ids
        mDatasetAttrs = datasetAttrs
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
