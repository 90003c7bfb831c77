Imports System.Globalization
Imports System.Threading
Imports ZallaTor

''' <summary>
''' Drives the climate data extension as the host does (manager, preferences, OpenDb, then read,
''' search or the browse wizard) against the data-services stand-in.
''' </summary>
Public Class NoaaDatabaseTests
    ''' <summary>
    ''' Opens the database the way the host does: manager, then GetAttributes, then optional
    ''' preferences, then OpenDb. Each test then exercises ReadObject, ReadObjectAttributes or
    ''' SearchByAttributes with SearchNext. An id has dot-separated parts: station, data type and
    ''' dataset, then optionally a location, a start date and an end date. Attributes come back as a
    ''' two-column array of name and value rows, which Attribute searches. Failures show up as
    ''' COMException.
    ''' </summary>
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "noaa"

    Public Sub New()
        ' The extension formats and parses dates with the current culture.
        CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture
        ' Tests compare dates as "MM/dd/yyyy HH:mm:ss" text, so the culture must be fixed.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Private Shared Function OpenDb(prefs As String) As IDatabase
        Dim mgr As New NOAADatabaseMgr()
        mgr.GetAttributes("EViews13 2024-01-15")
        ' When prefs is Nothing no API key is set, which the login test relies on.
        If prefs IsNot Nothing Then mgr.SetPreferences(prefs)
        Return mgr.OpenDb("NOAA", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
    End Function

    Private Shared Function Attribute(attr As Object, name As String) As Object
        ' Walks the rows of the first dimension, with the name in column 0 and the value in column
        ' 1. It returns Nothing when no row matches.
        For r = 0 To UBound(attr, 1)
            If attr(r, 0) = name Then Return attr(r, 1)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub OpenWithoutAKeyAsksForALogin()
        ' Opening with no key set throws a COMException with a fixed error code.
        Dim ex = Assert.Throws(Of COMException)(Sub() OpenDb(Nothing))
        Assert.Equal(-2147219380, ex.ErrorCode)
    End Sub

    <Fact>
    Public Sub DailySeriesIsReadAcrossYearSlicesWithMissingDaysAsNA()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        OpenDb("ApiKey:k").ReadObject("GHCND:USW00094728.PRCP.GHCND.20200101", "", attr, vals, ids)
        ' 2020-01-01 through 2021-01-31: the second slice holds January 2021.
        Assert.Equal(397, ids.Length)
        Assert.Equal("01/01/2020 00:00:00", ids(0))
        Assert.Equal("01/31/2021 00:00:00", ids(396))
        Assert.Equal(301.0, vals(Array.IndexOf(ids, "01/10/2020 00:00:00")))
        ' A day with no observation is still listed and holds NaN.
        Assert.True(Double.IsNaN(vals(Array.IndexOf(ids, "02/04/2020 00:00:00"))))
        Assert.Equal(397, Attribute(attr, "obs"))
    End Sub

    <Fact>
    Public Sub MonthlySeriesIsReadAcrossTenYearSlices()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        OpenDb("ApiKey:k").ReadObject("GHCND:USW00093134.TMAX.GSOM.20090101", "", attr, vals, ids)
        ' January 2009 through December 2020 is 12 years of 12 months, which gives 144 values;
        ' index 143 is December 2020.
        Assert.Equal(144, ids.Length)
        Assert.Equal("12/01/2020 00:00:00", ids(143))
        Assert.Equal(22.1, vals(143))
        Assert.True(Double.IsNaN(vals(Array.IndexOf(ids, "07/01/2012 00:00:00"))))
        Assert.Equal("M", Attribute(attr, "freq"))
    End Sub

    <Fact>
    Public Sub AttributesDescribeTheStationAndTheObservedSpan()
        Dim attr As Object = Nothing
        OpenDb("ApiKey:k").ReadObjectAttributes("GHCND:USW00094789.TMAX.GHCND.20200101", "", attr)
        Assert.Equal("JFK INTERNATIONAL AIRPORT, NY US", Attribute(attr, "station name"))
        Assert.Equal(3.4, Attribute(attr, "elevation"))
        Assert.Equal(40.6386, Attribute(attr, "latitude"))
        Assert.Equal(-73.7622, Attribute(attr, "longitude"))
        Assert.Equal("2020-01-01T00:00:00", Attribute(attr, "start"))
        Assert.Equal("2021-01-31T00:00:00", Attribute(attr, "end"))
        Assert.Equal("D", Attribute(attr, "freq"))
        Assert.Equal("Daily Summaries", Attribute(attr, "dataset name"))
    End Sub

    <Fact>
    Public Sub AttributesAreReadForALowerCaseDatasetNoDateOrAnEndPastTheData()
        Dim attr As Object = Nothing
        Dim db = OpenDb("ApiKey:k")
        ' The lower-case dataset part is accepted. A location in place of a date gives the first
        ' data day, 2019-12-02, as the start. An end date past the data gives the last data day as
        ' the end.
        db.ReadObjectAttributes("GHCND:USW00094789.TMAX.ghcnd.20200101", "", attr)
        Assert.Equal("Daily Summaries", Attribute(attr, "dataset name"))
        db.ReadObjectAttributes("GHCND:USW00094789.TMAX.GHCND.FIPS:36", "", attr)
        Assert.Equal("2019-12-02T00:00:00", Attribute(attr, "start"))
        db.ReadObjectAttributes("GHCND:USW00094789.TMAX.GHCND.20200101.20230101", "", attr)
        Assert.Equal("2021-01-31T00:00:00", Attribute(attr, "end"))
    End Sub

    <Fact>
    Public Sub PeriodWithoutDataIsReadAsNAFromItsStartToItsEnd()
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        OpenDb("ApiKey:k").ReadObject("GHCND:USW00094728.PRCP.GHCND.20100101.20111231", "", attr, vals, ids)
        ' 2010 and 2011 have 365 days each, so there are 730 dates, all NaN, with the last at
        ' index 729.
        Assert.Equal(730, ids.Length)
        Assert.Equal("01/01/2010 00:00:00", ids(0))
        Assert.True(Double.IsNaN(vals(729)))
    End Sub

    <Fact>
    Public Sub DataTypeIdsWithDigitsAreRead()
        Dim attr As Object = Nothing
        OpenDb("ApiKey:k").ReadObjectAttributes("GHCND:USW00094728.WT01.GHCND.20191201", "", attr)
        Assert.Equal("WT01", Attribute(attr, "datatype"))
        Assert.Equal("2019-12-02T00:00:00", Attribute(attr, "start"))
    End Sub

    <Fact>
    Public Sub WildcardSearchListsTheLocationsMatchingStations()
        Dim db = OpenDb("ApiKey:k")
        ' The wildcard is in the station part. Each id found is returned with the upper-case
        ' prefix and keeps the location and date parts of the query.
        db.SearchByAttributes("ghcnd:*.PRCP.GHCND.FIPS:36.20200101", "")
        Dim found As New List(Of String)
        Dim id As String = Nothing, attr As Object = Nothing
        While db.SearchNext(id, attr)
            found.Add(id)
        End While
        found.Sort()
        Assert.Equal({"GHCND:USW00094728.PRCP.GHCND.FIPS:36.20200101", "GHCND:USW00094789.PRCP.GHCND.FIPS:36.20200101"}, found)
    End Sub

    <Fact>
    Public Sub WildcardSearchNeedsALocationAndAWildcardOnlyInTheStation()
        Dim db = OpenDb("ApiKey:k")
        ' Leaving out the location is rejected, and so is a wildcard in the data type part. Both
        ' cases throw COMException.
        Dim ex = Assert.Throws(Of COMException)(Sub() db.SearchByAttributes("ghcnd:*.PRCP.GHCND.20200101", ""))
        Assert.Contains("Location Id is required", ex.Message)
        ex = Assert.Throws(Of COMException)(Sub() db.SearchByAttributes("ghcnd:*.PR*.GHCND.FIPS:36.20200101", ""))
        Assert.Contains("Is Not allowed", ex.Message)
    End Sub
End Class
