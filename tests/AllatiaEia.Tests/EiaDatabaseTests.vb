Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives both EIA managers as the host does (GetAttributes, SetPreferences, OpenDb, then read,
''' search or the browser control on a form, answering its messages) against the stand-in.
''' </summary>
Public Class EiaDatabaseTests
    ''' <summary>
    ''' The shared initializer calls DataServices.Server.Start() once for the class and appends
    ''' "eia"; every server test opens against this address, and the bulk-file test downloads from
    ''' it.
    ''' </summary>
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "eia"
    ''' <summary>
    ''' Host identification passed to GetAttributes before any other call on a manager; unlike the
    ''' strings in OldHostsAreRefusedByBothManagers, both managers accept it without raising.
    ''' </summary>
    Private Const Client = "EViews13 2024-01-15"

    ''' <summary>
    ''' Assigned by each test before Read, ShowBrowser or the browser handler use it, since all
    ''' three call through it.
    ''' </summary>
    Private db As IDatabase
    Private browser As CategoryBrowserControl
    ''' <summary>
    ''' Every BrowserEvent id the host handler receives, in arrival order, so a test can check that
    ''' a message was or was not sent.
    ''' </summary>
    Private ReadOnly messages As New List(Of MessageId)
    ''' <summary>
    ''' Ids the handler drains from SearchNext on each preview or copy message; they accumulate over
    ''' the whole test rather than being cleared per message.
    ''' </summary>
    Private ReadOnly selected As New List(Of String)

    Public Sub New()
        ' Fixes number formatting so values such as "365812.4" and "NaN" in Read's strings compare
        ' the same on any machine.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Follows the host's order: GetAttributes first, then SetPreferences with the "ApiKey:"
    ''' prefix, then OpenDb against Server; passing an empty key lets a test reach the refusal.
    ''' </summary>
    Private Shared Function OpenServer(Optional key As String = "eia-test-key") As IDatabase
        Dim mgr As IDatabaseManager = New ServerDatabaseManager()
        mgr.GetAttributes(Client)
        mgr.SetPreferences("ApiKey:" & key)
        Return mgr.OpenDb("EIA", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
    End Function

    ''' <summary>
    ''' The file manager needs no preferences: the bulk file's path is the database name and the
    ''' server argument is empty.
    ''' </summary>
    Private Shared Function OpenFile(bulk As String) As IDatabase
        Dim mgr As IDatabaseManager = New FileDatabaseManager()
        mgr.GetAttributes(Client)
        Return mgr.OpenDb(bulk, OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, "", "", "")
    End Function

    ''' <summary>
    ''' attr is a two-column table of name and value rows; the loop scans column 0 and returns
    ''' column 1 of the first match, or Nothing when no row has that name. For example, the row
    ''' ("freq", "M") yields "M".
    ''' </summary>
    Private Shared Function Attribute(attr As Object, name As String) As Object
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Pairs ids(i) with vals(i) as "id value", so a monthly observation reads "2018M01 365812.4";
    ''' attr comes back ByRef for Attribute lookups, and any exception from ReadObject propagates to
    ''' ErrorCode.
    ''' </summary>
    Private Function Read(id As String, ByRef attr As Object) As String()
        Dim vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject(id, "", attr, vals, ids)
        Return Enumerable.Range(0, ids.Length).Select(Function(i) CStr(ids(i)) & " " & CStr(vals(i))).ToArray()
    End Function

    ''' <summary>
    ''' Fails the test unless the action raises a COMException, then returns its ErrorCode; hex
    ''' literals such as &amp;H80040843 are Integer in VB, so they compare directly with this
    ''' negative value.
    ''' </summary>
    Private Shared Function ErrorCode(action As Action) As Integer
        Return Assert.Throws(Of COMException)(action).ErrorCode
    End Function

    ''' <summary>Runs the action while a timer answers the first modal form with the given step.</summary>
    Private Shared Sub WithModal(action As Action, answer As Action(Of Form))
        ' The action blocks inside a modal dialog, whose message loop still runs this timer's
        ' ticks every 100 ms; the snapshot of already open forms keeps the test's own form from
        ' being answered.
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        Dim before = Application.OpenForms.Cast(Of Form).ToList()
        AddHandler timer.Tick, Sub()
                                   ' Requiring Visible skips a dialog that has been created but
                                   ' not yet shown; it is picked up on a later tick.
                                   Dim modal = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) Not before.Contains(f) AndAlso f.Visible)
                                   If modal Is Nothing Then Return
                                   ' Stopping before answering makes the answer run once even if
                                   ' it is slow; Finally disposes the timer even when the action
                                   ' throws or no dialog ever appears.
                                   timer.Stop()
                                   answer(modal)
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Pumps messages so the browser's asynchronous searches can update the UI, polling every 10 ms
    ''' for up to 10 s; the closing assert turns a timeout into a test failure.
    ''' </summary>
    Private Shared Sub Until(condition As Func(Of Boolean))
        Dim limit = DateTime.Now.AddSeconds(10)
        While Not condition() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.True(condition())
    End Sub

    <Fact>
    Public Sub OldHostsAreRefusedByBothManagers()
        ' Each refusal shows a dialog; without closing it, GetAttributes would never return.
        Dim closeBox As Action(Of Form) = Sub(f) f.Close()
        ' Each manager is paired with a host string it refuses, and both must fail with the same
        ' code.
        For Each refused In {New KeyValuePair(Of IDatabaseManager, String)(New ServerDatabaseManager(), "EViews7 2024-01-15"),
                             New KeyValuePair(Of IDatabaseManager, String)(New FileDatabaseManager(), "EViews9 2014-09-14")}
            Dim code = 0
            WithModal(Sub() code = ErrorCode(Sub() refused.Key.GetAttributes(refused.Value)), closeBox)
            Assert.Equal(&H80040843, code)
        Next
        ' The file manager accepts this host string and reports its type in the attributes text.
        Assert.Contains("type=eiabulk", CStr(New FileDatabaseManager().GetAttributes("EViews8.1 2014-09-15")))
    End Sub

    <Fact>
    Public Sub WithoutAKeyTheServerDatabaseDoesNotOpen()
        Assert.Equal(&H8004084C, ErrorCode(Sub() OpenServer("")))
    End Sub

    <Fact>
    Public Sub ThePreferencesDialogsKeyOpensTheServerDatabase()
        Dim mgr As IDatabaseManager = New ServerDatabaseManager()
        mgr.GetAttributes(Client)
        ' The key typed in the dialog has a trailing space, and the returned preferences lack it,
        ' so ConfigurePreferences trims the key.
        Dim prefs As String = Nothing, ok = False
        WithModal(Sub() ok = mgr.ConfigurePreferences("", "", "", prefs),
                  Sub(dialog)
                      dialog.Controls.Find("ApiKeyTextBox", False).OfType(Of TextBox).Single().Text = "eia-test-key "
                      dialog.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                  End Sub)
        Assert.True(ok)
        Assert.Equal("ApiKey:eia-test-key", prefs)
        mgr.SetPreferences(prefs)
        db = mgr.OpenDb("EIA", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
        Dim attr As Object = Nothing
        Assert.Equal("2017 9352", Read("PET.MCRFPUS2.A", attr).Last())
    End Sub

    <Fact>
    Public Sub ServerReadGivesAttributesAndObservationsAndRefusesUnknownIds()
        db = OpenServer()
        Dim attr As Object = Nothing
        ' The lower-case id reads the same series as the upper-case one below, and a missing
        ' observation comes back as NaN.
        Assert.Equal({"2018M01 365812.4", "2018M02 310556.9", "2018M03 317283.6", "2018M04 295390.2", "2018M05 331004.8", "2018M06 NaN"}, Read("elec.gen.all-us-99.m", attr))
        Assert.Equal("M", Attribute(attr, "freq"))
        Assert.Equal("2018M01", Attribute(attr, "start"))
        Assert.Equal("thousand megawatthours", Attribute(attr, "units"))
        Assert.Equal({"2017Q1 963458.2", "2017Q2 986045.9", "2017Q3 1113712.3", "2017Q4 970965.1"}, Read("ELEC.GEN.ALL-US-99.Q", attr))
        ' Reads attributes only; for this weekly series "end" is a calendar date rather than a
        ' period like "2018M01".
        db.ReadObjectAttributes("PET.WCESTUS1.W", "", attr)
        Assert.Equal("2018-06-22", Attribute(attr, "end"))
        Assert.Equal(-2147220491, ErrorCode(Sub() Read("ELEC.NOPE.A", attr)))
    End Sub

    <Fact>
    Public Sub AReplyTheParserCannotReadIsAnError()
        ' A server that answers every request with a page that is no EIA reply.
        Dim address = "http://127.0.0.1:" & DataServices.Server.FreePort() & "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(address)
        listener.Start()
        Dim serve As New Thread(Sub()
                                    While listener.IsListening
                                        Dim context = listener.GetContext()
                                        Dim page = Text.Encoding.UTF8.GetBytes("<html>Service unavailable</html>")
                                        context.Response.OutputStream.Write(page, 0, page.Length)
                                        context.Response.Close()
                                    End While
                                End Sub) With {.IsBackground = True}
        serve.Start()
        Dim mgr As IDatabaseManager = New ServerDatabaseManager()
        mgr.GetAttributes(Client)
        mgr.SetPreferences("ApiKey:eia-test-key")
        ' The trailing slash is trimmed because OpenDb is given the server without one, as Server
        ' is.
        db = mgr.OpenDb("EIA", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, address.TrimEnd("/"c), "", "")
        Dim attr As Object = Nothing
        ' Reading values and reading attributes both surface the parser's failure as the same
        ' error code.
        Assert.Equal(-2147219387, ErrorCode(Sub() Read("ELEC.GEN.ALL-US-99.M", attr)))
        Assert.Equal(-2147219387, ErrorCode(Sub() db.ReadObjectAttributes("ELEC.GEN.ALL-US-99.M", "", attr)))
    End Sub

    ''' <summary>Shows the database's browser on a form, the host answering its messages.</summary>
    Private Function ShowBrowser() As Form
        ' The handler plays the host: it logs every message and, on PreviewSelected or
        ' CopySelected, drains SearchNext into selected; DoEvents lets the control load its first
        ' listing before the form is returned.
        browser = DirectCast(db.SearchByBrowser(Nothing, ""), CategoryBrowserControl)
        AddHandler browser.BrowserEvent, Sub(id As MessageId, args As Object, ByRef result As Object)
                                             messages.Add(id)
                                             If id = MessageId.PreviewSelected Or id = MessageId.CopySelected Then
                                                 Dim name As String = Nothing, attr As Object = Nothing
                                                 While db.SearchNext(name, attr)
                                                     selected.Add(name)
                                                 End While
                                             End If
                                         End Sub
        Dim form As New Form With {.Width = 900, .Height = 650}
        browser.Dock = DockStyle.Fill
        form.Controls.Add(browser)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Private Function Find(Of T As Control)(name As String) As T
        ' Searches nested controls and takes the first visible match, so a name shared with
        ' controls on hidden panels resolves to the one on screen; throws if none is visible.
        Return browser.Controls.Find(name, True).OfType(Of T).First(Function(c) c.Visible)
    End Function

    Private Function Rows() As String()
        Return Find(Of ListView)("ChildListView").Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>Selects the rows whose text starts with one of the texts and clicks, as a user does.</summary>
    Private Sub ClickRows(listName As String, ParamArray texts As String())
        ' Rows matching a prefix are selected and all others deselected; the protected OnClick is
        ' invoked by reflection because ListView offers no public way to raise Click.
        Dim list = Find(Of ListView)(listName)
        For Each item As ListViewItem In list.Items
            item.Selected = texts.Any(Function(t) item.Text.StartsWith(t))
        Next
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub BrowsingCategoriesAndCopyingHandsTheSeriesToTheHost()
        db = OpenServer()
        Using form = ShowBrowser()
            ' The root listing puts the search entry before the categories.
            Assert.Equal({"Search By", "Electricity", "Petroleum"}, Rows())
            Dim list = Find(Of ListView)("ChildListView")
            ' Items are keyed by category id, so Items("1") is the Electricity row and its tooltip
            ' names that id.
            Assert.Equal("Category Id: 1", list.Items("1").ToolTipText)
            ' the search entry is no series to open
            list.Items("Search By").Selected = True
            list.ContextMenuStrip.Items("OpenToolStripMenuItem2").PerformClick()
            Assert.DoesNotContain(MessageId.PreviewSelected, messages)
            ClickRows("ChildListView", "Electricity")
            ClickRows("ChildListView", "Net generation")
            ' Inside a category a ".." row comes first for climbing back up.
            Assert.Equal({"..", "Net generation : all fuels : United States : all sectors : annual",
                          "Net generation : all fuels : United States : all sectors : monthly",
                          "Net generation : all fuels : United States : all sectors : quarterly"}, Rows())
            ' The prefixes ending in "a" and "q" select the annual and quarterly rows and leave
            ' monthly unselected.
            ClickRows("ChildListView", "Net generation : all fuels : United States : all sectors : a", "Net generation : all fuels : United States : all sectors : q")
            Find(Of ListView)("ChildListView").ContextMenuStrip.Items("CopyToolStripMenuItem").PerformClick()
            Assert.Contains(MessageId.CopySelected, messages)
            ' SearchNext order is not part of the contract, so the ids are sorted before
            ' comparing.
            Assert.Equal({"ELEC.GEN.ALL-US-99.A", "ELEC.GEN.ALL-US-99.Q"}, selected.OrderBy(Function(s) s).ToArray())
            Dim attr As Object = Nothing
            Assert.Equal(5, Read(selected(0), attr).Length)
            ' the first breadcrumb climbs back to the root
            Dim crumbs = Find(Of MenuStrip)("MenuStrip1")
            ' Every crumb but the last ends in ">", one per level from the root down to the
            ' category shown.
            Assert.Equal({"EIA Data Sets >", "Electricity >", "Net generation"}, crumbs.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
            ' (a click on a strip item, which PerformClick does not pass to the strip under Mono)
            GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(crumbs, {New ToolStripItemClickedEventArgs(crumbs.Items(0))})
            Application.DoEvents()
            Assert.Equal({"Search By", "Electricity", "Petroleum"}, Rows())
        End Using
    End Sub

    <Fact>
    Public Sub KeywordSearchPagesThroughItsResultsAndOpensTheChosenSeries()
        db = OpenServer()
        Using form = ShowBrowser()
            ClickRows("ChildListView", "Search By")
            ' a category search for text that is no number finds nothing
            Find(Of ComboBox)("searchByCB").SelectedItem = "Category ID"
            Find(Of TextBox)("searchTB").Text = "electricity"
            Find(Of Button)("SearchBtn").PerformClick()
            ' The search runs asynchronously; the wait ends once the NextPage button is enabled
            ' again.
            Until(Function() Find(Of Button)("NextPage").Enabled)
            Find(Of ComboBox)("searchByCB").SelectedItem = "Keyword(s)"
            ' The double space and mixed case still find the same series, so keywords are split on
            ' whitespace and matched regardless of case.
            Find(Of TextBox)("searchTB").Text = "retail  SALES"
            Find(Of Button)("SearchBtn").PerformClick()
            Until(Function() Find(Of ListView)("SearchListView").Items.Count > 0)
            Dim results = Find(Of ListView)("SearchListView")
            ' 16 rows per page over 2 pages: the second page below holds the remaining 3, 19
            ' results in all.
            Assert.Equal(16, results.Items.Count)
            Assert.Equal("Total pages: 2", Find(Of Label)("PageCountLB").Text)
            ' a page box without a number pages on from the page shown
            Dim pageBox = Find(Of TextBox)("TotalPagesTB")
            pageBox.Text = ""
            Find(Of Button)("NextPage").PerformClick()
            Until(Function() results.Items.Count = 3)
            ' The second column of each result row holds the series id.
            Assert.Equal({"ELEC.SALES.TX-ALL.A", "ELEC.SALES.VA-ALL.A", "ELEC.SALES.WA-ALL.A"}, results.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray())
            ClickRows("SearchListView", "Retail sales of electricity : Virginia")
            results.ContextMenuStrip.Items("OpenToolStripMenuItem").PerformClick()
            Assert.Contains(MessageId.PreviewSelected, messages)
            ' Opening one selected result previews exactly that series.
            Assert.Equal({"ELEC.SALES.VA-ALL.A"}, selected.ToArray())
            pageBox.Text = "x"
            Find(Of Button)("PreviousPage").PerformClick()
            ' With "x" in the page box, PreviousPage goes from page 2 back to the 16 rows of page
            ' 1.
            Until(Function() results.Items.Count = 16)
            ' Enter on it goes back to page 1 without searching
            pageBox.Text = "x"
            ' OnKeyPress is protected, so Enter is delivered by reflection.
            GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pageBox, {New KeyPressEventArgs(ChrW(Keys.Enter))})
            Assert.Equal("1", pageBox.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DownloadBulkFileSavesTheCategorysFileWhereTheUserChooses()
        db = OpenServer()
        ' A Guid in the name keeps concurrent or repeated runs from sharing a file.
        Dim target = Path.Combine(Path.GetTempPath(), "eia-test-" & Guid.NewGuid().ToString("N") & ".txt")
        Using form = ShowBrowser()
            ' a right click selects the row and opens the root's menu
            Dim list = Find(Of ListView)("ChildListView")
            list.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Petroleum").Selected = True
            ' The download dialog has a single TextBox for the path; the file is read right after
            ' the form closes, with no wait.
            WithModal(Sub() list.ContextMenuStrip.Items("DownloadBulkFileToolStripMenuItem").PerformClick(),
                      Sub(dialog)
                          dialog.Controls.OfType(Of TextBox).Single().Text = target
                          dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Download").PerformClick()
                      End Sub)
        End Using
        Try
            Dim lines = File.ReadAllLines(target)
            ' The bulk file holds one JSON object per line, starting with the category's first
            ' series.
            Assert.Equal(6, lines.Length)
            Assert.StartsWith("{""series_id"":""PET.MCRFPUS2.M""", lines(0))
        Finally
            File.Delete(target)
        End Try
    End Sub

    <Fact>
    Public Sub FileDatabaseScansTheBulkFileAndReadsSearchesAndBrowsesIt()
        Dim bulk = Path.GetTempFileName()
        Try
            Using client As New WebClient()
                ' GetTempFileName has already created an empty file, which DownloadFile overwrites
                ' with the server's electricity bulk file.
                client.DownloadFile(Server & "/bulk/ELEC.txt", bulk)
            End Using
            db = OpenFile(bulk)
            ' Opening scans the whole file; row 0, column 1 of the attributes gives the counts,
            ' one per line.
            Assert.Equal("22 series found" & vbCrLf & "4 categories found", db.GetAttributes()(0, 1))
            Dim attr As Object = Nothing
            Assert.Equal({"2014 69000", "2015 69000", "2016 69000", "2017 69000"}, Read("ELEC.SALES.CA-ALL.A", attr))
            Assert.Equal("Retail sales of electricity : California : all sectors : annual", Attribute(attr, "description"))
            Assert.Equal("2018M06 NaN", Read("ELEC.GEN.ALL-US-99.M", attr).Last())
            ' A series that is not in this file fails with the same code as an unknown id on the
            ' server.
            Assert.Equal(-2147220491, ErrorCode(Sub() Read("PET.MCRFPUS2.M", attr)))
            ' "*" matches every series, so the count equals the 22 the scan reported.
            db.SearchByAttributes("*", "")
            Dim name As String = Nothing, count = 0
            While db.SearchNext(name, attr)
                count += 1
            End While
            Assert.Equal(22, count)
            Using form = ShowBrowser()
                Assert.Equal({"Search By", "Net generation", "Retail sales of electricity"}, Rows())
                ClickRows("ChildListView", "Retail sales of electricity")
                ClickRows("ChildListView", "Retail sales by state")
                ' Rows includes the ".." entry.
                Assert.Equal(19, Rows().Length)
                ' the search view searches the file's series as the server searches its own
                ClickRows("ChildListView", "..")
                ClickRows("ChildListView", "..")
                ClickRows("ChildListView", "Search By")
                Dim results = Find(Of ListView)("SearchListView")
                Dim ids = Function() results.Items.Cast(Of ListViewItem).Select(Function(r) r.SubItems(1).Text).ToArray()
                ' Reversed keyword order and mixed case give the same 16 plus 3 results as the
                ' server search.
                Find(Of TextBox)("searchTB").Text = "sales RETAIL"
                Find(Of Button)("SearchBtn").PerformClick()
                Until(Function() results.Items.Count = 16)
                Assert.Equal("Total pages: 2", Find(Of Label)("PageCountLB").Text)
                Find(Of Button)("NextPage").PerformClick()
                Until(Function() results.Items.Count = 3)
                Assert.Equal({"ELEC.SALES.TX-ALL.A", "ELEC.SALES.VA-ALL.A", "ELEC.SALES.WA-ALL.A"}, ids())
                ClickRows("SearchListView", "Retail sales")
                results.ContextMenuStrip.Items("CopyToolStripMenuItem").PerformClick()
                ' Copying with all three rows selected hands every id on the page to the host.
                Assert.Equal(ids(), selected.OrderBy(Function(id) id).ToArray())
                Assert.All(selected, Sub(id) Assert.NotEmpty(Read(id, attr)))
                ' a new search starts on its first page; one that finds nothing empties the list
                Find(Of ComboBox)("searchByCB").SelectedItem = "Series ID"
                ' A Series ID search matches a lower-case id prefix, here the three ELEC.GEN
                ' series.
                Find(Of TextBox)("searchTB").Text = "elec.gen"
                Find(Of Button)("SearchBtn").PerformClick()
                Until(Function() results.Items.Count = 3 AndAlso ids()(0).StartsWith("ELEC.GEN"))
                ' "*" works as a wildcard inside an id: only the monthly series ends in "-99.M".
                Find(Of TextBox)("searchTB").Text = "ELEC.*-99.M"
                Find(Of Button)("SearchBtn").PerformClick()
                Until(Function() results.Items.Count = 1)
                Assert.Equal({"ELEC.GEN.ALL-US-99.M"}, ids())
                Find(Of ComboBox)("searchByCB").SelectedItem = "Keyword(s)"
                Find(Of TextBox)("searchTB").Text = "sales texas coal"
                Find(Of Button)("SearchBtn").PerformClick()
                Until(Function() results.Items.Count = 0)
                ' An empty result also sets the page count to 0.
                Assert.Equal("Total pages: 0", Find(Of Label)("PageCountLB").Text)
            End Using
            ' Closed before Finally deletes the file the database was read from.
            db.Close()
        Finally
            File.Delete(bulk)
        End Try
    End Sub

    <Fact>
    Public Sub FileDatabaseCountsDuplicateCategoriesAndRereadsAnHourlySeriesAfterItsAttributes()
        Dim bulk = Path.GetTempFileName()
        ' The same category line is written twice so that the scan reports a duplicate.
        Dim category = "{""category_id"":""7"",""parent_category_id"":""0"",""name"":""Demand"",""childseries"":[""EBA.US.D.HL""]}"
        ' The hourly series stores newest first with a -05 offset; the reader converts to UTC, so
        ' "20180613T06-05" reads as "2018-06-13 11:00" and keeps the file's order.
        File.WriteAllText(bulk, "{""series_id"":""EBA.US.D.HL"",""name"":""Demand"",""f"":""HL"",""start"":""20180613T05-05"",""end"":""20180613T06-05"",""data"":[[""20180613T06-05"",2],[""20180613T05-05"",1]]}" & vbLf & category & vbLf & category & vbLf)
        Try
            db = OpenFile(bulk)
            Assert.EndsWith("1 duplicate categories found", CStr(db.GetAttributes()(0, 1)))
            Dim attr As Object = Nothing
            Assert.Equal({"2018-06-13 11:00 2", "2018-06-13 10:00 1"}, Read("EBA.US.D.HL", attr))
            db.ReadObjectAttributes("EBA.US.D.HL", "", attr)
            ' Reading attributes after the values still gives the converted start: T05-05 becomes
            ' 10:00.
            Assert.Equal("2018-06-13 10:00", Attribute(attr, "start"))
            db.Close()
        Finally
            File.Delete(bulk)
        End Try
    End Sub

    <Fact>
    Public Sub KeywordSearchReplyKeepsNamesOutsideAscii()
        Dim reply = Text.Encoding.UTF8.GetBytes("{""response"":{""numFound"":1,""docs"":[{""series_id"":""X"",""name"":[""Québec"",""coal""]}]}}")
        ' Each name part is followed by a space, giving "Québec coal ", and the UTF-8 "é" survives
        ' parsing.
        Assert.Equal("Québec coal ", New EiaParser(New JsonReader()).ParseSeriesByKeywordSearch(reply, 10, 0, 0)("X"))
    End Sub
End Class
