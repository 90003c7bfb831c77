Imports System
Imports System.Data
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports SUtil = System.IO
Imports DW = System.Data
Imports THREAD = System.Threading
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Excel
Imports Excel = Microsoft.Office.Interop.Excel


''' <summary>
''' Shared state for a data load: mdrdr holds the open reader, and mbInThread and mbCancelThread
''' coordinate a running load with the Get Data dialog.
''' </summary>
Module modEV_OLEDB

    Public Const gbDebug As Boolean = True
    Public mfrmGD As frmGetData

    Public mdrdr As System.Data.Common.DbDataReader
    Public mbCancelThread As Boolean
    Public mbInThread As Boolean
    Public mdFrequencies As Dictionary(Of String, String)

    ''' <summary>
    ''' %TYPECONDITION% is a placeholder and must be replaced before the command is sent.
    ''' </summary>
    Public Const ALL_STRING As String = "<meta> select name, type, freq, start, end, description where %TYPECONDITION% order by name"


    'Get the Get data dialog box.
    Public Sub EV_GetData()

        Trace("EV_GetData")
        Dim sLoc As String
        On Error GoTo ErrHandler

        ' A new form is created for each call and released in CleanUp.
        mfrmGD = New frmGetData
        sLoc = "Displaying Open File dialog..."
        If (mfrmGD.Browse() = False) Then
            GoTo CleanUp
        End If

        mfrmGD.mbFetch = False
        mfrmGD.mbLink = False  'Fetch and Link are only options in EViews.

        sLoc = "Displaying Get EViews Data dialog..."
        mfrmGD.ShowDialog()

CleanUp:
        On Error Resume Next
        mfrmGD = Nothing

        Exit Sub

ErrHandler:
        ' Retry stops in the debugger and re-runs the failing statement. Abort goes to CleanUp,
        ' and Ignore continues with the next statement.
        Select Case (EV_DisplayError("EV_GetData", sLoc, Err.Description, Err.Number))
            Case MsgBoxResult.Retry
                Stop
                Resume
            Case MsgBoxResult.Abort
                Resume CleanUp
            Case MsgBoxResult.Ignore
                Resume Next
        End Select

    End Sub


    Function EV_DisplayError(ByVal vsMethod As String, ByVal vsStatus As String, ByVal vsErrDescription As String, _
                    ByVal viErrNumber As Long) As MsgBoxResult

        Trace("EV_DisplayError")
        Return (MsgBox(vsErrDescription & vbCrLf & "(" & vsMethod & ": " & vsStatus & ")", vbAbortRetryIgnore Or vbCritical, "Error"))


    End Function

    ''' <summary>
    ''' mdrdr must already be on its first row, because the loop handles the current row before
    ''' calling Read. A call made while a load is running returns at once. CleanUp closes the reader
    ''' and connection and re-enables the buttons.
    ''' </summary>
    Public Sub EV_LoadMainAsync()

        Trace("LoadMainAsync")
        Dim sLoc As String
        Dim s As String
        Dim bAdd As Boolean
        Dim iFreq As Integer
        Dim iStart As Integer
        Dim iEnd As Integer
        Dim i As Integer
        Dim sTest As String
        Dim row As Integer
        Dim j As Integer
        Dim sFilter As String

        On Error GoTo ErrHandler

        If (mbInThread) Then
            Return
        End If
        mbInThread = True

        If (mbCancelThread) Then
            GoTo ShowResult
        End If

        s = ""
        iFreq = -1
        iStart = -1
        iEnd = -1

        ' Columns are found by name, ignoring case. A missing column leaves -1, which never
        ' matches a field index, so its blanking is skipped; a missing FREQ also turns off the
        ' filter.
        For i = 0 To mdrdr.FieldCount - 1
            sTest = VB.UCase$(mdrdr.GetName(i))
            If (sTest = "FREQ") Then
                iFreq = i
            ElseIf (sTest = "START") Then
                iStart = i
            ElseIf (sTest = "END") Then
                iEnd = i
            End If
        Next

        mfrmGD.DataGridView1.Rows.Clear()

        row = 0
        j = row

        ' With the dropdown hidden, every row passes.
        If mfrmGD.ddlFreqFilter.Visible Then
            Dim sf As String = GetFreqCode(mfrmGD.ddlFreqFilter.SelectedItem)  'convert spoken text into EViews single letter code
            sFilter = sf
        Else
            sFilter = "All"
        End If

        mfrmGD.miMaxWidth = 0

        Do

            bAdd = True  'freqs only included if equal their exact code
            If mfrmGD.ddlFreqFilter.Visible And iFreq > -1 Then
                ' Only the code before "(" is compared, ignoring case, so "Q(3-5)" matches filter
                ' "Q".
                s = VB.UCase$(VB.Trim(mdrdr("freq")))  'will be the "A(x)" string, where "A" is the actual frequency code
                If (sFilter <> "All") Then
                    Dim sFilter0 As String = VB.LCase(sFilter)
                    Dim s1 As String = VB.LCase(ExtractFreq(s))

                    If (sFilter0 <> s1) Then
                        bAdd = False    'Do NOT add the row, because its not the right frequency type.
                    End If
                Else
                    'bypass check
                End If
            End If

            If bAdd And mfrmGD IsNot Nothing Then
                mfrmGD.AddFreq(s)  'add "q(3-5)" to list of frequencies
                Dim sCols(mdrdr.FieldCount - 1) As String
                For i = 0 To mdrdr.FieldCount - 1

                    ' Every field is read with GetString, so the provider must return text for all
                    ' columns.
                    sCols(i) = mdrdr.GetString(i)

                    Select Case (i)
                        Case iFreq
                            'clear the "?" frequency entry
                            If sCols(i) = "?" Then
                                sCols(i) = ""
                            End If

                        Case iStart, iEnd
                            'remove the meta . end dates.
                            If sCols(i) = "." Then
                                sCols(i) = ""
                            End If
                    End Select
                Next
                mfrmGD.DataGridView1.Rows.Add(sCols)
                j += 1
            End If

            ' Cancel is checked after the current row is added, so that row is kept.
            If mbCancelThread Then
                Exit Do
            End If
        Loop While (mdrdr.Read())

