' Expands a list of query URLs into station and data-type pairs, stored in a caller-owned VB
' Collection. For each URL, DownloadTask reads pages of up to Limit results, either from
' clsDownloadCache or through an authenticated GET. It parses each page into a station id to name
' table. It then joins each station with the data types in mAllDataTypesForStationsHT whose
' dataTypeInfo lists that station or the URL's location. The page count comes from the result
' count in each response, and the helper functions pull locationid and datatypeid values out of a
' URL's query string.
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Net
Imports System.IO
Imports Newtonsoft.Json.Linq

Public Class jobDownloadStationData
    Inherits BaseJob
    Private msContentType As String = ""
    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As System.Net.HttpStatusCode = HttpStatusCode.MultipleChoices
    ''' <summary>
    ''' The caller's Collection; each item is a CollInfo keyed by station id, an underscore and the
    ''' data type id.
    ''' </summary>
    Private mColl As New Collection
    Private mObj As New Object
    Private miWorkUnits As Integer = 1
    Private mbDownloadTaskStarted As Boolean = False
    Private msCategory As String
    Dim parser As clsJsonResponseReader
    Dim dataTypeIdslist As List(Of KeyValuePair(Of String, String))
    ''' <summary>
    ''' Built in the constructor as datatypeid=X pairs joined by &amp;. For types AWND and PRCP it
    ''' gives "datatypeid=AWND&amp;datatypeid=PRCP".
    ''' </summary>
    Dim mdatatypeIds As String = ""
    Dim mPrefs As NOAADatabaseMgr.NOAAPrefs
    ''' <summary>
    ''' Page size for the paging arithmetic and the step by which the offset advances.
    ''' </summary>
    Const Limit As Integer = 1000
    Private datasetId As String
    Private stationsHT As New Hashtable
    Private murlList As List(Of String)
    Private mRegistrationKey As String
    ''' <summary>
    ''' Maps a data type id to a dataTypeInfo whose datatypeNotes list holds the ids that type was
    ''' found for. DownloadTask matches stations and locations against those lists.
    ''' </summary>
    Private mAllDataTypesForStationsHT As New Hashtable

    Public Sub New(ByRef rColl As Collection, _
                    workUnits As Integer, vsJobTitle As String, _
                    vsCategory As String, _
                    vparser As clsJsonResponseReader, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs, _
                    vDatasetId As String, vDataTypesList As List(Of KeyValuePair(Of String, String)),
                    vurlList As List(Of String),
                    vRegistrationKey As String,
                    allDataTypesForStationsHT As Hashtable)
        MyBase.New(vsJobTitle)
        msCategory = vsCategory
        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        parser = vparser
        mPrefs = rPrefs
        dataTypeIdslist = vDataTypesList
        datasetId = vDatasetId
        Dim tmplist As New List(Of String)
        For Each nv As KeyValuePair(Of String, String) In dataTypeIdslist
            tmplist.Add("datatypeid=" & nv.Key)
        Next

        Me.mdatatypeIds = String.Join("&", tmplist.ToArray)
        murlList = vurlList
        mRegistrationKey = vRegistrationKey
        mAllDataTypesForStationsHT = allDataTypesForStationsHT
    End Sub

    Overrides Sub DownloadTask(data As Object)
        'For Records found with Json jobs there are 3 different ways the data types are found
        'one is just get all data types for the dataset/station
        '  url sample-
        'Url
        '  https://www.ncdc.noaa.gov/cdo-web/api/v2/datatypes?stationid=GHCND:USC00051337
        'path through code
        ' one call for each station to get all data types for dataset/station

        ' type 2 is to get all data types for dataset/location  (same url as above just location id instead of station id)
        ' path through code
        'one call for datset/each location to get all data types
        '
        '  type 3 is get the data types for datatype one by one
        'url sample
        'https://www.ncdc.noaa.gov/cdo-web/api/v2/datatypes?datatypeid=AWND&datasetid=PRECIP_HLY&stationid=GHCND:USC00051337

        Dim delim As String = "?"

        'Set flag that task has begun.
        SyncLock mObj
            mbDownloadTaskStarted = True
        End SyncLock

        ' Records the URLs whose body was taken during this run, so a cached body is used at most
        ' once per URL string.
        Dim mHashtable As New Hashtable

        For Each aUrl In murlList
            ' The paging offset. It advances by Limit: 1, 1001, 2001.
            Dim offset As Integer = 1
            ' Counts the pages handled for the current URL and is compared with iPageCount to end
            ' the Do loop.
            Dim iPagesDone As Integer = 0
            Dim sUrl2 As String = aUrl
            Dim iPageCount As Integer = 1
            ' One progress step per URL, however many pages that URL has.
            RaiseUpdateProgress()

            Do

                ' Read from the current page URL. Later pages keep the original query plus an
                ' offset, so the location id stays the same across pages.
                Dim mLocationId As String = Me.GetLocationIdFromUrl(aUrl)
                ' The data type ids named in the URL. They are used only in the non-stations
                ' branch, to filter mAllDataTypesForStationsHT.
                Dim dataTypeIds = Me.GetDataTypeIdFromUrl(aUrl)

                RaiseChangeProgressText("Getting results for " & mLocationId)


                Dim sUrl As String = aUrl
                Dim sContent As String = ""
                Dim sShortContent As String = ""
                Dim sContentType As String = ""
                Dim bReadFromCache As Boolean = False

                ' bReadFromCache set True here means the page came from the cache, and the request
                ' below is skipped. A URL already in mHashtable is fetched from the web again.
                If clsDownloadCache.GetContent(sUrl, sContent) Then
                    If sContentType IsNot Nothing Then
                        sContentType = clsDownloadCache.GetContentType(aUrl)

                        'make sure we havent already put this dataset in the hashtable
                        If Not mHashtable.Contains(aUrl) Then
                            mHashtable.Add(aUrl, sContent)
                            msContents = sContent
                            bReadFromCache = True
                        End If

                    End If
                End If


                If Not bReadFromCache Then

                    Try
                        Dim wRequest As WebRequest = Nothing
                        Dim wResponse As WebResponse = Nothing

                        ' This is a process-wide setting, reapplied before each request, that
                        ' forces TLS 1.2.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                        Try
                            Dim uri As New Uri(aUrl)


                            If InStr(aUrl, "?") > 0 Then
                                delim = "&"
                            End If

                            Dim resultformat As String = ""
                            If InStr(aUrl, "format=json", CompareMethod.Text) = 0 Then
                                resultformat = "format=json&"
                            End If

                            wRequest = WebRequest.Create(aUrl)

                            Dim registrationKey As String = mRegistrationKey

                            wRequest.ContentType = "application/x-www-form-urlencoded"
                            wRequest.Method = "GET"
                            ' The registration key is sent as a "token" header.
                            wRequest.Headers("token") = mRegistrationKey

                            wResponse = wRequest.GetResponse
                            ' Check request for Abort/Cancel before moving on
                            If mbCancelled Then Exit Sub
                            ' We should receive a response by now
                            If Not CType(wResponse, HttpWebResponse).StatusCode = HttpStatusCode.OK Then
                                ' Exiting the Sub abandons every remaining URL and page and skips
                                ' RaiseJobCompleted, as the cancel checks also do.
                                msErrorMsg = "Could not get response object"
                                Exit Sub
                            End If

                            If wResponse Is Nothing Then
                                msErrorMsg = "Could not get response object"
                                Exit Sub
                            End If

                            Dim strmDat As Stream = wResponse.GetResponseStream()
                            Dim sr As StreamReader = New StreamReader(strmDat)
                            Dim s As String = sr.ReadToEnd()
                            msContents = s
                            sr.Close()

                            msContentType = CType(wResponse, HttpWebResponse).ContentType

                            'make sure we havent already put this dataset in the hashtable
                            If Not mHashtable.Contains(aUrl) Then
                                mHashtable.Add(aUrl, msContents)

                            End If


                            'add file to cache
                            clsDownloadCache.AddFile(aUrl, msContents, msContentType)

                            ' Check request for Abort/Cancel before moving on
                            If mbCancelled Then Exit Sub
                        Catch ex As System.Net.WebException
                            ' An HTTP error arrives as a WebException that carries the response,
                            ' and its status description becomes the message.
                            If ex.Response IsNot Nothing Then
                                msErrorMsg = CType(ex.Response, HttpWebResponse).StatusDescription
                            Else
                                msErrorMsg = ex.Message
                            End If
                            ' Exit Do drops the remaining pages of this URL and moves on to the
                            ' next URL without parsing this page.
                            Exit Do

                        Finally
                            wRequest = Nothing
                            If wResponse IsNot Nothing Then
                                ' Closing in Finally releases the connection on success and on
                                ' failure alike.
                                wResponse.Close()
                                wResponse = Nothing
                            End If
                        End Try
                    Catch threadAbort As Threading.ThreadAbortException

                    Catch ex As System.Exception
                        msErrorMsg = ex.Message
                        Exit Try
                    Finally

                    End Try
                End If

                ' The page count is the ceiling of the parser's total result count divided by
                ' Limit. For 2500 results, 2500 \ 1000 = 2 with remainder 500, so there are 3
                ' pages; exactly 2000 results give 2 pages.
                Dim resultCount As Integer = parser.GetResultSetCount(msContents)
                iPageCount = resultCount \ Limit
                Dim moduloCount As Integer = resultCount Mod Limit
                If moduloCount > 0 Then
                    iPageCount = iPageCount + 1
                End If

                ' This builds the next page's URL. Example with 3 pages: pass 1 sets offset 1001,
                ' pass 2 sets 2001, and pass 3 sets 3001, which is never requested because
                ' iPagesDone then equals iPageCount.
                If iPageCount > iPagesDone Then
                    offset = offset + Limit
                    ' The offset is appended to sUrl2 with &, so that URL must already carry a
                    ' query string; each page URL is the original plus one offset parameter.
                    aUrl = sUrl2 & "&offset=" & offset
                End If
                ' With zero results iPagesDone stays 0, which equals iPageCount, so the Do loop
                ' ends after a single pass.
                If iPageCount > 0 Then
                    iPagesDone = iPagesDone + 1
                End If


                Dim mHT As New Hashtable
                ' There are two parse shapes. A station lookup yields station id mapped to a
                ' record with a "name" entry. Other categories are parsed by
                ' ParseResultsArrayResponse straight into mHT.
                If msCategory.Equals("stations") Then

                    Dim tmpHT = parser.ParseStationInformation(msContents)

                    For Each nv As DictionaryEntry In tmpHT

                        Dim value As Hashtable = nv.Value
                        Dim existingstoError As Hashtable = mHT.Item(nv.Key)
                        If existingstoError Is Nothing Then
                            ' Only the name is kept, so mHT maps station id to station name in
                            ' both branches.
                            mHT.Add(nv.Key.ToString, value("name"))
                        End If
                    Next

                Else

                    ' Empty bodies and an empty JSON object are not parsed, which leaves mHT empty
                    ' and skips the join below.
                    If msContents.Length > 0 And Not msContents.Equals("{}") Then
                        parser.ParseResultsArrayResponse(msContents, mHT)
                    End If

                End If

                If mHT.Count > 0 Then

                    For Each nv As DictionaryEntry In mHT


                        Dim kvtmp As New KeyValuePair(Of String, String)(nv.Key, nv.Value)

                        ' Each result is checked against every known data type, so the work grows
                        ' as results times data types.
                        For Each nv2 As Object In mAllDataTypesForStationsHT
                            Dim val As dataTypeInfo = nv2.value
                            ' For stations, a pair is kept when the data type's notes list
                            ' contains this station id.
                            If msCategory.Equals("stations") Then
                                Dim datatypeNotes As List(Of String) = val.datatypeNotes
                                If datatypeNotes.Contains(nv.Key) Then
                                    Dim cinfo As New CollInfo
                                    'don't add the data if a dup key is found
                                    'this shouldn't happen
                                    cinfo.StationID = nv.Key
                                    cinfo.StationNm = nv.Value
                                    cinfo.DataTypeID = nv2.key
                                    cinfo.DataTypeNm = val.datatypeName
                                    cinfo.LocationID = mLocationId

                                    ' For example, station ST1 with type AWND gives the key
                                    ' "ST1_AWND". Collection.Add throws on a repeated key, so the
                                    ' Contains check keeps the first CollInfo for each pair.
                                    Dim keyval As String = nv.Key & "_" & nv2.key
                                    If Not mColl.Contains(keyval) Then
                                        mColl.Add(cinfo, keyval)
                                    End If
                                End If

                            Else
                                ' For other categories, the data type must be named in the URL and
                                ' its notes must contain the URL's location id. A URL with no
                                ' datatypeid parameter therefore adds nothing.
                                If dataTypeIds.Contains(nv2.key) AndAlso val.datatypeNotes.Contains(mLocationId) Then
                                    Dim cinfo As New CollInfo
                                    'don't add the data if a dup key is found
                                    'this shouldn't happen
                                    cinfo.StationID = nv.Key
                                    cinfo.StationNm = nv.Value
                                    cinfo.DataTypeID = nv2.key
                                    cinfo.DataTypeNm = val.datatypeName
                                    cinfo.LocationID = mLocationId

                                    Dim keyval As String = nv.Key & "_" & nv2.key
                                    If Not mColl.Contains(keyval) Then
                                        mColl.Add(cinfo, keyval)
                                    End If
                                End If
                            End If
                        Next

                    Next
                End If

            Loop Until iPagesDone = iPageCount

        Next


        ' Reached only when all URLs finish without an early Exit Sub.
        RaiseJobCompleted()
    End Sub
    ''' <summary>
    ''' One station and data type pair. LocationID is empty when the URL had no locationid
    ''' parameter.
    ''' </summary>
    Public Structure CollInfo
        Dim StationID As String
        Dim StationNm As String
        Dim DataTypeID As String
        Dim DataTypeNm As String
        Dim LocationID As String
    End Structure
    Public Overrides Function GetWorkUnits() As Integer
        Return miWorkUnits
    End Function
    ''' <summary>
    ''' Returns the value of the first locationid pair in the query, matched case-sensitively, or ""
    ''' if there is none. Text after the first ? is split on &amp; and then on =. A pair whose value
    ''' contains = splits into three parts and is skipped. For example,
    ''' "a?locationid=CITY:1&amp;x=1" gives "CITY:1".
    ''' </summary>
    Public Function GetLocationIdFromUrl(ByVal vUrl As String) As String
        If vUrl.Contains("?") Then
            vUrl = vUrl.Substring(vUrl.IndexOf("?") + 1)
        End If

        Dim urlParsed As String() = vUrl.Split("&"c)
        For Each aPair As String In urlParsed
            Dim urlPairParsed As String() = aPair.Split("="c)
            If urlPairParsed.Length = 2 Then
                If urlPairParsed(0).Equals("locationid") Then
                    Return urlPairParsed(1)
                End If
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' Collects every datatypeid value in URL order, matching the name case-insensitively.
    ''' "?datatypeid=AWND&amp;DATATYPEID=PRCP" gives AWND and PRCP, and a URL with none gives an
    ''' empty list.
    ''' </summary>
    Public Function GetDataTypeIdFromUrl(ByVal vUrl As String) As ArrayList
        If vUrl.Contains("?") Then
            vUrl = vUrl.Substring(vUrl.IndexOf("?") + 1)
        End If
        Dim tmparr As New ArrayList
        Dim urlParsed As String() = vUrl.Split("&"c)
        For Each aPair As String In urlParsed
            Dim urlPairParsed As String() = aPair.Split("="c)
            If urlPairParsed.Length = 2 Then
                If LCase(urlPairParsed(0)) = "datatypeid" Then
                    tmparr.Add(urlPairParsed(1))

                End If
            End If
        Next

        Return tmparr
    End Function
    ''' <summary>
    ''' Uses the same parsing as GetDataTypeIdFromUrl but returns only the first datatypeid value,
    ''' or "" when there is none.
    ''' </summary>
    Public Function GetDataTypeIdFromUrl2(ByVal vUrl As String) As String
        If vUrl.Contains("?") Then
            vUrl = vUrl.Substring(vUrl.IndexOf("?") + 1)
        End If

        Dim urlParsed As String() = vUrl.Split("&"c)
        For Each aPair As String In urlParsed
            Dim urlPairParsed As String() = aPair.Split("="c)
            If urlPairParsed.Length = 2 Then
                If LCase(urlPairParsed(0)) = "datatypeid" Then
                    Return urlPairParsed(1)
                End If
            End If
        Next

        Return ""
    End Function
End Class
