Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The Get Data window. Browse picks an EViews workfile or database; the window lists its objects through the
''' EViews OLE DB provider (by frequency, or narrowed with the Filter dialog), and Fetch or Link inserts the
''' selected objects at the active cell, side by side. mbFetch or mbLink tells which one was used.
''' </summary>
Public Class frmGetData
    Public mbFetch As Boolean
    Public mbLink As Boolean
    Public miMaxWidth As Integer

    ' Only objects with observations can be inserted into a sheet.
    Private Const TYPE_CONDITION As String = "type matches ""series"""

    Private msFile As String
    Private msCmd As String = ALL_STRING
    Private mConn As EViewsOleDbConnection
    Private mfrmFilter As frmFilter
    Private mbLoaded As Boolean

    ''' <summary>
    ''' Asks for the workfile or database; False when the user cancels.
    ''' </summary>
    Public Function Browse() As Boolean
        Trace("frmGetData::Browse")
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Return False
        msFile = OpenFileDialog1.FileName
        Me.Text = "Get EViews Data - " & ExtractFileName(msFile)
        Return True
    End Function

    Private ReadOnly Property ConnectionString() As String
        Get
            Return "Provider=EViewsOleDbProvider;Path=""" & msFile & """"
        End Get
    End Property

    Private Sub frmGetData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Trace("frmGetData_Load")
        ddlFreqFilter.Items.Add("All")
        ddlFreqFilter.SelectedIndex = 0
        mbLoaded = True
        LoadObjects()
    End Sub

    ''' <summary>
    ''' Runs the current listing command. EV_LoadMainAsync fills the grid and then closes the reader and the
    ''' connection; it handles the current row before reading the next, so it is called on the first row.
    ''' </summary>
    Private Sub LoadObjects()
        Trace("frmGetData::LoadObjects")
        Dim sLoc As String
        On Error GoTo ErrHandler

        SetButtonsEnabled(False)
        sLoc = "Opening " & msFile & "..."
        ShowStatus(sLoc)
        mConn = New EViewsOleDbConnection(ConnectionString)
        mConn.Open()

        sLoc = "Listing objects..."
        mdrdr = mConn.ExecuteReader(Replace(msCmd, "%TYPECONDITION%", TYPE_CONDITION))
        If mdrdr.Read() Then
            EV_LoadMainAsync()
            Exit Sub
        End If
        DataGridView1.Rows.Clear()
        ShowStatus("Found 0 objects.")

CleanUp:
        On Error Resume Next
        If mdrdr IsNot Nothing Then mdrdr.Close()
        mdrdr = Nothing
        CloseConn()
        SetButtonsEnabled(True)
        Exit Sub

ErrHandler:
        Select Case (EV_DisplayError("LoadObjects", sLoc, Err.Description, Err.Number))
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume CleanUp
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Adds the name of a frequency such as "Q(3-5)" to the frequency list, once.
    ''' </summary>
    Public Sub AddFreq(ByVal s As String)
        Dim sCode As String = ExtractFreq(s)
        If Not GetFreqDictionary().ContainsKey(sCode) Then Exit Sub
        If Not ddlFreqFilter.Items.Contains(GetFreqDictionary()(sCode)) Then
            ddlFreqFilter.Items.Add(GetFreqDictionary()(sCode))
        End If
    End Sub

    Public Sub ShowStatus(ByVal vsMsg As String)
        lblStatus.Text = vsMsg
        lblStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Widens the name column to its longest name.
    ''' </summary>
    Public Sub ToggleNameWidth()
        For Each row As DataGridViewRow In DataGridView1.Rows
            miMaxWidth = Math.Max(miMaxWidth, TextRenderer.MeasureText(CStr(row.Cells(0).Value), DataGridView1.Font).Width + 8)
        Next
        colName.Width = Math.Max(colName.MinimumWidth, miMaxWidth)
    End Sub

    Public Sub CloseConn()
        If mConn IsNot Nothing Then mConn.Close()
        mConn = Nothing
    End Sub

    Public Sub SetButtonsEnabled(ByVal vbEnabled As Boolean)
        cmdFetch.Enabled = vbEnabled
        cmdLink.Enabled = vbEnabled
        cmdFilter.Enabled = vbEnabled
        ddlFreqFilter.Enabled = vbEnabled
    End Sub

    Private Sub ddlFreqFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlFreqFilter.SelectedIndexChanged
        If mbLoaded And Not mbInThread Then LoadObjects()
    End Sub

    Private Sub cmdFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFilter.Click
        Trace("frmGetData::cmdFilter_Click")
        ' The same filter form is kept, so it shows the last patterns again.
        If mfrmFilter Is Nothing Then mfrmFilter = New frmFilter
        mfrmFilter.mbOK = False
        mfrmFilter.ShowDialog(Me)
        If mfrmFilter.mbOK Then
            msCmd = mfrmFilter.mCmdTemp
            LoadObjects()
        End If
    End Sub

    Private Sub cmdFetch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFetch.Click
        mbFetch = InsertSelected(False)
    End Sub

    Private Sub cmdLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLink.Click
        mbLink = InsertSelected(True)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Inserts each selected object at the active cell, the next beside it with one column between, then moves
    ''' the active cell past them and closes. An object of this file already in the workbook first brings the
    ''' duplicate warning, unless that was turned off.
    ''' </summary>
    Private Function InsertSelected(ByVal vbLink As Boolean) As Boolean
        Trace("frmGetData::InsertSelected")
        Dim sLoc As String
        On Error GoTo ErrHandler

        If DataGridView1.SelectedRows.Count = 0 Then Return False

        Dim xlApp As Excel.Application = Globals.ThisAddIn.Application
        Dim rng As Excel.Range = xlApp.ActiveCell
        For Each row As DataGridViewRow In DataGridView1.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index)
            Dim sName As String = row.Cells(0).Value
            If IsInWorkbook(sName) And Not My.Settings.SuppressDuplicateWarning Then
                Dim frmW As New frmDuplicateWarning
                frmW.ShowDialog(Me)
            End If

            sLoc = "Inserting " & sName & "..."
            Dim sErr As String = EV_AddQueryToRange(ConnectionString, sName, rng, msFile, vbLink)
            If sErr <> "" Then
                MsgBox(sErr & vbCrLf & "(" & sLoc & ")", MsgBoxStyle.Critical, "Error")
                Return False
            End If

            Dim los As Excel.ListObjects = rng.Worksheet.ListObjects
            Dim res As Excel.Range = los.Item(los.Count).QueryTable.ResultRange
            rng = res.Offset(0, res.Columns.Count + 1)
        Next
        rng.Select()
        Me.Close()
        Return True

ErrHandler:
        EV_DisplayError("InsertSelected", sLoc, Err.Description, Err.Number)
        Return False
    End Function

    ''' <summary>
    ''' True when a table of the workbook already reads this object from this file.
    ''' </summary>
    Private Function IsInWorkbook(ByVal vsName As String) As Boolean
        Dim xlApp As Excel.Application = Globals.ThisAddIn.Application
        For Each ws As Excel.Worksheet In xlApp.ActiveWorkbook.Worksheets
            For Each lo As Excel.ListObject In ws.ListObjects
                If lo.SourceType <> Excel.XlListObjectSourceType.xlSrcQuery Then Continue For
                Dim qt As Excel.QueryTable = lo.QueryTable
                If IsEViewsQT(qt) AndAlso LCase(qt.CommandText) = LCase(vsName) AndAlso _
                        InStr(1, qt.Connection, """" & msFile & """", CompareMethod.Text) > 0 Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function
End Class
