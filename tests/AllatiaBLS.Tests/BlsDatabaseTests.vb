Imports AllatiaBLS

''' <summary>
''' Drives the BLS extension as the host does (manager, preferences, OpenDb, ReadObject) against
''' the data-services stand-in.
''' </summary>
Public Class BlsDatabaseTests
    ''' <summary>
    ''' The address is built once for the class, and every test reads from the string that Start
    ''' returns with bls appended.
    ''' </summary>
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "bls"

    ''' <summary>
    ''' Follows the host's order of calls: GetAttributes comes first, then the optional
    ''' SetPreferences, then OpenDb. Passing Nothing skips SetPreferences, so the database is opened
    ''' without an ApiKey.
    ''' </summary>
    Private Shared Function OpenDb(prefs As String) As IDatabase
        Dim mgr As New BlsServerDbMgr()
        mgr.GetAttributes("EViews13 2024-01-15")
        If prefs IsNot Nothing Then mgr.SetPreferences(prefs)
        Return mgr.OpenDb("BLS", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
    End Function

    ''' <summary>
    ''' attr is a two-dimensional array of name and value rows. The loop returns the value column of
    ''' the first row whose name column equals name, or Nothing when no row matches.
    ''' </summary>
    Private Shared Function Attribute(attr As Object, name As String) As Object
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub AttributesDescribeAReadOnlyBrowserDatabase()
        Dim attrs As String = New BlsServerDbMgr().GetAttributes("EViews13 2024-01-15")
        Assert.Contains("name=BLS", attrs)
        Assert.Contains("search=browser", attrs)
        Assert.Contains("readonly", attrs)
    End Sub

    <Fact>
    Public Sub OpenWithoutAKeyAsksForALogin()
        ' With no preferences there is no key, so opening must fail with this exact COM error code
        ' rather than with a general error.
        Dim ex = Assert.Throws(Of COMException)(Sub() OpenDb(Nothing))
        Assert.Equal(-2147219380, ex.ErrorCode)
    End Sub

    <Fact>
    Public Sub MonthlySeriesIsReadAcrossTwentyYearWindows()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        OpenDb("ApiKey:TESTKEY").ReadObject("CUUR0000SA0", "", attr, vals, ids)
        ' 1998 through 2024 is 27 years of 12 months, so 27 * 12 = 324 ids. That span is longer
        ' than one twenty-year window, so a gap or a repeated month where two windows meet would
        ' change this count.
        Assert.Equal(27 * 12, ids.Length)
        Assert.Equal("1998M01", ids(0))
        Assert.Equal("2024M12", ids(ids.Length - 1))
        Assert.Equal("1998M01", Attribute(attr, "start"))
        Assert.Equal("2024M12", Attribute(attr, "end"))
        Assert.Equal("M", Attribute(attr, "freq"))
        Assert.StartsWith("All items", Attribute(attr, "description"))
        ' Values come back as Double, not as the text the service sends.
        Assert.IsType(Of Double)(vals(0))
    End Sub

    <Fact>
    Public Sub QuarterlySeriesGetsQuarterIds()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        OpenDb("ApiKey:TESTKEY").ReadObject("PRS85006092", "", attr, vals, ids)
        ' From 2000Q1, 100 quarters are 25 years, which ends at 2024Q4, as the browse test checks.
        Assert.Equal(100, ids.Length)
        Assert.Equal("2000Q1", ids(0))
        Assert.Equal("Q", Attribute(attr, "freq"))
    End Sub

    <Fact>
    Public Sub BrowseHandsTheEnteredSeriesToSearchNext()
        ' A series read just before is asked for again, along with one that was not.
        Dim attr0 As Object = Nothing, vals0 As Object = Nothing, ids0 As Object = Nothing
        OpenDb("ApiKey:TESTKEY").ReadObject("CUUR0000SA0", "", attr0, vals0, ids0)
        Dim db = OpenDb("ApiKey:TESTKEY")
        ' SearchByBrowser shows a modal dialog and does not return until it closes. This WinForms
        ' timer ticks inside that dialog's message loop, and it is disabled before typing so the
        ' ids are typed and accepted only once.
        Dim typist As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler typist.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        Dim dlg = TryCast(f, frmEnterSeriesIds)
                                        If dlg Is Nothing Then Continue For
                                        typist.Enabled = False
                                        ' The lower-case id comes back as CUUR0000SA0, so typed
                                        ' ids are matched without regard to case.
                                        dlg.Controls.OfType(Of TextBox)().Single().Text = "cuur0000sa0" & vbCrLf & "PRS85006092"
                                        dlg.AcceptButton.PerformClick()
                                        Return
                                    Next
                                End Sub
        ' The entered ids are not returned here; they are handed out one at a time by SearchNext.
        Assert.Null(db.SearchByBrowser(Nothing, Nothing))
        Dim found As New Dictionary(Of String, Object)
        Dim id As String = Nothing, attr As Object = Nothing
        ' SearchNext returns False when no id is left. Each id becomes a dictionary key, so an id
        ' handed out twice would not add a key.
        While db.SearchNext(id, attr)
            found(id) = attr
        End While
        Assert.Equal({"CUUR0000SA0", "PRS85006092"}, found.Keys.OrderBy(Function(k) k))
        Assert.Equal("1998M01", Attribute(found("CUUR0000SA0"), "start"))
        Assert.Equal("2024Q4", Attribute(found("PRS85006092"), "end"))
    End Sub

    ''' <summary>
    ''' Runs a download job for the ids from end year 2030 against a service of its own that
    ''' answers each end year with replyFor's text, and returns the end years asked for.
    ''' </summary>
    Private Shared Function EndYearsAsked(replyFor As Func(Of String, String), ids As List(Of String), coll As Hashtable) As List(Of String)
        ' Each call gets its own listener on a free port, so the replies depend only on replyFor.
        Dim url = "http://127.0.0.1:" & DataServices.Server.FreePort() & "/"
        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add(url)
        listener.Start()
        Dim years As New List(Of String)
        ' For each request, the loop reads the endyear field of the JSON body, records it and
        ' sends back replyFor's text. Once listener.Stop runs, GetContext throws, and the empty
        ' Catch ends the thread quietly.
        Dim serve As New Threading.Thread(
            Sub()
                Try
                    While True
                        Dim ctx = listener.GetContext()
                        Dim year = CStr(Newtonsoft.Json.Linq.JObject.Parse(New IO.StreamReader(ctx.Request.InputStream).ReadToEnd())("endyear"))
                        years.Add(year)
                        Dim bytes = Text.Encoding.UTF8.GetBytes(replyFor(year))
                        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        ctx.Response.Close()
                    End While
                Catch ex As Exception
                End Try
            End Sub) With {.IsBackground = True}
        serve.Start()
        Dim job As New DownloadData_Job(coll, New List(Of Newtonsoft.Json.Linq.JToken), 10, "", url, "TESTKEY", ids, "2030", Nothing)
        ' The job runs on its own thread so that Join can limit the wait to ten seconds. A job
        ' that keeps asking would then fail the test instead of hanging it.
        Dim run As New Threading.Thread(Sub() job.DownloadTask(Nothing))
        run.Start()
        Dim ended = run.Join(10000)
        If Not ended Then run.Abort()
        listener.Stop()
        Assert.True(ended)
        ' An empty error message shows the job ended normally rather than on a failed reply.
        Assert.Equal("", job.GetErrorMsg())
        Return years
    End Function

    <Fact>
    Public Sub AnEndYearRefusedInMoreWordsIsAskedForOneYearEarlier()
        ' 2030 is refused with more text than the bare phrase; 2029 gets an empty block, which
        ' ends the job.
        Dim years = EndYearsAsked(Function(year) If(year = "2030", "{""status"":""REQUEST_FAILED_INVALID_PARAMETERS"",""message"":[""endyear is invalid. The latest year is 2029.""]}",
                                       "{""status"":""REQUEST_SUCCEEDED"",""message"":[],""Results"":{""series"":[{""seriesID"":""X"",""data"":[]}]}}"),
                                  New List(Of String) From {"X"}, New Hashtable)
        ' The 2030 request is refused and the same window is asked for again one year earlier. The
        ' 2029 block returns no data for X, which ends the job after two requests.
        Assert.Equal({"2030", "2029"}, years)
    End Sub

    <Fact>
    Public Sub OlderBlocksAreAskedForWhileAnySeriesStillHasData()
        ' Y has data only in the 2030 block while X goes on to 1990, so a block whose last
        ' series has no data must not end the job.
        Dim coll As New Hashtable
        Dim years = EndYearsAsked(Function(year) "{""status"":""REQUEST_SUCCEEDED"",""message"":[],""Results"":{""series"":[" &
                                      "{""seriesID"":""X"",""data"":[" & If(year = "1970", "", "{""year"":""" & year & """,""period"":""A01"",""value"":""1""}") & "]}," &
                                      "{""seriesID"":""Y"",""data"":[" & If(year = "2030", "{""year"":""2030"",""period"":""A01"",""value"":""2""}", "") & "]}]}}",
                                  New List(Of String) From {"X", "Y"}, coll)
        ' The windows step back twenty years at a time. X has data down to 1990, and only the 1970
        ' block is empty for both X and Y, so that block is the last one asked for.
        Assert.Equal({"2030", "2010", "1990", "1970"}, years)
        ' 1990A01 is the earliest observation the service gave X, so start is the oldest period
        ' collected across all the blocks.
        Assert.Equal("1990A01", CType(coll("X"), Hashtable)("start"))
    End Sub

    <Fact>
    Public Sub ServiceErrorsReachTheHostAsTheirMessage()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' The service's own message becomes the COM exception's message unchanged.
        Dim unknown = Assert.Throws(Of COMException)(Sub() OpenDb("ApiKey:TESTKEY").ReadObject("NOSUCHSERIES", "", attr, vals, ids))
        Assert.Equal("Series does not exist for Series NOSUCHSERIES", unknown.Message)
        Dim badKey = Assert.Throws(Of COMException)(Sub() OpenDb("ApiKey:WRONG").ReadObject("CUUR0000SA0", "", attr, vals, ids))
        Assert.StartsWith("The BLS registration key is invalid.", badKey.Message)
    End Sub
End Class
