Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.IO.Compression
Imports System.Net
Imports System.Windows.Forms
Imports System.Data
Imports ZallaTor.NOAADatabaseMgr
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

Imports Newtonsoft.Json.Linq
''' <summary>
''' Reads series ids, station and dataset details and chunked observations from the climate data web
''' service, and returns them as Object arrays.
''' </summary>
Public Class clsJsonResponseReader
    Dim mPrefs As NOAAPrefs
    Private frmParent As Form
    Private msContentType As String = ""
    Private msErrorMsg As String = ""
    ''' <summary>
    ''' Page size for every data and stations request. It is also used to estimate the number of
    ''' progress steps.
    ''' </summary>
    Private Const Limit As Integer = 1000
    Private msContents As String = ""
    Private mStatusCode As HttpStatusCode = HttpStatusCode.MultipleChoices
    Private miResultsCount As Integer
    Private mYearsPerQuery As Integer

    ''' <summary>
    ''' ServerURL and APIKey are read from these prefs on each request.
    ''' </summary>
    Sub New(ByRef rPrefs As NOAAPrefs)
        mPrefs = rPrefs

    End Sub

    Public Function GetRegistrationKey() As String
        Return mPrefs.APIKey

    End Function

    ''' <summary>
    ''' Read all the series attributes and values for a given siteID
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="attr"></param>
    ''' <param name="vals"></param>
    ''' <param name="ids"></param>
    ''' <param name="errorMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadSeries(id As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByRef errorMsg As String) As Boolean
        Dim finalResults As New Hashtable
        Dim mDataSlices As New List(Of String)
        Dim dataSetInfo As New Hashtable

        ' ReadSeriesAttributes must run first. It fills dataSetInfo and sets mYearsPerQuery, which
        ' the chunking below divides by, so that value must be positive.
        If Not ReadSeriesAttributes(id, attr, errorMsg, dataSetInfo) Then
            Return False
        End If

        Dim baseURL As String = mPrefs.ServerURL
        'get all the info for vals from the dataSetInfo object
        Dim startTime As String = CStr(dataSetInfo.Item("start"))
        Dim endTime As String = CStr(dataSetInfo.Item("end"))
        Dim dataSetName As String = CStr(dataSetInfo.Item("dataset"))
        Dim stationName As String = CStr(dataSetInfo.Item("description"))
        Dim dataTypeName As String = CStr(dataSetInfo.Item("datatype"))
        Dim numObsLimit As Integer = CInt(dataSetInfo.Item("obs"))
        Dim vFreq As String = CStr(dataSetInfo.Item("freq"))
        'need to start reading in chunks, each chunck = mYearsPerQuery (i.e. 1 or 10)

        'get the years of data that we need to download

        Dim yearDiff As Integer = Convert.ToDateTime(endTime).Year - Convert.ToDateTime(startTime).Year
        ' A part year left after the whole years counts as one more, so the last slice reaches the end.
        If Convert.ToDateTime(startTime).AddYears(yearDiff) < Convert.ToDateTime(endTime) Then yearDiff += 1
        ' Integer / gives a Double and CInt rounds half to even. So 15 years at 10 per query gives
        ' 2 intervals, and 25 years also gives 2. The value is only used when yearDiff exceeds
        ' mYearsPerQuery.
        Dim numIntervals = CInt(yearDiff / mYearsPerQuery)

        Dim extraYears As Integer = 0
        Dim dStartTime As DateTime
        Dim dEndTime As DateTime

        ' A span of at most one chunk becomes a single slice of exactly mYearsPerQuery years from
        ' the start. For a daily dataset, 2005-03-01 gives 2005-03-01 to 2006-03-01.
        If yearDiff <= mYearsPerQuery Then
            Dim uri = mPrefs.ServerURL
            dStartTime = Convert.ToDateTime(startTime)

            dEndTime = Convert.ToDateTime(startTime).AddYears(mYearsPerQuery)
            'convert back to string 
            startTime = dStartTime.ToString("yyyy-MM-ddTHH:mm:ss")
            endTime = dEndTime.ToString("yyyy-MM-ddTHH:mm:ss")
            uri += "/data?datasetid=" & dataSetName &
                "&stationid=" & stationName &
                "&datatypeid=" & dataTypeName &
                "&startdate=" & startTime &
                "&enddate=" & endTime &
                "&sortorder=asc" &
                "&includemetadata=true" &
                "&limit=" & Limit
            mDataSlices.Add(uri)
        End If

        Dim firstPass As Integer = 1
        If yearDiff > mYearsPerQuery Then
            ' The remainder years go into one extra slice after the loop. For example, 25 years at
            ' 10 per query leaves 5.
            extraYears = yearDiff Mod mYearsPerQuery
            For i As Integer = 0 To numIntervals - 1
                'period breaks
                Dim uri = mPrefs.ServerURL

                dStartTime = Convert.ToDateTime(startTime)
                dEndTime = dStartTime.AddYears(mYearsPerQuery)

                'convert back to string 
                startTime = dStartTime.ToString("yyyy-MM-ddTHH:mm:ss")
                endTime = dEndTime.ToString("yyyy-MM-ddTHH:mm:ss")

                uri += "/data?datasetid=" & dataSetName &
                    "&stationid=" & stationName &
                    "&datatypeid=" & dataTypeName &
                    "&startdate=" & startTime &
                    "&enddate=" & endTime &
                    "&sortorder=asc" &
                    "&includemetadata=true" &
                    "&limit=" & Limit
                mDataSlices.Add(uri)
                'get ready for the next set
                startTime = endTime

            Next
            If extraYears > 0 Then

                Dim uri = mPrefs.ServerURL
                ' The extra slice continues from the last loop slice's end, extended by the
                ' remainder years.
                dEndTime = dEndTime.AddYears(extraYears)
                startTime = endTime
                endTime = dEndTime.ToString("yyyy-MM-ddTHH:mm:ss")

                uri += "/data?datasetid=" & dataSetName &
                    "&stationid=" & stationName &
                    "&datatypeid=" & dataTypeName &
                    "&startdate=" & startTime &
                    "&enddate=" & endTime &
                    "&sortorder=asc" &
                    "&includemetadata=true" &
                    "&limit=" & Limit
                mDataSlices.Add(uri)
            End If
        End If

        ' mDataSlices now contains the array of URI's to get the incremental slices

        'now we can get the results of the URI passed in by id if we have the actual number of observation for the time period
        If numObsLimit > 0 Then
            ' This estimates the step count for the progress dialog: pages of Limit rows plus one
            ' per slice. For example, 3650 obs over 3 slices gives CInt(3.65 + 3) = 7.
            Dim numIncCounts As Integer = CInt((numObsLimit / Limit) + mDataSlices.Count)
            ' The job fills finalResults keyed by each slice URI. PerformAction throws a
            ' COMException if the job reports an error.
            Dim frmresults As IJob = New jobDownloadData(finalResults, numIncCounts, "Getting results", mDataSlices, mPrefs.APIKey, Me)
            Me.PerformAction(frmresults)
            'now we need to loop through the slices and create the dict/list to convert to the object arrays 
            Dim results As New List(Of KeyValuePair(Of String, String))
            For Each qry As String In mDataSlices
                ' Results are looked up by the exact URI string, so the job must store them under
                ' the same keys as mDataSlices.
                Dim tmpResult As String = CStr(finalResults.Item(qry))
                If tmpResult.Length > 0 And Not tmpResult.Equals("{}") Then
                    ' The list is passed back in and appended to in place. Observations therefore
                    ' stay in slice order, and are ascending within each slice because of
                    ' sortorder=asc.
                    results = ParseDataResponse(tmpResult, results)
                End If
            Next
            If results.Count > 0 Then
                'Now add the missing data 
                Dim results1 As Dictionary(Of String, String) = AddMissingData(vFreq, results)
                Me.ConvertHT_2_ObjectArray(results1, vals, ids)
            Else
                ' The start and end attributes bound the whole requested period.
                Dim results1 As Dictionary(Of String, String) = AddAllNAs(vFreq, CStr(dataSetInfo.Item("start")), CStr(dataSetInfo.Item("end")))
                Me.ConvertHT_2_ObjectArray(results1, vals, ids)
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Adds an NA entry for every step from start through the first step at or past ends, keyed by
    ''' DateTime.ToString() in the current culture. vFreq must be A, M, D, H or 15Minute; any other
    ''' value leaves dStart unchanged and the loop never ends.
    ''' </summary>
    Function AddAllNAs(vFreq As String, start As String, ends As String) As Dictionary(Of String, String)

        'missing values interval term is based on whatever vFreq is so if vFreq = M, the interval is monthly etc.
        Dim dStart = Convert.ToDateTime(start)
        Dim mEnd = ends
        Dim dEnd As DateTime = Convert.ToDateTime(mEnd)
        Dim obsAdded As New Dictionary(Of String, String)

        obsAdded.Add(dStart.ToString(), "NA")
        ' The last key added can fall past dEnd. For example, daily from Jan 1 to Jan 2 noon
        ' yields Jan 1, 2 and 3.
        While dStart < dEnd
            Select Case vFreq
                Case "A"
                    Dim newD = dStart.AddYears(1)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD

                Case "M"
                    Dim newD = dStart.AddMonths(1)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD

                Case "D"
                    Dim newD = dStart.AddDays(1)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD

                Case "H"
                    Dim newD = dStart.AddHours(1)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD

                Case "15Minute"
                    Dim newD = dStart.AddMinutes(15)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD
            End Select

        End While
        Return obsAdded
    End Function

    ''' <summary>
    ''' vData must have at least one entry, with vData(0) the earliest date and the last entry the
    ''' latest. ReadSeries only calls this with a non-empty, ascending list. The same NA grid as
    ''' AddAllNAs is built between those dates, then the observed values are laid over it.
    ''' </summary>
    Function AddMissingData(vFreq As String, vData As List(Of KeyValuePair(Of String, String))) As Dictionary(Of String, String)
        Dim numOfObs As Integer = vData.Count - 1
        Dim dStart = Convert.ToDateTime(vData(0).Key)
        Dim mEnd = vData(numOfObs).Key
        Dim dEnd As DateTime = Convert.ToDateTime(mEnd)
        Dim obsAdded As New Dictionary(Of String, String)

        obsAdded.Add(dStart.ToString(), "NA")
        While dStart < dEnd
            Select Case vFreq
                Case "A"
                    Dim newD = dStart.AddYears(1)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD

                Case "M"
                    ' AddMonths clamps to the month end, so a grid starting on the 31st moves to
                    ' the 28th after February and stays there.
                    Dim newD = dStart.AddMonths(1)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD

                Case "D"
                    Dim newD = dStart.AddDays(1)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD

                Case "H"
                    Dim newD = dStart.AddHours(1)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD

                Case "15Minute"
                    Dim newD = dStart.AddMinutes(15)
                    obsAdded.Add(newD.ToString(), "NA")
                    dStart = newD
            End Select

        End While
        ' Matching is by exact string, so observation keys must render like DateTime.ToString().
        ' Values whose date is not on the grid are dropped.
        For Each kvp As KeyValuePair(Of String, String) In vData
            If obsAdded.ContainsKey(kvp.Key) Then
                obsAdded(kvp.Key) = kvp.Value

            End If

        Next

        Return obsAdded
    End Function

    ''' <summary>
    ''' searchExpression is of the form stationname.datatype.dataset.startyearmonthday or stationname can be a wildcard (*), 
    ''' the expression should then contain as well a location id ( ex. fips:02*.snow.gsom.20050101
    ''' break up searchExpression by "." and then get the next set of results
    ''' datatype will contain a -
    ''' dataset will not contain a - and will be in all caps without any numbers
    ''' locationId will begin with a letter and then a colon
    ''' time is: a number that comes before datatype the one and only YYYYMMDD formatted time  
    ''' first convert the searchExpression into a searchable url and then open up that url and download the data
    ''' 
    ''' </summary>
    ''' <param name="searchExpression"></param>
    ''' <param name="errorMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SearchSeriesByAttributes(searchExpression As String, ByRef errorMsg As String) As Hashtable

        ' Only ids whose rebuilt form matches searchExpression with Like are returned, and only
        ' when searchExpression contains *. Without a wildcard the table comes back empty.
        Dim searched As New Hashtable 'list of stations that match the searchExpression

        'convert the searchExpression into a searchable url
        Dim msContents As String = ""
        Dim msErrorMsg As String = ""
        Dim msContentType As String = ""

        ' can get by dataset, by data type , by stationid or all three 
        Dim oId As NOAAObjectIdentifier = ParseObjectId(searchExpression, errorMsg)
        If oId Is Nothing Then
            Return Nothing
        End If

        Dim locationId As String = oId.locationID
        Dim datatype As String = oId.datatypeID
        Dim dataset As String = oId.datasetID
        ' Upper-cased because the Hashtable lookup in ReadDataSetInfo is case sensitive and the
        ' ids are stored as in the response, for example GHCND.
        Dim datasetInfo = ReadDataSetInfo(dataset.ToUpper)

        Dim startTime As New DateTime(oId.fromTime.Substring(0, 4), oId.fromTime.Substring(4, 2), oId.fromTime.Substring(6, 2))
        Dim startDate As String = startTime.ToString("yyyy-MM-dd")
        Dim endTime As DateTime
        Dim endDate As String

        If oId.toTime.Length > 0 Then
            endTime = New DateTime(oId.toTime.Substring(0, 4), oId.toTime.Substring(4, 2), oId.toTime.Substring(6, 2))
            endDate = endTime.ToString("yyyy-MM-dd")
        Else
            ' Without an end date in the id, the dataset's maxdate bounds the search.
            endDate = CStr(datasetInfo.Item("maxdate"))
            endTime = DateTime.Parse(endDate)
        End If
        'we need to access the entire database and get all the stations where the locationid has start time greater than the one in the oId
        'To do this we need to call the stations api 

        Dim stationUrl As String = mPrefs.ServerURL & "/stations?" &
               "limit=" & Limit.ToString() &
               "&locationid=" & locationId &
               "&datatypeid=" & datatype &
               "&datasetid=" & dataset &
               "&startdate=" & startDate &
               "&enddate=" & endDate
        'this should return all the stations a m ongst the three datasets provided in the searchstring
        ' we cant use intervals of 1000 using the offset parameter.  The max value for the offset is 10000.  
        Dim stations As String = DownloadData(Nothing, stationUrl, msErrorMsg, "Stations", msContentType)


        'now parse the stations to find a match

        Dim stationStartIndex As Hashtable = New Hashtable
        If stations.Length > 0 And Not stations.Equals("{}") Then
            'id = stationname.datatype.dataset.startdate.enddate
            ParseResultsArrayResponse(stations, stationStartIndex)
        End If
        If stationStartIndex.Count > 0 Then
            For Each stationStartTime As DictionaryEntry In stationStartIndex
                Dim stationAttributes As New Hashtable
                stationAttributes.Add("freq", datasetInfo.Item("freq"))
                stationAttributes.Add("last_update", datasetInfo.Item("maxdate"))
                stationAttributes.Add("description", stationStartTime.Key)
                stationAttributes.Add("start", startDate)
                Dim newId As String
                If oId.toTime.Length = 0 Then
                    stationAttributes.Add("end", datasetInfo.Item("maxdate"))
                    newId = stationStartTime.Key & "." & datatype & "." & dataset & "." & locationId & "." & oId.fromTime
                Else
                    stationAttributes.Add("end", endDate)
                    newId = stationStartTime.Key & "." & datatype & "." & dataset & "." & locationId & "." & oId.fromTime & "." & oId.toTime
                End If
                Dim found As Boolean = False
                If InStr(searchExpression, "*") > 0 Then
                    ' The rebuilt id is station.datatype.dataset.location.from, with .to appended
                    ' when present. It and the pattern are lower-cased before Like compares them,
                    ' and Like also treats ?, # and [ ] as pattern characters.
                    Dim searchId As String = newId.ToLower()
                    found = searchId Like searchExpression.ToLower()
                    If found Then
                        searched.Add(newId, stationAttributes)
                    End If
                End If
            Next
        End If

        Return searched

    End Function
    ''' <summary>
    ''' id is always of the form: dataset.datatype.location.site.time where time is optional.  All other fields are required.
    '''   needs id of form: noaa:GHCND:CA001206197:SNOW or
    '''   noaa:GSOM.CA001027009:EVAP.20020101 or
    '''   
    ''' </summary>
    '''      params["datasetid"] = "GHCND" 
    '''      params["datasetid"] = "GSOM" 
    '''      params["datatypeid"] = "PRCP"  'Trace rainfall
    '''      params["locationid"] = rFrm.chkUseLocationFilter.Checked? rFrm.txtLocationFilter.Text : ""
    '''      params["stationid"] =  "GHCND:US1CAAL0061" or "GSOM:USC00110503"
    '''      params["startdate"] = startDate
    '''      params["enddate"] = endDate
    ''' Return the DataSet
    ''' dataset url: https://www.ncdc.noaa.gov/cdo-web/api/v2/datasets/{id}
    ''' search url filter: https://www.ncdc.noaa.gov/cdo-web/api/v2/stations?datasetid={dataset}&datatypeid={datatype}&locationid={location}&startdate={start time}&enddate={end time}
    ''' <param name="seriesid">Identifier for a series of the form: noaa::ghcnd:ca001206197.snow.gsom.20090101</param>
    ''' <param name="attr">Object that will hold for the passed in objectid the aatribute name - attribute value pairs</param>
    ''' <param name="errorMsg">If the function fails then this string contains the reason why</param>
    ''' <param name="attribHT">A hashtable containing the results in string form</param>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
    Public Function ReadSeriesAttributes(seriesid As String, ByRef attr As Object, ByRef errorMsg As String, Optional ByRef attribHT As Hashtable = Nothing) As Boolean
        ' ReadSeries reads back these keys: description (used as the station id), dataset,
        ' datatype, start, end, obs and freq. Renaming any of them breaks the download.
        Dim seriesAttributeInfo As New Hashtable
        ''Getting SNOW.GSOM.46105103:20050101 as an example of what we will have as the input 
        'id will be of the form dataset.datatype.location.site.startdate

        'first parse the id - if its not the right format then we get out of here
        Dim oId As NOAAObjectIdentifier = ParseObjectId(seriesid, errorMsg)
        If oId Is Nothing Then
            Return False

        End If

        'get the site information 
        Dim siteInfo As Hashtable = ReadStationInfo(oId.stationID)
        seriesAttributeInfo.Add("description", oId.stationID)
        If siteInfo.Count > 0 Then
            seriesAttributeInfo.Add("station name", CStr(siteInfo.Item("name")))
            seriesAttributeInfo.Add("elevation", CDbl(siteInfo.Item("elevation")))
            seriesAttributeInfo.Add("latitude", CDbl(siteInfo.Item("latitude")))
            seriesAttributeInfo.Add("longitude", CDbl(siteInfo.Item("longitude")))
            seriesAttributeInfo.Add("datacoverage", CDbl(siteInfo.Item("datacoverage")))

        End If

        seriesAttributeInfo.Add("datatype", oId.datatypeID)

        'get the dataset information
        Dim dsInfo As Hashtable = ReadDataSetInfo(oId.datasetID.ToUpper)
        seriesAttributeInfo.Add("dataset", oId.datasetID)

        seriesAttributeInfo.Add("dataset name", dsInfo.Item("name"))
        Dim dsMaxDate As DateTime = Convert.ToDateTime(dsInfo.Item("maxdate"))

        ' fromTime holds 8 digits as YYYYMMDD. ParseObjectId leaves it empty when the id does
        ' not end in a date, and the dataset's mindate is used instead.
        Dim startTime As DateTime
        If oId.fromTime.Length > 0 Then
            startTime = New DateTime(oId.fromTime.Substring(0, 4), oId.fromTime.Substring(4, 2), oId.fromTime.Substring(6, 2))
        Else
            startTime = Convert.ToDateTime(dsInfo.Item("mindate"))
        End If
        Dim startDate As String = startTime.ToString("yyyy-MM-dd")
        Dim freq As String = dsInfo.Item("freq")

        Dim endTime As DateTime
        Dim toTime As String = ""
        ' This is kept on the instance and sizes the chunks in ReadSeries. A dataset without a
        ' yrsPerQuery entry gives 0 here.
        mYearsPerQuery = CInt(dsInfo.Item("yrsPerQuery"))

        If oId.toTime.Length > 0 Then 'get the actual maximum observation time based on the resolution or the data set information
            endTime = New DateTime(oId.toTime.Substring(0, 4), oId.toTime.Substring(4, 2), oId.toTime.Substring(6, 2))
            toTime = endTime.ToString("yyyy-MM-dd")
        Else
            toTime = CStr(dsInfo.Item("maxdate"))
            endTime = DateTime.Parse(toTime)
        End If

        Dim msContents As String = ""
        Dim msContentType As String = ""

        Dim uri As String = mPrefs.ServerURL
        uri += "/data?datasetid=" & seriesAttributeInfo.Item("dataset") &
                "&stationid=" & seriesAttributeInfo.Item("description") &
                "&datatypeid=" & seriesAttributeInfo.Item("datatype") &
                "&startdate=" & startDate &
                "&enddate=" & toTime &
                "&limit=1"
        'we need to read the time field from the results count field from results
        msContents = DownloadData(frmParent, uri, msContentType, "results for " & seriesAttributeInfo.Item("description"))
        ' The first request uses limit=1. Its metadata count is the number of records in the
        ' range, and its single result gives the first observation date.
        If msContents.Length > 0 And Not msContents.Equals("{}") Then
            miResultsCount = GetResultSetCount(msContents)

            ' now we can get the first observation
            Dim rstListFrstObs As List(Of KeyValuePair(Of String, String))
            Dim startDateTime As DateTime
            ' With a zero count, no start, end, obs or freq is added. ReadSeries then reads obs as
            ' 0 and downloads nothing.
            If miResultsCount > 0 Then 'nothing available for this time period
                rstListFrstObs = ParseDataResponse(msContents)
                startDateTime = CDate(rstListFrstObs(0).Key) 'this time is the seriesAttributeInfo startime if nothing specified above
                seriesAttributeInfo.Add("start", startDateTime.ToString("yyyy-MM-ddTHH:mm:ss"))


                ' now we can get the last observation
                Dim rstCount As Integer = miResultsCount
                msContents = ""
                Dim uri1 As String = mPrefs.ServerURL
                ' To find the last observation in a long range, only the final mYearsPerQuery
                ' years are queried. For example, 2000-01-01 to 2020-06-30 at 10 per query becomes
                ' 2010-06-30 to 2020-06-30.
                If endTime.Year - startTime.Year > mYearsPerQuery Then
                    startDate = endTime.AddYears(-mYearsPerQuery).ToString("yyyy-MM-dd")
                    toTime = endTime.ToString("yyyy-MM-dd")

                End If
                uri1 += "/data?datasetid=" & seriesAttributeInfo.Item("dataset") &
                "&stationid=" & seriesAttributeInfo.Item("description") &
                "&datatypeid=" & seriesAttributeInfo.Item("datatype") &
                "&startdate=" & startDate &
                "&enddate=" & toTime &
                "&limit=1"

                msContents = DownloadData(frmParent, uri1, msContentType, "results for " & seriesAttributeInfo.Item("description"))
                miResultsCount = GetResultSetCount(msContents)
                ' limit=1 with the offset equal to the window's count asks for a single record at
                ' the end of the window.
                Dim uri2 As String = mPrefs.ServerURL
                uri2 += "/data?datasetid=" & seriesAttributeInfo.Item("dataset") &
               "&stationid=" & seriesAttributeInfo.Item("description") &
               "&datatypeid=" & seriesAttributeInfo.Item("datatype") &
               "&startdate=" & startDate &
               "&enddate=" & toTime &
               "&limit=1&offset=" & miResultsCount
                msContents = DownloadData(frmParent, uri2, msContentType, "results for " & seriesAttributeInfo.Item("description"))

                Dim rstListLastObs As List(Of KeyValuePair(Of String, String)) = ParseDataResponse(msContents)
                If rstListLastObs.Count = 0 Then
                    ' The window held no records, so the latest record of the whole range is read.
                    Dim uri3 As String = mPrefs.ServerURL
                    uri3 += "/data?datasetid=" & seriesAttributeInfo.Item("dataset") &
                   "&stationid=" & seriesAttributeInfo.Item("description") &
                   "&datatypeid=" & seriesAttributeInfo.Item("datatype") &
                   "&startdate=" & startTime.ToString("yyyy-MM-dd") &
                   "&enddate=" & toTime &
                   "&sortorder=desc" &
                   "&limit=1"
                    msContents = DownloadData(frmParent, uri3, msContentType, "results for " & seriesAttributeInfo.Item("description"))
                    rstListLastObs = ParseDataResponse(msContents)
                End If

                ' so we need the last date of this list item to use as the end date below
                Dim endDateTime As DateTime = CDate(rstListLastObs(0).Key)

                seriesAttributeInfo.Add("freq", dsInfo.Item("freq"))


                seriesAttributeInfo.Add("end", endDateTime.ToString("yyyy-MM-ddTHH:mm:ss"))
                seriesAttributeInfo.Add("last_update", endDateTime.ToString("yyyy-MM-dd"))
                'this should be in the record now for attribute "obs"
                Dim numOfPeriodsBtwStartEnd As Integer = Me.GetNumberOfObservations(dsInfo.Item("freq"), startDateTime, endDateTime)
                ' obs counts both endpoints. For example, monthly data from Jan to Dec of one year
                ' is 11 periods plus 1, which is 12.
                seriesAttributeInfo.Add("obs", numOfPeriodsBtwStartEnd + 1)

            End If

            Me.ConvertHT_2_ObjectArray(attr, seriesAttributeInfo)

        Else
            ' When the response is empty or {}, start, end and obs come from the requested range
            ' rather than from observed dates.
            Dim numOfPeriodsBtwStartEnd As Integer = Me.GetNumberOfObservations(dsInfo.Item("freq"), startTime, endTime)
            seriesAttributeInfo.Add("obs", numOfPeriodsBtwStartEnd + 1)
            seriesAttributeInfo.Add("freq", dsInfo.Item("freq"))
            seriesAttributeInfo.Add("end", toTime)
            seriesAttributeInfo.Add("start", startDate)

            Me.ConvertHT_2_ObjectArray(attr, seriesAttributeInfo)

        End If

        ' attribHT receives the same table, and ReadSeries takes its download parameters from it.
        attribHT = seriesAttributeInfo
        Return True

    End Function
    ''' <summary>
    ''' DateDiff counts calendar boundaries crossed, not whole periods, so Dec 31 to Jan 1 is 1
    ''' year. For 15Minute, the Double quotient is rounded to nearest when stored in a Long: 38
    ''' minutes gives 2.53, so 3. An unknown freq returns 0.
    ''' </summary>
    Private Function GetNumberOfObservations(freq As String, startDate As DateTime, endDate As DateTime) As Long
        Dim numObs As Long = 0
        Select Case freq
            Case "A"
                numObs = DateDiff(DateInterval.Year, startDate, endDate)
            Case "M"
                numObs = DateDiff(DateInterval.Month, startDate, endDate)
            Case "D"
                numObs = DateDiff(DateInterval.Day, startDate, endDate)
            Case "H"
                numObs = DateDiff(DateInterval.Hour, startDate, endDate)
            Case "15Minute"
                numObs = DateDiff(DateInterval.Minute, startDate, endDate) / 15
        End Select
        Return numObs
    End Function

    ''' <summary>
    ''' It returns an empty table when nothing
    ''' is parsed. If no key equals vStationId, the last entry seen is returned, so callers test
    ''' Count.
    ''' </summary>
    Public Function ReadStationInfo(vStationId As String) As Hashtable 'format search	

        'get the station information based on the stationid 
        Dim msContents As String = ""
        Dim msContentType As String = ""
        Dim msErrorMsg As String = ""

        'first get all the stations for this dataset and category
        ' read the data and parse out the content to have a list of stations
        Dim uri As String = mPrefs.ServerURL & "/stations/" & vStationId
        msContents = DownloadData(frmParent, uri, msContentType, "Station Info", msErrorMsg)

        ' parse the station information to get the liust of stations to choose from
        'now parse the datatypes sets results into a list of objects
        Dim siteInfo As New Hashtable
        If msContents.Length > 0 And Not msContents.Equals("{}") Then

            siteInfo = ParseStationInformation(msContents)

        End If

        Dim singleSite As New Hashtable
        For Each siteEntry As DictionaryEntry In siteInfo
            Dim stationId As String = siteEntry.Key
            singleSite = siteEntry.Value
            If stationId.Equals(vStationId) Then
                Exit For
            End If
        Next

        Return singleSite

    End Function
    ''' <summary>
    ''' This downloads the full dataset list on each call, but DownloadData caches by URL, so
    ''' repeats are served from the cache. It returns Nothing when vDataSetId is not a key, and the
    ''' match is case sensitive.
    ''' </summary>
    Public Function ReadDataSetInfo(vDataSetId As String) As Hashtable 'format search

        Dim uri As String = mPrefs.ServerURL & "/datasets/"
        Dim msContents As String = ""
        Dim msContentType As String = ""
        Dim msErrorMsg As String = ""
        Dim dataSetsHT As New Hashtable

        'first get all the datasets
        msContents = DownloadData(frmParent, uri, msContentType, "DataSets", msErrorMsg)

        'now parse the data sets results into a list of objects

        If msContents.Length > 0 And Not msContents.Equals("{}") Then
            ' this should be a listing of all the datasets for this category 
            '     -- mDataSets is a Hashtable - mDataSets("id") is the short name e.g. GHCND"
            '     -- mDataSets("secondary") is the long name which is the same in this case, 

            dataSetsHT = ParseDataSetsResponse(msContents)

        End If

        Dim ds As Hashtable = dataSetsHT.Item(vDataSetId)
        Return ds

    End Function

    ''' <summary>
    ''' The job runs in a progress dialog when the main form is displayed; otherwise DownloadTask is
    ''' called directly. A job error is thrown as a COMException even if the dialog closed with OK.
    ''' False means the dialog was cancelled.
    ''' </summary>
    Public Function PerformAction(ByRef rJob As IJob)

        Dim qResult As DialogResult = System.Windows.Forms.DialogResult.OK

        If frmMain.sbDisplayed Then
            Dim frm As New FrmJobProgress(rJob)
            frm.StartPosition = FormStartPosition.CenterParent
            qResult = frm.ShowDialog(frmParent)
            frm.Dispose()
        Else
            rJob.DownloadTask(Nothing)
        End If

        If rJob.GetErrorMsg.Length > 0 Then
            Throw New COMException(rJob.GetErrorMsg, -2147219387)
        End If

        If qResult = DialogResult.Cancel Then
            Return False
        Else
            Return True
        End If

    End Function


    ''' <summary>
    ''' clsDownloadCache is checked first, keyed by the exact URL string. On cancel or a dialog
    ''' result of No, the error text is returned as the content and nothing is cached.
    ''' </summary>
    Public Function DownloadData(ByRef rfrmParent As Form, vURL As String, ByRef rsErrorMsg As String, Optional vDisplayMessage As String = Nothing, Optional ByRef rsContentType As String = Nothing) As String

        rsErrorMsg = ""
        Dim sContent As String = ""
        Dim sError As String = ""
        Dim sContentType As String = ""

        If clsDownloadCache.GetContent(vURL, sContent) Then
            If sContentType IsNot Nothing Then
                rsContentType = clsDownloadCache.GetContentType(vURL)
            End If

            Return sContent
        End If

        Dim waitDialog As New frmWait(vDisplayMessage, vURL, mPrefs.APIKey)

        Dim qResult As DialogResult = System.Windows.Forms.DialogResult.OK

        If frmMain.sbDisplayed Then
            If rfrmParent IsNot Nothing Then
                waitDialog.StartPosition = FormStartPosition.CenterParent
                qResult = waitDialog.ShowDialog(rfrmParent)
            Else
                waitDialog.StartPosition = FormStartPosition.CenterScreen
                qResult = waitDialog.ShowDialog()
            End If

            Dim msErrorMsg As String = waitDialog.GetErrorMsg

            If qResult = DialogResult.Cancel Then
                sError = "User cancelled"
                rsErrorMsg = sError
                waitDialog.Dispose()
                Return sError
            ElseIf qResult = DialogResult.No Then
                sError = waitDialog.GetErrorMsg
                rsErrorMsg = sError
                waitDialog.Dispose()
                Return sError
            End If

            sContentType = waitDialog.GetContentType()
            If sContentType IsNot Nothing Then
                rsContentType = sContentType
            End If

            sContent = waitDialog.GetContent()
        Else
            ' Without a dialog, DownloadTask1 is called directly with the URL and key.
            Dim pInput As New DownloadInputData()
            pInput.surl = vURL
            pInput.vRegKey = mPrefs.APIKey

            waitDialog.DownloadTask1(pInput)
            sContent = waitDialog.GetContent()
            sContentType = waitDialog.GetContentType()
            rsContentType = sContentType
        End If
        waitDialog.Dispose()

        ' This is reached only after a download that was not cancelled. Later requests with an
        ' identical URL return this content.
        clsDownloadCache.AddFile(vURL, sContent, sContentType)

        Return sContent

    End Function


    ''' <summary>
    '''  reads a data output to return an object array of values (doubles), attributes (string, string) 
    '''  and identifiers (string)
    '''   needs id of form: noaa:GHCND:CA001206197:SNOW or
    '''   noaa:GSOM.CA001027009:EVAP.20020101 or
    '''  
    '''  sample uri request = https://www.ncdc.noaa.gov/cdo-web/api/v2/data?datasetid=GHCND&stationid=GHCND:US1CAAL0061&datatypeid=SNOW&startdate=2015-01-01&enddate=2015-12-31
    '''   sample output
    '''   Data container with five attributes
    '''   metadata
    '''    resultset
    '''    "offset": 1,
    '''        "count": 228,
    '''        "limit": 25
    '''   results : array of objects containing three attributes
    '''         "date": "2015-01-01T00:00:00",
    '''            "datatype": "SNOW",
    '''            "station": "GHCND:US1CAAL0061",
    '''            "attributes": ",,N,",
    '''            "value": 0
    ''' </summary>
    ''' <param name="vResponse">This is the output of the data api</param>
    ''' <returns> Dictionary object "date, value" </returns>
    ''' <remarks></remarks>
    Public Function ParseDataResponse(vResponse As String, Optional previousResults As List(Of KeyValuePair(Of String, String)) = Nothing) As List(Of KeyValuePair(Of String, String))

        'need something of the form : date and value - if the attributes information is required then we need to do this differently
        ' for example 2008-01-01 and 2, 2008-02-01 and 10, 2008-03-01 and 12 .....
        Dim myData As New List(Of KeyValuePair(Of String, String))
        ' When previousResults is given, that same list is appended to and returned. Parse errors
        ' are caught, and whatever was added before the failure is returned.
        Try
            Dim jData As JToken = JToken.Parse(vResponse)
            If jData.Type = JTokenType.Object Then

                Dim itemsArray = jData("results")
                If previousResults IsNot Nothing Then
                    myData = previousResults
                End If

                If itemsArray IsNot Nothing Then
                    If TypeOf itemsArray Is JArray Then
                        Dim arrayitems As JArray = CType(itemsArray, JArray)
                        Dim ncount As Integer = itemsArray.Count
                        For Each item As JObject In arrayitems

                            Dim dateValue = item("date")
                            Dim value = item("value")
                            ' Values equal to either of these two strings are stored as NA, which
                            ' ConvertHT_2_ObjectArray turns into NaN.
                            If value.ToString.Equals("-7777") Or value.ToString.Equals("99999") Then
                                value = "NA"
                            End If
                            myData.Add(New KeyValuePair(Of String, String)(dateValue.ToString, value.ToString))

                        Next
                    End If
                End If

            End If
        Catch ex As Exception
            Dim msg = ex.Message
        End Try

        Return myData

    End Function

    Public Function ParseDataSetsResponse(vResponse As String) As Hashtable

        Dim mDataSets As New Hashtable
        ' Each dataset gets freq and yrsPerQuery by id. Ids not listed get neither, and a parse
        ' error leaves the table partly filled.
        Try
            Dim jData As JToken = JObject.Parse(vResponse)

            Dim itemsArray = jData("results")
            If itemsArray IsNot Nothing Then
                If TypeOf itemsArray Is JArray Then
                    Dim arrayitems As JArray = CType(itemsArray, JArray)
                    Dim ncount As Integer = itemsArray.Count
                    For Each item As JObject In arrayitems
                        Dim singleDataSet As New Hashtable
                        Dim dsId = item("uid")
                        singleDataSet.Add("uid", dsId.ToString)
                        Dim mindate = item("mindate")
                        singleDataSet.Add("mindate", mindate.ToString)
                        Dim maxdate = item("maxdate")
                        singleDataSet.Add("maxdate", maxdate.ToString)
                        singleDataSet.Add("startdate", mindate.ToString)
                        singleDataSet.Add("enddate", maxdate.ToString)
                        Dim name = item("name")
                        singleDataSet.Add("name", name.ToString)
                        Dim dataCoverage = item("datacoverage")
                        singleDataSet.Add("datacoverage", dataCoverage.ToString)
                        Dim id = item("id")
                        ' id is stored as a JToken, while the other fields are strings.
                        singleDataSet.Add("id", id)
                        ' Chunks stay within one page: a year of daily values is at most 366 rows,
                        ' and ten years of monthly values is 120, both under Limit.
                        Select Case id.ToString
                            Case "GHCND"
                                singleDataSet.Add("freq", "D")
                                singleDataSet.Add("yrsPerQuery", "1")
                            Case "GSOM"
                                singleDataSet.Add("freq", "M")
                                singleDataSet.Add("yrsPerQuery", "10")
                            Case "GSOY"
                                singleDataSet.Add("freq", "A")
                                singleDataSet.Add("yrsPerQuery", "10")
                            Case "NEXRAD2"
                                singleDataSet.Add("freq", "D")
                                singleDataSet.Add("yrsPerQuery", "1")
                            Case "NEXRAD3"
                                singleDataSet.Add("freq", "D")
                                singleDataSet.Add("yrsPerQuery", "1")
                            Case "NORMAL_ANN"
                                singleDataSet.Add("freq", "A")
                                singleDataSet.Add("yrsPerQuery", "10")
                            Case "NORMAL_DLY"
                                singleDataSet.Add("freq", "D")
                                singleDataSet.Add("yrsPerQuery", "1")
                            Case "NORMAL_HLY"
                                singleDataSet.Add("freq", "H")
                                singleDataSet.Add("yrsPerQuery", "1")
                            Case "NORMAL_MLY"
                                singleDataSet.Add("freq", "M")
                                singleDataSet.Add("yrsPerQuery", "10")
                            Case "PRECIP_15"
                                singleDataSet.Add("freq", "15Minute")
                                singleDataSet.Add("yrsPerQuery", "1")
                            Case "PRECIP_HLY"
                                singleDataSet.Add("freq", "H")
                                singleDataSet.Add("yrsPerQuery", "1")


                        End Select

                        If Not mDataSets.Item(id.ToString) Then
                            mDataSets.Add(id.ToString, singleDataSet)
                        End If


                    Next
                End If
            End If
        Catch ex As Exception
            Dim msg = ex.Message
        End Try

        Return mDataSets

    End Function

    ''' <summary>
    ''' Keys are names, so a repeated name makes Hashtable.Add throw. Invalid JSON also throws,
    ''' since there is no Try.
    ''' </summary>
    Public Function ParseLocationCategoriesResponse(vResponse As String) As Hashtable

        Dim mLocationCategories As New Hashtable
        Dim jData As JToken = JObject.Parse(vResponse)
        Dim itemsArray = jData("results")
        If itemsArray IsNot Nothing Then
            If TypeOf itemsArray Is JArray Then
                Dim arrayitems As JArray = CType(itemsArray, JArray)
                Dim ncount As Integer = itemsArray.Count
                For Each item As JObject In arrayitems
                    Dim code = item("id")
                    Dim name = item("name")
                    mLocationCategories.Add(name.ToString, code.ToString)

                Next

            End If
        End If

        Return mLocationCategories

    End Function
    ''' <summary>
    ''' This expects the single station object returned for one id. It yields one entry keyed by the
    ''' id token, and its values are JTokens.
    ''' </summary>
    Public Function ParseStationInformation(vResponse As String) As Hashtable
        Dim mStationAttributes As New Hashtable
        Dim jData As JToken = JObject.Parse(vResponse)
        Dim singleSite As New Hashtable
        If jData IsNot Nothing Then
            Dim siteId = jData("id")
            singleSite.Add("name", jData("name"))
            singleSite.Add("elevation", jData("elevation"))
            singleSite.Add("latitude", jData("latitude"))
            singleSite.Add("datacoverage", jData("datacoverage"))
            singleSite.Add("elevationUnit", jData("elevationUnit"))
            singleSite.Add("longitude", jData("longitude"))
            mStationAttributes.Add(siteId, singleSite)
        End If

        Return mStationAttributes

    End Function

    ''' <summary>
    ''' Returns 0 when metadata is absent. Invalid JSON throws here, unlike in the parsers wrapped
    ''' in Try.
    ''' </summary>
    Public Function GetResultSetCount(vResponse As String) As Integer

        Dim resultSetCount As Integer = 0
        Dim jData As JToken = JToken.Parse(vResponse)
        If jData IsNot Nothing Then
            If jData.Type = JTokenType.Object Then
                Dim itemsArray = jData("metadata")
                If itemsArray IsNot Nothing Then
                    resultSetCount = CInt(jData("metadata")("resultset")("count"))
                End If
            End If

        End If

        Return resultSetCount

    End Function

    ''' <summary>
    '''  reads a results output or the station output to return
    ''' 
    '''  results : array of objects containing 2 attributes
    '''         {
    '''           "elevation": 4.6,
    '''           "mindate": "1981-01-01",
    '''           "maxdate": "2010-01-31",
    '''           "latitude": 463.6667,
    '''           "name": "AMBROSE 2.3 SSW, OR US",
    '''            "datacoverage": 1,
    '''            "id": "GHCND:USC00350879",
    '''            "elevationUnit": "METERS",
    '''            "longitude": -122.9897
    '''         },
    '''         {
    '''           "elevation": 17.7,
    '''          "mindate": "1935-11-01",
    '''          "maxdate": "2015-11-30",
    '''          "latitude": 40.495,
    '''          "name": "DENAIR, CA US",
    '''          "datacoverage": 1,
    '''          "id": "GHCND:USC00042028",
    '''          "elevationUnit": "METERS",
    '''          "longitude": -122.15222
    '''         },       
    ''' </summary>
    ''' <param name="vResponse">This is the output of the data api</param>
    ''' <returns> Hash called mStationsAndStartDates of (stationid, startdate)</returns>
    ''' <remarks></remarks>
    Public Function ParseResultsArrayResponse(vResponse As String, Optional vPrevResults As Hashtable = Nothing) As Hashtable

        'should return array of date, value pairs :given attribute name 
        Dim mStationsAndProperty As New Hashtable
        ' When vPrevResults is given, entries are added to it in place. Keys are station ids and
        ' values are station names; an id already present is skipped.
        If vPrevResults IsNot Nothing Then
            mStationsAndProperty = vPrevResults
        End If
        Try
            Dim jData As JToken = JObject.Parse(vResponse)

            Dim itemsArray = jData("results")
            If itemsArray IsNot Nothing Then
                If TypeOf itemsArray Is JArray Then
                    Dim arrayitems As JArray = CType(itemsArray, JArray)
                    For Each item As JObject In arrayitems
                        Dim id = item("id")
                        Dim s As String = id.ToString
                        Dim name = item("name")
                        Dim s1 As String = name.ToString
                        'need to check for duplicate entries 

                        If mStationsAndProperty(s1) Is Nothing Then
                            If Not mStationsAndProperty.Contains(s) Then
                                mStationsAndProperty.Add(s, s1)
                            End If

                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            Dim msg = ex.Message
        End Try

        Return mStationsAndProperty

    End Function
    ''' <summary>
    ''' Returns "" for Nothing, DBNull or any value CStr cannot convert.
    ''' </summary>
    Function myCStr(ByRef robj As Object) As String
        If robj Is Nothing Then
            myCStr = ""
        ElseIf robj Is DBNull.Value Then
            myCStr = ""
        Else
            Try
                myCStr = CStr(robj)
            Catch ex As Exception
                myCStr = ""
            End Try
        End If
    End Function

    ''' <summary>
    ''' Fills an nCount by 2 array of key and value rows in Hashtable enumeration order, which is
    ''' not insertion order.
    ''' </summary>
    Public Shared Sub ConvertHT_2_ObjectArray(ByRef attr As Object, ByVal seriesAttributeInfo As Hashtable)
        Dim nCount As Integer = seriesAttributeInfo.Count
        Dim i As Integer = 0
        ReDim attr(0 To nCount - 1, 0 To 1)

        For Each kvp As DictionaryEntry In seriesAttributeInfo
            attr(i, 0) = kvp.Key
            attr(i, 1) = kvp.Value
            i = i + 1
        Next

    End Sub
    ''' <summary>
    ''' Entries that are neither numeric nor NA keep the Double default of 0. An empty dictionary
    ''' gives zero-length arrays.
    ''' </summary>
    Public Shared Sub ConvertHT_2_ObjectArray(ByRef seriesObservationInfo As Dictionary(Of String, String), ByRef vals As Object, ByRef ids As Object)
        Dim i As Integer = 0
        Dim isNum As Boolean = True

        Dim nCount As Integer = seriesObservationInfo.Count
        ids = New String(nCount - 1) {}
        vals = New Double(nCount - 1) {}

        For Each kvp As KeyValuePair(Of String, String) In seriesObservationInfo
            ids(i) = kvp.Key
            isNum = IsNumeric(kvp.Value)
            If isNum Then
                vals(i) = CDbl(kvp.Value)

            ElseIf kvp.Value.Equals("NA") Then
                vals(i) = Double.NaN
            End If
            i = i + 1
        Next

    End Sub
    ''' <summary>
    ''' Example: GHCND:USC00110503.PRCP.GSOM.20050101 gives station GHCND:USC00110503, datatype
    ''' PRCP, dataset GSOM, fromTime 20050101 and an empty toTime.
    ''' </summary>
    Public Function ParseObjectId(vObjectId As String, ByRef errorMsg As String) As NOAAObjectIdentifier

        Dim oId As New NOAAObjectIdentifier
        Dim sStationId As String = ""
        Dim vLocationId As String = ""
        Dim vDatatype As String = ""
        Dim vDataset As String = ""
        Dim vFromTime As String = ""
        Dim vToTime As String = ""
        Dim pParts As String() = vObjectId.Split(CChar("."))
        ' A wildcard is allowed only in the first dot-separated part.
        For i As Integer = 1 To pParts.Count - 1
            If pParts(i).Contains("*") Then
                errorMsg = "Wild card * Is Not allowed For: " & pParts(i)
                Return Nothing
            End If

        Next

        'instantiation of a Regex object
        Dim locationRegex As Regex

        'match the string to 
        Dim lmatch As Match


        'instantiation of a Regex object - we require a valid station id
        Dim srcRegex As New Regex("[a-zA-Z\*]*:[a-zA-Z0-9\*]*")

        'match the string to 
        Dim stmatch As Match = srcRegex.Match(vObjectId)

        ' Only the first letters:alphanumerics run is taken as the station id, so it must come
        ' before any other part containing a colon.
        If stmatch.Success Then
            sStationId = stmatch.Value
        Else
            errorMsg = "Valid Station Id is required."
            Return Nothing
        End If

        'instantiation of a Regex object - location ids can be fips, zip, huc , community ,city etc. always followed by colon
        locationRegex = New Regex("\b(fips|FIPS|city|ZIP|zip|huc|HUC|clim|CLIM|CITY):[a-zA-Z0-9]*")

        'match the string to 
        lmatch = locationRegex.Match(vObjectId)

        If lmatch.Success Then
            vLocationId = lmatch.Value
        End If
        ' With a wildcard station, a location id is needed to narrow the stations request.
        If pParts(0).Contains("*") Then
            If vLocationId.Length = 0 Then
                errorMsg = "When wildcard (*) is used for Station Id then a Location Id is required (i.e. noaa::ghcnd:ca001206197.snow.gsom.fips:02.20090101)"
                Return Nothing
            End If
        End If

        'instantiation of a Regex object
        Dim dstRegex As New Regex("\.[a-zA-Z]*-[a-zA-Z]*-[a-zA-Z]*|\.[a-zA-Z][a-zA-Z0-9]*\.|[a-zA-Z_]*\.")

        'match the string to 
        Dim vmatch As Match = dstRegex.Match(vObjectId)

        Dim matches As New List(Of String)

        Do While vmatch.Success

            If Not vmatch.Value.Equals(".") Then
                matches.Add(vmatch.Value)
            End If

            vmatch = vmatch.NextMatch

        Loop

        ' Two names mean datatype, then dataset. With more than two, the first is skipped and the
        ' next two are used.
        If matches.Count = 2 Then
            vDatatype = matches.Item(0).Replace(".", "")
            vDataset = matches.Item(1).Replace(".", "")
        ElseIf matches.Count > 2 Then
            vDatatype = matches.Item(1).Replace(".", "")
            vDataset = matches.Item(2).Replace(".", "")
        Else
            errorMsg = "Both DatasetId and DataType are required in the series name"
            Return Nothing
        End If

        'instantiation of a Regex object - 8 digit .{8}\. replaced with YMD\.
        Dim dtRegex As New Regex("\.[0-9]{8}\.")

        'match the string to 
        Dim dMatch As Match = dtRegex.Match(vObjectId)

        Dim sDates As String = ""

        If dMatch.Success Then
            sDates = dMatch.Value.Replace(".", "")
        End If

        Dim tRegex As New Regex("[0-9]{8}$")

        'match the string to 
        Dim tmatch As Match = tRegex.Match(vObjectId)

        Dim dateString As String = ""
        If tmatch.Success Then
            dateString = tmatch.Value
        End If

        'See if we can get a time frame from the series.start

        If sDates.Length > 0 AndAlso dateString.Length > 0 Then
            vFromTime = sDates
            vToTime = dateString
        ElseIf dateString.Length > 0 AndAlso sDates.Length = 0 Then
            vFromTime = dateString
        End If

        oId.stationID = sStationId
        oId.locationID = vLocationId
        oId.datatypeID = vDatatype
        oId.datasetID = vDataset
        oId.fromTime = vFromTime
        oId.toTime = vToTime

        Return oId

    End Function

End Class
