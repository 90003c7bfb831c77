' Lists, refreshes, links and removes the query tables in the active workbook that IsEViewsQT
' accepts, and shows them in the dgv1 grid as rows of link flag, sheet!address and file.
' LoadMainGrid rebuilds the grid through AddQTtoGrid from each worksheet's QueryTables and, when
' IsOffice2007OrAbove holds, from query-backed ListObjects. The buttons read the sheet!address
' text in column 1 back through GetQT, which finds the query table by its result range, so that
' text is the only key from a grid row to its workbook object. Each routine with an On Error GoTo
' handler reports failures through EV_DisplayError: Retry stops in the debugger and reruns the
' failing statement, Abort jumps to the exit label, and Ignore continues with the next statement.
Imports Excel = Microsoft.Office.Interop.Excel

Public Class frmManage
    ''' <summary>
    ''' Clears and refills the grid and returns True once every worksheet has been scanned. With no
    ''' active workbook it shows an error and returns the default False.
    ''' </summary>
    Public Function LoadMainGrid() As Boolean
        Trace("LoadMainGrid")
        On Error GoTo L1

        Dim dwidth As Double
        Dim bRet As Boolean = False

        With dgv1
            ' LINK holds Y when the query refreshes on file open, RANGE holds sheet!address, and
            ' FILE holds the parsed path; only FILE fills the remaining width.
            .ColumnCount = 3

            dwidth = 30
            .Columns(0).Name = "LINK"  ' indicates if link status is set to "Y"
            dwidth = 100
            .Columns(1).Name = "RANGE"
            dwidth = 240

            .Columns(2).Name = "FILE"
            .Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ' Rows are cleared before the scan, so a reload after an add does not duplicate
            ' entries.
            .Rows.Clear()

        End With

        Dim msg As String

        Dim app As Excel.Application = Globals.ThisAddIn.Application
        '-- First check the worksheets for querytable objects
        '-- Then, if 2007 or higher: check the 2007 list objects
        Dim wbk As Excel.Workbook = app.ActiveWorkbook
        If wbk Is Nothing Then
            MsgBox("No workbook has been opened.", MsgBoxStyle.Critical, "Error")
            Exit Function
        End If

        Dim wsht As Excel.Worksheet
        For Each wsht In wbk.Worksheets
            '--- check querytables
            '-----------------------
            msg = "checking querytable objects..."
            Dim qt As Excel.QueryTable
            For Each qt In wsht.QueryTables
                If IsEViewsQT(qt) Then AddQTtoGrid(qt)
            Next

            '--- check listobjects (only for 2007)
            '------------------------------------------
            msg = "checking 2007 listobjects..."
            ' Query tables held by ListObjects are looked up separately through FindQTInList.
            If IsOffice2007OrAbove() Then
                FindQTInList(wsht)
            End If
        Next

        dgv1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        bRet = True

L0:
        On Error Resume Next
        Return bRet

