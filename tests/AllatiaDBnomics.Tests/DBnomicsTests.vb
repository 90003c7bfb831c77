Imports System.Globalization
Imports System.Net
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives the DBnomics extension as the host does (manager, OpenDb, then read, or the browse control
''' in a window with its screens worked as a user would) against the data-services stand-in.
''' </summary>
Public Class DBnomicsTests
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "dbnomics"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the invariant culture is set on the test
    ''' thread before every test runs.
    ''' </summary>
    Public Sub New()
        ' The manager parses the client's build date with the current culture.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' No preferences are set, unlike in the BLS tests. The manager still needs GetAttributes with
    ''' the client string before OpenDb.
    ''' </summary>
    Private Shared Function OpenDb() As IDatabase
        Dim mgr As New DBnomicsDbMgr()
        mgr.GetAttributes("EViews13 2024-01-15")
        Return mgr.OpenDb("DBnomics", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
    End Function

    Private Shared Function Attribute(attr As Object, name As String) As Object
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Pairs each period id with the value at the same index. Dictionary.Add throws on a repeated
    ''' key, so a period reported twice fails the test.
    ''' </summary>
    Private Shared Function Read(db As IDatabase, id As String, ByRef attr As Object) As Dictionary(Of String, Object)
        Dim vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject(id, "", attr, vals, ids)
        Dim series As New Dictionary(Of String, Object)
        For i = 0 To UBound(ids)
            series.Add(ids(i), vals(i))
        Next
        Return series
    End Function

    ''' <summary>Pumps the window's messages until the condition holds (20 s at most).</summary>
    Private Shared Sub WaitFor(condition As Func(Of Boolean), what As String)
        ' The test thread is also the window's thread, so the screens can only change while
        ' DoEvents runs their queued messages. The short sleep keeps the loop from spinning
        ' between checks.
        Dim watch = Stopwatch.StartNew()
        While Not condition()
            If watch.Elapsed.TotalSeconds > 20 Then Throw New TimeoutException(what)
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        ' Controls.Find with True searches the whole subtree. Indexing the result throws when no
        ' control has that name, so a missing control fails at once.
        Return DirectCast(parent.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function Screen(Of T As Control)(browser As Control) As T
        ' The browser holds its screens as direct children and shows one at a time. This returns
        ' the visible one, or Nothing during a switch, which WaitFor keeps polling through.
        Return browser.Controls.OfType(Of T)().FirstOrDefault(Function(c) c.Visible)
    End Function

    ''' <summary>Checks an item of a dimension's list as a pick in its drop-down does.</summary>
    Private Shared Sub Check(series As ucSearchSeries, dimension As String, item As String)
        ' Each dimension's label ends with its code in square brackets. The label's parent is the
        ' dimension's own control, and First throws if the dimension is not shown.
        Dim dimControl = series.Controls.Find("DimensionLabel", True).First(Function(l) l.Text.EndsWith("[" & dimension & "]")).Parent
        Dim combo = Find(Of CheckedCombobox)(dimControl, "DimensionCheckedCombobox")
        combo.SelectedIndex = combo.Items.IndexOf(item)
        ' Setting SelectedIndex from code does not raise SelectionChangeCommitted, which WinForms
        ' raises only for a user's pick. The protected method is therefore invoked through
        ' reflection to run the same handler a pick would; picking the same item again unchecks
        ' it.
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(combo, {EventArgs.Empty})
    End Sub

    Private Shared Function Codes(grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("SeriesCode").Value)).ToArray()
    End Function

    ''' <summary>
    ''' Shows the browse control in a window, runs the user's steps and collects what the host gets
    ''' for each selection message: the messages and, from SearchNext, each id with its description.
    ''' </summary>
    Private Shared Sub Browse(db As IDatabase, steps As Action(Of BrowseControl), messages As List(Of String), selected As List(Of String))
        ' With an empty string the call returns the browse control itself, and the cast fails if
        ' it returns anything else.
        Dim browser = DirectCast(db.SearchByBrowser(Nothing, ""), BrowseControl)
        AddHandler browser.BrowserEvent,
            Sub(id As MessageId, args As Object, ByRef result As Object)
                messages.Add(id.ToString())
                If id = MessageId.AddSelected OrElse id = MessageId.CopySelected Then
                    Dim objectId As String = Nothing, attr As Object = Nothing
                    While db.SearchNext(objectId, attr)
                        selected.Add(objectId & " = " & Attribute(attr, "description"))
                    End While
                End If
            End Sub
        ' The window is shown modeless, so the steps run on this same thread while it is up. Using
        ' disposes the window and browser once the steps return.
        Using window As New Form With {.Width = 951, .Height = 680}
            browser.Dock = DockStyle.Fill
            window.Controls.Add(browser)
            window.Show()
            steps(browser)
        End Using
    End Sub

    <Fact>
    Public Sub AttributesDescribeTheDatabaseAndApplyTheClientProxy()
        ' GetAttributes sets the process-wide default proxy. The old one is saved and restored in
        ' Finally so later tests do not go through this proxy.
        Dim before = WebRequest.DefaultWebProxy
        Try
            ' The proxy settings travel inside the parentheses of the client string that the host
            ' passes.
            Dim attributes As String = New DBnomicsDbMgr().GetAttributes("EViews13 2024-01-15 (proxyserver=proxy.example,proxyuser=corp\ann,proxypwd=pw)")
            Assert.StartsWith("name=DBnomics, description=DBnomics, type=DBnomics, login=server, server=https://api.db.nomics.world/v22", attributes)
            Assert.Contains("search=browser", attributes)
            Dim proxy = DirectCast(WebRequest.DefaultWebProxy, WebProxy)
            ' The proxy server is given without a scheme or port, so it becomes an http address on
            ' port 80.
            Assert.Equal("http://proxy.example/", proxy.Address.ToString())
            Assert.Equal(80, proxy.Address.Port)
            ' A proxy user written with a backslash is split into the credential's domain and user
            ' name.
            Dim cred = proxy.Credentials.GetCredential(proxy.Address, "Basic")
            Assert.Equal("corp", cred.Domain)
            Assert.Equal("ann", cred.UserName)
        Finally
            WebRequest.DefaultWebProxy = before
        End Try
    End Sub

    <Fact>
    Public Sub MonthlyQuarterlyAndAnnualSeriesAreReadWithNAAsMissing()
        Dim db = OpenDb()
        Dim attr As Object = Nothing

        ' Ids join provider, dataset and series code with double underscores. The error text below
        ' shows IMF__CPI__M.XX.PCPI_IX reported as IMF/CPI/M.XX.PCPI_IX.
        Dim monthly = Read(db, "IMF__CPI__M.FR.PCPI_IX", attr)
        Assert.Equal({"2023M07", "2023M08", "2023M09", "2023M10", "2023M11", "2023M12"}, monthly.Keys)
        Assert.Equal(117.6, monthly("2023M08"))
        ' A period the service marks NA is kept in the list with NaN as its value, so the ids
        ' still run without gaps.
        Assert.True(Double.IsNaN(monthly("2023M09")))
        Assert.Equal("M", Attribute(attr, "FREQ"))
        Assert.Equal("2023M07", Attribute(attr, "start"))
        Assert.Equal("2023M12", Attribute(attr, "end"))
        ' Dimension attributes carry the code and its label, joined by a colon, as in FR: France.
        Assert.Equal("FR: France", Attribute(attr, "REF_AREA"))
        Assert.Equal("Monthly - France - Prices, Consumer Price Index, All items, Index", Attribute(attr, "description"))

        Dim quarterly = Read(db, "IMF__CPI__Q.FR.PCPI_IX", attr)
        Assert.Equal({"2022Q3", "2022Q4", "2023Q1", "2023Q2", "2023Q3", "2023Q4"}, quarterly.Keys)
        Assert.True(Double.IsNaN(quarterly("2023Q3")))
        Assert.Equal("Q", Attribute(attr, "FREQ"))
        Assert.Equal("2022Q3", Attribute(attr, "start"))

        Dim annual = Read(db, "Eurostat__nama_10_gdp__A.CP_MEUR.B1GQ.FR", attr)
        Assert.Equal({"2019", "2020", "2021", "2022", "2023"}, annual.Keys)
        Assert.Equal(2317832.0, annual("2020"))
        Assert.True(Double.IsNaN(annual("2023")))
        Assert.Equal("A", Attribute(attr, "freq"))
        Assert.Equal("CP_MEUR: Current prices, million euro", Attribute(attr, "unit"))
        Assert.Equal("2023", Attribute(attr, "end"))
    End Sub

    <Fact>
    Public Sub UnknownOrMalformedSeriesGiveReadErrorsWithTheirReason()
        Dim db = OpenDb()
        Dim attr As Object = Nothing

        ' The failing read throws a COM exception with this code and the service's reason as its
        ' message.
        Dim unknown = Assert.Throws(Of COMException)(Sub() Read(db, "IMF__CPI__M.XX.PCPI_IX", attr))
        Assert.Equal(&H80040845, unknown.ErrorCode)
        Assert.Equal("Series not found: IMF/CPI/M.XX.PCPI_IX", unknown.Message)
        ' A failed download is not kept, so reading the series again gives the same reason.
        Dim again = Assert.Throws(Of COMException)(Sub() Read(db, "IMF__CPI__M.XX.PCPI_IX", attr))
        Assert.Equal(unknown.Message, again.Message)

        ' An id with only a provider and a dataset has no series part, so it is refused before any
        ' download.
        Dim malformed = Assert.Throws(Of COMException)(Sub() Read(db, "IMF__CPI", attr))
        Assert.Equal("Invalid series name.", malformed.Message)
        ' A star in the series part is refused, and the message names only that part, M.*.
        Dim wildcard = Assert.Throws(Of COMException)(Sub() Read(db, "IMF__CPI__M.*", attr))
        Assert.Equal("Wild card * Is Not allowed For: M.*", wildcard.Message)
    End Sub

    <Fact>
    Public Sub BrowseFromAProviderToAFilteredSeriesSelection()
        Dim db = OpenDb()
        Dim messages As New List(Of String), selected As New List(Of String)
        Browse(db,
            Sub(browser)
                Dim main As ucDBNomicsMain = Nothing
                WaitFor(Function()
                            main = Screen(Of ucDBNomicsMain)(browser)
                            ' The providers grid loads on its own after the control appears, so
                            ' the test waits until both providers are listed.
                            Return main IsNot Nothing AndAlso Find(Of DataGridView)(main, "ProvidersGridView").RowCount = 2
                        End Function, "providers")
                Dim providers = Find(Of DataGridView)(main, "ProvidersGridView")
                ' Selects the row whose first cell is IMF, so Next opens that provider's datasets.
                providers.CurrentCell = providers.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells(0).Value = "IMF").Cells(0)
                Find(Of Button)(main, "btnNext").PerformClick()

                Dim datasets As ucSearchDatasets = Nothing
                WaitFor(Function()
                            datasets = Screen(Of ucSearchDatasets)(browser)
                            Return datasets IsNot Nothing AndAlso Find(Of DataGridView)(datasets, "ResultsGridView").RowCount = 1
                        End Function, "datasets")
                Assert.Equal("1 datasets found", Find(Of Label)(datasets, "TotalFoundLabel").Text)
                Assert.Equal("Showing results: 1 to 1", Find(Of Label)(datasets, "SelectionsLabel").Text)
                ' A page box that holds no number leaves the page as it is.
                Find(Of TextBox)(datasets, "TotalPagesTB").Text = ""
                Find(Of Button)(datasets, "NextPage").PerformClick()
                Find(Of Button)(datasets, "btnNext").PerformClick()

                Dim series As ucSearchSeries = Nothing
                Dim grid As DataGridView = Nothing
                WaitFor(Function()
                            series = Screen(Of ucSearchSeries)(browser)
                            If series Is Nothing Then Return False
                            grid = Find(Of DataGridView)(series, "SeriesGridView")
                            ' The series grid shows 15 rows while 16 series are found, so the page
                            ' size is 15. Page 2 then holds 16 - 15 = 1 series, which the steps
                            ' below check.
                            Return grid.RowCount = 15 AndAlso series.Controls.Find("DimensionCheckedCombobox", True).Cast(Of ComboBox)().Count(Function(c) c.Items.Count > 0) = 3
                        End Function, "series and dimension lists")
                Assert.Equal("16 series matching your search found", Find(Of Label)(series, "TotalFoundLabel").Text)
                Assert.Equal("(Total pages: 2)", Find(Of Label)(series, "TotalPagesLbl").Text)
                Find(Of TextBox)(series, "TotalPagesTB").Text = ""
                Find(Of Button)(series, "NextPage").PerformClick()
                ' With the page box empty, NextPage still moves on by one page here, and the grid
                ' shows page 2's single series.
                WaitFor(Function() grid.RowCount = 1, "page 2")
                Assert.Equal({"A.FR.PCPI_IX"}, Codes(grid))
                Find(Of Button)(series, "FirstPage").PerformClick()
                WaitFor(Function() grid.RowCount = 15, "page 1")
                ' A search from page 2 lists its results from the first page on.
                Find(Of Button)(series, "NextPage").PerformClick()
                WaitFor(Function() grid.RowCount = 1, "page 2 again")
                Find(Of TextBox)(series, "SearchTB").Text = "France"
                Find(Of Button)(series, "btnFind").PerformClick()
                ' The France search lists its 4 matches from the first page, even though it was
                ' started from page 2.
                WaitFor(Function() grid.RowCount = 4, "search from page 2")
                Find(Of TextBox)(series, "SearchTB").Text = ""
                Find(Of Button)(series, "btnFind").PerformClick()
                WaitFor(Function() grid.RowCount = 15, "search cleared")

                Check(series, "REF_AREA", "FR - France")
                WaitFor(Function() grid.RowCount = 4, "France")
                ' Unchecking the last value of a dimension drops its filter: the list is whole again.
                Check(series, "REF_AREA", "FR - France")
                WaitFor(Function() grid.RowCount = 15, "no area filter")
                Check(series, "REF_AREA", "FR - France")
                WaitFor(Function() grid.RowCount = 4, "France again")
                ' Filters on two dimensions combine: France and monthly together leave 2 of
                ' France's 4 series.
                Check(series, "FREQ", "M - Monthly")
                WaitFor(Function() grid.RowCount = 2, "France, monthly")
                Assert.Equal({"M.FR.PCPIF_IX", "M.FR.PCPI_IX"}, Codes(grid).OrderBy(Function(c) c, StringComparer.Ordinal))
                Assert.Equal("Showing results: 1 to 2", Find(Of Label)(series, "SelectionsLabel").Text)

                ' Selecting every row and pressing btnSelect raises AddSelected, and the handler
                ' in Browse drains SearchNext then.
                For Each row As DataGridViewRow In grid.Rows
                    row.Selected = True
                Next
                Find(Of Button)(series, "btnSelect").PerformClick()
            End Sub, messages, selected)

        ' Only the first four messages are compared: the window is hidden and resized before the
        ' selection is added and exported.
        Assert.Equal({"HideDbWin", "UserControlSize", "AddSelected", "ExportToWorkfile"}, messages.Take(4))
        ' Sorting ordinally makes the check independent of the grid's row order.
        Assert.Equal({"IMF__CPI__M.FR.PCPIF_IX = Monthly - France - Prices, Consumer Price Index, Food and non-alcoholic beverages, Index",
                      "IMF__CPI__M.FR.PCPI_IX = Monthly - France - Prices, Consumer Price Index, All items, Index"}, selected.OrderBy(Function(s) s, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub KeywordSearchLeadsToTheDatasetsSeriesAndTheirSearchBox()
        Dim db = OpenDb()
        Dim messages As New List(Of String), selected As New List(Of String)
        Browse(db,
            Sub(browser)
                Dim main As ucDBNomicsMain = Nothing
                WaitFor(Function()
                            main = Screen(Of ucDBNomicsMain)(browser)
                            Return main IsNot Nothing AndAlso Find(Of DataGridView)(main, "ProvidersGridView").RowCount = 2
                        End Function, "providers")
                ' Next on a search that found no dataset stays on the empty list; Back leads to a new search.
                Find(Of TextBox)(main, "SearchTB").Text = "nothing like this"
                Find(Of Button)(main, "btnSearch").PerformClick()
                Dim datasets As ucSearchDatasets = Nothing
                WaitFor(Function()
                            datasets = Screen(Of ucSearchDatasets)(browser)
                            Return datasets IsNot Nothing
                        End Function, "empty datasets screen")
                ' Next on an empty dataset list must not leave the screen, so Back still returns
                ' to the main screen for the next search.
                Find(Of Button)(datasets, "btnNext").PerformClick()
                Find(Of Button)(datasets, "btnBack").PerformClick()
                ' Export from a dataset whose series hold none of the words says that none is selected.
                Find(Of TextBox)(main, "SearchTB").Text = "Eurostat unemployment"
                Find(Of Button)(main, "btnSearch").PerformClick()
                WaitFor(Function()
                            datasets = Screen(Of ucSearchDatasets)(browser)
                            Return datasets IsNot Nothing AndAlso Find(Of DataGridView)(datasets, "ResultsGridView").RowCount = 1
                        End Function, "the provider's dataset")
                Find(Of Button)(datasets, "btnNext").PerformClick()
                Dim none As ucSearchSeries = Nothing
                WaitFor(Function()
                            none = Screen(Of ucSearchSeries)(browser)
                            Return none IsNot Nothing AndAlso Find(Of Label)(none, "TotalFoundLabel").Text.StartsWith("0 series")
                        End Function, "no series")
                Dim boxes = 0
                ' Pressing btnSelect with no series opens a modal box, and PerformClick does not
                ' return until that box closes. This timer ticks inside the box's message loop,
                ' closes every modal form it finds and counts them.
                Using closer As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                    AddHandler closer.Tick, Sub()
                                                For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                                    boxes += 1
                                                    box.Close()
                                                Next
                                            End Sub
                    Find(Of Button)(none, "btnSelect").PerformClick()
                End Using
                ' Exactly one box means the empty selection was reported once and nothing else
                ' opened.
                Assert.Equal(1, boxes)
                Find(Of Button)(none, "btnBack").PerformClick()
                Find(Of Button)(datasets, "btnBack").PerformClick()
                Find(Of TextBox)(main, "SearchTB").Text = "unemployment"
                Find(Of Button)(main, "btnSearch").PerformClick()

                Dim results As DataGridView = Nothing
                WaitFor(Function()
                            datasets = Screen(Of ucSearchDatasets)(browser)
                            If datasets Is Nothing Then Return False
                            results = Find(Of DataGridView)(datasets, "ResultsGridView")
                            Return results.RowCount = 1
                        End Function, "datasets found")
                ' The keyword search reduces the datasets to a single Eurostat dataset.
                Assert.Equal({"Eurostat", "une_rt_m"}, {results.Rows(0).Cells("Provider").Value, results.Rows(0).Cells("Dataset").Value})
                Find(Of Button)(datasets, "btnNext").PerformClick()

                Dim series As ucSearchSeries = Nothing
                Dim grid As DataGridView = Nothing
                WaitFor(Function()
                            series = Screen(Of ucSearchSeries)(browser)
                            If series Is Nothing Then Return False
                            grid = Find(Of DataGridView)(series, "SeriesGridView")
                            Return grid.RowCount = 3
                        End Function, "series of the dataset found")
                Assert.Equal("Eurostat - Eurostat", Find(Of Label)(series, "ProviderLabel").Text)

                Find(Of TextBox)(series, "SearchTB").Text = "females"
                Find(Of Button)(series, "btnFind").PerformClick()
                ' The search word narrows the dataset's 3 series to the one for females.
                WaitFor(Function() grid.RowCount = 1, "series search")
                grid.Rows(0).Selected = True
                ' The context menu's copy item raises CopySelected, which drains SearchNext just
                ' as btnSelect does for AddSelected.
                grid.ContextMenuStrip.Items("CopyStripMenuItem").PerformClick()
            End Sub, messages, selected)

        Assert.Contains("CopySelected", messages)
        ' The full id is provider, dataset and series code joined by double underscores, with the
        ' series' description after it.
        Assert.Equal({"Eurostat__une_rt_m__M.SA.F.FR = Monthly - Seasonally adjusted data, not calendar adjusted data - Females - France"}, selected)
    End Sub
End Class
