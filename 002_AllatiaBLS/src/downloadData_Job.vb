' Runs one BLS data download as a job. It fetches the requested series in blocks of years, working
' backwards from a given end year until a reply yields no observations or a request fails.
' DownloadTask builds a cache key from the URL, the series ids and the end year. It uses a cached
' reply when there is one and otherwise POSTs a JSON request, then hands each reply to
' ParseResponse. ParseResponse appends each reply to the shared JToken list and merges per-series
' catalog and date-range entries into the shared Hashtable. The constructor takes both collections
' from the caller, so results land in the caller's objects. Progress and completion are reported
' through the inherited Raise calls.
Imports System.Net
Imports System.Threading
Imports System.IO
Imports System.Runtime.InteropServices
Imports EViewsAllatia
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Collections.Generic

Public Class DownloadData_Job
    Inherits BaseJob

    Dim msContentType As String = ""
    Dim mThrd As Thread

    Dim msContents As String = ""
    Dim mStatusCode As HttpStatusCode = HttpStatusCode.MultipleChoices
    ''' <summary>
    ''' Replaced by the caller's table in the constructor; ParseResponse adds one entry per series
    ''' id to it.
    ''' </summary>
    Dim mColl As New Hashtable

    Dim mJsonResponseList As List(Of JToken)

    ''' <summary>
    ''' Lock object that guards mbDownloadTaskStarted.
    ''' </summary>
    Dim mObj As Object = New Object
    ''' <summary>
    ''' Returned by GetWorkUnits; the constructor sets it from workUnits.
    ''' </summary>
    Dim miWorkUnits As Integer = 1
    Dim mbDownloadTaskStarted As Boolean = False
    Private _miWorkUnits As Integer
    Dim murlList As String
    Dim mRegistrationKey As String
    Dim parser As JsonResponseReader
    ''' <summary>
    ''' Holds the end year as text, and arithmetic on it relies on implicit conversion: "2024" - 20
    ''' gives 2004, which is stored back as "2004".
    ''' </summary>
    Dim msEndYear As String = ""
    Dim downloadData As New DownloadInputData
    ''' <summary>
    ''' Counts observations over every series and block that this job instance parses. It is never
    ''' reset, so it also drives hasData and the merged obs value in ParseResponse.
    ''' </summary>
    Dim totalobs As Integer = 0

    ''' <summary>
    ''' rColl and rJsonResponseList are filled in place and shared with the caller. Every
    ''' series id goes into the cache key.
    ''' </summary>
    Public Sub New(ByRef rColl As Hashtable, ByRef rJsonResponseList As List(Of JToken), ByVal workUnits As Integer,
                   ByVal vsJobTitle As String, ByVal vsURL As String, ByVal registrationKey As String,
                   ByVal seriesList As List(Of String), ByVal vEndYear As String, ByVal vparser As JsonResponseReader)

        MyBase.New(vsJobTitle)
        ' Storing the references rather than copies is what lets ParseResponse fill the caller's
        ' collections.
        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        murlList = vsURL
        mRegistrationKey = registrationKey

        parser = vparser
        msEndYear = vEndYear
        ' downloadData bundles the URL, the key and the series list, which are used both to build
        ' the request and to build the cache key.
        downloadData.vURL = vsURL
        downloadData.vRegKey = registrationKey
        downloadData.lseriesList = seriesList
        mJsonResponseList = rJsonResponseList
    End Sub

    ''' <summary>
    ''' Each pass reads one reply for the current end year, parses it, then steps the end year back
    ''' by 20. A rejected end year instead steps back by 1 and retries. The loop ends when a pass
    ''' yields no observations and no end-year message. That also happens after a caught request
    ''' error, because rc stays 0 then.
    ''' </summary>
    Public Overrides Sub DownloadTask(ByVal data2 As Object)
        msErrorMsg = ""

        Dim s As String = ""
        Dim contentType As String = ""
        Dim errorMsg As String = ""
        Dim rc As Integer = 0

        ' The flag is set inside SyncLock mObj, so any code reading it must take the same lock to
        ' see it consistently.
        SyncLock mObj
            mbDownloadTaskStarted = True
        End SyncLock
        RaiseResetProgress(10)

        Do
            ' Both values are reset on every pass, so the loop condition sees only the outcome of
            ' this pass.
            errorMsg = ""
            rc = 0
            RaiseUpdateProgress()
            RaiseChangeProgressText("Getting results starting at year " & msEndYear & "...")
            Dim uriString As String
            ' The cache key is the base URL, the series ids, "/" and the end year, so a reply
            ' for other series is not taken for this list.
            uriString = downloadData.vURL & String.Join(",", downloadData.lseriesList) & "/" & msEndYear

            Dim ok As Boolean
            ' A cache hit fills s with the stored reply and skips the web request entirely;
            ' ParseResponse exceptions on this path are not caught inside the loop.
            ok = clsDownloadCache.GetContent(uriString, s)
            If (ok) Then
                If contentType IsNot Nothing Then
                    contentType = clsDownloadCache.GetContentType(downloadData.vURL)
                End If
                rc = ParseResponse(s, downloadData.lseriesList, mColl, mJsonResponseList, errorMsg)
                If rc = 0 Then
                    ' ParseResponse returns 0 and sets this message when the server rejects
                    ' the end year. A message holding the same phrase it matches triggers a
                    ' retry one year earlier.
                    ' The year string is converted to a number, reduced, and stored back as a
                    ' string.
                    If errorMsg.Contains("endyear is invalid") Then
                        'this isnt the best way to do it.
                        msEndYear = msEndYear - 1
                        GoTo nextIter
                    End If
                End If
                ' After a cached block, moves 20 years further back for the next pass; when rc is
                ' 0 the loop ends anyway.
                msEndYear = msEndYear - 20
            Else
                Dim sym As String = "?"
                Dim URL As String = downloadData.vURL
                Try

                    Dim req As WebRequest = Nothing
                    Dim resp As WebResponse = Nothing
                    Try
                        ' Building the Uri first makes a malformed URL throw UriFormatException
                        ' before any request is sent, and the general handler below catches it.
                        Dim requestUri As New System.Uri(URL)
                        If InStr(URL, "?") > 0 Then sym = "&"
                        Dim st As String = ""
                        If InStr(URL, "format=json", CompareMethod.Text) = 0 Then st = "format=json&"
                        ' This setting is process-wide and applies to later connections from any
                        ' code, not just this request.
                        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                        ' WebRequest.Create picks up WebRequest.DefaultWebProxy, which
                        ' BlsServerDbMgr.SetProxyServer may have replaced.
                        req = Net.WebRequest.Create(URL)
                        req.ContentType = "application/json"
                        req.Method = "POST"
                        ' The body is the serialized jsondataRequest carrying the key, the current
                        ' end year and the full series list, so one POST covers every series for
                        ' this block.
                        Dim jsonDataRequestPayload As New jsondataRequest(downloadData.vRegKey, msEndYear)
                        jsonDataRequestPayload.seriesid = downloadData.lseriesList
                        Dim jsonRequestBody As String = JsonConvert.SerializeObject(jsonDataRequestPayload, Formatting.Indented)
                        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(jsonRequestBody)

                        ' Writing and closing the request stream sends the body before GetResponse
                        ' reads the reply.
                        Dim dataStream As Stream = req.GetRequestStream()
                        dataStream.Write(byteArray, 0, byteArray.Length)
                        dataStream.Close()
                        resp = req.GetResponse()

                        'verify response
                        If CType(resp, Net.HttpWebResponse).StatusCode <> Net.HttpStatusCode.OK Then
                            msErrorMsg = "Could not get response object"
                            Exit Sub
                        End If
                        If resp Is Nothing Then
                            msErrorMsg = "Could not get response object"
                            Exit Sub
                        End If

                        Dim receiveStream As Stream = resp.GetResponseStream()
                        Dim readStream As New StreamReader(receiveStream)

                        ' The whole body is read into s, which is also the text that gets cached
                        ' below.
                        s = readStream.ReadToEnd
                        msContents = s
                        readStream.Close()

                        msContentType = CType(resp, HttpWebResponse).ContentType
                        ' Applies the same end-year retry as the cached path. A reply with data
                        ' leaves rc above 0, which the caching step below relies on.
                        rc = ParseResponse(s, downloadData.lseriesList, mColl, mJsonResponseList, errorMsg)
                        If rc = 0 Then
                            If errorMsg.Contains("endyear is invalid") Then
                                'this isnt the best way to do it.
                                msEndYear = msEndYear - 1
                                GoTo nextIter
                            End If
                        End If

                    Catch ex As WebException
                        ' An HTTP error reply supplies its status description as the job's error
                        ' text and is closed here. A failure with no reply, such as a
                        ' name-resolution error, uses the exception message.
                        If (ex.Response IsNot Nothing) Then
                            msErrorMsg = CType(ex.Response, HttpWebResponse).StatusDescription
                            ex.Response.Close()
                        Else
                            msErrorMsg = ex.Message
                        End If
                    Finally
                        ' The response is closed on every path, including the early Exit Sub
                        ' returns above.
                        req = Nothing
                        If resp IsNot Nothing Then
                            resp.Close()
                            resp = Nothing
                        End If
                    End Try

                Catch te As Threading.ThreadAbortException
                    'Ignore the exception

                Catch generalEx As Exception
                    ' Any other exception here, including a JSON parse failure or a COMException
                    ' from ParseResponse, becomes the job's error text and ends the loop with rc
                    ' at 0.
                    msErrorMsg = generalEx.Message
                Finally
                End Try
                ' A block is cached only when it has observations and no message. It is stored
                ' under the key that includes its end year, and only then does the end year move
                ' 20 back: an end year of 2024 makes the next pass ask for 2004.
                If rc > 0 And errorMsg = "" Then
                    Call clsDownloadCache.AddFile(uriString, s, contentType)
                    msEndYear = msEndYear - 20
                End If

            End If