L1:
        ' msg carries the stage reached, query tables or list objects, into the error report.
        Select Case EV_DisplayError("LoadMainGrid", msg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop : Resume
            Case MsgBoxResult.Abort
                Resume L0
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Function
    ''' <summary>
    ''' Adds one grid row for a query table: Y in LINK when it refreshes on file open, otherwise
    ''' empty; the sheet!address of its result range; and the file from the path= item of its
    ''' connection string, or the whole connection string when there is no such item.
    ''' </summary>
    Public Sub AddQTtoGrid(ByRef rqt As Excel.QueryTable)
        Trace("AddQTtoGrid")
        On Error GoTo L1

        Dim s As String = CStr(rqt.Connection)

        '-- the file name could be in the query (connection) string
        '----------------------------------------------------------
        Dim vsLink As String = ""
        If rqt.RefreshOnFileOpen Then vsLink = "Y"

        Dim vsRangeAddress As String = rqt.ResultRange.Address

        Dim vsSheetName As String = rqt.ResultRange.Worksheet.Name

        Dim vsFile As String = s
        Dim vsToken_Lhs As String
        Dim msg As String
        Dim i As Integer

        '-- parse query string, if possible, for file name
        '---------------------------------------------------
        Dim vas() As String = Split(s, ";")
        ' For a connection such as ODBC;Path="C:\d\x.dat";x=1 the items split on semicolons, the
        ' key Path matches without regard to case, and its value loses the surrounding quotes,
        ' which gives C:\d\x.dat.
        For i = LBound(vas) To UBound(vas)
            Dim sItem As String = Trim(vas(i))
            ' Only the first equals sign splits an item, so a value may itself contain =.
            Dim p As Integer = InStr(1, sItem, "=")
            If p > 0 Then
                vsToken_Lhs = Trim(Microsoft.VisualBasic.Left(sItem, p - 1))
                Dim vsToken_Rhs As String = Trim(Mid(sItem, p + 1))
                If LCase(vsToken_Lhs) = "path" Then
                    vsFile = vsToken_Rhs
                    '-- parse out double quotes if necessary
                    If Microsoft.VisualBasic.Left(vsFile, 1) = """" And Microsoft.VisualBasic.Right(vsFile, 1) = """" Then
                        vsFile = Mid(vsFile, 2, Len(vsFile) - 2)
                    End If
                    ' The first path item wins, and any later ones are ignored.
                    Exit For
                End If
            End If
        Next

        ' The RANGE text must keep the sheet!address form, because GetQT and dgv1_SelectionChanged
        ' split it at the first !.
        Dim vasRow() As String = {vsLink, vsSheetName + "!" + vsRangeAddress, vsFile}
        dgv1.Rows.Add(vasRow)

L0:
        On Error Resume Next
        Exit Sub

L1:
        Select Case EV_DisplayError("AddQTtoGrid", msg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop : Resume
            Case MsgBoxResult.Abort
                Resume L0
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Adds each query-backed ListObject on the sheet that IsEViewsQT accepts; other source types
    ''' have no QueryTable to read.
    ''' </summary>
    Private Sub FindQTInList(ByRef rwsht As Excel.Worksheet)
        Trace("FindQTInList")
        Dim lo As Excel.ListObject
        Dim qt As Excel.QueryTable

        For Each lo In rwsht.ListObjects
            If lo.SourceType = Excel.XlListObjectSourceType.xlSrcQuery Then
                qt = lo.QueryTable
                If IsEViewsQT(qt) Then AddQTtoGrid(lo.QueryTable)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hides this form while frmGetData lets the user browse and fetch, then rebuilds the grid so
    ''' that whatever the dialog created appears. Cancelling the browse skips the dialog and the
    ''' reload, and the exit label clears mfrmGD and shows this form again.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Trace("cmdAdd_Click")
        Dim msg As String
        On Error GoTo L1

        ' hide this window
        Me.Hide()

        ' get a reference to the "get data" form
        mfrmGD = New frmGetData

        ' run the browser for this form
        ' if the user clicks on CANCEL, go straight to the clean-up
        If Not mfrmGD.Browse() Then GoTo L0

        'When the frmGetData form closes, the selected range will be declared as the active cell.
        mfrmGD.mbFetch = False
        mfrmGD.mbLink = False

        ' show the "Get Data" form
        mfrmGD.ShowDialog()  '-- and wait for the user to close it
        ' The grid is rebuilt from the workbook rather than given one new row, so this form need
        ' not track what the dialog changed.
        LoadMainGrid()
L0:
        On Error Resume Next
        mfrmGD = Nothing
        Me.Show()
        Exit Sub
L1:
        Select Case EV_DisplayError("cmdAdd_Click", msg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop : Resume
            Case MsgBoxResult.Abort
                Resume L0
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the form instance and its grid stay available for reuse.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Refreshes the query tables of the selected rows one at a time; Refresh(False) runs each
    ''' query in the foreground and waits for it. The status label names the current sheet!address,
    ''' and rows that no longer resolve to a query table are skipped.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Trace("cmdRefresh_Click")
        On Error GoTo L1
        Dim i As Integer
        Dim msg As String
        For i = 0 To dgv1.SelectedRows.Count - 1
            Dim vs As String = CStr(dgv1.SelectedRows(i).Cells.Item(1).Value)
            StatusMsg("Refreshing " + vs + "...")
            Dim qt As Excel.QueryTable = GetQT(vs)
            If qt IsNot Nothing Then
                qt.Refresh(False)
            End If
        Next
        StatusMsg("")
L0:
        On Error Resume Next
        Exit Sub
L1:
        Select Case EV_DisplayError("cmdRefresh_Click", msg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop : Resume
            Case MsgBoxResult.Abort
                Resume L0
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub
    ''' <summary>
    ''' Repaints the form right after setting the label, so the text shows while Excel is busy
    ''' refreshing.
    ''' </summary>
    Private Sub StatusMsg(ByVal vsMsg As String)
        Trace("StatusMsg")
        lblStatus.Text = vsMsg
        DoEvents()
    End Sub
    ''' <summary>
    ''' Unlike Application.DoEvents, this only repaints this form and processes no other queued
    ''' messages.
    ''' </summary>
    Public Sub DoEvents()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Resolves a sheet!address string to the query table whose result range has that address,
    ''' compared without case. Without a ! the active sheet is searched. QueryTables are searched
    ''' first and then, on 2007 or above, ListObjects through GetQT2007. Returns Nothing when
    ''' nothing matches, and passes the searched sheet back through rwsht for cmdRemove's deletion.
    ''' </summary>
    Private Function GetQT(ByVal vsRangeAddress As String, Optional ByRef rwsht As Excel.Worksheet = Nothing) As Excel.QueryTable
        Trace("GetQT")
        On Error GoTo L1

        Dim bFound As Boolean
        Dim rqt As Excel.QueryTable = Nothing

        '--- get a reference to the worksheet- verify it
        '----------------------------------------------------
        ' retrieve reference to sheet name, from grid if possible
        ' if not, use active worksheet.
        Dim vsSheetName As String = ""
        Dim msg As String

        ' For example, Sheet1!$A$1:$C$10 gives the sheet Sheet1 and the address $A$1:$C$10.
        Dim p As Integer = InStr(1, vsRangeAddress, "!")
        If p > 0 Then
            vsSheetName = Microsoft.VisualBasic.Left(vsRangeAddress, p - 1)
            vsRangeAddress = Mid(vsRangeAddress, p + 1)
        End If

        msg = "Getting reference to worksheet..."

        ' Determines the EViews-EXCEL connection and returns the data range
        ' Varied method to get object reference, based on parameters
        ' search thru querytables object to get right one, based on data range's 'Value'

        Dim app As Excel.Application = Globals.ThisAddIn.Application

        Dim rsht As Excel.Worksheet
        If vsSheetName > "" Then
            ' A sheet name that is not in the workbook raises an error here, which reaches the
            ' handler with the worksheet message.
            rsht = app.ActiveWorkbook.Sheets(vsSheetName)
        Else
            '--- resort to using the active sheet
            '---------------------------------------
            rsht = app.ActiveWorkbook.ActiveSheet
        End If
        If rsht Is Nothing Then Exit Function

        ' rwsht is set before the search, so it holds the sheet even when no query table matches.
        rwsht = rsht

        msg = "Searching thru QueryTables collection..."
        Dim rq As Excel.QueryTable = Nothing
        bFound = False

        For Each rq In rsht.QueryTables
            ' Address yields the absolute form such as $A$1:$C$10, the same form AddQTtoGrid
            ' stored, so rows built by LoadMainGrid match.
            If LCase(rq.ResultRange.Address) = LCase(vsRangeAddress) Then
                '-- found it
                rqt = rq
                bFound = True
                Exit For
            End If
        Next

        If bFound = False And IsOffice2007OrAbove() Then
            msg = "Searching thru ListObjects collection..."
            ' rq is passed by reference and is set only on a match.
            If GetQT2007(rsht, vsRangeAddress, rq) Then
                rqt = rq
                bFound = True
            End If
        End If


L0:
        On Error Resume Next
        Return rqt
L1:
        Select Case EV_DisplayError("GetQT", msg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop : Resume
            Case MsgBoxResult.Abort
                Resume L0

            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Function
    ''' <summary>
    ''' Returns True and sets rqt to the first query-backed ListObject whose result range address
    ''' matches without case; otherwise rqt is left untouched.
    ''' </summary>
    Private Function GetQT2007(ByRef rwsht As Excel.Worksheet, ByVal vsRangeAddress As String, ByRef rqt As Excel.QueryTable) As Boolean
        Trace("GetQT2007")
        Dim bFound As Boolean = False
        Dim lo As Excel.ListObject
        For Each lo In rwsht.ListObjects

            If lo.SourceType = Excel.XlListObjectSourceType.xlSrcQuery AndAlso LCase(lo.QueryTable.ResultRange.Address) = LCase(vsRangeAddress) Then
                rqt = lo.QueryTable
                bFound = True
                Exit For
            End If
        Next

        Return bFound
    End Function
    ''' <summary>
    ''' Works like cmdRefresh_Click but goes over every grid row, not only the selected ones.
    ''' </summary>
    Private Sub cmdRefreshAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshAll.Click
        Trace("cmdRefreshAll_Click")
        On Error GoTo L1
        Dim i As Integer
        Dim msg As String
        For i = 0 To dgv1.Rows.Count - 1
            Dim vs As String = CStr(dgv1.Rows(i).Cells.Item(1).Value)
            StatusMsg("Refreshing " + vs + "...")
            Dim qt As Excel.QueryTable = GetQT(vs)
            If qt IsNot Nothing Then
                qt.Refresh(False)
            End If
        Next
        StatusMsg("")
L0:
        On Error Resume Next
        Exit Sub
L1:
        Select Case EV_DisplayError("cmdRefreshAll_Click", msg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop : Resume
            Case MsgBoxResult.Abort
                Resume L0
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub
    ''' <summary>
    ''' Removes the selected entries. For each one the cell data is cleared unless the user chose to
    ''' keep it, the query table is removed through DeleteQT, and the grid row is dropped even when
    ''' no query table was found.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Trace("cmdRemove_Click")
        Dim i As Integer
        Dim msg As String
        Dim rqt As Excel.QueryTable
        Dim rwsht As Excel.Worksheet = Nothing
        On Error GoTo L1
        If dgv1.SelectedRows.Count = 0 Then Exit Sub

        Dim iResp As MsgBoxResult = MsgBox("Clear data as well?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.AbortRetryIgnore, "Confirm")
        ' Cancel leaves everything untouched, and a No answer keeps the cell data and removes only
        ' the query connection.
        If iResp = MsgBoxResult.Cancel Then Exit Sub
        Dim bKeepData As Boolean = False
        If iResp = MsgBoxResult.No Then bKeepData = True

        Dim c As Integer = dgv1.Rows.Count

        Dim rcol As New Collection
        rcol.Clear()
        ' Selected indexes are gathered before any row is removed, and both loops run bottom-up,
        ' so a removal never shifts the index of a row still to be handled.
        For i = c - 1 To 0 Step -1
            If dgv1.Rows(i).Selected Then rcol.Add(i)
        Next

        For i = c - 1 To 0 Step -1
            If IsInColl(CStr(i), rcol) Then
                Dim vs As String = CStr(dgv1.Rows(i).Cells.Item(1).Value)
                ' rwsht comes back from GetQT as the searched sheet, which DeleteQT2007 scans for
                ' the owning ListObject.
                rqt = GetQT(vs, rwsht)
                If rqt IsNot Nothing Then
                    '-- Range needs to be cleared explicitly
                    '-- QueryTable.Delete() seems to delete the ListObject
                    '--     as well, but it doesn't clear out the range.
                    If Not bKeepData Then rqt.ResultRange.Clear()
                    DeleteQT(rwsht, rqt, bKeepData)
                End If
                ' The row is removed even when no query table matched, so stale entries can be
                ' cleared.
                dgv1.Rows.Remove(dgv1.Rows.Item(i))
            End If
        Next

L0:
        On Error Resume Next
        Exit Sub
L1:
        Select Case EV_DisplayError("cmdRemove_Click", msg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop : Resume
            Case MsgBoxResult.Abort
                Resume L0
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Below 2007 the query table is deleted directly and vbKeepData has no effect, so the caller's
    ''' own Clear decides whether the data stays; from 2007 the work goes to DeleteQT2007.
    ''' </summary>
    Public Sub DeleteQT(ByRef rwsht As Excel.Worksheet, ByRef rqt As Excel.QueryTable, Optional ByVal vbKeepData As Boolean = False)
        Trace("DeleteQT")
        If Not IsOffice2007OrAbove() Then
            rqt.Delete()
        Else
            DeleteQT2007(rwsht, rqt, vbKeepData)
        End If
    End Sub
    ''' <summary>
    ''' With vbKeepData, deletes the workbook connection that has a range with the same address and
    ''' sheet name as the query's result range, and leaves the cells. Otherwise deletes the
    ''' ListObject holding the query table or, when none holds it, the query table itself, with
    ''' errors from that last delete suppressed.
    ''' </summary>
    Public Sub DeleteQT2007(ByRef rwsht As Excel.Worksheet, ByRef rqt As Excel.QueryTable, Optional ByVal vbKeepData As Boolean = False)
        Trace("DeleteQT2007")
        Dim bFound As Boolean = False
        Dim i As Integer
        Dim j As Integer
        If vbKeepData Then '-- delete connection, but not the data range
            Dim app As Excel.Application = Globals.ThisAddIn.Application
            Dim wbk As Excel.Workbook = app.ActiveWorkbook
            For i = 1 To wbk.Connections.Count
                For j = 1 To wbk.Connections(i).Ranges.Count
                    ' Only the first connection whose range (sheet and address) matches is deleted.
                    ' If none matches, nothing is deleted.
                    If wbk.Connections(i).Ranges(j).Address = rqt.ResultRange.Address AndAlso wbk.Connections(i).Ranges(j).Worksheet.Name = rqt.ResultRange.Worksheet.Name Then
                        bFound = True
                        wbk.Connections(i).Delete()
                        Exit Sub
                    End If
                Next
            Next
            Exit Sub
        End If
        '------------------------------------------------
        ' This will also delete the Querytable!
        Dim lo As Excel.ListObject
        For Each lo In rwsht.ListObjects
            ' The owner is matched by object identity with Is, not by address.
            If lo.SourceType = Excel.XlListObjectSourceType.xlSrcQuery AndAlso lo.QueryTable Is rqt Then
                bFound = True
                lo.Delete()
                Exit For
            End If
        Next

        If Not bFound Then
            On Error Resume Next
            rqt.Delete()
        End If
    End Sub
    ''' <summary>
    ''' Flips RefreshOnFileOpen of the row's query table and keeps the LINK cell and the button
    ''' caption in step: after linking the cell reads Y and the button offers Unlink. An index out
    ''' of range, or a row with no matching query table, changes nothing.
    ''' </summary>
    Private Sub Toggle(ByVal viListIndex As Integer)
        Trace("Toggle")
        If viListIndex < 0 Or viListIndex >= dgv1.Rows.Count Then Exit Sub
        Dim vsRangeAddress As String = CStr(dgv1.Rows(viListIndex).Cells.Item(1).Value)
        Dim qt As Excel.QueryTable = GetQT(vsRangeAddress)
        If qt IsNot Nothing Then
            If qt.RefreshOnFileOpen Then
                qt.RefreshOnFileOpen = False
                dgv1.Rows(viListIndex).Cells(0).Value = ""
                cmdToggle.Text = "Link"
            Else
                qt.RefreshOnFileOpen = True
                dgv1.Rows(viListIndex).Cells(0).Value = "Y"
                cmdToggle.Text = "Unlink"
            End If
        End If
    End Sub
    Private Sub cmdToggle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdToggle.Click
        Trace("cmdToggle_Click")
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Toggle(dgv1.SelectedRows(0).Index)
    End Sub

    Private Sub cmdSetAllLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetAllLink.Click
        Trace("cmdSetAllLink_Click")
        Dim i As Integer
        For i = 0 To dgv1.Rows.Count - 1
            ' Toggle flips the setting, so only rows not yet Y are passed to it; a row whose query
            ' table is gone stays unchanged.
            If dgv1.Rows(i).Cells.Item(0).Value <> "Y" Then
                Toggle(i)
            End If
        Next
    End Sub

    Private Sub cmdSetNoneLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetNoneLink.Click
        Trace("cmdSetNoneLink_Click")
        Dim i As Integer
        For i = 0 To dgv1.Rows.Count - 1
            ' Only rows marked Y are flipped, which leaves every resolvable row unlinked.
            If dgv1.Rows(i).Cells.Item(0).Value = "Y" Then
                Toggle(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Toggles the first selected row, not the row in e.RowIndex.
    ''' </summary>
    Private Sub dgv1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv1.CellDoubleClick
        Trace("dgv1_CellDoubleClick")
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Toggle(dgv1.SelectedRows(0).Index)
    End Sub

    ''' <summary>
    ''' Sets the toggle caption from the first selected row's LINK cell, then activates that row's
    ''' sheet in Excel and selects its range. A row without a sheet name only updates the button.
    ''' </summary>
    Private Sub dgv1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.SelectionChanged
        Trace("dgv1_SelectionChanged")
        If dgv1.SelectedRows.Count = 0 Then
            cmdToggle.Enabled = False
            Exit Sub
        End If
        Dim iIndex As Integer = dgv1.SelectedRows(0).Index
        Dim vsLink As String = CStr(dgv1.Rows(iIndex).Cells(0).Value)
        cmdToggle.Enabled = True
        If vsLink = "Y" Then
            '-- Choose to toggle to link off (to make it non-linked)
            cmdToggle.Text = "Unlink"
        Else
            '-- Choose to toggle to link on (make it linked)
            cmdToggle.Text = "Link"
        End If
        Dim vsSheet As String = ""
        Dim vs As String = CStr(dgv1.Rows(iIndex).Cells(1).Value)

        Dim p As Integer = InStr(1, vs, "!")
        If p > 0 Then
            vsSheet = Microsoft.VisualBasic.Left(vs, p - 1)
            vs = Mid(vs, p + 1)
        End If


        Dim app As Excel.Application = Globals.ThisAddIn.Application
        If vsSheet > "" Then
            Dim rsht As Excel.Worksheet = app.ActiveWorkbook.Sheets(vsSheet)
            ' Activate is skipped when the sheet is already active.
            If app.ActiveSheet Is rsht Then
                '-- already active, do nothing
            Else
                rsht.Activate()
            End If
            Dim rng As Excel.Range
            rng = rsht.Range(vs)
            rng.Select()
            ' Show scrolls the Excel window until the selected range is visible.
            rng.Show()
        End If
    End Sub
End Class
