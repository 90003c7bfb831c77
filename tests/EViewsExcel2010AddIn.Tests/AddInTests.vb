<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in's jobs, started as ExcelHost starts them (ThisAddIn, then the ribbon), each on a fresh workbook and a
''' copy of the sample workfile. The dialogs are answered through ExcelHost's User, as a person would.
''' </summary>
Public Class AddInTests
    Implements IDisposable

    ''' <summary>
    ''' The application returned by Program.Start, given a new two-sheet workbook for each test.
    ''' </summary>
    Private ReadOnly xl As Excel.Application
    ''' <summary>
    ''' GetTempFileName creates an empty file, which the constructor overwrites with the sample
    ''' workfile.
    ''' </summary>
    Private ReadOnly workfile As String = Path.GetTempFileName()

    ''' <summary>
    ''' Each test gets a new instance, so the workbook, the workfile copy and the duplicate-warning
    ''' setting start fresh for every test.
    ''' </summary>
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        xl = Program.Start()
        xl.ActiveWorkbook = New Excel.Workbook("Sheet1", "Sheet2")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.wf1"), workfile, True)
        ' The setting outlives a test, so it is reset here; the duplicate-warning test turns it
        ' on.
        MySettings.Default.SuppressDuplicateWarning = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Drops dialog handlers a test registered but never used, so they cannot answer a later
        ' test's dialogs.
        User.ForgetPending()
        File.Delete(workfile)
    End Sub

    Private ReadOnly Property Sheet As Excel.Worksheet
        Get
            ' Read on every use, so after a sheet is activated Sheet and Cell refer to the new
            ' sheet.
            Return xl.ActiveSheet
        End Get
    End Property

    Private Function Cell(address As String) As Object
        Return Sheet.Range(address).Value2
    End Function

    ''' <summary>
    ''' Joins each row's cells with "|"; CStr of an empty cell is "", so an unlinked row begins with
    ''' "|", as in "|Sheet1!$A$1:$B$7|".
    ''' </summary>
    Private Function GridText(f As Form) As String()
        Return User.Find(Of DataGridView)(f).Rows.Cast(Of DataGridViewRow).Select(
            Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))).ToArray()
    End Function

    ''' <summary>Get Data: picks the workfile, selects the object in the list and presses Fetch or Link.</summary>
    Private Sub GetData(name As String, Optional button As String = "Fetch")
        ' Handlers are registered before the ribbon click because the job opens its dialogs while
        ' PerformClick runs; each fires when a window with that title appears.
        User.WhenShown("Open EViews Workfile", Sub(f) User.PickFile(f, workfile))
        User.WhenShown("Get EViews Data", Sub(f)
                                              User.SelectRow(f, name)
                                              User.Click(f, button)
                                          End Sub)
        Program.Ribbon.btnGetData.PerformClick()
        ' Clears any handler the job never used, such as one for a dialog that did not appear.
        User.ForgetPending()
    End Sub

    <Fact>
    Public Sub GetDataFetchFillsTheCellsFromTheWorkfile()
        GetData("gdp")
        ' gdp has six quarters from 2020Q1 to 2021Q2, so with the header row the table spans
        ' A1:B7.
        Assert.Equal({"obs", "gdp", "2020Q1", "5254.4", "2021Q2", "5563.0"},
                     {Cell("A1"), Cell("B1"), Cell("A2"), Cell("B2"), Cell("A7"), Cell("B7")})
        Dim qt = Sheet.ListObjects.Item(1).QueryTable
        Assert.Equal("$A$1:$B$7", qt.ResultRange.Address())
        ' Fetch leaves the table unlinked, so it does not refresh when the file is opened.
        Assert.False(qt.RefreshOnFileOpen)

        ' The next object goes beside the first, one column apart.
        GetData("unemp", "Link")
        ' Column C is left empty, and the next table goes in D:E; unemp has five years from 2016,
        ' so its last value, 8.1, is in E6.
        Assert.Equal({"obs", "unemp", "8.1"}, {Cell("D1"), Cell("E1"), Cell("E6")})
        Assert.True(Sheet.ListObjects.Item(2).QueryTable.RefreshOnFileOpen)
    End Sub

    <Fact>
    Public Sub GetDataListsSeriesByFrequencyAndByTheFiltersPatterns()
        Dim all, annual, filtered As String()
        Dim filterCommand As String = Nothing
        User.WhenShown("Open EViews Workfile", Sub(f) User.PickFile(f, workfile))
        User.WhenShown("Get EViews Data",
            Sub(f)
                all = GridText(f)
                Dim freq = User.Find(Of ComboBox)(f)
                freq.SelectedItem = "Annual"
                annual = GridText(f)
                freq.SelectedItem = "All"
                ' The filter dialog's handler is registered inside the data dialog's handler, just
                ' before the button that opens it.
                User.WhenShown("Filter", Sub(ff)
                                             User.Find(Of TextBox)(ff, Function(t) t.Name = "txtNameMatches").Text = "GDP*"
                                             User.Find(Of TextBox)(ff, Function(t) t.Name = "txtDescMatches").Text = "*real*"
                                             User.Click(ff, "Ok")
                                             filterCommand = CType(ff, frmFilter).mCmdTemp
                                         End Sub)
                User.Click(f, "Filter...")
                filtered = GridText(f)
                User.Click(f, "Close")
            End Sub)
        Program.Ribbon.btnGetData.PerformClick()

        ' Only series are listed (the equation is not), with "." dates shown empty, in name order.
        Assert.Equal({"cpi|series|M|2021M01|2021M06|Consumer price index",
                      "gdp|series|Q(3-5)|2020Q1|2021Q2|Gross domestic product, billions",
                      "gdp_real|series|Q(3-5)|2020Q1|2020Q4|Real gross domestic product, billions",
                      "unemp|series|A|2016|2020|Unemployment rate, percent"}, all)
        Assert.Equal({"unemp|series|A|2016|2020|Unemployment rate, percent"}, annual)
        ' The description pattern is upper-cased in the command while the name pattern keeps its
        ' case, and the type placeholder is left to be filled later.
        Assert.Equal("<meta> select name,type,freq,start,end,description where name matches ""GDP*"" and description matches ""*REAL*"" and %TYPECONDITION% order by name", filterCommand)
        Assert.Equal({"gdp_real|series|Q(3-5)|2020Q1|2020Q4|Real gross domestic product, billions"}, filtered)
        ' Closing the data dialog without Fetch or Link writes nothing to the sheet.
        Assert.Null(Cell("A1"))
    End Sub

    <Fact>
    Public Sub AddingTheSameObjectAgainWarnsUntilTheWarningIsTurnedOff()
        Dim warnings As Integer = 0
        For i = 1 To 3
            User.WhenShown("EViews Excel Add-In Warning", Sub(f)
                                                              warnings += 1
                                                              User.Click(f, "OK")
                                                          End Sub)
            GetData("cpi")
        Next
        ' Only the second add of cpi warns; pressing OK turns the warning off, so the third add is
        ' silent, and all three adds still create tables.
        Assert.Equal(1, warnings)
        Assert.True(MySettings.Default.SuppressDuplicateWarning)
        Assert.Equal(3, Sheet.ListObjects.Count)
    End Sub

    <Fact>
    Public Sub ManageListsTheQueriesAndUnlinksAndRemovesThem()
        GetData("gdp")
        GetData("cpi", "Link")
        GetData("unemp")
        Dim listed, afterToggle, afterRemove As String()
        User.WhenShown("Manage EViews Connections",
            Sub(f)
                Dim grid = User.Find(Of DataGridView)(f)
                listed = GridText(f)
                ' Unlinking cpi and linking gdp swaps the "Y" mark between the first two rows.
                grid.CurrentCell = grid.Rows(1).Cells(0)
                User.Click(f, "Unlink")
                grid.CurrentCell = grid.Rows(0).Cells(0)
                User.Click(f, "Link")
                afterToggle = GridText(f)
                ' Yes removes gdp's query together with its cells; after that the list holds cpi
                ' and unemp, so row 1 is unemp, removed with No.
                User.WhenShown("Confirm", Sub(box) User.Click(box, "Yes"))
                User.Click(f, "Remove")
                grid.CurrentCell = grid.Rows(1).Cells(0)
                User.WhenShown("Confirm", Sub(box) User.Click(box, "No"))
                User.Click(f, "Remove")
                afterRemove = GridText(f)
                User.Click(f, "Close")
            End Sub)
        Program.Ribbon.btnManage.PerformClick()

        Assert.Equal({"|Sheet1!$A$1:$B$7|" & workfile, "Y|Sheet1!$D$1:$E$7|" & workfile, "|Sheet1!$G$1:$H$6|" & workfile}, listed)
        Assert.Equal({"Y|Sheet1!$A$1:$B$7|" & workfile, "|Sheet1!$D$1:$E$7|" & workfile, "|Sheet1!$G$1:$H$6|" & workfile}, afterToggle)
        Assert.Equal({"|Sheet1!$D$1:$E$7|" & workfile}, afterRemove)
        ' Yes cleared gdp's cells and its table; No dropped unemp's query and kept its cells.
        Assert.Equal({Nothing, Nothing, "obs", "unemp"}, {Cell("A1"), Cell("B2"), Cell("G1"), Cell("H1")})
        Assert.Equal(1, Sheet.ListObjects.Count)
        ' Only cpi's connection remains after both removals.
        Assert.Equal(1, xl.ActiveWorkbook.Connections.Count)
        Assert.Equal("cpi", Sheet.ListObjects.Item(1).QueryTable.CommandText)
    End Sub

    <Fact>
    Public Sub AddingATableOverAnotherIsRefusedAndKeepsTheFirst()
        GetData("gdp")
        Dim refused As Boolean = False
        Dim listed As String()
        User.WhenShown("Manage EViews Connections",
            Sub(f)
                Dim grid = User.Find(Of DataGridView)(f)
                grid.CurrentCell = grid.Rows(0).Cells(0)
                User.WhenShown("Open EViews Workfile", Sub(o) User.PickFile(o, workfile))
                User.WhenShown("Get EViews Data", Sub(g)
                                                      User.SelectRow(g, "cpi")
                                                      User.WhenShown("Error", Sub(box)
                                                                                  refused = True
                                                                                  User.Click(box, "OK")
                                                                              End Sub)
                                                      ' Adding from the manage dialog with gdp's row
                                                      ' current raises an Error box, and gdp's table and
                                                      ' cells stay as they were.
                                                      User.Click(g, "Fetch")
                                                      User.Click(g, "Close")
                                                  End Sub)
                User.Click(f, "Add...")
                listed = GridText(f)
                User.Click(f, "Close")
            End Sub)
        Program.Ribbon.btnManage.PerformClick()

        Assert.True(refused)
        Assert.Equal({"|Sheet1!$A$1:$B$7|" & workfile}, listed)
        Assert.Equal({"gdp", "5254.4"}, {Cell("B1"), Cell("B2")})
    End Sub

    <Fact>
    Public Sub RemovingAQueryButKeepingItsDataLeavesTheSameRangeOnAnotherSheetLinked()
        GetData("gdp")
        ' The sheet is captured before Sheet2 is activated, since Sheet follows the active sheet.
        Dim sheet1 As Excel.Worksheet = Sheet
        CType(xl.ActiveWorkbook.Sheets("Sheet2"), Excel.Worksheet).Activate()
        Dim sheet2 As Excel.Worksheet = Sheet
        ' cpi's six months and header fill A1:B7 on Sheet2, the same address as gdp's table on
        ' Sheet1.
        GetData("cpi")
        User.WhenShown("Manage EViews Connections",
            Sub(f)
                User.Find(Of DataGridView)(f).CurrentCell = User.Find(Of DataGridView)(f).Rows(1).Cells(0)
                User.WhenShown("Confirm", Sub(box) User.Click(box, "No"))
                ' With cpi's row current, No keeps its cells and drops only its query; gdp's query
                ' on the same range of Sheet1 must survive.
                User.Click(f, "Remove")
                User.Click(f, "Close")
            End Sub)
        Program.Ribbon.btnManage.PerformClick()

        Assert.Equal(0, sheet2.ListObjects.Count)
        Assert.Equal("cpi", sheet2.Range("B1").Value2)
        Assert.Equal("gdp", sheet1.ListObjects.Item(1).QueryTable.CommandText)
        Assert.Equal(1, xl.ActiveWorkbook.Connections.Count)
    End Sub

    <Fact>
    Public Sub RefreshAllRereadsTheChangedWorkfileOnTheActiveSheetOnly()
        GetData("gdp")
        CType(xl.ActiveWorkbook.Sheets("Sheet2"), Excel.Worksheet).Activate()
        GetData("cpi")
        ' The workfile is changed on disk so a refresh has new values to read for both gdp and
        ' cpi.
        File.WriteAllText(workfile, File.ReadAllText(workfile).Replace("5254.4", "6000.5").Replace("261.6", "250.5"))

        Program.Ribbon.btnRefreshAll.PerformClick()

        Assert.Equal("250.5", Cell("B2"))
        ' Sheet1 still shows the old gdp value, since only the active sheet's tables were
        ' refreshed.
        Assert.Equal("5254.4", CType(xl.ActiveWorkbook.Sheets("Sheet1"), Excel.Worksheet).Range("B2").Value2)
    End Sub

    <Fact>
    Public Sub AFetchTheProviderFailsIsReportedAndFillsNothing()
        Dim reported As Boolean = False
        User.WhenShown("Open EViews Workfile", Sub(f) User.PickFile(f, workfile))
        User.WhenShown("Get EViews Data", Sub(f)
                                              User.SelectRow(f, "gdp")
                                              ' Deleting the workfile after the row is chosen
                                              ' makes the fetch fail inside the provider.
                                              File.Delete(workfile)
                                              User.WhenShown("Error", Sub(box)
                                                                          reported = True
                                                                          User.Click(box, "OK")
                                                                      End Sub)
                                              User.Click(f, "Fetch")
                                              User.Click(f, "Close")
                                          End Sub)
        Program.Ribbon.btnGetData.PerformClick()
        Assert.True(reported)
        Assert.Null(Cell("A1"))
        ' After the failure the Excel cursor is back to its default.
        Assert.Equal(Excel.XlMousePointer.xlDefault, xl.Cursor)
    End Sub

    <Fact>
    Public Sub CancellingTheFilePickerInsertsNothing()
        ' Only the file picker gets a handler, and it is cancelled before any data dialog can
        ' open.
        User.WhenShown("Open EViews Workfile", Sub(f) User.Click(f, "Cancel"))
        Program.Ribbon.btnGetData.PerformClick()
        Assert.Equal(0, Sheet.ListObjects.Count)
        Assert.Null(Cell("A1"))
    End Sub
End Class
