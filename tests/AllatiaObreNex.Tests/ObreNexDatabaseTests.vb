Imports System.Globalization
Imports System.Threading

''' <summary>
''' Drives the ObreNex extension as the host does (manager, OpenDb = sign-in, ReadObject, the browser
''' control on a form answering its messages) against the data-services stand-in.
''' </summary>
Public Class ObreNexDatabaseTests
    ''' <summary>
    ''' Shared, so the server starts once for the class; the extension's path is appended to its
    ''' base address.
    ''' </summary>
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "obrenex"
    ''' <summary>
    ''' Credentials the server accepts. The sign-in test also uses a second user with a different
    ''' password.
    ''' </summary>
    Private Const User As String = "analyst"
    Private Const Password As String = "caldera-2024"

    ''' <summary>
    ''' Runs before every test, because xUnit makes a new instance per test.
    ''' </summary>
    Public Sub New()
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' OpenDb is the sign-in itself, with name and password passed straight through. The optional
    ''' name lets a test sign in as another user.
    ''' </summary>
    Private Shared Function Open(pwd As String, Optional name As String = User) As IDatabase
        Dim mgr As IDatabaseManager = New ObreNexDbMgr()
        mgr.GetAttributes("EViews13 2024-01-15")
        Return mgr.OpenDb("ObreNex", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, name, pwd)
    End Function

    Private Shared Function Attribute(attr As Object, name As String) As Object
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' ReadObject fills parallel arrays of dates and values, which are zipped into a dictionary
    ''' keyed by date text. Add throws on a repeated date. The assertions compare Keys and Values as
    ''' sequences, so they rely on the order of insertion.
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

    <Fact>
    Public Sub SignInIsRefusedWithAWrongPasswordAndAcceptedWithTheRightOne()
        ' A Function lambda is used because Open returns a value. The message text is checked
        ' exactly.
        Dim refused = Assert.Throws(Of COMException)(Function() Open("wrong"))
        Assert.Equal("Invalid user name or password.", refused.Message)
        Assert.NotNull(Open(Password))
        ' This password holds plus, equals and ampersand, characters with meaning in URL-encoded
        ' text, and it must still sign in.
        Assert.NotNull(Open("n0rth+w1nd=&5", "trader"))
    End Sub

    <Fact>
    Public Sub ReadGivesTheDatesValuesAndAttributesOfASeries()
        Dim attr As Object = Nothing
        ' Ids join namespace, entity, key:value filters and the variable with double underscores.
        Dim series = Read(Open(Password), "markets__Price__isin:XS0000000011__close", attr)
        Assert.Equal({"2024-01-02", "2024-01-03", "2024-01-04", "2024-01-05"}, series.Keys)
        Assert.Equal({99.12, 99.4, 99.05, 99.61}, series.Values)
        Assert.Equal("Closing price in percent of par", Attribute(attr, "description"))
        ' start and end are the first and last dates of the series read.
        Assert.Equal("2024-01-02", Attribute(attr, "start"))
        Assert.Equal("2024-01-05", Attribute(attr, "end"))
    End Sub

    <Fact>
    Public Sub ReadFiltersOnEachOfThreeSeriesKeys()
        Dim attr As Object = Nothing
        ' Three key:value filters together leave only two rows, hence two values.
        Dim series = Read(Open(Password), "risk__Exposure__portfolioid:P1__batch:LDNCLOSE__desk:Rates__delta", attr)
        Assert.Equal({12.2, 12.9}, series.Values)
    End Sub

    <Fact>
    Public Sub ReadOfATenorPicksTheVariableOfThatTenor()
        Dim attr As Object = Nothing
        ' curve.5Y.rate walks into the curve array, takes the element whose tenor is 5Y and reads
        ' its rate; the tenor also appears as an attribute.
        Dim series = Read(Open(Password), "markets__Yield__isin:XS0000000011__curve.5Y.rate", attr)
        Assert.Equal({2.75, 2.71, 2.69}, series.Values)
        Assert.Equal("5Y", Attribute(attr, "tenor"))
        ' Two curves on one date: the first is kept, and the last date is the end.
        series = Read(Open(Password), "markets__Yield__isin:US0000000029__curve.5Y.rate", attr)
        Assert.Equal({4.05, 4.02}, series.Values)
        Assert.Equal("2024-01-03", Attribute(attr, "end"))
    End Sub

    <Fact>
    Public Sub AnUnknownNamespaceOrEntityIsAReadError()
        Dim attr As Object = Nothing
        ' An unknown namespace and an unknown entity give the same message.
        For Each id In {"nope__Price__isin:XS0000000011__close", "markets__Nope__isin:XS0000000011__close"}
            Assert.Equal("No data returned", Assert.Throws(Of COMException)(Function() Read(Open(Password), id, attr)).Message)
        Next
    End Sub

    <Fact>
    Public Sub AnExpiredKeyIsRenewedAndTheReadSucceeds()
        Dim first = Open(Password)
        Open(Password) ' the second sign-in retires the first database's key
        Dim attr As Object = Nothing
        ' The first database still reads all four values, so its read gets past the retired key.
        Assert.Equal(4, Read(first, "markets__Price__isin:XS0000000011__volume", attr).Count)
    End Sub

    <Fact>
    Public Sub ADownloadThatFailsGivesItsErrorAndIsTriedAgainWhenTheServerAnswers()
        ' A port that nothing listens on yet.
        Dim port = DataServices.Server.FreePort()
        Dim prefs As New ObreNexPrefs With {.ServerURL = Server, .userName = User, .userPswd = Password}
        ' The reader keeps prefs itself: changing ServerURL below redirects its later requests
        ' without building a new reader.
        Dim reader As New jsonResponseReader(prefs)
        Dim apiError As New ObreNexAPIError
        ' The key from sign-in is stored back into prefs, so the later requests carry it.
        prefs.apiKey = reader.GetNewAPIKey(apiError)
        ' Nothing listens on the port yet: the download fails with a network error.
        prefs.ServerURL = "http://127.0.0.1:" & port & "/obrenex"
        ' On failure the metadata call returns Nothing and leaves the message in apiError.
        Assert.Null(reader.GetVariableMetadata("markets", "Price", apiError))
        Assert.Equal("No data returned", apiError.errorMessage)
        ' Once a server listens on that port, the same reader's same call succeeds. The earlier
        ' failure is therefore not remembered, and the result is keyed by variable name.
        DataServices.Server.Start(port)
        Assert.True(reader.GetVariableMetadata("markets", "Price", apiError).ContainsKey("close"))
    End Sub

    ''' <summary>A reader signed in to the stand-in, as OpenDb makes one.</summary>
    Private Shared Function SignedInReader() As jsonResponseReader
        Dim prefs As New ObreNexPrefs With {.ServerURL = Server, .userName = User, .userPswd = Password}
        Dim reader As New jsonResponseReader(prefs)
        prefs.apiKey = reader.GetNewAPIKey(New ObreNexAPIError)
        Return reader
    End Function

    <Fact>
    Public Sub ASeriesReplyThatIsNotAJsonArrayIsAReadError()
        Dim reader = SignedInReader()
        Dim vals As Object = Nothing, ids As Object = Nothing, count As Integer, apiError As New ObreNexAPIError
        ' A JSON object rather than an array is refused with False and the read error message.
        Assert.False(reader.ParseData("{""asOf"":""2024-01-02"",""close"":99.12}", "close", "asOf", vals, ids, apiError, count, New Hashtable))
        Assert.Equal("No data returned", apiError.errorMessage)
        ' Text that is not JSON also fails. Only a non-empty message is required, not its wording.
        Assert.False(reader.ParseForStructData("markets", "Yield", "<html>", vals, ids, count, New Hashtable, apiError, {"curve", "5Y", "rate"}))
        Assert.NotEmpty(apiError.errorMessage)
    End Sub

    <Fact>
    Public Sub PeriodDatesAreSortedAsText()
        Dim reader = SignedInReader()
        Dim vals As Object = Nothing, ids As Object = Nothing, count As Integer
        ' The reply lists the later quarter first, and the ids come back in text order: 2023Q4
        ' before 2024Q1.
        Assert.True(reader.ParseData("[{""asOf"":""2024Q1"",""close"":2},{""asOf"":""2023Q4"",""close"":1}]", "close", "asOf", vals, ids, New ObreNexAPIError, count, New Hashtable))
        Assert.Equal(New Object() {"2023Q4", "2024Q1"}, CType(ids, Object()))
        ' The same text ordering holds for month labels read through a tenor path.
        Assert.True(reader.ParseForStructData("markets", "Yield", "[{""asOf"":""2024-M01"",""curve"":[{""tenor"":""5Y"",""rate"":2}]},{""asOf"":""2023-M12"",""curve"":[{""tenor"":""5Y"",""rate"":1}]}]", vals, ids, count, New Hashtable, New ObreNexAPIError, {"curve", "5Y", "rate"}))
        Assert.Equal(New Object() {"2023-M12", "2024-M01"}, CType(ids, Object()))
    End Sub

    ''' <summary>
    ''' Searches the whole control tree and keeps the first visible match, so hidden screens with
    ''' the same control names are skipped. First throws when there is none.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        Return parent.Controls.Find(name, True).OfType(Of T).First(Function(c) c.Visible)
    End Function

    ''' <summary>Shows the browser on the form, picks the namespace in the list and presses Next.</summary>
    Private Shared Sub OpenNamespace(form As Form, browser As BrowseControl, ns As String)
        ' Docking and showing the form create the handles and lay the browser out, as in the host.
        browser.Dock = DockStyle.Fill
        form.Controls.Add(browser)
        form.Show()
        Dim namespaces As DataGridView = Nothing
        ' Polls up to 100 times, 50 ms apart, pumping messages until the namespace grid exists and
        ' has rows. If it never fills, the next line throws and the test fails.
        For i = 1 To 100
            Application.DoEvents()
            namespaces = browser.Controls.Find("datasetsGridView", True).OfType(Of DataGridView).FirstOrDefault()
            If namespaces IsNot Nothing AndAlso namespaces.Rows.Count > 0 Then Exit For
            Thread.Sleep(50)
        Next
        ' Selects the row whose first cell equals ns by making that cell current.
        namespaces.CurrentCell = namespaces.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value = ns).Cells(0)
        Find(Of Button)(browser, "btnNext").PerformClick()
    End Sub

    ''' <summary>Clicks the entity's tab link, as a mouse click on it does.</summary>
    Private Shared Sub ClickTab(screen As Control, entity As String)
        Dim tab = Find(Of LinkLabel)(screen, entity)
        ' LinkLabel has no public click method, so the protected OnLinkClicked is called through
        ' reflection with the first link, which raises LinkClicked.
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tab, {New LinkLabelLinkClickedEventArgs(tab.Links(0))})
    End Sub

    <Fact>
    Public Sub TimeSeriesScreenHandsTheSelectionWithItsAttributesToTheHost()
        Dim db = Open(Password)
        ' The browser comes back as an Object and is cast to BrowseControl to reach its event and
        ' controls.
        Dim browser = DirectCast(db.SearchByBrowser(Nothing, ""), BrowseControl)
        Dim selected As New Dictionary(Of String, Object)
        ' The copy only sends a message; the host then pulls each selected id and its attributes
        ' through SearchNext. Add throws if an id repeats.
        AddHandler browser.BrowserEvent, Sub(id As MessageId, args As Object, ByRef result As Object)
                                             If id = MessageId.CopySelected Then
                                                 Dim name As String = Nothing, attr As Object = Nothing
                                                 While db.SearchNext(name, attr)
                                                     selected.Add(name, attr)
                                                 End While
                                             End If
                                         End Sub
        Using form As New Form With {.Width = 960, .Height = 800}
            OpenNamespace(form, browser, "markets")
            ' After Next, exactly one time-series screen must exist.
            Dim screen = browser.Controls.OfType(Of ucSelectTimeSeries).Single()
            Find(Of TextBox)(screen, "TextBox1").Text = "XS0000000011"
            Find(Of Button)(screen, "submitBtn").PerformClick()
            Dim variables = Find(Of DataGridView)(screen, "VariablesDataGridView")
            Assert.Equal({"close", "currency", "volume"}, variables.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Name").Value)))
            variables.ClearSelection()
            variables.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells("Name").Value = "close").Selected = True
            ' Only close is selected, so the copy hands over a single id.
            variables.ContextMenuStrip.Items("CopyStripMenuItem").PerformClick()

            ' Another entity's tab lists that entity's variables and identifier fields.
            ClickTab(screen, "Yield")
            Find(Of TextBox)(screen, "TextBox1").Text = "XS0000000011"
            Find(Of Button)(screen, "submitBtn").PerformClick()
            ' The same grid now lists the Yield variables, one per tenor of the curve.
            Assert.Equal({"curve.1Y.rate", "curve.5Y.rate"}, variables.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Name").Value)))
            Assert.Equal({"isin"}, Find(Of ComboBox)(screen, "identifierCB").Items.Cast(Of String))
        End Using

        ' The handed-over id writes its filter with an equals sign, whereas read ids use a colon.
        Dim attributes = selected("markets__Price__isin=XS0000000011__close")
        Assert.Equal("Closing price in percent of par", Attribute(attributes, "description"))
    End Sub

    <Fact>
    Public Sub BatchScreenListsTheBatchesOfEachIdentifierTyped()
        Dim browser = DirectCast(Open(Password).SearchByBrowser(Nothing, ""), BrowseControl)
        Using form As New Form With {.Width = 960, .Height = 800}
            OpenNamespace(form, browser, "risk")
            Dim screen = browser.Controls.OfType(Of ucSelectBatch).Single()
            ClickTab(screen, "Exposure")
            ' Two comma-separated portfolio ids are searched in one submit; together they give
            ' three result rows.
            Find(Of TextBox)(screen, "TextBox1").Text = "P1, P2"
            Find(Of Button)(screen, "submitBtn").PerformClick()
            Assert.Equal(3, Find(Of DataGridView)(screen, "ResultsGridView").Rows.Count)
        End Using
    End Sub
End Class