' Both end-year retries jump here, skipping the caching and the 20-year step. errorMsg is still
' set, so the loop runs again with the year one lower.
nextIter:
        Loop Until rc = 0 And errorMsg = ""
        ' Indicate that we're done
        RaiseJobCompleted()
    End Sub

    ''' <summary>
    ''' Parses one response and appends it to rJsonResponse. It adds or updates one entry per
    ''' series id in seriesInfoHT. It returns the observation count of all the series read, or
    ''' 0 when none had data or the end year was rejected. Other failure statuses throw a
    ''' COMException.
    ''' </summary>
    Public Function ParseResponse(ByVal responseString As String, seriesList As List(Of String), ByRef seriesInfoHT As Hashtable, _
                                  Optional ByRef rJsonResponse As List(Of JToken) = Nothing,
                          Optional ByRef rMsgString As String = Nothing) As Integer
        Dim errorMsg As String = ""
        Dim message As String = ""
        Dim currentYear As String = Now.Year.ToString
        Dim obs As Integer = 0
        Dim blockObs As Integer = 0

        Dim ser As JToken
        If rJsonResponse Is Nothing Then
            rJsonResponse = New List(Of JToken)
        End If
        ' JObject.Parse throws on a body that is not a JSON object. The parsed reply is appended
        ' before its status is checked, so rejected replies also end up in the list.
        ser = JObject.Parse(responseString)

        rJsonResponse.Add(ser)
        Dim msgList As New List(Of KeyValuePair(Of String, String))
        ' The reply must contain a status field, and its value is upper-cased before the Select.
        Dim status As String = UCase(ser("status").ToString)

        Dim smessage As String = ""
        Dim message2 = ser("message")
        If message2 IsNot Nothing Then
            If TypeOf message2 Is JArray Then
                Dim arrayMessage = CType(message2, JArray)
                ' REQUEST_SUCCEEDED falls through to classify every message. Parameter failures
                ' other than the rejected end year skip that classification through the GoTo. Any
                ' other status replaces the key-rejection text with advice for the user before
                ' throwing.
                Select Case status
                    Case "REQUEST_SUCCEEDED"
                    Case "REQUEST_FAILED_INVALID_PARAMETERS"
                        smessage = arrayMessage.Item(0).ToString
                        If smessage.Length > 0 AndAlso smessage.Contains("endyear is invalid") = True Then
                            rMsgString = smessage
                            Return 0
                        End If
                        GoTo setcontinuetrue
                    Case Else
                        smessage = arrayMessage.Item(0).ToString
                        If smessage.Length > 0 Then
                            If smessage.Contains("provided by the User is invalid") Then
                                smessage = "The BLS registration key is invalid. On the database window click on View button and select Preferences to enter a new key."
                            End If
                            Throw New COMException(smessage, -2147220491)
                        Else
                            Throw New COMException("Could not read object", -2147220491)
                        End If
                End Select

                ' Each message becomes a message entry when it is one of the two known notices and
                ' an error entry otherwise; these entries are copied onto each series entry below.
                For Each optSmsg In arrayMessage
                    If smessage.Length > 0 Then
                        smessage = smessage + Chr(13) + Chr(10)
                    End If
                    smessage = optSmsg.ToString()
                    If (InStr(smessage, "unable to get catalog data for series", CompareMethod.Text) > 0 Or InStr(smessage, "Year range has been reduced to the system-allowed limit of 20 years.", CompareMethod.Text) > 0) Then
                        msgList.Add(New KeyValuePair(Of String, String)("message", smessage))
                    Else
                        msgList.Add(New KeyValuePair(Of String, String)("error", smessage))
                    End If

                Next

            Else
                ' A message that is present but not an array always throws, and an empty one gets
                ' the generic text.
                smessage = message2.ToString
                If smessage.Length > 0 Then
                    Throw New COMException(smessage, -2147220491)
                Else
                    Throw New COMException("Could not read object", -2147220491)
                End If
            End If
        End If

