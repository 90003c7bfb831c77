' Lists the query tables in the active workbook in a three-column grid and lets the user refresh
' them, remove them, or switch their refresh-on-open flag. LoadMainGrid scans every worksheet's
' QueryTables collection and, on newer Office, its query-backed ListObjects, and adds each
' qualifying table to the grid through AddQTtoGrid. Column 1 holds the text "Sheet!Address". Every
' later action uses it as the key: GetQT parses it back into a worksheet and matches the
' result-range address, first among the sheet-level query tables and then among the ListObjects.
' Column 0 shows "Y" when RefreshOnFileOpen is set, and Toggle keeps that cell and the workbook in
' step. Most procedures pass errors to EV_DisplayError, and its Retry, Abort or Ignore answer
' decides where execution resumes.
Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel

Public Class frmManage

#Region " LOAD "

    ''' <summary>
    ''' Rebuilds the grid from scratch on each call. Returns False when no workbook is open, or when
    ''' the error handler aborts before the scan finishes.
    ''' </summary>
    Public Function LoadMainGrid() As Boolean
        Trace("LoadMainGrid")
        On Error GoTo ErrHandler

        Dim ThisMsg As String
        LoadMainGrid = False

        ' Column order must match the ThisRow layout in AddQTtoGrid. Rows are cleared so that
        ' reloading after an add does not duplicate entries.
        dgv1.ColumnCount = 3
        With dgv1
            .Columns(0).Name = "LINK"
            .Columns(1).Name = "RANGE"
            .Columns(2).Name = "FILE"
            .Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            .Rows.Clear()
        End With


        Dim eA As Excel.Application = Globals.ThisAddIn.Application
        Dim EVb As Excel.Workbook
        Dim EVs As Excel.Worksheet
        Dim EVqt As Excel.QueryTable


        EVb = eA.ActiveWorkbook
        If EVb Is Nothing Then
            MsgBox("No workbook has been opened.", MsgBoxStyle.Critical, "Error")
            Exit Function
        End If

        ' ThisMsg is only context text handed to EV_DisplayError, so a failure can report which
        ' stage it was in.
        For Each EVs In EVb.Worksheets
            ThisMsg = "checking querytable objects..."
            For Each EVqt In EVs.QueryTables
                If IsEViewsQT(EVqt) Then Me.AddQTtoGrid(EVqt)
            Next EVqt

            ThisMsg = "checking 2007 listobjects..."
            ' Query tables that belong to list objects are reached through the sheet's ListObjects
            ' collection, which FindQTInList scans.
            If IsOffice2007OrAbove() Then
                Call FindQTInList(EVs)
            End If
        Next EVs

        ' Sized after all rows exist so the widths fit the actual content.
        dgv1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        LoadMainGrid = True

ExitProc:
        On Error Resume Next
        Exit Function

