' Opens the dataset picker as a modal dialog owned by this form while it loads, and closes the
' form if the picker is cancelled. sbDisplayed is shared across instances and is true from load
' until the window handle is destroyed.
Imports CysaTix.BEADatabaseMgr
Public Class frmMain
    Public mSelectedSeries As Collections.Hashtable

    Public mPrefs As BEAPrefs
    Public frmDict As New Dictionary(Of String, Form)
    Public Sub New(ByRef rPrefs As BEAPrefs)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mPrefs = rPrefs

    End Sub

    Private Sub frmMain_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        sbDisplayed = False
    End Sub

    Private Sub BrowseSelection_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.CenterToParent()

        Dim pickDS As New frmPickDataset(Me, mPrefs)

        sbDisplayed = True
        frmDict.Add(pickDS.Name, pickDS)
        pickDS.StartPosition = FormStartPosition.CenterParent

        If pickDS.ShowDialog(Me) = DialogResult.Cancel Then
            Me.Close()
        End If

    End Sub



    ''' <summary>
    ''' Setting DialogResult to OK closes this form when it is shown modally.
    ''' </summary>
    Public Sub PrepareCurrentSelection(ByRef SelectedSeries As Collections.Hashtable)
        mSelectedSeries = SelectedSeries
        Me.DialogResult = DialogResult.OK


    End Sub

    Public Shared sbDisplayed As Boolean = False


End Class