setcontinuetrue:
        ' Reached for successful replies and for parameter failures other than a rejected end
        ' year. A reply without Results throws here when it is indexed.
        Dim series = ser("Results")("series")
        Dim hashEntry As New Hashtable
        If series IsNot Nothing Then
            If TypeOf series Is JArray Then
                Dim arrayMessage = CType(series, JArray)
                Dim totalValuesCount As Integer = series.Count()

                For Each child In arrayMessage
                    hashEntry = New Hashtable
                    Dim childObj As JObject = CType(child, JObject)
                    ' Catalog fields, when present, are copied into the entry under their own
                    ' names.
                    Dim jtoken2 As JObject = CType(childObj("catalog"), JObject)
                    If jtoken2 IsNot Nothing Then
                        Dim Data As Dictionary(Of String, String) = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(jtoken2.ToString())
                        For Each kvp As KeyValuePair(Of String, String) In Data
                            Dim k, v As String
                            k = kvp.Key
                            v = kvp.Value
                            hashEntry.Add(k, v)
                        Next
                    End If

                    Dim seriesIdToken As JToken = childObj("seriesID")
                    Dim seriesID As String = seriesIdToken.ToString
                    Dim data2 = childObj.Item("data")
                    Dim jobs As JArray = CType(data2, JArray)
                    ' obs counts the rows of this series in this reply. blockObs sums them for the
                    ' return value, while totalobs keeps growing across calls.
                    obs = jobs.Count
                    totalobs += obs
                    blockObs += obs
                    ' A series with no rows in this reply adds nothing, and any earlier entry for
                    ' it is left as it was.
                    If obs > 0 Then
                        ' The first row is treated as the latest and the last row as the earliest.
                        ' If the first row is year 2024 period M03 and the last is 2005 M01, then
                        ' start is 2005M01, end and last_update are 2024M03, and freq is M.
                        Dim firstObs As JObject = CType(jobs(0), JObject)
                        Dim lastObs As JObject = CType(jobs(obs - 1), JObject)
                        Dim endPeriod = CType(lastObs.GetValue("period"), String)
                        Dim startPeriod = CType(firstObs.GetValue("period"), String)
                        Dim syear As String = CType(lastObs.GetValue("year"), String)
                        hashEntry.Add("start", syear & endPeriod)
                        Dim endyear = CType(firstObs.GetValue("year"), String)
                        hashEntry.Add("end", endyear & startPeriod)
                        hashEntry.Add("last_update", endyear & startPeriod)
                        Dim period As String = endPeriod.Substring(0, 1)
                        hashEntry.Add("freq", period)
                        hashEntry.Add("obs", obs)

                        ' Only the first message and the first error of this reply are attached,
                        ' because a key that is already present is skipped.
                        For Each messageListEntry In msgList
                            Dim key = messageListEntry.Key
                            Dim prop As String = messageListEntry.Value
                            If hashEntry(key) Is Nothing Then
                                hashEntry.Add(key, prop)
                            End If
                        Next
                        ' totalobs already includes this series' rows at this point, so hasData is
                        ' always set to True here.
                        If totalobs > 0 Then
                            hashEntry.Add("hasData", "True")
                        End If

                        ' The first block seen for a series stores the new entry. Later (older)
                        ' blocks move "start" back and replace "obs" with totalobs, which
                        ' accumulates over every series and every block of this job.
                        Dim obj As Object = seriesInfoHT(seriesID)
                        If obj Is Nothing Then
                            seriesInfoHT.Add(seriesID, hashEntry)
                        Else
                            Dim existingHashEntry As Hashtable = CType(seriesInfoHT(seriesID), Hashtable)
                            Dim hashstart As String = CType(hashEntry("start"), String)
                            If hashstart IsNot Nothing Then
                                existingHashEntry("start") = hashstart
                                existingHashEntry("obs") = totalobs
                                seriesInfoHT(seriesID) = existingHashEntry
                            End If
                        End If

                    End If

                Next

            Else
                ' When series is not an array, one entry holding the messages and hasData False is
                ' filed under the first requested id; Add throws if that id already has an entry.
                For Each messageListEntry In msgList
                    Dim key = messageListEntry.Key
                    Dim prop As String = messageListEntry.Value
                    If hashEntry(key) Is Nothing Then
                        hashEntry.Add(key, prop)
                    End If
                Next

                hashEntry.Add("hasData", "False")
                seriesInfoHT.Add(seriesList(0), hashEntry)
            End If
        End If

        ' Only this reply's rows are returned, so a 0 makes DownloadTask stop stepping back
        ' through the years.
        Return blockObs


    End Function

    ''' <summary>
    ''' Returns the work-unit count given to the constructor.
    ''' </summary>
    Public Overrides Function GetWorkUnits() As Integer
        Return miWorkUnits
    End Function
End Class