ShowResult:
        If (mfrmGD IsNot Nothing) Then
            If mbCancelThread Then
                mfrmGD.ShowStatus("Stopped.")
            Else
                ' Counts the grid rows, which are the rows left after filtering.
                If mfrmGD.DataGridView1.RowCount = 1 Then
                    mfrmGD.ShowStatus("Found 1 object.")
                Else
                    mfrmGD.ShowStatus("Found " & CStr(mfrmGD.DataGridView1.RowCount) & " objects.")
                End If
            End If
        End If

        mfrmGD.ToggleNameWidth()


' Errors here are ignored so each reset step still runs.
CleanUp:
        On Error Resume Next

        mbInThread = False


        mdrdr.Close()
        mdrdr = Nothing

        If (mfrmGD IsNot Nothing) Then
            mfrmGD.CloseConn()
            mfrmGD.SetButtonsEnabled(True)
        End If

        Exit Sub

ErrHandler:
        Select Case (EV_DisplayError("LoadMainAsync", sLoc, Err.Description, Err.Number))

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
    ''' Inserts an OLE DB list object at rng on the active sheet, sets cmd as its table command and
    ''' refreshes it. Errors caught by ErrHandler are returned as their description text. On success
    ''' the result is "". addAsLink only sets RefreshOnFileOpen.
    ''' </summary>
    Public Function EV_AddQueryToRange(ByVal cs As String, ByVal cmd As String, ByRef rng As Excel.Range, ByVal fn As String, Optional ByVal addAsLink As Boolean = True) As String

        Trace("EV_AddQueryToRange")
        On Error GoTo ErrHandler

        Dim sErr As String = ""
        Dim xlApp As Excel.Application = Globals.ThisAddIn.Application

        xlApp.Cursor = Excel.XlMousePointer.xlWait


        'Create a connection with which to communicate with EViews OLE DB provider and then insert it into the existing workbook.
        Dim sheet As Excel.Worksheet = xlApp.ActiveSheet

        ' Excel needs the "OLEDB;" prefix to treat cs as an OLE DB connection string.
        Dim lo As Excel.ListObject = sheet.ListObjects.AddEx(SourceType:=Excel.XlListObjectSourceType.xlSrcExternal, Source:="OLEDB;" & cs, _
            Destination:=rng)   'XL2007: LO automatically has link to source data     

        Dim qti As Excel.QueryTable
        qti = lo.QueryTable

        'Not necessarily a QT unique to EViews.  Could be Excel's awful implementation.
        With qti
            .CommandText = cmd
            ' cmd is passed to the provider as an object name, not as SQL.
            .CommandType = Excel.XlCmdType.xlCmdTable
            .RefreshOnFileOpen = addAsLink
            .AdjustColumnWidth = True
            .FillAdjacentFormulas = False
            .SavePassword = True
            .SaveData = True  'redundant

            'EXCEL BUG (2007 & 2010): QT loses CommandText information when created as List using OLEDB- despite use of "qt.Parameters.SetParam" 
            'Therefore naming of a list object by the given data object and resetting its connection it seems impossible
            'This code leads to a Null Pointer Exception
            If (.ListObject IsNot Nothing) Then
                ' Renaming is best effort, and a failure keeps Excel's default name.
                On Error Resume Next
                .ListObject.DisplayName = ExtractFileName(fn, False)
                On Error GoTo ErrHandler
            End If

            ' False makes the refresh synchronous, so the table is filled before the function
            ' returns.
            .Refresh(False)
        End With

