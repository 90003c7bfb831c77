Imports System.Globalization
Imports System.Threading
Imports AllatiaFred

''' <summary>
''' Drives the FRED extension as the host does (manager, preferences, OpenDb, then read or search)
''' against the data-services stand-in.
''' </summary>
Public Class FredDatabaseTests
    ''' <summary>
    ''' Shared, so the server starts once, when the class is first used. Every test then reads from
    ''' the same base address, with the extension's path appended.
    ''' </summary>
    Friend Shared ReadOnly Server As String = DataServices.Server.Start() & "fred"
    ''' <summary>
    ''' Preference text handed to SetPreferences. The key-less error test passes Nothing instead, so
    ''' no preferences are set at all.
    ''' </summary>
    Friend Const Key As String = "ApiKey:fredstandinkey0123456789abcdef01"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. The thread
    ''' default and the running thread are both set, because the test body runs on a thread that
    ''' already exists.
    ''' </summary>
    Public Sub New()
        ' The extension parses dates and numbers with the current culture.
        CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Follows the host's order: attributes first, then preferences only when some are given, then
    ''' a read-only open with empty name, user and password. The server address alone picks the
    ''' source.
    ''' </summary>
    Friend Shared Function OpenDb(prefs As String) As IDatabase
        Dim mgr As IDatabaseManager = New ServerDatabaseManager()
        mgr.GetAttributes("EViews13 2024-01-15")
        If prefs IsNot Nothing Then mgr.SetPreferences(prefs)
        Return mgr.OpenDb("", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
    End Function

    ''' <summary>
    ''' attr is a two-dimensional array of name and value rows. The scan returns the value of the
    ''' first row whose name matches, and Nothing when no row does.
    ''' </summary>
    Private Shared Function Attribute(attr As Object, name As String) As Object
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ReadGivesTheCurrentValuesOrThoseOfAVintage()
        Dim db = OpenDb(Key)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing

        db.ReadObject("GDP", "", attr, vals, ids)
        Assert.Equal("Quarterly", Attribute(attr, "freq"))
        Assert.Equal("Seasonally Adjusted Annual Rate", Attribute(attr, "Seasonally Adjusted"))
        Assert.Equal("2023-10-01", Attribute(attr, "end"))
        ' UBound gives the last index, so the count is one more: eight quarters, of which index 6
        ' is the second to last.
        Assert.Equal(8, UBound(ids) + 1)
        Assert.Equal("2023-07-01", ids(6))
        Assert.Equal(27623.5, vals(6))

        ' As of 1 February 2024 the January vintage was in force: one quarter less, unrevised.
        db.ReadObject("gdp@20240201", "", attr, vals, ids)
        ' This vintage ends one quarter earlier, so index 6 is now its last entry and the same
        ' quarter as above, holding 27610.1 instead of the revised 27623.5.
        Assert.Equal("2023-07-01", Attribute(attr, "end"))
        Assert.Equal(7, UBound(ids) + 1)
        Assert.Equal(27610.1, vals(6))
    End Sub

    <Fact>
    Public Sub VintageSuffixMayGiveOnlyYearAndMonth()
        Dim db = OpenDb(Key)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject("UNRATE@202401", "", attr, vals, ids)
        ' 1 January 2024: the December vintage, which ends in November.
        Assert.Equal("2023-11-01", ids(UBound(ids)))
        Assert.Equal(3.7, vals(UBound(vals)))
    End Sub

    <Fact>
    Public Sub MissingValuesReadAsNaN()
        Dim db = OpenDb(Key)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject("CPIAUCSL", "", attr, vals, ids)
        Assert.Equal("2023-06-01", ids(5))
        ' A missing observation keeps its date and reads as NaN, while later entries, such as
        ' index 11, still carry numbers.
        Assert.True(Double.IsNaN(vals(5)))
        Assert.Equal(308.7, vals(11))
    End Sub

    <Fact>
    Public Sub ServerErrorsBecomeTheExtensionsComErrors()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        ' OpenDb runs inside each lambda, so the assertion accepts a COMException from either the
        ' open or the read.
        Dim unknown = Assert.Throws(Of COMException)(Sub() OpenDb(Key).ReadObject("NOSUCH", "", attr, vals, ids))
        Assert.Equal(-2147220491, unknown.ErrorCode)

        Dim noKey = Assert.Throws(Of COMException)(Sub() OpenDb(Nothing).ReadObject("GDP", "", attr, vals, ids))
        Assert.Equal(-2147219387, noKey.ErrorCode)
        Assert.Contains("API key", noKey.Message)
    End Sub

    ''' <summary>
    ''' Drains SearchNext until it returns False and records each id with its freq attribute. The
    ''' sort makes the assertions independent of the order in which matches arrive.
    ''' </summary>
    Private Shared Function Walk(db As IDatabase) As List(Of String)
        Dim found As New List(Of String)
        Dim id As String = Nothing, attr As Object = Nothing
        While db.SearchNext(id, attr)
            found.Add(id & " " & Attribute(attr, "freq"))
        End While
        found.Sort()
        Return found
    End Function

    <Fact>
    Public Sub SearchByNamePatternOrByDescription()
        Dim db = OpenDb(Key)
        ' Before the bar is a name pattern, matched here regardless of case; after it is
        ' description text. The second argument lists the attributes each match carries, which
        ' Walk needs for freq.
        db.SearchByAttributes("gdp*|", "description,freq")
        Assert.Equal({"GDP Quarterly", "GDPC1 Quarterly", "GDPDEF Quarterly"}, Walk(db))

        db.SearchByAttributes("*|unemployment rate", "description,freq")
        Assert.Equal({"UNRATE Monthly", "UNRATENSA Monthly"}, Walk(db))
    End Sub

    <Fact>
    Public Sub SearchWithAVintagePutsItOnEveryMatch()
        Dim db = OpenDb(Key)
        db.SearchByAttributes("UNRATE?@20231210|", "description,freq")
        ' The vintage suffix on the pattern comes back appended to each matching id.
        Assert.Equal({"UNRATE@20231210 Monthly", "UNRATENSA@20231210 Monthly"}, Walk(db))
    End Sub

    <Fact>
    Public Sub SeriesNamesOutsideAsciiKeepTheirLetters()
        Dim parser As New FredParser_v2(), attr As Object = Nothing
        ' No server is involved here. The reply bytes fill the parser's cache, then
        ' ReadSeriesAttributesFromCache builds the attribute array, with the title under
        ' description.
        Assert.True(parser.ReadSeriesAttributesReply(Text.Encoding.UTF8.GetBytes("{""seriess"":[{""id"":""X"",""title"":""Índice São Paulo"",""frequency"":""Monthly"",""units_short"":""%"",""last_updated"":""2024-01-12 07:44:02-06""}]}")))
        parser.ReadSeriesAttributesFromCache(attr)
        Assert.Equal("Índice São Paulo", Attribute(attr, "description"))
    End Sub

    <Fact>
    Public Sub DateListsAreReadIntoTheEmptyArrayAnEmptyReplyLeft()
        ' updates starts as Nothing. The empty reply must leave an empty array, which the next
        ' reply then fills.
        Dim parser As New FredParser_v2(), updates As String() = Nothing
        Assert.True(parser.ReadSeriesVintagesReply(Text.Encoding.UTF8.GetBytes("{""vintage_dates"":[]}"), updates))
        Assert.True(parser.ReadSeriesVintagesReply(Text.Encoding.UTF8.GetBytes("{""vintage_dates"":[""2024-01-25""]}"), updates))
        Assert.Equal({"2024-01-25"}, updates)
        ' Reset to an empty array, so the release-date reader starts from the state the empty
        ' vintage reply left. Its reply holds objects whose date field gives the list.
        updates = {}
        Assert.True(parser.ReadReleaseDatesReply(Text.Encoding.UTF8.GetBytes("{""release_dates"":[{""date"":""2024-01-25""}]}"), updates))
        Assert.Equal({"2024-01-25"}, updates)
    End Sub
End Class
