Imports System.Globalization
Imports System.Net
Imports System.Threading

''' <summary>
''' Drives the BEA extension as the host does (manager, preferences, OpenDb, then read, search or the
''' browse dialogs) against the data-services stand-in.
''' </summary>
Public Class BeaDatabaseTests
    ''' <summary>
    ''' Started once for the class; the database is reached under the "bea/" path of that address.
    ''' </summary>
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "bea/"
    ''' <summary>
    ''' The preferences string is "ApiKey:" followed by the key, the same form ConfigurePreferences
    ''' hands back.
    ''' </summary>
    Private Const Key As String = "ApiKey:TESTKEY-BEA-0001"

    Public Sub New()
        ' The manager parses the client's build date with the current culture.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' A new manager per open keeps preferences from carrying between tests; passing Nothing skips
    ''' SetPreferences, which leaves the database without a key.
    ''' </summary>
    Private Shared Function OpenDb(prefs As String) As IDatabase
        Dim mgr As New BEADatabaseMgr()
        mgr.GetAttributes("EViews13 2024-01-15")
        If prefs IsNot Nothing Then mgr.SetPreferences(prefs)
        Return mgr.OpenDb("BEA", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
    End Function

    ''' <summary>
    ''' Scans the two-column name/value array and returns the first matching value, or Nothing.
    ''' </summary>
    Private Shared Function Attribute(attr As Object, name As String) As Object
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Values are kept as Object because missing periods come back as the string "NA" rather than a
    ''' number.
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

    ''' <summary>
    ''' Runs work on this thread while a timer acts on the dialogs it opens; a click is posted, so
    ''' the timer never waits inside a dialog. After a minute every dialog is closed.
    ''' </summary>
    Private Shared Sub WithDialogs(work As Action, onTick As Action)
        ' Measures the minute after which ticks stop acting on dialogs and cancel every open form
        ' instead.
        Dim watch = Stopwatch.StartNew()
        Using timer As New System.Windows.Forms.Timer With {.Interval = 200}
            ' A modal dialog opened by work runs its own message loop, which still dispatches this
            ' timer's ticks, so onTick can inspect and drive the dialog while work is blocked.
            AddHandler timer.Tick, Sub()
                                       If watch.Elapsed.TotalSeconds < 60 Then
                                           onTick()
                                       Else
                                           ' ToList takes a snapshot, because closing forms
                                           ' changes OpenForms while it is walked; setting
                                           ' DialogResult ends each modal loop so work returns and
                                           ' the asserts fail instead of hanging.
                                           For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                               f.DialogResult = DialogResult.Cancel
                                           Next
                                       End If
                                   End Sub
            ' The timer starts before work, so the first dialog is already being watched; leaving
            ' Using disposes it once work returns.
            timer.Start()
            work()
        End Using
    End Sub

    Private Shared Function Shown(Of T As Form)() As T
        ' Returns the first visible open form of the given type, or Nothing while it has not
        ' appeared yet, which lets ticks simply retry later.
        Return Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
    End Function

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        ' Searches nested controls by name; indexing the first match throws if the name is absent,
        ' which fails the test at that point.
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Click(form As Form, name As String)
        Dim button = Find(Of Button)(form, name)
        ' The click is posted to the form's message loop rather than run now, so a click that
        ' opens another modal dialog runs after this tick returns, not inside it.
        form.BeginInvoke(New MethodInvoker(Sub() button.PerformClick()))
    End Sub

    <Fact>
    Public Sub AttributesDescribeTheDatabaseAndApplyTheClientProxy()
        ' GetAttributes replaces the process-wide default proxy, so the old one is saved here and
        ' put back in the Finally for the other tests.
        Dim before = WebRequest.DefaultWebProxy
        Try
            ' The proxy server, user and password come from the parenthesised settings at the end
            ' of the client string.
            Dim attributes As String = New BEADatabaseMgr().GetAttributes("EViews13 2024-01-15 (proxyserver=proxy.example:8080,proxyuser=corp\ann,proxypwd=pw)")
            Assert.StartsWith("name=BEA, description=Bureau of Economic Analysis, type=BEA", attributes)
            Assert.Contains("search=browser", attributes)
            Dim proxy = DirectCast(WebRequest.DefaultWebProxy, WebProxy)
            ' The host and port gain the http scheme and a trailing slash from Uri formatting.
            Assert.Equal("http://proxy.example:8080/", proxy.Address.ToString())
            Dim cred = proxy.Credentials.GetCredential(proxy.Address, "Basic")
            ' The user setting is split at the backslash into domain and user name.
            Assert.Equal("corp", cred.Domain)
            Assert.Equal("ann", cred.UserName)
        Finally
            WebRequest.DefaultWebProxy = before
        End Try
    End Sub

    <Fact>
    Public Sub PreferencesDialogReturnsTheKeyOnOkAndFalseOnCancel()
        Dim mgr As New BEADatabaseMgr()
        Dim prefs As String = ""
        Dim ok As Boolean
        WithDialogs(Sub() ok = mgr.ConfigurePreferences(Server, "", "", prefs),
                    Sub()
                        Dim dlg = Shown(Of frmPreferences)()
                        ' Ticks return until the dialog is visible, so it is filled only once it
                        ' is shown.
                        If dlg Is Nothing Then Return
                        ' The key is padded with spaces, and the result "ApiKey:NEWKEY" shows they
                        ' are trimmed.
                        Find(Of TextBox)(dlg, "ApiKeyTextBox").Text = " NEWKEY "
                        Click(dlg, "OKButton")
                    End Sub)
        Assert.True(ok)
        Assert.Equal("ApiKey:NEWKEY", prefs)

        prefs = ""
        WithDialogs(Sub() ok = mgr.ConfigurePreferences(Server, "", "", prefs),
                    Sub()
                        Dim dlg = Shown(Of frmPreferences)()
                        If dlg IsNot Nothing Then Click(dlg, "MyCancelButton")
                    End Sub)
        ' Cancel gives False and leaves the preferences string as it was, here empty.
        Assert.False(ok)
        Assert.Equal("", prefs)
    End Sub

    <Fact>
    Public Sub OpenWithoutAKeyAsksForALogin()
        Dim ex = Assert.Throws(Of COMException)(Sub() OpenDb(Nothing))
        ' Without SetPreferences there is no key, and opening fails with this HRESULT instead of
        ' returning a database.
        Assert.Equal(&H8004084C, ex.ErrorCode)
    End Sub

    <Fact>
    Public Sub SeriesAreReadWithTheirMissingPeriodsAsNA()
        Dim db = OpenDb(Key)
        Dim attr As Object = Nothing

        Dim annual = Read(db, "NIPA__TableName=T10101.LineNumber=1", attr)
        Assert.Equal({"2018", "2019", "2020", "2021", "2022", "2023"}, annual.Keys)
        ' A year the service reports without a number comes back as the string "NA".
        Assert.Equal("NA", annual("2020"))
        Assert.Equal(6.1, annual("2021"))
        Assert.Equal("Gross domestic product", Attribute(attr, "LineDescription"))
        Assert.Equal("A", Attribute(attr, "freq"))

        Dim quarterly = Read(db, "NIPA__TableName=T10101.LineNumber=1.Frequency=Q", attr)
        ' The ".Frequency=Q" suffix selects quarterly data, with ids in year-Q-quarter form.
        Assert.Equal({"2022Q3", "2022Q4", "2023Q1", "2023Q2", "2023Q3", "2023Q4"}, quarterly.Keys)
        Assert.Equal("NA", quarterly("2023Q1"))
        Assert.Equal("Q", Attribute(attr, "freq"))

        Dim monthly = Read(db, "NIPA__TableName=T20600.LineNumber=1.Frequency=M", attr)
        ' Monthly ids use a two-digit month, so September is 2023M09.
        Assert.Equal({"2023M09", "2023M10", "2023M11", "2023M12", "2024M01"}, monthly.Keys)
        Assert.Equal("NA", monthly("2023M11"))
    End Sub

    <Fact>
    Public Sub ReadErrorsBecomeReadExceptions()
        Dim attr As Object = Nothing
        Dim wrongKey = Assert.Throws(Of COMException)(Sub() Read(OpenDb("ApiKey:WRONG"), "NIPA__TableName=T10101.LineNumber=1", attr))
        ' A rejected key and an unknown line both surface as the same HRESULT on read, not on
        ' open.
        Assert.Equal(&H80040845, wrongKey.ErrorCode)

        Dim unknownLine = Assert.Throws(Of COMException)(Sub() Read(OpenDb(Key), "NIPA__TableName=T10101.LineNumber=99", attr))
        Assert.Equal(&H80040845, unknownLine.ErrorCode)
        ' The message carries the service's explanation, so the user sees why nothing was read.
        Assert.Contains("No data returned.", unknownLine.Message)
    End Sub

    <Fact>
    Public Sub WildcardSearchIsRefused()
        ' A trailing "*" is refused outright with this message rather than sent to the service.
        Dim ex = Assert.Throws(Of COMException)(Sub() OpenDb(Key).SearchByAttributes("NIPA*", ""))
        Assert.Equal("BEA does not support wildcard searches.", ex.Message)
    End Sub

    <Fact>
    Public Sub SingleChoiceItemsTheUserUncheckedStayUncheckedAfterAFilter()
        ' The preferences are built by hand; the parser takes the preferences object it belongs
        ' to.
        Dim prefs As New BEADatabaseMgr.BEAPrefs With {.ServerURL = Server, .APIKey = "TESTKEY-BEA-0001"}
        prefs.parser = New clsJsonResponseReader(prefs)
        ' With the flag "0" the parameter accepts one value, so checking one item unchecks the
        ' other.
        Dim param As New DatasetParameter With {.parameterName = "TableName", .multipleAcceptedFlag = "0"}
        Using opt As New frmParameteroptions(Nothing, param, prefs, New DataSetInfo With {.dsName = "NIPA"}, New Hashtable(), "")
            opt.Show()
            Dim list = Find(Of CheckedListBox)(opt, "ParameterOptionsCLB")
            ' The server offers two tables for this parameter.
            Assert.Equal(2, list.Items.Count)
            ' The second table is picked, then the first instead, then that pick is taken back.
            list.SetItemChecked(1, True)
            list.SetItemChecked(0, True)
            list.SetItemChecked(0, False)
            Find(Of TextBox)(opt, "FindTextBox").Text = "Table"
            Find(Of Button)(opt, "btnFilter").PerformClick()
            ' The filter text matches both tables, so both are listed again, and the withdrawn
            ' pick stays unchecked instead of coming back.
            Assert.Equal(2, list.Items.Count)
            Assert.Empty(list.CheckedItems)
        End Using
    End Sub

    <Fact>
    Public Sub BrowsePicksDatasetAndParameterValuesAndHandsTheSeriesToTheHost()
        Dim db = OpenDb(Key)
        ' A stage advances only after a tick has acted on its dialog; ticks that find the dialog
        ' missing, busy or not yet loaded return and retry 200 ms later.
        Dim stage = 0
        Dim filtered = -1, tables = -1
        Dim afterFilters As New List(Of String)
        WithDialogs(Sub() db.SearchByBrowser(Nothing, ""),
            Sub()
                Select Case stage
                    Case 0
                        Dim pick = Shown(Of frmPickDataset)()
                        ' Three rows mean the dataset list has loaded; the lower-case filter
                        ' "nipa" then leaves one row, so matching ignores case.
                        If pick Is Nothing OrElse Find(Of DataGridView)(pick, "DataSetsGridView").RowCount <> 3 Then Return
                        Find(Of TextBox)(pick, "FilterTB").Text = "nipa"
                        Find(Of Button)(pick, "ApplyFilter").PerformClick()
                        Dim grid = Find(Of DataGridView)(pick, "DataSetsGridView")
                        filtered = grid.RowCount
                        grid.Rows(0).Selected = True
                        stage = 1
                        Click(pick, "btnNext")
                    Case 1, 3, 5
                        Dim params = Shown(Of frmPickDatasetParameters)()
                        ' Waits while a progress or options dialog is open and until both
                        ' parameters are listed.
                        If params Is Nothing OrElse Shown(Of FrmJobProgress)() IsNot Nothing OrElse Shown(Of frmParameteroptions)() IsNot Nothing Then Return
                        Dim grid = Find(Of DataGridView)(params, "ParametersGridView")
                        If grid.RowCount <> 2 Then Return
                        ' Stages 1 and 3 open the options of TableName and then Frequency; stage 5
                        ' has nothing left to pick and moves on with Next.
                        If stage = 5 Then
                            stage = 6
                            Click(params, "btnNext")
                            Return
                        End If
                        Dim name = If(stage = 1, "TableName", "Frequency")
                        ' The current cell marks which parameter btnOptions edits, chosen by the
                        ' name in the first column.
                        grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) r.Cells(0).Value = name).Cells(0)
                        stage += 1
                        Click(params, "btnOptions")
                    Case 2, 4
                        Dim opt = Shown(Of frmParameteroptions)()
                        ' The selections label contains "selected" only once the options have
                        ' loaded.
                        If opt Is Nothing OrElse Not Find(Of Label)(opt, "SelectionsLabel").Text.Contains("selected") Then Return
                        Dim list = Find(Of CheckedListBox)(opt, "ParameterOptionsCLB")
                        Dim wanted = If(stage = 2, "Table 1.1.1", "Quarterly")
                        If stage = 2 Then
                            tables = list.Items.Count
                            ' Find one table, then clear the find box and filter again: each table once, checks kept.
                            Dim checkedBefore = String.Join("|", list.CheckedItems.Cast(Of Object)())
                            For Each findText In {"1.1.1", ""}
                                Find(Of TextBox)(opt, "FindTextBox").Text = findText
                                Find(Of Button)(opt, "btnFilter").PerformClick()
                                afterFilters.Add(String.Join("|", list.Items.Cast(Of Object)()))
                            Next
                            afterFilters.Add(Find(Of Label)(opt, "SelectionsLabel").Text)
                            afterFilters.Add(CStr(checkedBefore = String.Join("|", list.CheckedItems.Cast(Of Object)())))
                        End If
                        ' Every item whose text starts with the wanted label is checked before
                        ' cmdGet hands the picks back.
                        For i = 0 To list.Items.Count - 1
                            If list.Items(i).ToString().StartsWith(wanted) Then list.SetItemChecked(i, True)
                        Next
                        stage += 1
                        Click(opt, "cmdGet")
                End Select
            End Sub)

        Assert.Equal(1, filtered)
        Assert.Equal(2, tables)
        Assert.Equal(4, afterFilters.Count)
        Assert.DoesNotContain("|", afterFilters(0))
        Assert.Equal(2, afterFilters(1).Split("|"c).Length)
        Assert.EndsWith("/2 selected.", afterFilters(2))
        Assert.Equal("True", afterFilters(3))
        ' The chosen dataset id is remembered under the current user's registry key for the next
        ' browse.
        Assert.Equal("NIPA", Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\CysaTix", "LastDatasetID", ""))

        Dim found As New Dictionary(Of String, Object)
        Dim id As String = Nothing, attr As Object = Nothing
        While db.SearchNext(id, attr)
            found.Add(id, attr)
        End While
        Assert.Equal({"NIPA__TableName=T10101.LineNumber=1.Frequency=A", "NIPA__TableName=T10101.LineNumber=1.Frequency=Q",
                      "NIPA__TableName=T10101.LineNumber=2.Frequency=A", "NIPA__TableName=T10101.LineNumber=2.Frequency=Q"},
                     found.Keys.OrderBy(Function(k) k))
        Dim gdpQ = found("NIPA__TableName=T10101.LineNumber=1.Frequency=Q")
        Assert.Equal("Gross domestic product", Attribute(gdpQ, "description"))
        Assert.Equal("Q", Attribute(gdpQ, "freq"))
        ' The quarterly range matches the one a direct read returns, 2022Q3 to 2023Q4.
        Assert.Equal("2022Q3", Attribute(gdpQ, "start"))
        Assert.Equal("2023Q4", Attribute(gdpQ, "end"))

        ' The same database can still be read once the browse has finished.
        Dim series = Read(db, "NIPA__TableName=T10101.LineNumber=2.Frequency=Q", attr)
        Assert.Equal(4.9, series("2023Q1"))
    End Sub
End Class