CleanUp:
        On Error Resume Next

        xlApp.Cursor = Excel.XlMousePointer.xlDefault
        Return (sErr)

ErrHandler:
        sErr = Err.Description
        Resume CleanUp

    End Function


    'Start from frmMain.
    Public Sub EV_Manage()

        Trace("EV_Manage")
        Dim sLoc As String

        On Error GoTo ErrHandler

        Dim frmM As New frmManage
        ' No dialog is shown when the grid fails to load.
        If Not frmM.LoadMainGrid Then Exit Sub

        frmM.ShowDialog() 'modal

CleanUp:
        On Error Resume Next
        Exit Sub

ErrHandler:
        Select Case (EV_DisplayError("EV_Manage", sLoc, Err.Description, Err.Number))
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
    ''' Refreshes only EViews query tables on the active sheet, one at a time: first the sheet's
    ''' QueryTables, then those behind list objects.
    ''' </summary>
    Public Sub EV_RefreshAll()

        Trace("EV_RefreshAll")
        Dim sLoc As String
        On Error GoTo ErrHandler
        Dim xlApp As Excel.Application = Globals.ThisAddIn.Application
        Dim sheet As Excel.Worksheet
        If xlApp.ActiveSheet Is Nothing Then
            Exit Sub
        End If

        sheet = xlApp.ActiveSheet

        Dim qts As Excel.QueryTables = sheet.QueryTables
        Dim qt As Excel.QueryTable
        Dim count As Integer = qts.Count    'how many are there?

        For i As Integer = 1 To count
            qt = qts.Item(i)
            If IsEViewsQT(qt) Then
                ' sLoc names the range first, so an error message shows which table failed.
                sLoc = "Refreshing " & qt.ResultRange.Parent.Name & "!" & qt.ResultRange.Address() & "..."
                qt.Refresh(False)
            End If
        Next

        'Office 2007- support different API
        If IsOffice2007OrAbove() Then  'Assume TRUE in orig. VB6 implementation.
            sLoc = "Refreshing 2007 List Objects..."
            RefreshAll2007()
        End If

CleanUp:
        On Error Resume Next
        Exit Sub

ErrHandler:
        Select Case (EV_DisplayError("EV_RefreshAll", sLoc, Err.Description, Err.Number))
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
    ''' This Sub has no handler of its own, so any error goes to EV_RefreshAll's handler. A list
    ''' object without external data has no QueryTable and is skipped.
    ''' </summary>
    Private Sub RefreshAll2007()

        Trace("RefreshAll2007")
        Dim xlApp As Excel.Application = Globals.ThisAddIn.Application

        'XL2007 support for LO & QT in separate sheets.
        Dim lo As Excel.ListObject
        Dim qt As Excel.QueryTable

        Dim ws As Excel.Worksheet = xlApp.ActiveSheet
        Dim los As Excel.ListObjects = ws.ListObjects               'ALL LOs in CURRENT sheet only.
        If (los.Count > 0) Then
            Dim count As Integer = los.Count

            For j As Integer = 1 To count   'list is bound to a QT, but we are iterating the LOs to find it.
                lo = los.Item(j)
                qt = Nothing
                On Error Resume Next
                qt = lo.QueryTable
                On Error GoTo 0

                'EXCEL BUG (2007 & 2010): QT loses CommandText information when created as List using OLEDB
                'This code leads to a Null Pointer Exception
                If (qt IsNot Nothing AndAlso IsEViewsQT(qt)) Then
                    qt.Refresh(False) 'There can only be one item returned by QT.ResultRange.
                End If
            Next
        End If

    End Sub

End Module
