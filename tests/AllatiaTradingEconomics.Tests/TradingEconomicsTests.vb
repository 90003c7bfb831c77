''' <summary>
''' Drives the TradingEconomics extension as the host does (manager, preferences, OpenDb, then read
''' or the browse control on a form, answering its messages) against the data-services stand-in.
''' </summary>
Public Class TradingEconomicsTests
    ''' <summary>
    ''' Shared, so the server starts once for the class; the extension's path is appended to its
    ''' base address.
    ''' </summary>
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "te"
    ''' <summary>
    ''' Preference text is a client prefix followed by the key. The dialog test shows the prefix
    ''' hidden in the dialog and added back on save.
    ''' </summary>
    Private Const Key As String = "client te-standin-key"

    ''' <summary>
    ''' Per-instance fields, so each test starts with its own manager and empty records. messages
    ''' keeps every browser message in arrival order.
    ''' </summary>
    Private ReadOnly mgr As New TradingEconomicsDbMgr()
    Private ReadOnly messages As New List(Of MessageId)
    Private ReadOnly selected As New Dictionary(Of String, Object)
    Private ReadOnly reads As New Dictionary(Of String, Dictionary(Of String, Double))

    ''' <summary>
    ''' The manager gets the host attributes once, before any preferences are set.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        mgr.GetAttributes("EViews13 2024-01-15")
    End Sub

    ''' <summary>
    ''' Each call replaces the preferences on the shared manager before opening, so a later Open
    ''' changes the key the manager holds.
    ''' </summary>
    Private Function Open(prefs As String) As IDatabase
        mgr.SetPreferences(prefs)
        Return mgr.OpenDb("Trading Economics", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
    End Function

    Private Shared Function Attribute(attr As Object, name As String) As Object
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Zips the parallel date and value arrays into a dictionary. Add throws on a repeated date,
    ''' and the ordered assertions rely on insertion order.
    ''' </summary>
    Private Shared Function Read(db As IDatabase, id As String, ByRef attr As Object) As Dictionary(Of String, Double)
        Dim vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject(id, "", attr, vals, ids)
        Dim series As New Dictionary(Of String, Double)
        For i = 0 To UBound(ids)
            series.Add(ids(i), vals(i))
        Next
        Return series
    End Function

    ''' <summary>
    ''' Takes the first match anywhere in the tree, whether or not it is visible.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        Return parent.Controls.Find(name, True).OfType(Of T).First()
    End Function

    ''' <summary>Selects the grid rows with the given ids, as a user's clicks do.</summary>
    Private Shared Sub SelectRows(grid As DataGridView, ParamArray ids As String())
        grid.ClearSelection()
        For Each row As DataGridViewRow In grid.Rows
            row.Selected = ids.Contains(CStr(row.Cells("Symbol").Value))
        Next
    End Sub

    ''' <summary>
    ''' Symbols in the grid's row order.
    ''' </summary>
    Private Shared Function RowIds(grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Symbol").Value)).ToArray
    End Function

    <Fact>
    Public Sub ReadsGiveAnIndicatorsHistoryItsForecastAndAMarketsDailyCloses()
        Dim db = Open(Key)
        Dim attr As Object = Nothing

        ' Ids are symbol, underscore, frequency. History dates carry a time part; forecast and
        ' market dates do not.
        Dim history = Read(db, "USAURATE_Monthly", attr)
        Assert.Equal(12, history.Count)
        Assert.Equal(3.6, history("01/31/2024 00:00:00"))
        Assert.True(Double.IsNaN(history("09/30/2024 00:00:00")))
        Assert.Equal("United States Unemployment Rate", Attribute(attr, "Title"))
        Assert.Equal("Monthly", Attribute(attr, "freq"))

        ' An F before the frequency reads the forecast. Its freq attribute is the short q, while
        ' the history gives Monthly.
        Dim quarters = Read(db, "USAURATE_FQuarterly", attr)
        Assert.Equal({"03/31/2025", "06/30/2025", "09/30/2025", "12/31/2025"}, quarters.Keys.ToArray)
        Assert.Equal(4.4, quarters("12/31/2025"))
        Assert.Equal("q", Attribute(attr, "freq"))
        Assert.Equal("03/31/2025", Attribute(attr, "start"))

        ' The service spells the market frequency "Daily": the id carries it so.
        Dim closes = Read(db, "EURUSD:CUR_Daily", attr)
        Assert.Equal(10, closes.Count)
        Assert.Equal(1.0942, closes("03/11/2024"))
        Assert.Equal("03/04/2024", Attribute(attr, "start"))
        Assert.Equal("03/15/2024", Attribute(attr, "end"))
        Assert.Equal("currency", Attribute(attr, "mktType"))
    End Sub

    <Fact>
    Public Sub AMarketForecastIdReadsItsForecastInEitherCase()
        Dim db = Open(Key)
        Dim attr As Object = Nothing
        ' The lower-case id reads the same forecast as the upper-case one.
        Dim quarters = Read(db, "eurusd:cur_fquarterly", attr)
        Assert.Equal({"06/15/2024", "09/15/2024", "12/15/2024", "03/15/2025"}, quarters.Keys.ToArray)
        Assert.Equal("q", Attribute(attr, "freq"))

        ' The market attribute read dates a forecast by its reply's date.
        Dim msg As String = ""
        ' Calls the reader held by the open database directly; msg is filled only on failure.
        Assert.True(DirectCast(db, TradingEconomicsServerDb).jreader.ReadMarketSeriesAttributes("EURUSD:CUR_FQuarterly", attr, msg))
        Assert.Equal("03/15/2024", Attribute(attr, "start"))
        Assert.Equal("currency", Attribute(attr, "mktType"))
    End Sub

    <Fact>
    Public Sub UnknownSymbolsGiveTheServicesMessage()
        Dim db = Open(Key)
        For Each id In {"NOSUCH_Monthly", "NOSUCH:CUR_Daily"}
            Dim ex = Assert.Throws(Of COMException)(Sub() Read(db, id, Nothing))
            ' The message names the id up to its first underscore: NOSUCH and NOSUCH:CUR.
            Assert.Equal("No data for symbol " & id.Split("_"c)(0), ex.Message)
            Assert.Equal(-2147219387, ex.ErrorCode)
        Next
    End Sub

    <Fact>
    Public Sub WithoutAKeyNothingOpensAndAnUnknownKeyIsRefusedByTheService()
        ' This manager has had no preferences set, so the open itself fails.
        Dim ex = Assert.Throws(Of COMException)(Sub() mgr.OpenDb("Trading Economics", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", ""))
        Assert.Equal(&H8004084C, ex.ErrorCode)

        ' An unknown key still opens; only the service's reply refuses it, at the first read.
        Dim db = Open("client not-a-key")
        ex = Assert.Throws(Of COMException)(Sub() Read(db, "JPNCPI_Monthly", Nothing))
        Assert.Equal("Missing or unknown key", ex.Message)
    End Sub

    <Fact>
    Public Sub ThePreferencesDialogWantsAKeyAndTheOpenDatabaseTakesIt()
        Dim db = Open("client not-a-key")
        Assert.Throws(Of COMException)(Sub() Read(db, "DEUCPI_Monthly", Nothing))

        ' The dialog shows the saved key without its prefix. First OK with an empty key: a message
        ' asks for one and the dialog stays; then a key.
        Dim shown As String = Nothing
        ' Each step returns True once it has acted and is dequeued only then. A False return is
        ' retried on the next tick, so each step waits for the window it needs.
        Dim steps As New Queue(Of Func(Of Boolean))
        Dim dialog As Func(Of Form) = Function() Application.OpenForms.OfType(Of ServerPreferencesDialog).FirstOrDefault(Function(f) f.Visible)
        ' Any visible form other than the preferences dialog counts as the prompt.
        Dim prompt As Func(Of Form) = Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not TypeOf f Is ServerPreferencesDialog)
        steps.Enqueue(Function()
                          If dialog() Is Nothing Then Return False
                          shown = Find(Of TextBox)(dialog(), "ApiKeyTextBox").Text
                          Find(Of TextBox)(dialog(), "ApiKeyTextBox").Text = " "
                          ' The click is posted rather than run here, so this step returns and is
                          ' dequeued first. Otherwise the prompt's modal loop would keep firing
                          ' ticks that run this same step again.
                          dialog().BeginInvoke(New MethodInvoker(Sub() Find(Of Button)(dialog(), "OKButton").PerformClick()))
                          Return True
                      End Function)
        steps.Enqueue(Function()
                          If prompt() Is Nothing Then Return False
                          ' Setting DialogResult on the modal prompt closes it.
                          prompt().DialogResult = DialogResult.OK
                          Return True
                      End Function)
        steps.Enqueue(Function()
                          ' Waits until the prompt has gone while the dialog is still shown, which
                          ' proves the blank key was refused.
                          If prompt() IsNot Nothing OrElse dialog() Is Nothing Then Return False
                          ' The surrounding spaces are trimmed, and the saved text gets the client
                          ' prefix back, so it equals Key.
                          Find(Of TextBox)(dialog(), "ApiKeyTextBox").Text = " te-standin-key "
                          dialog().BeginInvoke(New MethodInvoker(Sub() Find(Of Button)(dialog(), "OKButton").PerformClick()))
                          Return True
                      End Function)
        Dim prefs As String = Nothing
        Dim ok As Boolean
        ' A Windows Forms timer ticks on the UI thread, so it runs inside the dialog's modal
        ' message loop.
        Using timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       If steps.Count > 0 AndAlso steps.Peek()() Then steps.Dequeue()
                                   End Sub
            timer.Start()
            ' Blocks until the dialog closes, returning True on OK and the new preference text in
            ' prefs.
            ok = mgr.ConfigurePreferences(Server, "", "", prefs)
        End Using
        Assert.Equal(0, steps.Count)
        Assert.Equal("not-a-key", shown)
        Assert.True(ok)
        Assert.Equal(Key, prefs)

        ' The refused reply was not kept: the same request now answers with the new key.
        Dim series = Read(db, "DEUCPI_Monthly", Nothing)
        ' The database opened with the refused key now reads, because ConfigurePreferences changed
        ' the manager's key.
        Assert.Equal(2.9, series("01/31/2024 00:00:00"))
    End Sub

    <Fact>
    Public Sub PanelSearchesHandTheSelectedRowsToTheHost()
        Dim db = Open(Key)
        Dim browser = DirectCast(db.SearchByBrowser(Nothing, ""), BrowseControl)
        ' Logs every message. On copy or preview it drains SearchNext and reads each id from
        ' inside the handler.
        AddHandler browser.BrowserEvent, Sub(id As MessageId, args As Object, ByRef result As Object)
                                             messages.Add(id)
                                             If id = MessageId.CopySelected Or id = MessageId.PreviewSelected Then
                                                 Dim name As String = Nothing, attr As Object = Nothing
                                                 While db.SearchNext(name, attr)
                                                     selected.Add(name, attr)
                                                     reads.Add(name, Read(db, name, Nothing))
                                                 End While
                                             End If
                                         End Sub
        Using form As New Form With {.Width = 900, .Height = 650}
            browser.Dock = DockStyle.Fill
            form.Controls.Add(browser)
            form.Show()
            ' Lets the shown form process pending messages before its panels are searched.
            Application.DoEvents()

            Dim indicators = Find(Of CommonPanel_Top)(browser, "Indicators")
            Find(Of TextBox)(indicators, "SearchTB").Text = "unemployment"
            Find(Of Button)(indicators, "SearchBtn").PerformClick()
            Dim grid = Find(Of DataGridView)(indicators, "DD_DataGridView1")
            Assert.Equal({"DEUURATE_FQuarterly", "DEUURATE_FYearly", "DEUURATE_Monthly", "USAURATE_FQuarterly", "USAURATE_FYearly", "USAURATE_Monthly"}, RowIds(grid))
            ' The status strip's first item reports the row count of the search.
            Assert.Equal("Total found: 6", Find(Of StatusStrip)(browser, "StatusStrip1").Items(0).Text)

            SelectRows(grid, "DEUURATE_Monthly", "USAURATE_FYearly")
            grid.ContextMenuStrip.Items("CopyToolStripMenuItem").PerformClick()
            ' The copy must end with CopySelected followed by RestoreDbWin.
            Assert.Equal({MessageId.CopySelected, MessageId.RestoreDbWin}, messages.Skip(messages.Count - 2).ToArray)
            Assert.Equal({"DEUURATE_Monthly", "USAURATE_FYearly"}, selected.Keys.OrderBy(Function(k) k).ToArray)
            Assert.Equal("Germany Unemployment Rate", Attribute(selected("DEUURATE_Monthly"), "description"))
            ' Yearly forecasts key their values by the year alone.
            Assert.Equal(4.3, reads("USAURATE_FYearly")("2024"))

            ' A market tab lists its market; a search in one category replaces the list.
            Find(Of TabControl)(browser, "TabControl1").SelectedIndex = 4
            ' Pumps messages so the selected tab's panel is built and filled.
            Application.DoEvents()
            Dim bonds = Find(Of CommonPanel_Top)(browser, "MktBonds")
            grid = Find(Of DataGridView)(bonds, "DD_DataGridView1")
            ' Six rows are listed before any search.
            Assert.Equal(6, grid.Rows.Count)
            Dim category = Find(Of ComboBox)(bonds, "SearchTypeCB")
            category.SelectedItem = "index"
            Find(Of TextBox)(bonds, "SearchTB").Text = "germany"
            Find(Of Button)(bonds, "SearchBtn").PerformClick()
            Assert.Equal({"DEUIND:IND_Daily", "DEUIND:IND_FQuarterly", "DEUIND:IND_FYearly"}, RowIds(grid))
            ' The category search replaces the listed market and sets bMktSearch.
            Assert.True(bonds.bMktSearch)

            ' Cleared, so only the preview's ids are checked; Add would also throw on a repeated
            ' id.
            selected.Clear()
            SelectRows(grid, "DEUIND:IND_Daily")
            grid.ContextMenuStrip.Items("OpenToolStripMenuItem").PerformClick()
            Assert.Contains(MessageId.PreviewSelected, messages)
            Assert.Equal("Germany Share Index", Attribute(selected("DEUIND:IND_Daily"), "description"))
            Assert.Equal(17937.0, reads("DEUIND:IND_Daily")("03/15/2024"))
        End Using

        ' A wildcard search hands over nothing, and the walk ends at once.
        db.SearchByAttributes("*", "")
        Assert.False(db.SearchNext(Nothing, Nothing))
    End Sub
End Class
