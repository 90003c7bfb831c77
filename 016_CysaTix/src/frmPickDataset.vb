' Lists the datasets a BEA web service offers, lets the user filter them, and opens a parameter
' form for the chosen one. The list loads once, from a timer tick started in Load. The JSON reply
' is parsed into a hashtable, copied into a DataTable held in mds, and shown in the grid through a
' DataView sorted by name. The last chosen dataset name is kept in the current user's registry and
' used to preselect its row. Before a new parameter form is opened, any older parameter forms are
' removed from the parent's frmDict.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports CysaTix.BEADatabaseMgr
Imports System.Collections.Generic
Imports System.Linq
Imports System.ComponentModel

Public Class frmPickDataset
    Public mPrefs As BEAPrefs
    Dim mfrmParent As frmMain
    Dim mBEAWebServiceUrl As String = Nothing
    Public parser As clsJsonResponseReader
    Dim mds As New DataSet
    Dim mdv As DataView
    Public mdsInfo As New DataSetInfo
    ''' <summary>
    ''' Keyed by dataset name; each value is a Hashtable whose "DatasetDescription" entry supplies
    ''' the grid's description column.
    ''' </summary>
    Dim datasetsHT As New Hashtable

    Public Sub New(ByVal frmParent As Form, ByRef rPrefs As BEAPrefs)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mfrmParent = frmParent
        mPrefs = rPrefs
        mBEAWebServiceUrl = mPrefs.ServerURL
        parser = New clsJsonResponseReader(mPrefs)
        ' Storing the reader on the shared prefs object lets other code holding the same BEAPrefs
        ' use this reader.
        mPrefs.parser = parser
    End Sub

    Private Sub frmPickDataset_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        ' Closing the window any other way still leaves the dialog result as Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub frmPickDataset_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CenterToParent()
        Me.Text = "Bureau of Economic Analysis"
        CrumbLabel.Text = "Select Dataset"
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first so the tick runs only once and the download is not repeated.
        Timer1.Enabled = False

        Dim url As String = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey & "&method=GETDATASETLIST&resultformat=json"

        Dim RawResult As String = ""
        Dim errMsg As String = ""
        Dim cacheKey As String = ""

        RawResult = parser.DownloadData(mfrmParent, url, errMsg, "DataSets", cacheKey)
        ' DownloadData signals a user cancel with this exact string, so the form stops without
        ' showing an error.
        If RawResult.Equals("User cancelled") Then
            Exit Sub
        End If
        If errMsg.Length > 0 Then
            MsgBox(errMsg, MsgBoxStyle.Critical, "BEA Database Error")
            Exit Sub
        End If

        Dim lastdatasetID As String = clsUtil.myCStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\CysaTix", "LastDatasetID", ""))

        Dim tblDatasets As New DataTable("DataSets")
        tblDatasets.Columns.Add("DataSetName")
        tblDatasets.Columns.Add("DataSetDescription")

        Dim status As String = ""

        'parse initial results.
        If RawResult.Length > 0 And Not RawResult.Equals("{}") Then
            datasetsHT = parser.ParseDataSetsResponse(RawResult, status)
            ' The load aborts only when nothing parsed and a status message exists; zero datasets
            ' with an empty status just give an empty grid.
            If datasetsHT.Count = 0 AndAlso status.Length > 0 Then
                MsgBox(status)
                Exit Sub
            End If
            Dim de As IDictionaryEnumerator = datasetsHT.GetEnumerator
            While de.MoveNext
                Dim entry As DictionaryEntry = de.Current
                Dim name As String = entry.Key
                Dim descr As String = CType(entry.Value, Hashtable)("DatasetDescription")
                ' The metadata entry is not a selectable dataset, so it is skipped.
                If Not name.Equals("APIDatasetMetaData") Then
                    Dim dr As DataRow = tblDatasets.NewRow
                    dr("DataSetName") = name
                    dr("DataSetDescription") = descr
                    tblDatasets.Rows.Add(dr)
                End If
            End While
        End If

        ' The table is added only when mds has none, so the view and its sort are built a single
        ' time.
        If mds.Tables.Count = 0 Then
            mds.Tables.Add(tblDatasets)
            mdv = New DataView(mds.Tables(0))
            mdv.Sort = "DataSetName"
        End If

        DataSetsGridView.DataSource = mdv
        DataSetsGridView.Columns(0).ReadOnly = True
        DataSetsGridView.Columns(0).HeaderText = "Dataset"
        DataSetsGridView.Columns(1).ReadOnly = True
        DataSetsGridView.Columns(1).HeaderText = "Description"
        DataSetsGridView.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        'Select Last dataset viewed
        Dim iRow As Integer = 0
        For Each row As DataGridViewRow In DataSetsGridView.Rows
            ' Selection stops at the first row whose name matches the stored ID.
            If row.Cells("DataSetName").Value = lastdatasetID Then
                iRow = row.Index.ToString
                DataSetsGridView.Rows(iRow).Selected = True
                Exit For
            End If
        Next
        SelectionsLabel.Text = "Datasets: " & DataSetsGridView.RowCount.ToString
    End Sub

    Private Sub GoToNextPage()
        'do not store previous instance of parameters when toggling through datasets.
        Dim keyList As New List(Of String)
        ' Keys are gathered first and removed in a second loop, because a dictionary cannot be
        ' changed while it is being enumerated.
        For Each temphash As KeyValuePair(Of String, Form) In mfrmParent.frmDict
            If TypeOf (temphash.Value) Is frmPickDatasetParameters Then
                keyList.Add(temphash.Key)
            End If
        Next
        For Each tempkey As String In keyList
            mfrmParent.frmDict.Remove(tempkey)
        Next
        ' With no row selected, Next and double-click do nothing.
        If DataSetsGridView.SelectedRows.Count > 0 Then
            Dim iRow As Integer = DataSetsGridView.SelectedRows(0).Index

            mdsInfo.dsName = DataSetsGridView(0, iRow).Value
            mdsInfo.dsDescription = DataSetsGridView(1, iRow).Value
            'Guard against eagerly chosen dataset.
            Dim myfrmDatasetParams As New frmPickDatasetParameters(mfrmParent, mPrefs, mdsInfo)
            Dim bemitErr As Boolean = False
            ' RegionalData is rejected: its description is shown as an error, and this form stays
            ' open.
            If mdsInfo.dsName.Equals("RegionalData") Then
                MsgBox(mdsInfo.dsDescription, MsgBoxStyle.Critical, "BEA Database Error")
                bemitErr = True
            End If
            If Not bemitErr Then
                Me.Hide()

                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\CysaTix", "LastDatasetID", clsUtil.myCStr(mdsInfo.dsName))

                ' The form's Name is used as the key; the earlier removal of parameter forms keeps
                ' the Add from meeting an old entry of the same kind.
                mfrmParent.frmDict.Add(myfrmDatasetParams.Name, myfrmDatasetParams)
                myfrmDatasetParams.StartPosition = FormStartPosition.CenterParent
                myfrmDatasetParams.Size = Me.Size
                ' ShowDialog is modal, so this method returns only after the parameter form
                ' closes.
                myfrmDatasetParams.ShowDialog(mfrmParent)
            End If
        End If
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        GoToNextPage()
    End Sub

    Private Sub ApplyFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyFilter.Click
        If mds.Tables.Count > 0 Then
            ' Each Apply builds a new view over the full table, so filters never stack, and an
            ' empty filter box shows every row.
            Dim dv As New DataView(mds.Tables(0))
            If FilterTB.TextLength > 0 Then
                ' Both columns are matched as substrings; typing 50% gives the pattern '%50[%]%',
                ' which matches the text "50%".
                Dim rowFilter As String = String.Format("DataSetName like '%{0}%' Or DataSetDescription like '%{0}%'", EscapeLikeValue(FilterTB.Text))
                dv.RowFilter = rowFilter
            End If
            DataSetsGridView.DataSource = dv
        End If
        If FilterTB.TextLength > 0 Then
            TotalFoundLabel.Text = CType(DataSetsGridView.RowCount, String) & " item(s) found"
        Else
            TotalFoundLabel.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Escapes text for a DataColumn LIKE expression. A single quote is doubled to keep the string
    ''' literal closed, and [ ] * % are wrapped in brackets so they match literally rather than as
    ''' wildcards.
    ''' </summary>
    Private Function EscapeLikeValue(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In value
            Select Case c
                Case "'"c
                    sb.Append("''")
                Case "["c, "]"c, "*"c, "%"c
                    sb.Append("[").Append(c).Append("]")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    Private Sub DataSetsGridView_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataSetsGridView.CellContentDoubleClick
        ' Double-clicking a cell's content does the same as pressing Next.
        GoToNextPage()
    End Sub
End Class

''' <summary>
''' A single instance, mdsInfo, is reused: each selection overwrites its fields, and the same object
''' is handed to the parameter form.
''' </summary>
Public Class DataSetInfo
    Public dsName As String
    Public dsDescription As String
End Class
