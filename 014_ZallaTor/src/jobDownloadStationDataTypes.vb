' Builds a table of data types by querying the datatypes endpoint once per location or station id.
' The constructor stores the ids, dataset and token. DownloadTask first turns each "name=value" id
' parameter into a request URL keyed by its value. It then fetches each URL and merges the parsed
' id to name results into the caller's Hashtable. Each entry there is a dataTypeInfo whose
' datatypeNotes list collects every location or station value that offered that type, the same
' lists jobDownloadStationData matches against.
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Net
Imports System.IO
Imports Newtonsoft.Json.Linq

''' <summary>
''' One data type: its display name and the ids of the locations or stations it was seen for, kept
''' without duplicates by DownloadTask.
''' </summary>
Public Class dataTypeInfo
    Public datatypeName As String
    Public datatypeNotes As New List(Of String)
End Class
Public Class jobDownloadStationDataTypes
    Inherits BaseJob
    Private msContentType As String = ""
    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As System.Net.HttpStatusCode = HttpStatusCode.MultipleChoices
    ''' <summary>
    ''' The caller's table, keyed by data type id. It is shared rather than copied, so merged
    ''' results remain available after the job.
    ''' </summary>
    Private mColl As New Hashtable
    Private mPrefs As NOAADatabaseMgr.NOAAPrefs
    ''' <summary>
    ''' Each request asks for at most 1000 data types. No offset is sent, so only the first page per
    ''' location is read.
    ''' </summary>
    Const Limit As Integer = 1000
    Private datasetId As String
    Private mObj As New Object
    Private miWorkUnits As Integer = 1
    Private mbDownloadTaskStarted As Boolean = False
    Private msCategory As String
    Dim parser As clsJsonResponseReader
    Dim mLocationIds As List(Of String)
    Private mRegistrationKey As String
    Private stationsHT As New Hashtable

    Public Sub New(ByRef rColl As Hashtable, workUnits As Integer, vsJobTitle As String, vsCategory As String, vparser As clsJsonResponseReader, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs, _
                   vDatasetId As String, vLocationIds As List(Of String),
                   vRegistrationKey As String)
        MyBase.New(vsJobTitle)
        msCategory = vsCategory
        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        parser = vparser
        mPrefs = rPrefs
        datasetId = vDatasetId
        mLocationIds = vLocationIds
        mRegistrationKey = vRegistrationKey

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

        Dim dLUrlByLocation As New Hashtable
        Dim delim As String = "?"
        Dim mHashtable As New Hashtable


        For Each locIdParam As String In mLocationIds
            Dim sUrl As String = mPrefs.ServerURL

            ' For example, locIdParam "stationid=ST1" with dataset D gives
            ' ServerURL/datatypes?limit=1000&sortfield=name&sortorder=asc&stationid=ST1&datasetid=D.
            sUrl = sUrl & "/datatypes?limit=" & Limit.ToString & "&sortfield=name&sortorder=asc&" & locIdParam

            If Not datasetId = "" Then
                sUrl = sUrl & "&datasetid=" & datasetId
            End If
            ' The text between the first and second = becomes the key, and a parameter without =
            ' is skipped. Two parameters with the same value make Hashtable.Add throw, outside any
            ' Try.
            Dim vals = Split(locIdParam, "=")
            If vals.Count > 1 Then
                dLUrlByLocation.Add(vals(1), sUrl)
            End If

        Next

        ' Progress is sized from the input list, which can exceed the number of URLs built when
        ' parameters are skipped.
        RaiseResetProgress(mLocationIds.Count)

        Dim sUrl2 As String = ""
        Dim locId As String = ""
        Dim iTotalResults As Integer = 0
        ' Hashtable enumeration does not follow insertion order, so locations are fetched in no
        ' fixed sequence.
        For Each DEntry As DictionaryEntry In dLUrlByLocation

            iTotalResults = iTotalResults + 1
            sUrl2 = DEntry.Value
            locId = DEntry.Key
            Me.RaiseUpdateProgress()
            Dim msProgress As String = "Getting Data Types for " & locId & " ( " & iTotalResults & "/" & dLUrlByLocation.Count & ")"
            RaiseChangeProgressText(msProgress)


            Try
                Dim wRequest As WebRequest = Nothing
                Dim wResponse As WebResponse = Nothing

                ' This process-wide TLS 1.2 setting is reapplied before each request.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                Try
                    Dim uri As New Uri(sUrl2)


                    If InStr(sUrl2, "?") > 0 Then
                        delim = "&"
                    End If

                    Dim resultformat As String = ""
                    If InStr(sUrl2, "format=json", CompareMethod.Text) = 0 Then
                        resultformat = "format=json&"
                    End If

                    wRequest = WebRequest.Create(sUrl2)

                    Dim registrationKey As String = mRegistrationKey

                    wRequest.ContentType = "application/x-www-form-urlencoded"
                    wRequest.Method = "GET"
                    wRequest.Headers("token") = mRegistrationKey

                    wResponse = wRequest.GetResponse
                    ' Check request for Abort/Cancel before moving on
                    If mbCancelled Then Exit Sub
                    ' We should receive a response by now
                    If Not CType(wResponse, HttpWebResponse).StatusCode = HttpStatusCode.OK Then
                        ' Exiting skips the remaining locations and RaiseJobCompleted, as the
                        ' cancel checks also do.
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
                    ' Keys come from dLUrlByLocation's unique keys, so this Add never meets a
                    ' duplicate. Responses are written to the download cache but are not read from
                    ' it in this method.
                    mHashtable.Add(locId, msContents)

                    'add file to cache
                    clsDownloadCache.AddFile(sUrl2, msContents, msContentType)
                    Dim k As String = ""
                    s = msContents
                    k = locId
                    Dim stoAdd = Me.stationsHT(k)
                    Dim kvp As New KeyValuePair(Of String, String)(k, stoAdd)


                    ' Empty bodies and {} are skipped. Otherwise the parser returns a table of
                    ' data type id to name.
                    If s.Length > 0 And Not s.Equals("{}") Then
                        Dim tmpHT As Hashtable = parser.ParseResultsArrayResponse(s, Nothing)
                        For Each nv As DictionaryEntry In tmpHT
                            Dim locDataTypeId As String = CStr(nv.Key)
                            Dim dataType As String = CStr(nv.Value)
                            Dim aDataTypeInfo As New dataTypeInfo
                            ' A type seen before keeps its first name and gains this id in its
                            ' notes. A new type is created with this name and id. For example,
                            ' AWND found for A and then for B ends with notes A, B.
                            If Not mColl.Item(locDataTypeId) Is Nothing Then
                                'might already have found this data
                                aDataTypeInfo = mColl.Item(locDataTypeId)
                                If Not aDataTypeInfo.datatypeNotes.Contains(k) Then
                                    aDataTypeInfo.datatypeNotes.Add(k)
                                End If
                            Else
                                aDataTypeInfo.datatypeName = dataType
                                If Not aDataTypeInfo.datatypeNotes.Contains(k) Then
                                    aDataTypeInfo.datatypeNotes.Add(k)
                                End If
                                mColl.Add(locDataTypeId, aDataTypeInfo)
                            End If
                        Next
                    End If


                    ' Check request for Abort/Cancel before moving on
                    If mbCancelled Then Exit Sub
                Catch ex As System.Net.WebException
                    ' An HTTP error records its status description and closes the response; the
                    ' loop then moves on to the next location.
                    If ex.Response IsNot Nothing Then
                        msErrorMsg = CType(ex.Response, HttpWebResponse).StatusDescription
                        ex.Response.Close()
                    Else
                        msErrorMsg = ex.Message
                    End If

                Finally
                    wRequest = Nothing
                    If wResponse IsNot Nothing Then
                        ' Closing in Finally releases the connection on success and on failure.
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

        Next


        ' Reached only when every location ran without an early Exit Sub.
        RaiseJobCompleted()
    End Sub

    Public Overrides Function GetWorkUnits() As Integer
        Return miWorkUnits
    End Function
End Class
