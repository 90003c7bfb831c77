Imports System.Globalization
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives the WHO extension as the host does (manager, OpenDb, then read or the browser control on a
''' form, answering its messages) against the data-services stand-in.
''' </summary>
Public Class WhoDatabaseTests
    ''' <summary>
    ''' The server is started once for the whole class, since the field is Shared, and every test
    ''' instance reuses that base address with the database's path appended.
    ''' </summary>
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "who"

    ''' <summary>
    ''' Opened afresh in the constructor, so each test gets its own database object.
    ''' </summary>
    Private db As IDatabase
    Private browser As CategoryBrowserControl
    ''' <summary>
    ''' Every message id the browser raised, in arrival order; tests check the last one to see which
    ''' menu action reached the host.
    ''' </summary>
    Private ReadOnly messages As New List(Of MessageId)
    ''' <summary>
    ''' Filled only when a preview or copy message arrives, keyed by series name; Add throws on a
    ''' repeated name, so a selection that yields the same series twice fails the test.
    ''' </summary>
    Private ReadOnly selected As New Dictionary(Of String, Object)

    ''' <summary>
    ''' Each test runs on a new instance, so every test starts in the invariant culture; the read
    ''' test switches to a decimal-comma culture later and restores it.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Dim mgr As New ServerDatabaseManager()
        ' Called before OpenDb, in the order the host uses; the returned attribute string is not
        ' needed here and is discarded.
        mgr.GetAttributes("EViews13 2024-01-15")
        db = mgr.OpenDb("WHO", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
    End Sub

    ''' <summary>
    ''' The attributes come back as a two-column array, name in column 0 and value in column 1; the
    ''' scan returns the first row whose name matches, or Nothing if none does.
    ''' </summary>
    Private Shared Function Attribute(attr As Object, name As String) As Object
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' ReadObject fills vals and ids as parallel arrays; pairing them by index gives a map from
    ''' observation id (a year here) to value, and any exception from the read reaches the caller
    ''' unchanged.
    ''' </summary>
    Private Function Read(id As String, ByRef attr As Object) As Dictionary(Of String, Double)
        Dim vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject(id, "", attr, vals, ids)
        Dim series As New Dictionary(Of String, Double)
        For i = 0 To UBound(ids)
            series.Add(ids(i), vals(i))
        Next
        Return series
    End Function

    ''' <summary>Shows the database's browser on a form, the host answering its messages.</summary>
    Private Function ShowBrowser() As Form
        ' The browser is the control the database hands back for an empty search; DirectCast fails
        ' at once if another type comes back.
        browser = DirectCast(db.SearchByBrowser(Nothing, ""), CategoryBrowserControl)
        ' The host's side of the conversation: on preview or copy it pulls the whole selection
        ' through SearchNext until that returns False, the same way the host collects the chosen
        ' series.
        AddHandler browser.BrowserEvent, Sub(id As MessageId, args As Object, ByRef result As Object)
                                             messages.Add(id)
                                             If id = MessageId.PreviewSelected Or id = MessageId.CopySelected Then
                                                 Dim name As String = Nothing, attr As Object = Nothing
                                                 While db.SearchNext(name, attr)
                                                     selected.Add(name, attr)
                                                 End While
                                             End If
                                         End Sub
        ' The size gives the docked control room to lay out its lists before the test reads them.
        Dim form As New Form With {.Width = 900, .Height = 650}
        browser.Dock = DockStyle.Fill
        form.Controls.Add(browser)
        ' Show followed by DoEvents lets the control's load and first layout run, so the root rows
        ' exist before Rows is called.
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Finds both list views anywhere inside the control and returns the first visible one; First
    ''' throws if neither is visible.
    ''' </summary>
    Private Function VisibleList() As ListView
        Return browser.Controls.Find("ChildListView", True).Concat(browser.Controls.Find("SearchListView", True)) _
            .OfType(Of ListView).First(Function(l) l.Visible)
    End Function

    Private Function Rows() As String()
        Return VisibleList().Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
    End Function

    ''' <summary>Selects the rows whose text starts with one of the given texts, as a user's click does.</summary>
    Private Function SelectRows(ParamArray texts As String()) As ListView
        ' Clearing first keeps a selection from an earlier step out of this one; rows are matched
        ' by prefix, so a caller can pass "Europe" for a longer label, and the assert fails early
        ' when nothing matched.
        Dim list = VisibleList()
        list.SelectedItems.Clear()
        For Each item As ListViewItem In list.Items
            item.Selected = texts.Any(Function(t) item.Text.StartsWith(t))
        Next
        Assert.NotEqual(0, list.SelectedItems.Count)
        Return list
    End Function

    Private Sub ClickRow(text As String)
        Dim list = SelectRows(text)
        ' OnClick is protected, so it is reached by reflection; it raises the list's Click with
        ' the target row selected, as a mouse click would, and DoEvents lets the navigation that
        ' follows finish.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Private Sub Menu(name As String)
        ' Context menu items are looked up by their control name; PerformClick raises the item's
        ' Click as the menu would.
        VisibleList().ContextMenuStrip.Items(name).PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub ReadGivesYearlyValuesWithGapsAsNaNAndTheDimensionAttributes()
        Dim attr As Object = Nothing
        ' Gaps inside the range are kept as ids: 2017 has no value from the service, yet it
        ' appears as a key with NaN.
        Dim series = Read("LIFE_EXPECT__REGION:AFR__SEX:FMLE", attr)
        Assert.Equal({"2015", "2016", "2017", "2018", "2019"}, series.Keys.ToArray)
        Assert.Equal(64.2, series("2016"))
        Assert.True(Double.IsNaN(series("2017")))
        Assert.Equal("Years", Attribute(attr, "UNIT"))
        ' start and end match the first and last ids, 2015 and 2019, and the frequency is annual.
        Assert.Equal("2015", Attribute(attr, "start"))
        Assert.Equal("2019", Attribute(attr, "end"))
        Assert.Equal("A", Attribute(attr, "freq"))

        ' A year the service lists without a number is NaN too.
        series = Read("TB_INCID__COUNTRY:KEN", attr)
        ' Here the year is listed but carries no number, and the result is still NaN rather than
        ' an error or a missing key.
        Assert.True(Double.IsNaN(series("2016")))
        Assert.Equal(319.0, series("2017"))
        Assert.Equal("Lower middle income", Attribute(attr, "WORLD_BANK_INCOME_GROUP"))

        ' A locale with a decimal comma reads the same values.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            series = Read("LIFE_EXPECT__REGION:AFR__SEX:FMLE", attr)
        Finally
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        End Try
        Assert.Equal(64.2, series("2016"))

        ' A reply without facts gives every listed year as NaN, and without any year an error.
        Dim vals As Object = Nothing, ids As Object = Nothing
        ' The reply lists only 2015 and 2017, yet ids come back as 2015, 2016 and 2017: the years
        ' between the first and last are filled in, and with no facts vals(1), the 2016 value, is
        ' NaN.
        Assert.True(New WHOParser().ReadDataReply(Text.Encoding.ASCII.GetBytes(
            "{""dimension"":[{""label"":""YEAR"",""code"":[{""label"":""2015"",""attr"":[]},{""label"":""2017"",""attr"":[]}]}],""fact"":[]}"), attr, vals, ids))
        Assert.Equal({"2015", "2016", "2017"}, DirectCast(ids, String()))
        Assert.True(Double.IsNaN(vals(1)))
        ' This code has no years at all, and the read surfaces as a COM exception instead of an
        ' empty series.
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() Read("LIFE_EXPECT__REGION:AFR__SEX:NONE", attr))
    End Sub

    <Fact>
    Public Sub BrowsingDownToSeriesHandsTheSelectionToTheHostAndTheBreadcrumbClimbsBack()
        Using form = ShowBrowser()
            Assert.Equal({"Search By", "Indicators"}, Rows())
            ClickRow("Indicators")
            ClickRow("Adult mortality")
            ' An indicator's children are the ".." row for going up, then one row per dimension,
            ' labelled with its display name and code.
            Assert.Equal({"..", "By country (COUNTRY)", "By region (REGION)", "By sex (SEX)"}, Rows())
            ClickRow("By region")
            ClickRow("Europe")
            Assert.Equal(5, Rows().Length)
            ' Two steps up lead from the region's series list back to the indicator's dimension
            ' list.
            ClickRow("..")
            ClickRow("..")
            ClickRow("By country")
            ClickRow("Germany")
            ' The listed names carry three underscores before REGION, while the names handed to
            ' the host at the next assert carry two, so the row text and the id given to the host
            ' differ.
            Assert.Equal({"..", "ADULT_MORT___REGION:EUR__COUNTRY:DEU__SEX:FMLE", "ADULT_MORT___REGION:EUR__COUNTRY:DEU__SEX:MLE"}, Rows())

            SelectRows("ADULT_MORT")
            ' The Open item raises PreviewSelected, and the handler drains both selected series
            ' into selected.
            Menu("OpenToolStripMenuItem")
            Assert.Equal(MessageId.PreviewSelected, messages.Last)
            Assert.Equal({"ADULT_MORT__REGION:EUR__COUNTRY:DEU__SEX:FMLE", "ADULT_MORT__REGION:EUR__COUNTRY:DEU__SEX:MLE"}, selected.Keys.OrderBy(Function(k) k).ToArray)
            Dim attr = selected("ADULT_MORT__REGION:EUR__COUNTRY:DEU__SEX:MLE")
            ' Each series carries its own range from SearchNext, here 2016 to 2018 for the male
            ' series.
            Assert.Equal("2016", Attribute(attr, "start"))
            Assert.Equal("2018", Attribute(attr, "end"))
            ' After the preview the browser still navigates, and the region list has the same five
            ' rows as before.
            ClickRow("..")
            ClickRow("..")
            ClickRow("By region")
            ClickRow("Europe")
            Assert.Equal(5, Rows().Length)

            ' MenuStrip1 holds the breadcrumb; ItemClicked is raised by reflection on the item at
            ' index 1, which goes back to the list that holds the indicators.
            Dim crumbs = DirectCast(browser.Controls.Find("MenuStrip1", True)(0), MenuStrip)
            GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(crumbs, {New ToolStripItemClickedEventArgs(crumbs.Items(1))})
            Application.DoEvents()
            Assert.Contains("Tuberculosis incidence (per 100 000 population) (TB_INCID)", Rows())
        End Using
    End Sub

    <Fact>
    Public Sub SiblingIndicatorsKeepTheirOwnDimensionsAndValues()
        ' In a list of 1003 indicators, the 998th's second dimension and the 1003rd's first fall
        ' on the same generated id, its first on that of the 1003rd row under Search By, and
        ' their values' ids meet too.
        Dim parser As New WHOParser, listed As New ArrayList
        ' A single-dimension reply of 1003 codes, I1 to I1003, is built so the parser creates that
        ' many sibling categories.
        Dim list = Text.Encoding.ASCII.GetBytes("{""dimension"":[{""code"":[" & String.Join(",",
            Enumerable.Range(1, 1003).Select(Function(i) "{""label"":""I" & i & """,""display"":""Indicator " & i & """}")) & "]}]}")
        ' Category ids are generated from the base 100000000, and listed receives them in reply
        ' order, so listed(997) is the 998th indicator and listed(1002) the 1003rd.
        parser.ReadGetCategoriesReply(list, 100000000, New Hashtable, "", listed)
        Dim parentId As Integer, description As String = Nothing, path As String = Nothing
        Dim dims As Integer() = Nothing, dimNames As String() = Nothing, names As String() = Nothing, descriptions As String() = Nothing
        ' Returns the sorted display names of a category's children and, as a side effect, leaves
        ' dims holding their ids for the next lookup.
        Dim children = Function(id As Integer) As String()
                           parser.GetCategoryInfo(id, parentId, description, path, dims, dimNames, names, descriptions)
                           Return dimNames.OrderBy(Function(d) d).ToArray
                       End Function
        For Each reply In {"{""label"":""REGION"",""display"":""WHO region"",""code"":[{""label"":""AFR"",""display"":""Africa""}]},{""label"":""SEX"",""display"":""Sex"",""code"":[{""label"":""MLE"",""display"":""Male""},{""label"":""FMLE"",""display"":""Female""}]}",
                           "{""label"":""COUNTRY"",""display"":""Country"",""code"":[{""label"":""KEN"",""display"":""Kenya""}]}"}
            ' The reply with REGION and SEX goes to the 998th indicator and the COUNTRY reply to
            ' the 1003rd, the pair whose generated dimension ids collide as described above.
            parser.ReadGetCategoriesReply1(Text.Encoding.ASCII.GetBytes("{""dimension"":[" & reply & "]}"), listed(If(reply.Contains("SEX"), 997, 1002)), 0, "")
        Next
        ' The root and Search By categories are added with their ids before the indicator list is
        ' loaded under Search By, which places the 1003rd row on the colliding id.
        parser.AddCategory(900000000, "World Health Organization")
        parser.AddCategory(300000000, "Search By")
        parser.GetSearchGhoIndicators(list, "indicator")
        Assert.Contains("Indicator 1003 (I1003)", children(300000000))
        Assert.Equal({"By region (REGION)", "By sex (SEX)"}, children(listed(997)))
        Assert.Equal({"By country (COUNTRY)"}, children(listed(1002)))
        ' dims still holds the 1003rd indicator's dimension ids from the call above; its only
        ' child is Kenya, so the colliding ids did not merge REGION or SEX values into COUNTRY.
        Assert.Equal({"Kenya (KEN)"}, children(dims(0)))
    End Sub

    <Fact>
    Public Sub KeywordSearchFindsIndicatorsAndLeadsToTheirSeries()
        Using form = ShowBrowser()
            ClickRow("Search By")
            Dim box = browser.Controls.Find("searchTB", True)(0)
            Dim search = DirectCast(browser.Controls.Find("SearchBtn", True)(0), Button)
            ' Only the adult mortality indicator matches "mortality" in this data.
            box.Text = "mortality"
            search.PerformClick()
            Assert.Equal({"Adult mortality rate (per 1000 population) (ADULT_MORT)"}, Rows())
            ClickRow("Adult mortality")
            ClickRow("By region")
            ClickRow("Africa")

            ' A new search replaces the last one's entries, though they share ids.
            box.Text = "TUBERCULOSIS"
            search.PerformClick()
            Assert.Equal({"Tuberculosis incidence (per 100 000 population) (TB_INCID)"}, Rows())
            ClickRow("Tuberculosis")
            Assert.Equal({"..", "By country (COUNTRY)"}, Rows())
            ClickRow("By country")
            ClickRow("Germany")
            ' The listed text carries three underscores before COUNTRY, while the name copied to
            ' the host below carries two.
            Assert.Equal({"..", "TB_INCID___COUNTRY:DEU"}, Rows())
            ClickRow("..")
            ' ".." returns to the country list, where Norway is chosen instead of Germany.
            ClickRow("Norway")
            SelectRows("TB_INCID")
            Menu("CopyToolStripMenuItem")
            Assert.Equal(MessageId.CopySelected, messages.Last)
            ' Nothing was previewed earlier in this test, so the one copied series is the only
            ' key.
            Assert.Equal({"TB_INCID__COUNTRY:NOR"}, selected.Keys.ToArray)
            Assert.Equal("2014", Attribute(selected("TB_INCID__COUNTRY:NOR"), "start"))
        End Using
    End Sub
End Class