' Retry breaks into the debugger with Stop and then re-runs the failing line, Abort leaves through
' ExitProc, and Ignore continues at the line after the failure.
ErrHandler:
        Select Case EV_DisplayError("LoadMainGrid", ThisMsg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume ExitProc
            Case MsgBoxResult.Ignore
                Resume Next
        End Select

    End Function

    ''' <summary>
    ''' Builds one grid row: "Y" or empty for RefreshOnFileOpen, the sheet-qualified result range,
    ''' and the file path taken from the connection string. If the connection string has no Path
    ''' entry, the whole string is used as the path.
    ''' </summary>
    Public Sub AddQTtoGrid(ByRef rqt As Excel.QueryTable)
        Trace("AddQTtoGrid")
        On Error GoTo ErrHandler

        Dim ThisMsg, sLink, sRange, connStr, sName, sPath As String

        connStr = rqt.Connection

        sLink = ""
        If rqt.RefreshOnFileOpen = True Then sLink = "Y"

        ' With default arguments Address returns absolute A1 form such as "$A$1:$C$10". GetQT
        ' compares against this same form when it looks the table up again.
        sRange = rqt.ResultRange.Address(, , Excel.XlReferenceStyle.xlA1)
        sName = rqt.ResultRange.Worksheet.Name
        sPath = connStr

        'Modification 1/28/2008
        Dim ParsedConnStr() As String = Split(connStr, ";")
        ' Scans the semicolon-separated "key=value" pairs. For example, "A=1; Path = ""C:\d\x"""
        ' yields C:\d\x.
        Dim iLoop As Integer
        For iLoop = LBound(ParsedConnStr) To UBound(ParsedConnStr)
            Dim TestStr As String = Trim(ParsedConnStr(iLoop))
            ' Segments without "=" give iPos 0 and are skipped. Only the first "=" splits the
            ' pair, so a value may itself contain "=".
            Dim iPos As Integer = InStr(1, TestStr, "=")
            If iPos > 0 Then
                Dim LeftStr As String = Trim(Strings.Left(TestStr, iPos - 1))
                Dim RightStr As String = Trim(Mid(TestStr, iPos + 1))

                ' The key match ignores case and surrounding spaces. Because of Exit For, only the
                ' first Path entry is used.
                If LCase(LeftStr) = "path" Then
                    sPath = RightStr
                    ' Removes exactly one pair of enclosing double quotes, and only when both ends
                    ' have one.
                    If (Strings.Left(sPath, 1) = """" And Strings.Right(sPath, 1) = """") Then
                        sPath = Mid(sPath, 2, Len(sPath) - 2)
                    End If
                    Exit For ' We found PATH, so we Exit For loop
                End If
            End If
        Next iLoop

        ' End modification 1/28/2008

        Dim ThisRow(2) As String

        ThisRow(0) = sLink
        ' The "Sheet!Range" text is what GetQT, Toggle and dgv1_SelectionChanged split at the
        ' first "!".
        ThisRow(1) = sName & "!" & sRange
        ThisRow(2) = sPath

        dgv1.Rows.Add(ThisRow)

ExitProc:
        On Error Resume Next
        Exit Sub

ErrHandler:
        Select Case EV_DisplayError("AddQTtoGrid", ThisMsg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume ExitProc
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Only list objects whose source is a query have a QueryTable, so other kinds are skipped
    ''' before QueryTable is read.
    ''' </summary>
    Private Sub FindQTInList(ByRef rwsht As Excel.Worksheet)
        Trace("FindQTInList")

        Dim eLO As Excel.ListObject
        Dim eQT As Excel.QueryTable

        For Each eLO In rwsht.ListObjects
            If eLO.SourceType <> Excel.XlListObjectSourceType.xlSrcQuery Then Continue For
            eQT = eLO.QueryTable
            If IsEViewsQT(eQT) Then
                AddQTtoGrid(eLO.QueryTable)
            End If
        Next eLO

    End Sub

    ''' <summary>
    ''' Hides this form while frmGetData runs. If Browse returns False, nothing is added. Otherwise
    ''' the dialog runs with fetch and link turned off, and the grid is reloaded so the new query
    ''' appears.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Trace("cmdAdd_Click")
        On Error GoTo ErrHandler

        Dim ThisMsg As String

        Hide()
        mfrmGD = New frmGetData

        If mfrmGD.Browse = False Then
            GoTo ExitProc
        End If

        mfrmGD.mbFetch = False
        mfrmGD.mbLink = False
        mfrmGD.ShowDialog()

        LoadMainGrid()

' Every path, including cancel and abort, ends here, so the shared mfrmGD field is released and
' this form is shown again.
ExitProc:

        On Error Resume Next
        mfrmGD = Nothing

        'Added 05/15/2013
        Show()

        Exit Sub

ErrHandler:

        Select Case EV_DisplayError("cmdAdd_Click", ThisMsg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume ExitProc
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

#End Region

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        'Simply hide the manage files form, it does not need
        'to be disposed
        Me.Hide()
    End Sub

#Region " REFRESH "

    ''' <summary>
    ''' Each selected row's address is resolved again through GetQT, so rows whose table can no
    ''' longer be found are skipped.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Trace("cmdRefresh_Click")
        On Error GoTo ErrHandler

        Dim ThisMsg As String

        Dim eQT As Excel.QueryTable
        Dim sAddr As String

        Dim I As Integer
        For I = 0 To dgv1.SelectedRows.Count - 1
            sAddr = dgv1.SelectedRows.Item(I).Cells(1).Value
            StatusMsg("Refreshing " & sAddr & "...")

            eQT = GetQT(sAddr)
            If Not eQT Is Nothing Then
                ' A False argument turns off background refresh, so the call finishes before the
                ' next row's status message is shown.
                eQT.Refresh(False)
            End If
        Next

        StatusMsg("")

ExitProc:

        On Error Resume Next
        Exit Sub

ErrHandler:
        Select Case EV_DisplayError("cmdRefresh_Click", ThisMsg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume ExitProc
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Repaints the form after setting the label, so the message is visible before a blocking
    ''' refresh starts.
    ''' </summary>
    Private Sub StatusMsg(ByVal vsMsg As String)
        Trace("StatusMsg")
        lblStatus.Text = vsMsg
        DoEvents()
    End Sub

    ''' <summary>
    ''' Only repaints this form through Me.Refresh; no other window messages are processed.
    ''' </summary>
    Public Sub DoEvents()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Splits the address at the first "!". For example, "Data!$B$2:$D$40" gives sheet "Data" and
    ''' range "$B$2:$D$40"; with no "!", the active sheet is used. The sheet is also returned
    ''' through rwsht for callers that need it, and the function returns Nothing when no table
    ''' matches.
    ''' </summary>
    Private Function GetQT(ByVal vsRangeAddress As String, Optional ByRef rwsht As Excel.Worksheet = Nothing) As Excel.QueryTable
        Trace("GetQT")
        On Error GoTo ErrHandler

        '===============================================================================
        '2007 fix to account for listobject support of querytables (replacing cellstyle,
        'i.e. sheet level querytable collection)

        'Algorithm (based on the progam's sequence of action):

        '1) Check for address match at the 'old' sheet-level querytable collection

        '2) Check for address 'match' within the listobject (loop thru all list objects and their
        'associated querytable addresses), calls GetQT2007
        '===============================================================================

        Dim ThisMsg As String

        Dim sSheetName As String
        GetQT = Nothing

        Dim iPos As Integer

        sSheetName = ""
        iPos = InStr(1, vsRangeAddress, "!")
        If iPos > 0 Then
            sSheetName = Strings.Left(vsRangeAddress, iPos - 1)
            vsRangeAddress = Mid(vsRangeAddress, iPos + 1)
        End If

        ThisMsg = "Getting reference to worksheet..."

        ' A comparison with "" is True only for a non-empty sheet name.
        If sSheetName > "" Then
            rwsht = CType(Globals.ThisAddIn.Application.ActiveWorkbook.Sheets(sSheetName), Microsoft.Office.Interop.Excel.Worksheet)

        Else
            'Use the add-in's application object to get the active sheet
            rwsht = CType(Globals.ThisAddIn.Application.ActiveWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

        End If

        If rwsht Is Nothing Then GoTo ExitProc


        '1) CHECK 2007 COMPATIBILITY (EXCEL 2003 LEGACY ADDRESSING)

        ThisMsg = "Searching thru QueryTables collection..."
        Dim eQT As Excel.QueryTable = Nothing
        Dim bFnd As Boolean = False

        ' The address match ignores case, and the first matching legacy query table wins.
        For Each eQT In rwsht.QueryTables
            If LCase(eQT.ResultRange.Address(, , Excel.XlReferenceStyle.xlA1)) = LCase(vsRangeAddress) Then
                GetQT = eQT
                bFnd = True
                Exit For
            End If
        Next eQT

        '2) CHECK 2007 COMPLEX (LISTOBJECT/CELLSTYLES)
        If bFnd = False And IsOffice2007OrAbove() Then
            ' List objects are searched only when the legacy collection gave no match and Office
            ' is new enough to have them.
            ThisMsg = "Searching thru ListObjects collection..."
            'Use 2007 if no success
            If GetQT2007(rwsht, vsRangeAddress, eQT) = True Then
                GetQT = eQT
                bFnd = True
            End If
        End If

ExitProc:
        On Error Resume Next
        Exit Function

ErrHandler:
        Select Case EV_DisplayError("GetQT", ThisMsg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume ExitProc
            Case MsgBoxResult.Ignore
                Resume Next
        End Select

    End Function

    ''' <summary>
    ''' AndAlso makes sure QueryTable is read only on query-sourced list objects. rqt is assigned
    ''' only on a match, which is also the only case that returns True.
    ''' </summary>
    Private Function GetQT2007(ByRef rwsht As Excel.Worksheet, ByVal vsRangeAddress As String, ByRef rqt As Excel.QueryTable) As Boolean
        Trace("GetQT2007")

        Dim eLO As Excel.ListObject
        GetQT2007 = False

        For Each eLO In rwsht.ListObjects
            If eLO.SourceType = Excel.XlListObjectSourceType.xlSrcQuery AndAlso LCase(eLO.QueryTable.ResultRange.Address(, , Excel.XlReferenceStyle.xlA1)) = LCase(vsRangeAddress) Then
                rqt = eLO.QueryTable
                GetQT2007 = True
                Exit For
            End If
        Next eLO
    End Function

    ''' <summary>
    ''' Works like cmdRefresh_Click but goes through every grid row rather than only the selected
    ''' ones.
    ''' </summary>
    Private Sub cmdRefreshAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshAll.Click
        Trace("cmdRefreshAll_Click")
        On Error GoTo ErrHandler

        Dim ThisMsg As String

        Dim eQT As Excel.QueryTable
        Dim sAddr As String

        Dim I As Integer
        For I = 0 To dgv1.Rows.Count - 1
            sAddr = dgv1.Rows.Item(I).Cells(1).Value
            StatusMsg("Refreshing " & sAddr & "...")

            eQT = GetQT(sAddr)
            If Not eQT Is Nothing Then
                eQT.Refresh(False)
            End If
        Next

        StatusMsg("")

ExitProc:
        On Error Resume Next
        Exit Sub

ErrHandler:
        Select Case EV_DisplayError("cmdRefreshAll_Click", ThisMsg, Err.Description, Err.Number)
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume ExitProc
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

#End Region

#Region " REMOVE "

    ''' <summary>
    ''' Yes clears the result cells and removes the query, No keeps the cells and removes only the
    ''' link (bKeep), and Cancel does nothing. DefaultButton2 makes No the default answer.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Trace("cmdRemove_Click")

        Dim ThisMsg As String
        Dim eQT As Excel.QueryTable
        Dim sAddr As String
        Dim iRowIndex As Integer
        Dim rwsht As Excel.Worksheet = Nothing
        Dim eColl As Collection

        On Error GoTo ErrHandler

        If dgv1.SelectedRows.Count = 0 Then Exit Sub

        Dim vbAns As MsgBoxResult
        vbAns = MsgBox("Clear data as well?", CType(MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel + _
                       MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Confirm")

        If vbAns = MsgBoxResult.Cancel Then GoTo ExitProc

        Dim bKeep As Boolean
        bKeep = False
        If vbAns = MsgBoxResult.No Then
            'Keep data, that is, delete connection to EViews only
            bKeep = True
        End If

        Dim iCount As Integer
        iCount = dgv1.Rows.Count

        'Delete highest to lowest order of index (zero-based) rows to remove from datagridview
        ' Create new element eColl of type Microsoft.VisualBasic.Collection
        eColl = New Microsoft.VisualBasic.Collection
        eColl.Clear()

        ' Selected row indexes are collected from highest to lowest before any row is removed.
        For iRowIndex = iCount - 1 To 0 Step -1
            If dgv1.Rows.Item(iRowIndex).Selected Then
                eColl.Add(iRowIndex) ' create from user selection
            End If
        Next

        'Once list of indexes selected by user has been built in eColl, remove rows
        For iRowIndex = iCount - 1 To 0 Step -1 ' we start with the highest index
            If IsInColl(CStr(iRowIndex), eColl) Then

                    'Get sAddr from datagridview
                    sAddr = dgv1.Rows.Item(iRowIndex).Cells(1).Value


                    'Get query table object from workbook
                    eQT = GetQT(sAddr, rwsht)
                    ' If the query table is not found, only the grid row is removed and the
                    ' workbook is left untouched.
                    If Not eQT Is Nothing Then
                        ' Clearing happens before DeleteQT, while eQT still has a result range to
                        ' clear.
                        If bKeep = False Then eQT.ResultRange.Clear()
                        DeleteQT(rwsht, eQT, bKeep)
                    End If

                dgv1.Rows.Remove(dgv1.Rows.Item(iRowIndex))
            End If
        Next


ExitProc:
        On Error Resume Next
        Exit Sub

ErrHandler:
        Dim enumDisplay As MsgBoxResult
        enumDisplay = (EV_DisplayError("cmdRemove_Click", ThisMsg, Err.Description, Err.Number))
        Select Case enumDisplay
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume ExitProc
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

    ''' <summary>
    ''' Older Office deletes the query table directly. Newer Office hands off to DeleteQT2007 with
    ''' the keep flag. rwsht must be the sheet that holds rqt, because its ListObjects are searched.
    ''' </summary>
    Public Sub DeleteQT(ByRef rwsht As Excel.Worksheet, ByRef rqt As Excel.QueryTable, Optional ByVal vbKeepData As Boolean = False)
        Trace("DeleteQT")
        '==================================================================================
        'Purpose: Accomodate 2007 listobjects, deletion is handled differently as per
        '         in-place
        '==================================================================================
        If Not IsOffice2007OrAbove() Then
            'delete call under 2003
            rqt.Delete()
            Exit Sub
        End If

        'Call 2007 version
        DeleteQT2007(rwsht, rqt, vbKeepData)

    End Sub

    ''' <summary>
    ''' With vbKeepData, this deletes the workbook connection whose sheet and range address match the
    ''' query's result range, and the cells stay. Without it, the whole list object that holds the
    ''' query is deleted. If neither is found, the query table itself is deleted, and any error from
    ''' that is suppressed.
    ''' </summary>
    Public Sub DeleteQT2007(ByRef rwsht As Excel.Worksheet, ByRef rqt As Excel.QueryTable, Optional ByVal vbKeepData As Boolean = False)
        Trace("DeleteQT2007")

        Dim eLO As Excel.ListObject
        Dim bFnd As Boolean


        bFnd = False

        ' To keep data, the matching workbook connection is deleted instead of the table.
        ' Connections and their Ranges are 1-based.
        If vbKeepData Then
            Dim exlApp As Excel.Application = Globals.ThisAddIn.Application

            Dim exlbk As Excel.Workbook
            exlbk = exlApp.ActiveWorkbook
            Dim iXr, iC As Integer
            ' A connection matches only when both its range address and its sheet name equal those
            ' of the query's result range. Unlike GetQT, this comparison is case-sensitive.
            For iC = 1 To exlbk.Connections.Count
                For iXr = 1 To exlbk.Connections.Item(iC).Ranges.Count
                    '=================================================================================
                    'Won't find in Excel 2003 legacy qt compatibility mode for now not supported
                    If exlbk.Connections.Item(iC).Ranges.Item(iXr).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1) = _
                            rqt.ResultRange.Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1) AndAlso _
                            exlbk.Connections.Item(iC).Ranges.Item(iXr).Worksheet.Name = rqt.ResultRange.Worksheet.Name Then
                        ' Exit Sub after the first match means at most one connection is deleted,
                        ' and the fallback below is skipped.
                        bFnd = True
                        exlbk.Connections.Item(iC).Delete()
                        '=================================================================================
                        Exit Sub
                    End If
                Next iXr
            Next iC

        Else
            ' The test uses object identity (Is) against rqt, so only the list object that owns
            ' this exact query table is deleted.
            For Each eLO In rwsht.ListObjects
                If eLO.SourceType = Excel.XlListObjectSourceType.xlSrcQuery AndAlso eLO.QueryTable Is rqt Then
                    bFnd = True
                    eLO.Delete()
                    Exit For
                End If
            Next eLO
        End If

        ' Runs only when no connection or list object matched. On Error Resume Next suppresses any
        ' failure of the direct delete.
        If Not bFnd Then
            On Error Resume Next
            rqt.Delete()
        End If
    End Sub

    ''' <summary>
    ''' Out-of-range indexes are ignored. Otherwise the workbook's RefreshOnFileOpen flag is
    ''' flipped, and the "Y" cell and button caption are updated to match; if the table is not
    ''' found, nothing changes.
    ''' </summary>
    Private Sub Toggle(ByVal viListIndex As Integer)
        Trace("Toggle")
        Dim sAddr As String
        Dim eQT As Excel.QueryTable
        Dim eWSht As Excel.Worksheet

        If viListIndex < 0 Or viListIndex >= dgv1.Rows.Count Then Exit Sub

        sAddr = dgv1.Rows.Item(viListIndex).Cells(1).Value
        ' eWSht only receives the resolved sheet; Toggle does not use it afterwards.
        eQT = GetQT(sAddr, eWSht)

        If Not eQT Is Nothing Then
            If eQT.RefreshOnFileOpen = True Then
                eQT.RefreshOnFileOpen = False
                dgv1.Rows(viListIndex).Cells(0).Value = ""
                cmdToggle.Text = "Link"
            Else
                eQT.RefreshOnFileOpen = True
                dgv1.Rows(viListIndex).Cells(0).Value = "Y"
                cmdToggle.Text = "Unlink"
            End If

        End If

    End Sub

    Private Sub cmdToggle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdToggle.Click
        Trace("cmdToggle_Click")
        If dgv1.SelectedRows.Count = 0 Then Exit Sub

        Dim viIndex As Integer
        ' With several rows selected, only the first entry in SelectedRows is toggled.
        viIndex = dgv1.SelectedRows.Item(0).Index

        Toggle(viIndex)

    End Sub

    ''' <summary>
    ''' Chooses rows from the column 0 text rather than from the workbook, so it depends on the grid
    ''' reflecting the current RefreshOnFileOpen state.
    ''' </summary>
    Private Sub cmdSetAllLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetAllLink.Click
        Trace("cmdSetAllLink_Click")
        Dim I As Integer
        For I = 0 To dgv1.Rows.Count - 1
            If dgv1.Rows(I).Cells(0).Value <> "Y" Then
                Toggle(I)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Toggles only rows currently showing "Y", which turns every link off.
    ''' </summary>
    Private Sub cmdSetNoneLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetNoneLink.Click
        Trace("cmdSetNoneLink_Click")
        Dim I As Integer
        For I = 0 To dgv1.Rows.Count - 1
            If dgv1.Rows(I).Cells(0).Value = "Y" Then
                Toggle(I)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Acts on the first selected row rather than on the row given in e.RowIndex.
    ''' </summary>
    Private Sub dgv1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgv1.CellDoubleClick
        Trace("dgv1_CellDoubleClick")
        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        Toggle(dgv1.SelectedRows.Item(0).Index)
    End Sub

#End Region

    ''' <summary>
    ''' Sets the toggle button from the selected row's "Y" cell. It then activates that row's sheet
    ''' and selects its range so the user can see the data.
    ''' </summary>
    Private Sub dgv1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgv1.SelectionChanged
        Trace("dgv1_SelectionChanged")

        Dim sSheet, sRng As String

        sSheet = ""

        If dgv1.SelectedRows.Count = 0 Then
            cmdToggle.Enabled = False
            Exit Sub
        End If

        ' Only the first selected row drives the button caption and the navigation.
        Dim i As Integer = dgv1.SelectedRows.Item(0).Index
        Dim s As String = dgv1.Rows(i).Cells(0).Value
        cmdToggle.Enabled = True
        If s = "Y" Then
            cmdToggle.Text = "Unlink"
        Else
            cmdToggle.Text = "Link"
        End If

        sRng = dgv1.Rows(i).Cells(1).Value

        Dim iPos As Integer
        iPos = InStr(1, sRng, "!")
        ' A value without "!" leaves sSheet empty, so the navigation below is skipped.
        If iPos > 0 Then
            sSheet = Strings.Left(sRng, iPos - 1)
            sRng = Mid(sRng, iPos + 1)
        End If

        Dim xlapp As Excel.Application = Globals.ThisAddIn.Application

        If sSheet > "" Then
            Dim xlsht As Excel.Worksheet = CType(xlapp.ActiveWorkbook.Sheets(sSheet), Excel.Worksheet)

            ' The sheet is activated only when it is not already active.
            If xlapp.ActiveSheet Is xlsht Then
            Else
                'Note activating the sheet results in cascade deactivation of 
                'the main Excel spreadsheet, need to redisplay the main form
                xlsht.Activate()
            End If
            ' The stored range is absolute A1 text, so it can be passed straight to Range.
            Dim xlr As Excel.Range = xlsht.Range(sRng)
            xlr.Select()

            ' Show scrolls the window so the selected range is in view.
            xlr.Show()
            Exit Sub
        End If

    End Sub
End Class
