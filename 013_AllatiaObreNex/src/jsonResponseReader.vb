' Fetches JSON from a web service whose address and API key live in mPrefs, and turns each reply
' into hashtables, dictionaries, lists or value arrays for the rest of the program. Each Get
' method builds a URL and calls DownloadData, which serves repeated URLs from clsDownloadCache.
' When the reply is empty and the error code is INVALID_API_KEY, the method asks GetNewAPIKey for
' a key, writes it into mPrefs.apiKey, rebuilds the URL and tries once more before handing the
' text to its Parse method. Server errors reach callers through the ByRef ObreNexAPIError, which
' parseErrorResponse fills or replaces. ReadSeries chains the most steps: namespace metadata, the
' series download, ParseData or ParseForStructData, and then entity metadata for the description
' and type attributes.
Imports System.Net
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports System.Text.RegularExpressions
Imports System.Globalization

Public Class jsonResponseReader

    ''' <summary>
    ''' Supplies the server URL, credentials and API key used in every request. The key refresh path
    ''' overwrites apiKey, so every URL built after a refresh carries the new key.
    ''' </summary>
    Private mPrefs As ObreNexPrefs

    Public Sub New(ByRef prefs As ObreNexPrefs)
        mPrefs = prefs
    End Sub

    ''' <summary>
    ''' Returns the body of a GET reply as text, or "" when the request fails, with the reason in
    ''' rError. A cache hit returns the stored text without any request. On a miss, the full body is
    ''' read, then stored with its content type under the same URL, so later calls with that exact
    ''' URL are answered from the cache.
    ''' </summary>
    Public Function DownloadData(ByRef rfrmParent As Form, vURL As String, ByRef rError As ObreNexAPIError, Optional vDisplayMessage As String = Nothing, Optional ByRef rsContentType As String = Nothing) As String
        Dim rstr As String = ""
        Dim rContentType As String = ""

        If clsDownloadCache.GetContent(vURL, rstr) Then
            If rContentType IsNot Nothing Then
                rContentType = clsDownloadCache.GetContentType(vURL)
            End If
            Return rstr
        End If

        Dim vTempPath As String = vURL


        Try
            Dim response As WebResponse = Nothing
            ' SecurityProtocol is a process-wide setting, so this limits every later
            ' ServicePointManager connection in the process to TLS 1.2, not only this request.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ' An invalid URL makes New Uri throw UriFormatException here; it is not a
            ' WebException, so the outer handler puts its message in rError and the method returns
            ' "".
            Dim req As HttpWebRequest = WebRequest.Create(New System.Uri(vTempPath))
            With req

                Try
                    Try
                        .Method = "GET"
                        ' With KeepAlive off, the connection is closed after this reply instead of
                        ' being pooled for the next call.
                        .KeepAlive = False
                        ' HttpWebRequest throws WebException for 4xx and 5xx statuses, so the
                        ' check that follows only sees replies that arrived without an error
                        ' status but with a code other than 200. In that case the method returns
                        ' the same text it puts in rError.errorMessage, not "".
                        response = req.GetResponse
                        If CType(response, HttpWebResponse).StatusCode <> HttpStatusCode.OK Then
                            rError.errorMessage = "Could not get response object"
                            Return rError.errorMessage
                        End If

                        If response Is Nothing Then
                            rError.errorMessage = "Could not get response object"
                            Return rError.errorMessage
                        End If

                        Dim responseStream As Stream = response.GetResponseStream()
                        Dim responseReader As StreamReader = New StreamReader(responseStream)
                        rstr = responseReader.ReadToEnd()
                        responseReader.Close()
                        rContentType = CType(response, HttpWebResponse).ContentType
                        ' Only a reply read in full is cached; a failed download is tried again
                        ' on the next call.
                        clsDownloadCache.AddFile(vURL, rstr, rContentType)

                    Catch vwebexcp As WebException
                        ' ContentLength is -1 when the server sends no length, so a body of
                        ' unknown length is still read; only a body that is declared empty is
                        ' skipped. With no body, rError is left as it was and the method returns
                        ' "".
                        If vwebexcp.Response IsNot Nothing AndAlso vwebexcp.Response.ContentLength <> 0 Then
                            Using errorStream As Stream = vwebexcp.Response.GetResponseStream
                                Using errorReader As StreamReader = New StreamReader(errorStream)
                                    ' parseErrorResponse may put a new ObreNexAPIError into
                                    ' rError. Because rError is ByRef all the way down, the
                                    ' caller's variable then points to that new object, which is
                                    ' why callers read errorCode from rError after the call.
                                    parseErrorResponse(errorReader.ReadToEnd(), rError)
                                End Using
                            End Using
                        End If
                    End Try
                Finally
                    ' The Finally block also runs after the early Return on a non-200 status, so
                    ' the response is closed on every path that opened one.
                    req = Nothing
                    If response IsNot Nothing Then
                        response.Close()
                        response = Nothing
                    End If
                End Try
            End With
        Catch ex As Exception
            ' rError has to be an existing object here; the Get methods pass in the object they
            ' hold and test its errorCode afterwards.
            rError.errorMessage = ex.Message
        End Try

        Return rstr

    End Function

#If False Then ' Left out of the build: nothing calls it and it needs a wait dialog that returns an ObreNexAPIError.
    ''' <summary>
    ''' Works like DownloadData, except that the download runs inside a modal wait dialog. Cancel
    ''' returns the text "User cancelled" and No returns the dialog's error text; this is the text
    ''' the Get methods test for after their downloads.
    ''' </summary>
    Public Function DownloadData1(ByRef rfrmParent As Form, vURL As String, ByRef rError As ObreNexAPIError, Optional vDisplayMessage As String = Nothing, Optional ByRef rsContentType As String = Nothing) As String
        Dim rstr As String = ""
        Dim rContentType As String = ""

        If clsDownloadCache.GetContent(vURL, rstr) Then
            If rContentType IsNot Nothing Then
                rContentType = clsDownloadCache.GetContentType(vURL)
            End If
            Return rstr
        End If

        Dim frmWaitDialog As New frmWait(vDisplayMessage, vURL)
        Dim vWaitDialogResult As DialogResult = DialogResult.OK

        If rfrmParent IsNot Nothing Then
            frmWaitDialog.StartPosition = FormStartPosition.CenterParent
            vWaitDialogResult = frmWaitDialog.ShowDialog(rfrmParent)
        Else
            frmWaitDialog.StartPosition = FormStartPosition.CenterParent
            vWaitDialogResult = frmWaitDialog.ShowDialog()
        End If

        Dim vError As ObreNexAPIError = frmWaitDialog.GetErrorMsg()

        If vError IsNot Nothing Then
            rError = vError
        End If

        If vWaitDialogResult = DialogResult.Cancel Then
            rError.errorMessage = "User cancelled"
            Return rError.errorMessage
        End If
        If vWaitDialogResult = DialogResult.No Then
            rError.errorMessage = frmWaitDialog.GetErrorMsg().errorMessage
            Return rError.errorMessage
        End If

        rContentType = frmWaitDialog.GetContentType()
        If rContentType IsNot Nothing Then
            rContentType = rContentType
        End If

        rstr = frmWaitDialog.GetContent()

        ' As in DownloadData, the body is cached under the URL only after the dialog ends with
        ' neither Cancel nor No.
        clsDownloadCache.AddFile(vURL, rstr, rContentType)

        Return rstr
    End Function

#End If
    ''' <summary>
    ''' POSTs the user name and password from mPrefs as a form body and returns the reply text.
    ''' Unlike DownloadData, it neither reads nor writes the cache, so each call makes a request.
    ''' GetNewAPIKey uses the whole returned text as the new key; "" means failure, with the reason
    ''' in rError.
    ''' </summary>
    Public Function DownloadDataSync(vsURL As String, ByRef rError As ObreNexAPIError, Optional ByRef rsContentType As String = Nothing) As String

        Dim content As String = ""

        Dim vTempPath As String = DateAndTime.Now.Year.ToString

        Try
            Dim response As WebResponse = Nothing

            Dim uri As Uri
            Try
                Try
                    ' A malformed vsURL throws here, before any request. The exception skips the
                    ' WebException handler and reaches the outer Catch, which passes its message
                    ' to parseErrorResponse.
                    uri = New Uri(vsURL)
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    Dim req As HttpWebRequest = WebRequest.Create(New System.Uri(vsURL))
                    With req

                        .ContentType = "application/x-www-form-urlencoded"
                        .Headers.Add("Authorization", "Basic ")
                        .Method = "POST"
                        .KeepAlive = True

                        ' UrlEncode keeps separator characters in the credentials from splitting
                        ' the form: a password a&b=c is sent as a%26b%3Dc, so the server still
                        ' sees exactly two fields.
                        Dim data As String = "username=" & WebUtility.UrlEncode(mPrefs.userName) & "&" & "password=" & WebUtility.UrlEncode(mPrefs.userPswd)
                        Dim bytesToSend() As Byte = Encoding.UTF8.GetBytes(data)
                        Dim requestStream As Stream = req.GetRequestStream
                        ' The body is written and the stream is closed before GetResponse; the
                        ' request is sent when the stream is closed, and GetResponse then waits
                        ' for the reply.
                        requestStream.Write(bytesToSend, 0, bytesToSend.Length) '=== writes the content here
                        requestStream.Close()

                        response = req.GetResponse
                        If CType(response, HttpWebResponse).StatusCode <> HttpStatusCode.OK Then
                            Return "Could not get response object"
                        End If

                        If response Is Nothing Then
                            Return "Could not get response object"
                        End If

                        Dim responseStream As Stream = response.GetResponseStream()
                        Dim responseReader As StreamReader = New StreamReader(responseStream)
                        content = responseReader.ReadToEnd()
                        responseReader.Close()
                        Dim rcontentType As String = CType(response, HttpWebResponse).ContentType
                    End With
                Catch vwebexcp As WebException
                    If vwebexcp.Response IsNot Nothing AndAlso vwebexcp.Response.ContentLength <> 0 Then
                        Using errorStream As Stream = vwebexcp.Response.GetResponseStream
                            Using errorReader As StreamReader = New StreamReader(errorStream)
                                parseErrorResponse(errorReader.ReadToEnd(), rError)
                            End Using
                        End Using
                    End If
                End Try

            Finally
                ' Closing in Finally releases the connection even when reading the body throws;
                ' KeepAlive is on for this request, so a response left open would hold its
                ' connection.
                If response IsNot Nothing Then
                    response.Close()
                    response = Nothing

                End If
            End Try
        Catch ex As Exception
            ' An exception message is usually not JSON, so parseErrorResponse puts a new
            ' ObreNexAPIError holding that message into rError.
            parseErrorResponse(ex.Message, rError)
        End Try

        Return content

    End Function


    ''' <summary>
    ''' Requests the same per-entity meta URL as GetEntityMetadata, so the two share a cache entry.
    ''' This one returns Nothing on any failure, while GetEntityMetadata returns an empty table.
    ''' Lookup fields are gathered into a throwaway table that is discarded.
    ''' </summary>
    Public Function GetVariableMetadata(vdsNamespace As String, valName As String, ByRef rError As ObreNexAPIError) As Hashtable

        Dim rHT As New Hashtable

        Dim vMetaDataURL As String

        ' Path parts are joined without URL encoding, so a namespace or name containing spaces, ?
        ' or & goes into the URL as it is. The result has the form
        ' ServerURL/namespace/name/meta?apikey=key&format=json.
        vMetaDataURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + valName + "/meta?apikey=" + mPrefs.apiKey + "&format=json"

        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get metadata"

        vResponsetr = DownloadData(Nothing, vMetaDataURL, rError, vDialogTitle, rsContentType)

        ' The key refresh happens only on an empty reply whose errorCode is exactly
        ' INVALID_API_KEY. Any other failure falls through to the "No data returned" check below,
        ' which overwrites errorMessage but keeps errorCode.
        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                ' GetNewAPIKey returns "" when the key request fails. By then rError already holds
                ' that request's error, and it is returned to the caller unchanged.
                If mPrefs.apiKey.Length = 0 Then
                    Return Nothing
                End If

                ' The URL has to be rebuilt because it embeds the key. It also means a new cache
                ' entry: data cached under the old key is not found again under the new one.
                vMetaDataURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + valName + "/meta?apikey=" + mPrefs.apiKey + "&format=json"

                vResponsetr = DownloadData(Nothing, vMetaDataURL, rError, vDialogTitle, rsContentType)
            End If

        End If

        ' The test is a literal match on "[]"; an empty array written with whitespace, such as "[
        ' ]", goes on to the parser and yields an empty table instead of Nothing.
        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return Nothing
        End If
        ' "User cancelled" is the text the wait-dialog download returns on cancel; it is treated
        ' as no result and leaves rError as it is.
        If vResponsetr.Equals("User cancelled") Then

            Return Nothing
        End If

        Dim ldummyHT As New Hashtable

        rHT = ParseTSEntityMetadata(vResponsetr, rError, ldummyHT)

        Return rHT
    End Function

    ''' <summary>
    ''' Returns every dataset listed by the server's top-level meta URL, keyed by namespace. Nothing
    ''' means the request failed, the reply was empty, or the server returned "[]".
    ''' </summary>
    Public Function GetDatasets(ByRef rError As ObreNexAPIError) As Hashtable

        Dim rHT As New Hashtable

        Dim vMetaDataURL As String
        vMetaDataURL = mPrefs.ServerURL + "/meta?apikey=" + mPrefs.apiKey + "&format=json"
        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get available datasets"


        vResponsetr = DownloadData(Nothing, vMetaDataURL, rError, vDialogTitle, rsContentType)

        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return Nothing
                End If
                vMetaDataURL = mPrefs.ServerURL + "/meta?apikey=" + mPrefs.apiKey + "&format=json"

                vResponsetr = DownloadData(Nothing, vMetaDataURL, rError, vDialogTitle, rsContentType)
            End If

        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return Nothing
        End If
        If vResponsetr.Equals("User cancelled") Then

            Return Nothing
        End If


        rHT = ParseDataSets(vResponsetr, rError)

        Return rHT
    End Function

    ''' <summary>
    ''' Orders date keys by date; period ids that CDate cannot read, such as "2020", "2020-M03" or
    ''' "2020Q1", by their text.
    ''' </summary>
    Private Shared Function CompareDateKeys(firstPair As KeyValuePair(Of String, String), nextPair As KeyValuePair(Of String, String)) As Integer
        ' For example, two yyyy-MM-dd keys compare as dates, so order does not depend on the text
        ' form. 2020Q1 and 2020Q2 compare ordinally, and Q1 sorts first. A mix compares as text:
        ' for a day key of 2020 against 2020Q1 the first four characters match, and '-' (45) sorts
        ' before 'Q' (81), so the day key comes first. IsDate and CDate follow the current culture
        ' for non-ISO forms.
        Return If(IsDate(firstPair.Key) AndAlso IsDate(nextPair.Key), CDate(firstPair.Key).CompareTo(CDate(nextPair.Key)), String.CompareOrdinal(firstPair.Key, nextPair.Key))
    End Function

    ''' <summary>
    ''' Maps namespace to ObreNexDataset. For a repeated namespace, the first entry is kept.
    ''' </summary>
    Public Function ParseDataSets(ByVal vsResponse As String, ByRef rError As ObreNexAPIError) As Hashtable
        Dim token As JToken = Nothing
        Dim rHT As New Hashtable

        Try
            ' If the text is not valid JSON, the catch sets the caller's rError variable to
            ' Nothing, because it is ByRef, and the method returns an empty table.
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try


        ' A reply that parses as a JSON object, such as an error body, gives an empty table, not
        ' an error.
        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return rHT
        End If

        ' Every array element is cast to JObject; an element that is not an object throws
        ' InvalidCastException out of the method before the Type test is reached.
        For Each jo As JObject In token
            If jo.Type = JTokenType.Object Then
                Dim lDatasetsData As New ObreNexDataset
                lDatasetsData.dsdescription = CStr(jo("description"))
                lDatasetsData.dsname = CStr(jo("name"))
                lDatasetsData.dsnamespace = CStr(jo("namespace"))

                If Not rHT.ContainsKey(lDatasetsData.dsnamespace) Then
                    rHT.Add(lDatasetsData.dsnamespace, lDatasetsData)
                End If

            End If

        Next

        Return rHT
    End Function

    ''' <summary>
    ''' Maps each entity name in a namespace to a dictionary of its meta properties as text.
    ''' ReadSeries, GetLatest, ParseForVarsAndData and ParseForStructData read "timeseries",
    ''' "batched" and "timeSeriesKeys" from it. Because they build the same URL, every call after
    ''' the first for a namespace is served from the cache.
    ''' </summary>
    Public Function GetNamespaceMetadata(vdsNamespace As String, ByRef rError As ObreNexAPIError) As Hashtable

        Dim rHT As New Hashtable

        Dim vMetaDataURL As String
        vMetaDataURL = mPrefs.ServerURL + "/" + vdsNamespace + "/meta?apikey=" + mPrefs.apiKey + "&format=json"
        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get metadata"
        vResponsetr = DownloadData(Nothing, vMetaDataURL, rError, vDialogTitle, rsContentType)

        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return Nothing
                End If

                vMetaDataURL = mPrefs.ServerURL + "/" + vdsNamespace + "/meta?apikey=" + mPrefs.apiKey + "&format=json"

                vResponsetr = DownloadData(Nothing, vMetaDataURL, rError, vDialogTitle, rsContentType)
            End If

        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return Nothing
        End If
        If vResponsetr.Equals("User cancelled") Then

            Return Nothing
        End If

        rHT = ParseNamespaceMetadata(vResponsetr, rError)

        Return rHT
    End Function

    Public Function ParseNamespaceMetadata(ByVal vsResponse As String, ByRef rError As ObreNexAPIError) As Hashtable
        Dim token As JToken = Nothing

        Dim rHT As New Hashtable


        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try


        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return rHT
        End If

        For Each jo As JObject In token

            Dim vDMPEntity As New Dictionary(Of String, String)
            Dim vName As String = ""

            For Each prop As JProperty In jo.Properties
                ' JToken.ToString gives raw text for a string, "True" or "False" for a JSON
                ' boolean, and indented JSON for arrays and objects. That is why CBool can read
                ' "timeseries" later, and why "timeSeriesKeys" is parsed again with JToken.Parse.
                vDMPEntity.Add(prop.Name.ToString, prop.Value.ToString)
            Next

            vName = CStr(jo("name"))

            ' Hashtable.Add throws ArgumentException on a repeated name and ArgumentNullException
            ' on a missing one. Entity names in the reply must therefore be present and unique,
            ' unlike ParseDataSets, which keeps the first duplicate.
            rHT.Add(vName, vDMPEntity)

        Next

        Return rHT
    End Function

    ''' <summary>
    ''' Also adds fields whose lookupField is true to rlookupFieldsHT, which must not be Nothing.
    ''' Existing entries in that table are kept. A failed or empty reply gives an empty table, with
    ''' the reason in rError.
    ''' </summary>
    Public Function GetEntityMetadata(vdsNamespace As String, vEntity As String, ByRef rError As ObreNexAPIError, ByRef rlookupFieldsHT As Hashtable) As Hashtable

        ''Here we are creating ResultHashtable buffer. This Buffer file contains whole data (which in
        ''HashTable form) . This hastable is of the type (Key, Value) style. 

        Dim rHT As New Hashtable

        Dim vMetaDataURL As String
        ' This URL is the same as the one GetVariableMetadata builds, so a reply fetched by either
        ' method is reused by the other.
        vMetaDataURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/meta?apikey=" + mPrefs.apiKey + "&format=json"

        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get metadata"
        vResponsetr = DownloadData(Nothing, vMetaDataURL, rError, vDialogTitle, rsContentType)

        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return rHT
                End If

                vMetaDataURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/meta?apikey=" + mPrefs.apiKey + "&format=json"

                vResponsetr = DownloadData(Nothing, vMetaDataURL, rError, vDialogTitle, rsContentType)
            End If

        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return rHT
        End If
        If vResponsetr.Equals("User cancelled") Then

            Return rHT
        End If

        rHT = ParseTSEntityMetadata(vResponsetr, rError, rlookupFieldsHT)

        Return rHT
    End Function

    ''' <summary>
    ''' Returns field name to a dictionary of its properties as text. A field whose lookupField is
    ''' true is also added to rlookupFieldsHT as the same dictionary instance, so a change made
    ''' through either table shows in the other.
    ''' </summary>
    Public Function ParseTSEntityMetadata(ByVal vsResponse As String, ByRef rError As ObreNexAPIError, ByRef rlookupFieldsHT As Hashtable) As Hashtable
        Dim token As JToken = Nothing

        Dim rHT As New Hashtable


        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try


        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return rHT
        End If

        For Each jo As JObject In token

            Dim vDMPEntity As New Dictionary(Of String, String)
            Dim vName As String = ""

            For Each prop As JProperty In jo.Properties
                vDMPEntity.Add(prop.Name.ToString, prop.Value.ToString)
            Next

            vName = CStr(jo("name"))

            rHT.Add(vName, vDMPEntity)
            ' The result of jo("lookupField") is read without a Nothing test, so every field
            ' object must carry both "lookupField" and "type"; a missing one throws
            ' NullReferenceException.
            Dim vlookupField As String = jo("lookupField").ToString
            Dim vType As String = jo("type").ToString

            ' JSON true becomes the text "True" in ToString, and ToLower turns that into "true",
            ' so only a boolean true or the string "true" in any case marks a lookup field.
            If vlookupField.ToLower.Equals("true") Then
                If Not rlookupFieldsHT.ContainsKey(vName) Then
                    rlookupFieldsHT.Add(vName, vDMPEntity)
                End If
            End If

        Next

        Return rHT
    End Function

    ''' <summary>
    ''' Asks the entity's latest endpoint for one row filtered by vseriesKey, which is appended raw
    ''' and so must already be in key=value form. The reply is not parsed: any text other than "" or
    ''' "[]" counts as the key existing.
    ''' </summary>
    Public Function CheckSeriesKeyExist(vdsNamespace As String, vEntity As String, vseriesKey As String, ByRef rError As ObreNexAPIError) As Boolean
        Dim vLatestURL As String
        vLatestURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/latest?apikey=" + mPrefs.apiKey + "&format=json&limit=1&" + vseriesKey
        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Check if " + vseriesKey + "exists"
        vResponsetr = DownloadData(Nothing, vLatestURL, rError, vDialogTitle, rsContentType)

        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return False
                End If

                vLatestURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/latest?apikey=" + mPrefs.apiKey + "&format=json&limit=1&" + vseriesKey

                vResponsetr = DownloadData(Nothing, vLatestURL, rError, vDialogTitle, rsContentType)
            End If

        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Gets a single row of the series, ordered by the sDescending text ("true" or "false",
    ''' appended as it is), and returns its asOf value, so the caller picks the first or last date
    ''' with that flag. Nothing means the request failed or the reply was "[]".
    ''' </summary>
    Public Function GetTSStartOrEndDate(vdsNamespace As String, vEntity As String, sDescending As String, ByRef rError As ObreNexAPIError) As String
        Dim vReturnString As String = ""
        ''Here we are constructing the URL by joining different combination of vdsNamespace and vEntity.
        ''Then, we call this constructed URL. This URL call 'GET' command and gives own own JSON type
        ''response. This response we store in the variable vResponsetr.
        Dim vFirstOrLastDateUrl As String
        vFirstOrLastDateUrl = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/timeseries?apikey=" + mPrefs.apiKey + "&format=json&limit=1&descending=" + sDescending
        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get start and end date"
        vResponsetr = DownloadData(Nothing, vFirstOrLastDateUrl, rError, vDialogTitle, rsContentType)

        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return Nothing
                End If

                vFirstOrLastDateUrl = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/timeseries?apikey=" + mPrefs.apiKey + "&format=json&limit=1&descending=" + sDescending

                vResponsetr = DownloadData(Nothing, vFirstOrLastDateUrl, rError, vDialogTitle, rsContentType)
            End If

        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return Nothing
        End If
        If vResponsetr.Equals("User cancelled") Then

            Return Nothing
        End If

        vReturnString = ParseForDate(vResponsetr, rError)

        Return vReturnString
    End Function

    ''' <summary>
    ''' Returns the asOf text of the last array element, so with limit=1 it is that single row's
    ''' date; an empty array, a non-array or invalid JSON gives "".
    ''' </summary>
    Public Function ParseForDate(ByVal vsResponse As String, ByRef rError As ObreNexAPIError) As String
        Dim token As JToken = Nothing
        Dim rDateString As String = ""

        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try


        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return rDateString
        End If
        Dim item As JToken
        For Each jo As JObject In token
            item = CType(jo, JToken)

            rDateString = CStr(item("asOf"))

        Next
        Return rDateString
    End Function

    ''' <summary>
    ''' Requests one latest row and returns its field names as ParseForVariables collects them. The
    ''' retry after a key refresh requests the /timeseries path rather than /latest, also with
    ''' limit=1. GetLatest uses this list to find out whether rows carry a "batch" field.
    ''' </summary>
    Public Function GetEntitySeriesNames(vdsNamespace As String, vEntity As String, ByRef rError As ObreNexAPIError) As List(Of String)

        Dim vSeriesNames As New List(Of String)
        Dim vLatestURL As String
        vLatestURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/latest?apikey=" + mPrefs.apiKey + "&format=json&limit=1"
        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get series names"
        vResponsetr = DownloadData(Nothing, vLatestURL, rError, vDialogTitle, rsContentType)

        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return Nothing
                End If

                vLatestURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/timeseries?apikey=" + mPrefs.apiKey + "&format=json&limit=1"

                vResponsetr = DownloadData(Nothing, vLatestURL, rError, vDialogTitle, rsContentType)
            End If

        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return Nothing
        End If
        If vResponsetr.Equals("User cancelled") Then

            Return Nothing
        End If


        vSeriesNames = ParseForVariables(vResponsetr, rError)
        Return vSeriesNames
    End Function

    ''' <summary>
    ''' Collects, in row order, the keys of every row: scalar fields always, object fields only when
    ''' they have an "id", and array fields never. The list is not deduplicated, so with more than
    ''' one row a key appears once per row. For example, a row with a scalar asOf, a "batch" object
    ''' holding an id, and a "curve" array gives ["asOf", "batch"].
    ''' </summary>
    Public Function ParseForVariables(vsResponse As String, ByRef rError As ObreNexAPIError) As List(Of String)
        Dim vSeriesNames As New List(Of String)
        Dim token As JToken = Nothing

        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try

        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return vSeriesNames
        End If

        For Each jo As JObject In token

            For Each prop As KeyValuePair(Of String, JToken) In jo
                Select Case prop.Value.Type
                    Case JTokenType.Array

                    Case JTokenType.Object
                        If CStr(prop.Value("id")) Is Nothing Then

                        Else
                            vSeriesNames.Add(prop.Key.ToString)
                        End If
                    Case Else
                        vSeriesNames.Add(prop.Key.ToString)

                End Select
            Next

        Next
        Return vSeriesNames
    End Function

    ''' <summary>
    ''' POSTs the stored credentials to ServerURL/apikey and returns the whole reply text as the
    ''' key, with no JSON parsing; "" means the request failed.
    ''' </summary>
    Public Function GetNewAPIKey(ByRef rError As ObreNexAPIError) As String

        Dim vNewApiKeyURL As String = mPrefs.ServerURL + "/apikey"
        Return DownloadDataSync(vNewApiKeyURL, rError)
    End Function

    ''' <summary>
    ''' Replaces rError with a new ObreNexAPIError in two cases: text that is not JSON (the raw text
    ''' becomes the message), or a JSON object with both errorCode and errorMessage. A JSON object
    ''' missing either property leaves rError as it was.
    ''' </summary>
    Shared Sub parseErrorResponse(ByVal vsResponse As String, ByRef rError As ObreNexAPIError)
        Dim vToken As String = Nothing

        Try
            vToken = JToken.Parse(vsResponse).Type.ToString
        Catch ex As Exception
            rError = New ObreNexAPIError
            rError.errorMessage = vsResponse
        End Try

        If vToken IsNot Nothing Then
            Dim item As JObject = Nothing
            ' JObject.Parse throws on valid JSON that is not an object, such as an array. Inside
            ' DownloadData that exception reaches the outer Catch, which stores its message in
            ' rError.
            item = JObject.Parse(vsResponse)
            If item("errorCode") IsNot Nothing AndAlso item("errorMessage") IsNot Nothing Then
                rError = New ObreNexAPIError
                rError.errorCode = CStr(item("errorCode"))
                rError.errorMessage = CStr(item("errorMessage"))
            End If
        End If
        Return
    End Sub

    ''' <summary>
    ''' Runs the full ReadSeries download and parse, and keeps only the attributes; the value and
    ''' date arrays are filled into locals and discarded.
    ''' </summary>
    Public Function ReadSeriesAttributes(vObjectId As String, ByRef attr As Object, ByRef rError As ObreNexAPIError) As Boolean
        ''This function is going to read series data.

        Dim vals As Object = New Object
        Dim ids As Object = New Object

        If ReadSeries(vObjectId, attr, vals, ids, rError) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' vObjectId is "__"-separated as namespace, entity, one or more series keys in k:v form, and a
    ''' field. For example, NS__Curve__id:ABC__rates.1Y.mid gives namespace NS, entity Curve, series
    ''' key id=ABC and field rates. A dotted field sends parsing to ParseForStructData with tenor 1Y
    ''' and variable mid. The method fills ids with sorted dates and vals with values, and returns
    ''' attributes in attr through clsUtil.ConvertHT_2_ObjectArray.
    ''' </summary>
    Public Function ReadSeries(vObjectId As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByRef rError As ObreNexAPIError, Optional ByRef rUrl As String = "") As Boolean
        ''This function is going to read series data.
        Dim attributeDict As Hashtable = New Hashtable
        Dim vObreNexObjectId As ObreNexObjectId = New ObreNexObjectId
        Dim lookupVarsHT As Hashtable = New Hashtable

        Dim words() As String = Strings.Split(vObjectId, "__")
        ' Every part after the namespace is checked for "*", and the first one found is rejected.
        ' The namespace part itself is not checked.
        For i As Integer = 1 To words.Count - 1
            If words(i).Contains("*") Then
                rError.errorMessage = "Wild card * Is Not allowed For: " & words(i)
                Return False
            End If
        Next

        attributeDict.Add("Name", vObjectId)

        vObreNexObjectId.providerCode = words(0)
        ' At least two parts are needed here, and words(2) is read later for the dialog title, so
        ' an id with fewer than three parts throws IndexOutOfRangeException.
        vObreNexObjectId.entityName = words(1)

        Dim vFirstKey As Boolean = True

        If words.Count = 4 Then     'single variable or multiple variables
            vObreNexObjectId.providerCode = words(0)
            vObreNexObjectId.entityName = words(1)
            vObreNexObjectId.seriesKey = words(2)
            vObreNexObjectId.fieldName = words(3)

        ElseIf words.Count > 4 Then         'multiple variable
            For i As Integer = 2 To words.Count - 2
                If Not vFirstKey Then
                    vObreNexObjectId.seriesKey += "&"
                End If
                vObreNexObjectId.seriesKey += words(i)
                vFirstKey = False
            Next

        End If
        ' The field is always the last part; for a dotted field only the text before the first "."
        ' is kept, and the full split is passed to ParseForStructData.
        vObreNexObjectId.fieldName = words(words.Count - 1)
        Dim vWordsFieldName() As String = Strings.Split(vObreNexObjectId.fieldName, ".")
        If vWordsFieldName.Count > 1 Then
            vObreNexObjectId.fieldName = vWordsFieldName(0)
        End If

        attributeDict.Add("Dataset", words(0))

        ' Ids write keys as k:v, and the query string needs k=v.
        vObreNexObjectId.seriesKey = vObreNexObjectId.seriesKey.Replace(":", "=")

        Dim rEntityHT As Hashtable = GetNamespaceMetadata(vObreNexObjectId.providerCode, rError)
        If rEntityHT Is Nothing Then Return False
        ' An entity that the namespace meta does not list gives Nothing here, which is reported as
        ' "No data returned".
        Dim lEntityHT As Dictionary(Of String, String) = rEntityHT(vObreNexObjectId.entityName)
        If lEntityHT Is Nothing Then
            rError.errorMessage = "No data returned"
            Return False
        End If
        ' The Dictionary indexer throws KeyNotFoundException when the entity meta lacks
        ' "timeseries" or "batched", so both properties are required.
        Dim vIsTS As Boolean = CBool(lEntityHT("timeseries"))
        Dim vIsBatched As Boolean = CBool(lEntityHT("batched"))
        Dim vTStimeInsert As String = ""

        ' timeSeriesKeys holds JSON array text. The last entry other than "id" becomes the time
        ' field: ["id","asOf"] gives asOf, and ["id","asOf","batch"] gives batch.
        If vIsTS Then
            Dim lPropValue As String = lEntityHT("timeSeriesKeys")
            Dim vToken As String = Newtonsoft.Json.Linq.JToken.Parse(lPropValue).Type.ToString
            If Newtonsoft.Json.Linq.JToken.Parse(lPropValue).Type = JTokenType.Array Then
                For Each tv As String In Newtonsoft.Json.Linq.JToken.Parse(lPropValue)
                    If Not tv.Equals("id") Then
                        vTStimeInsert = tv
                    End If
                Next
            End If
        End If

        Dim keepLastVar As String = ""
        If vTStimeInsert.Length > 0 Then
            keepLastVar = vTStimeInsert
        End If

        ' The fields list is the time field and the requested field, for example asOf,rates. With
        ' no time field it starts with a comma: ,rates.
        keepLastVar += "," + vObreNexObjectId.fieldName


        Dim vSerieskeyfield As String = vObreNexObjectId.seriesKey.Replace(":", "=")
        Dim vSeriesUrl As String = mPrefs.ServerURL + "/" + vObreNexObjectId.providerCode + "/" + vObreNexObjectId.entityName + "/timeseries?apikey=" + mPrefs.apiKey + "&format=json&dateformat=ISO8601-2&descending=false&" + vSerieskeyfield + "&fields=" + keepLastVar
        Dim vResponsetr As String = ""
        Dim vErrBack As String = ""

        ' rUrl receives the URL as first built; after a key refresh it still holds that URL, not
        ' the one used for the retry.
        rUrl = vSeriesUrl
        vResponsetr = DownloadData(Nothing, vSeriesUrl, rError, "Get data for " + words(2), vErrBack)
        ' The refresh here also tests rError for Nothing, since this is the only place in the
        ' method where the download's error object is read.
        If vResponsetr.Length <= 0 AndAlso Not rError Is Nothing AndAlso rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
            mPrefs.apiKey = GetNewAPIKey(rError)

            If mPrefs.apiKey.Length = 0 Then
                Return False
            End If

            vSeriesUrl = mPrefs.ServerURL + "/" + vObreNexObjectId.providerCode + "/" + vObreNexObjectId.entityName + "/timeseries?apikey=" + mPrefs.apiKey + "&format=json&dateformat=ISO8601-2&descending=false&" + vSerieskeyfield + "&fields=" + keepLastVar

            vResponsetr = DownloadData(Nothing, vSeriesUrl, rError, "Get data for " + words(2), vErrBack)
        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return False
        End If

        Dim rObsCount As Integer = 0

        Dim vParseState As Boolean = False

        If vWordsFieldName.Count > 1 Then
            vParseState = ParseForStructData(vObreNexObjectId.providerCode, vObreNexObjectId.entityName, vResponsetr, vals, ids, rObsCount, attributeDict, rError, vWordsFieldName)
        Else
            vParseState = ParseData(vResponsetr, vObreNexObjectId.fieldName, vTStimeInsert, vals, ids, rError, rObsCount, attributeDict)
        End If
        If Not vParseState Then Return False


        ' After the parse, ids are sorted, so the first and last entries are the earliest and
        ' latest dates under CompareDateKeys.
        attributeDict.Add("start", ids(0))
        attributeDict.Add("end", ids(rObsCount - 1))
        Dim dateValue As Date
        ' Frequency comes from the first id only: an exact yyyy-MM-dd gives "?", a bare four-digit
        ' year gives "y", and otherwise the patterns below are tried. An id with a time part fails
        ' the exact match and usually ends as "?".
        Dim vYR As Boolean = Date.TryParseExact(ids(0), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue)
        Dim vM As Boolean = Date.TryParseExact(ids(0), "yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue)

        If vYR Then
            attributeDict.Add("freq", "?")
        ElseIf vM Then
            attributeDict.Add("freq", "y")
        Else

            ' These patterns are not anchored, so they match anywhere in the id. 2020-M03,
            ' 2020/M03 and 2020M03 give "m", and 2020Q1, 2020-Q1 and 2020/Q1 give "q". M followed
            ' by a number outside 01 to 12 does not match.
            Dim vmreg As New Regex("\d{4}(\/|\-)M((10|11|12)|0[1-9]{1})")
            Dim m As Match
            m = vmreg.Match(ids(0))
            Dim vM2reg As New Regex("\d{4}M((10|11|12)|0[1-9]{1})")

            Dim m2 As Match
            m2 = vM2reg.Match(ids(0))
            Dim vqReg As New Regex("\d{4}Q([1-4]{1})")

            Dim mq As Match
            mq = vqReg.Match(ids(0))
            Dim vq2Reg As New Regex("\d{4}(\/|\-)Q([1-4]{1})")

            Dim mq2 As Match
            mq2 = vq2Reg.Match(ids(0))
            If m.Success OrElse m2.Success Then
                attributeDict.Add("freq", "m")
            ElseIf mq.Success OrElse mq2.Success Then
                attributeDict.Add("freq", "q")
            Else
                attributeDict.Add("freq", "?")  ''We are setting this to dont know. To be more precise we are not going to assumed frequency as annual earlier we set it to y
            End If

        End If

        ' A separate error object keeps a metadata failure from overwriting the caller's rError.
        ' GetEntityMetadata returns an empty table on failure, so the ContainsKey test that
        ' follows is still valid.
        Dim rEntitylookupFieldHT As New Hashtable
        Dim vError As New ObreNexAPIError
        Dim rEntityFieldHT = GetEntityMetadata(vObreNexObjectId.providerCode, vObreNexObjectId.entityName, vError, rEntitylookupFieldHT)
        If rEntityFieldHT.ContainsKey(vObreNexObjectId.fieldName) Then
            Dim fieldItem = rEntityFieldHT(vObreNexObjectId.fieldName)

            '' NOTE: This function assumes that trait name is lower case for now
            Dim vDescription As String = fieldItem("description")
            Dim vType As String = fieldItem("type")

            attributeDict.Add("description", vDescription)

            ' The match is case-sensitive. "string" maps to alpha and "dateTime" to series;
            ' "double", "long", "date" and any other type add no type attribute.
            Select Case vType
                Case "string"
                    attributeDict.Add("type", "alpha")
                Case "double", "long", "date"

                Case "dateTime"
                    attributeDict.Add("type", "series")
                Case Else

            End Select

        End If

        If Not attributeDict Is Nothing And attributeDict.Count > 0 Then
            ' attributeDict always holds at least Name, Dataset, start, end and freq at this
            ' point, so the attributes are always converted into attr and True is returned.
            Call clsUtil.ConvertHT_2_ObjectArray(attr, attributeDict)
            vParseState = True
        End If

        Return vParseState
    End Function

    ''' <summary>
    ''' Builds a date-to-value map from every row. Keys equal to dateStr give the date, the key
    ''' equal to vsVariableName gives the value, and any other key is stored in rAddAttrs with the
    ''' value from the first row that has it. An object value is replaced by its "id". A repeated
    ''' date keeps the value of the last row.
    ''' </summary>
    Public Function ParseData(ByVal vsResponse As String, vsVariableName As String, dateStr As String,
                      ByRef vals As Object, ByRef ids As Object, ByRef rError As ObreNexAPIError, ByRef rObsCount As Integer, ByRef rAddAttrs As Hashtable) As Boolean
        Dim token As JToken = Nothing
        Dim obsCount As Integer = 0

        Dim vSortHT As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError.errorMessage = ex.Message
        End Try

        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            ' If the text is not a JSON array, this returns False with the parse error or "No data
            ' returned", and leaves vals and ids untouched.
            If token IsNot Nothing Then rError.errorMessage = "No data returned"
            Return False
        End If
        For Each jo As JObject In token

            Dim vDateValueOBJ As New DateValueObject
            For Each prop As KeyValuePair(Of String, JToken) In jo
                Dim vKey As String = prop.Key.ToString
                Dim vObj As Object = prop.Value

                If vKey.Equals(dateStr) Then
                    Dim vValue As String = prop.Value.ToString    ''if you perform any changes in date format please refer to charts portion in VariabeData
                    vDateValueOBJ.sDate = vValue
                ElseIf vKey.Equals(vsVariableName) Then
                    If prop.Value.Type <> JTokenType.Object Then     ''need to check if type array or type numeric...for now data can have only one value per date withing a variable
                        vDateValueOBJ.sValue = prop.Value.ToString
                    Else
                        ' An object value holding an "id" member, such as {"id":"X"}, is stored as
                        ' "X"; an object without an "id" member gives Nothing, which becomes NaN
                        ' in vals below.
                        Dim vValue As String = CStr(prop.Value("id"))

                        vDateValueOBJ.sValue = vValue
                    End If
                Else
                    If Not rAddAttrs.ContainsKey(vKey) Then     ''add all the additional attributes passed  
                        If prop.Value.Type <> JTokenType.Object Then     ''need to check if type array or type numeric...for now data can have only one value per date withing a variable
                            rAddAttrs.Add(vKey, prop.Value.ToString)
                        Else
                            Dim vValue As String = CStr(prop.Value("id"))
                            rAddAttrs.Add(vKey, vValue)
                        End If
                    End If
                End If
            Next
            If Not vSortHT.ContainsKey(vDateValueOBJ.sDate) Then
                vSortHT.Add(vDateValueOBJ.sDate, vDateValueOBJ.sValue)
            Else
                vSortHT.Item(vDateValueOBJ.sDate) = vDateValueOBJ.sValue
            End If
        Next

        Dim vSortedList As List(Of KeyValuePair(Of String, String)) = vSortHT.ToList()

        ' Sorting uses CDate, which parses ISO dates such as "2020-01-31" under any culture.
        ' Period ids that CDate cannot read, such as "2020", "2020-M03" or "2020Q1", sort as text.
        vSortedList.Sort(AddressOf CompareDateKeys)

        rObsCount = vSortedList.Count

        ' Both arrays are sized to the number of distinct dates and filled in sorted order, so
        ' ids(i) and vals(i) always belong to the same observation.
        ids = New Object(rObsCount - 1) {}
        vals = New Object(rObsCount - 1) {}
        'set the array indices of r variables

        For Each vKVP As KeyValuePair(Of String, String) In vSortedList

            ids(obsCount) = vKVP.Key
            ' IsNumeric is tested before IsDate, so a value such as "2020" becomes the number
            ' 2020.0, not a date.
            If IsNumeric(vKVP.Value) Then
                vals(obsCount) = CDbl(vKVP.Value)
            ElseIf IsDate(vKVP.Value) Then
                vals(obsCount) = clsUtil.myCDate(vKVP.Value)
            ElseIf vKVP.Value Is Nothing Then
                vals(obsCount) = Double.NaN
            Else
                vals(obsCount) = vKVP.Value
            End If

            obsCount = obsCount + 1

        Next

        Return True
    End Function


    ''' <summary>
    ''' Lists the batch runs of one object between two dates. The lookup fields of the entity decide
    ''' which fields are requested: asOf when it is a lookup field, otherwise asOfDateTime, plus
    ''' batch and batchRun when "batch" is a lookup field. The result maps vObjectId to a table
    ''' keyed by batchRun.
    ''' </summary>
    Public Function GetBatchRuns(vdsNamespace As String, vEntity As String, vLookupIdentifier As String, vObjectId As String, vFromDate As String, vToDate As String, ByRef rPropertiesList As List(Of String), ByRef rError As ObreNexAPIError) As Hashtable
        Dim rHT As New Hashtable

        Dim vLookupIdentifierStr As String = vLookupIdentifier + "=" + vObjectId
        Dim vDateDefaultFormatField As String = "YYYY-MM-DD"
        Dim rLookupHT As New Hashtable
        GetEntityMetadata(vdsNamespace, vEntity, rError, rLookupHT)

        Dim vAsOfDateTimeStr As String = "asOf"

        If DirectCast(rLookupHT("asOf"), Dictionary(Of String, String)) IsNot Nothing Then ''newly added 
        Else
            Dim vAsOfCheck As Dictionary(Of String, String) = rLookupHT("asOfDateTime")
            vAsOfDateTimeStr = "asOfDateTime"
        End If

        Dim vdateFieldstr As String = vAsOfDateTimeStr
        Dim vBatchtest As Dictionary(Of String, String) = rLookupHT("batch")
        If vBatchtest IsNot Nothing Then
            vdateFieldstr += ",batch,batchRun"
        End If

        ' The literal placeholder "YYYY-MM-DD" means no date was entered. A missing end date
        ' becomes today in local time as yyyy-MM-dd, so the query always has "&to=", and "&from="
        ' is added only when a start date was given.
        If vFromDate.Equals(vDateDefaultFormatField) Then       ''no fromDate
            vFromDate = ""
        End If

        If vToDate.Equals(vDateDefaultFormatField) Then     ''no toDate
            vToDate = ""
        End If
        Dim vDateString As String = ""
        If vToDate.Length = 0 Then
            vToDate = Date.Now.ToString("yyyy-MM-dd")

        End If


        If vFromDate.Length > 0 Then            '' batches with date range
            vDateString = "&from=" + vFromDate + "&to=" + vToDate
        Else
            vDateString = "&to=" + vToDate
        End If
        Dim vbatchRunURL1 As String = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/timeseries?fields=" + vdateFieldstr + "&apikey=" + mPrefs.apiKey + "&format=json&" + vLookupIdentifierStr
        If vDateString.Length > 0 Then
            vbatchRunURL1 += vDateString
        End If
        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get series names"
        vResponsetr = DownloadData(Nothing, vbatchRunURL1, rError, vDialogTitle, rsContentType)

        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return Nothing
                End If

                vbatchRunURL1 = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/timeseries?fields=" + vdateFieldstr + "&apikey=" + mPrefs.apiKey + "&format=json&" + vLookupIdentifierStr
                If vDateString.Length > 0 Then
                    vbatchRunURL1 += vDateString
                End If

                vResponsetr = DownloadData(Nothing, vbatchRunURL1, rError, vDialogTitle, rsContentType)
            End If

        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return Nothing
        End If
        If vResponsetr.Equals("User cancelled") Then

            Return Nothing
        End If


        rHT = ParseBatchRuns(vResponsetr, vObjectId, rPropertiesList, rError)

        Return rHT
    End Function


    ''' <summary>
    ''' Fills rPropertiesList with the first row's keys in order, appending to whatever the caller's
    ''' list already holds. Each row becomes a dictionary of text values, with object fields reduced
    ''' to their "id". Rows are keyed by batchRun, so a row without batchRun throws
    ''' KeyNotFoundException, and two rows with the same batchRun make Hashtable.Add throw.
    ''' </summary>
    Public Function ParseBatchRuns(ByVal vsResponse As String, vObjectId As String, ByRef rPropertiesList As List(Of String), ByRef rError As ObreNexAPIError) As Hashtable
        Dim token As JToken = Nothing
        Dim rHT As New Hashtable

        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try


        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return rHT
        End If

        If token.Type = JTokenType.Array Then   ''series data is always arrary type. Grab the first JO to get the ordered fields
            Dim rValuesHT As New Hashtable
            Dim vFirstJO As JObject = token(0)

            For Each prop As KeyValuePair(Of String, JToken) In vFirstJO
                Dim vKey As String = prop.Key.ToString
                rPropertiesList.Add(vKey)
            Next

            For Each jo As JObject In token
                Dim vTempHT As New Dictionary(Of String, String)

                For Each prop As KeyValuePair(Of String, JToken) In jo

                    Select Case prop.Value.Type
                        Case JTokenType.Object

                            Dim vValueEnd As String = CStr(prop.Value("id"))
                            vTempHT.Add(prop.Key.ToString, vValueEnd)
                        Case Else

                            vTempHT.Add(prop.Key.ToString, prop.Value.ToString)
                    End Select
                Next

                Dim vBatchRun As String = vTempHT("batchRun")
                rValuesHT.Add(vBatchRun, vTempHT)
            Next

            If Not rHT.ContainsKey(vObjectId) Then
                rHT.Add(vObjectId, rValuesHT)
            Else
                rHT(vObjectId) = rValuesHT
            End If

        End If

        Return rHT
    End Function


    ''' <summary>
    ''' Fetches every row of one object's time series and returns its field names through
    ''' ParseForVarsAndData. vBatchId is appended after "&amp;" exactly as given, so it must already
    ''' be a key=value pair; an empty vBatchId leaves only the lookup filter.
    ''' </summary>
    Public Function GetLatestVariables(vdsNamespace As String, vEntity As String, vLookupIdentifier As String, vObjectId As String, ByRef vBatchId As String, ByRef rError As ObreNexAPIError) As Dictionary(Of String, Hashtable)
        Dim lVariableList As New List(Of String)

        Dim vBatchIdStr As String = ""
        If vBatchId.Length > 0 Then
            vBatchIdStr = "&" + vBatchId + "&" + vLookupIdentifier + "=" + vObjectId
        Else
            vBatchIdStr = "&" + vLookupIdentifier + "=" + vObjectId
        End If

        Dim rHT As New Dictionary(Of String, Hashtable)

        Dim vLatestURL As String
        vLatestURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/timeseries?apikey=" + mPrefs.apiKey + "&format=json" + vBatchIdStr
        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get series names"
        vResponsetr = DownloadData(Nothing, vLatestURL, rError, vDialogTitle, rsContentType)

        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return Nothing
                End If
                vLatestURL = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/timeseries?apikey=" + mPrefs.apiKey + "&format=json" + vBatchIdStr

                vResponsetr = DownloadData(Nothing, vLatestURL, rError, vDialogTitle, rsContentType)
            End If

        End If

        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return Nothing
        End If
        If vResponsetr.Equals("User cancelled") Then

            Return Nothing
        End If

        rHT = ParseForVarsAndData(vdsNamespace, vEntity, vResponsetr, rError)

        Return rHT
    End Function

    ''for Batched time series you have to pass the batchID(like batchbaserun id) and for stand alone time series you don't need to pass the batchID. Lookup Identifier can be asOf, Data or Batchrun.
    ''asOf or Datecaptured values would vary depending on BatchRun(input) that you are querying on

    Public Function GetLatest(vdsNamespace As String, vEntity As String, vLookupIdentifier As String, vObjectId As String, ByRef rPropertyList As List(Of String), ByRef rError As ObreNexAPIError, Optional ByRef rUrl As String = "") As Hashtable
        Dim rHT As New Hashtable

        Dim vLookupIdentifierStr As String = vLookupIdentifier + "=" + vObjectId
        Dim rEntityHT As New Hashtable

        Dim vNameSpaceHT As Hashtable = GetNamespaceMetadata(vdsNamespace, rError)
        Dim vEntitylHT As Dictionary(Of String, String) = vNameSpaceHT(vEntity)

        Dim vIsTS As Boolean = CBool(vEntitylHT("timeseries"))
        Dim vIsBatched As Boolean = CBool(vEntitylHT("batched"))


        Dim vSeriesList As List(Of String) = mPrefs.parser.GetEntitySeriesNames(vdsNamespace, vEntity, rError)

        Dim vTStimeInsert As String = ""
        If vIsTS Then
            Dim lPropValue As String = vEntitylHT("timeSeriesKeys")
            Dim vToken As String = Newtonsoft.Json.Linq.JToken.Parse(lPropValue).Type.ToString
            If Newtonsoft.Json.Linq.JToken.Parse(lPropValue).Type = JTokenType.Array Then
                For Each tv As String In Newtonsoft.Json.Linq.JToken.Parse(lPropValue)
                    If Not tv.Equals("id") Then
                        vTStimeInsert = tv
                    End If
                Next
            End If
        End If

        Dim keepLastVar As String = ""
        If vTStimeInsert.Length > 0 Then
            keepLastVar = vTStimeInsert
        End If

        Dim isbatch As Boolean = False
        For Each tv As String In vSeriesList
            If tv.Equals("batch") Then
                isbatch = True
                Exit For
            End If
        Next

        ' For a batched entity, the text adds a field and a separate inline parameter. With time
        ' field asOf and a batch field present, the query gets fields=asOf,batch&inline=Batch;
        ' otherwise it gets fields=asOf,batchRun&inline=Batch,BatchRun.
        If vIsBatched Then
            If isbatch Then
                keepLastVar += ",batch" + "&inline=Batch"
            Else

                keepLastVar += ",batchRun" + "&inline=Batch,BatchRun"
            End If

        End If

        Dim vFieldStr As String = "fields=" + keepLastVar
        Dim vLatestURL1 As String = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/latest?" + vFieldStr + "&apikey=" + mPrefs.apiKey + "&format=json&" + vLookupIdentifierStr
        Dim vResponsetr As String = ""
        Dim rsContentType As String = ""
        Dim vDialogTitle = "Get series names"
        vResponsetr = DownloadData(Nothing, vLatestURL1, rError, vDialogTitle, rsContentType)
        If vResponsetr.Length <= 0 Then
            If rError.errorCode IsNot Nothing AndAlso rError.errorCode.Equals("INVALID_API_KEY") Then
                mPrefs.apiKey = GetNewAPIKey(rError)

                If mPrefs.apiKey.Length = 0 Then
                    Return Nothing
                End If
                vLatestURL1 = mPrefs.ServerURL + "/" + vdsNamespace + "/" + vEntity + "/latest?" + vFieldStr + "&apikey=" + mPrefs.apiKey + "&format=json&" + vLookupIdentifierStr

                vResponsetr = DownloadData(Nothing, vLatestURL1, rError, vDialogTitle, rsContentType)
            End If

        End If
        ' rUrl is set after any retry, so it holds the URL of the last request made.
        rUrl = vLatestURL1
        If vResponsetr.Length <= 0 OrElse vResponsetr.Equals("[]") Then
            rError.errorMessage = "No data returned"
            Return Nothing
        End If
        If vResponsetr.Equals("User cancelled") Then

            Return Nothing
        End If

        ' ParseLatestB is used only when the series names include "batch", otherwise
        ' ParseLatestBR, whether or not the entity is batched.
        If isbatch Then
            rHT = ParseLatestB(vResponsetr, vObjectId, vTStimeInsert, rPropertyList, rError)
        Else
            rHT = ParseLatestBR(vResponsetr, vObjectId, vTStimeInsert, rPropertyList, rError)
        End If

        Return rHT
    End Function

    ''' <summary>
    ''' The property list takes the first row's scalar keys and the member names of its object
    ''' fields, except "entities". Each row is flattened one level the same way and keyed by its
    ''' "id", so every row needs an "id" entry. Names must not repeat after flattening, or
    ''' Dictionary.Add throws; a later row with the same id replaces the earlier one.
    ''' </summary>
    Public Function ParseLatestB(ByVal vsResponse As String, vObjectId As String, vdateFieldstr As String, ByRef rPropertiesList As List(Of String), ByRef rError As ObreNexAPIError) As Hashtable
        Dim token As JToken = Nothing
        Dim rHT As New Hashtable

        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try


        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return rHT
        End If

        If token.Type = JTokenType.Array Then   ''series data is always arrary type. Grab the first JO to get the ordered fields
            Dim vFirstJO As JObject = token(0)

            For Each prop As KeyValuePair(Of String, JToken) In vFirstJO
                Dim vKey As String = prop.Key.ToString
                If prop.Value.Type <> JTokenType.Object Then
                    rPropertiesList.Add(vKey)
                Else
                    Dim vValueObjJO As JObject = prop.Value
                    For Each vSeriesProp As JProperty In vValueObjJO.Properties
                        If vSeriesProp.Name.Equals("entities") Then
                        Else
                            rPropertiesList.Add(vSeriesProp.Name)
                        End If
                    Next

                End If

            Next


            For Each jo As JObject In token
                Dim vTempHT As New Dictionary(Of String, String)

                For Each prop As KeyValuePair(Of String, JToken) In jo

                    Dim vKey As String = prop.Key.ToString
                    If prop.Value.Type <> JTokenType.Object Then
                        vTempHT.Add(vKey, prop.Value.ToString)
                    Else
                        Dim vValueObjJO As JObject = prop.Value
                        For Each vSeriesProp As JProperty In vValueObjJO.Properties
                            If vSeriesProp.Name.Equals("entities") Then
                            Else
                                vTempHT.Add(vSeriesProp.Name, CStr(vSeriesProp.Value))

                            End If

                        Next


                    End If
                Next

                Dim vBatch As String = CStr(vTempHT("id"))
                If Not rHT.ContainsKey(vBatch) Then
                    rHT.Add(vBatch, vTempHT)
                Else
                    rHT(vBatch) = vTempHT
                End If

            Next
        End If

        Return rHT
    End Function

    ''' <summary>
    ''' The property list comes only from the first row's object fields: an "id" member adds
    ''' "batchRun", and a nested "batch" object adds its member names except "entities". "id" is
    ''' added when nothing else was found, and the time field is then moved to the front. For
    ''' example, a batchRun object holding an id and a batch with id and name gives [asOf, batchRun,
    ''' id, name].
    ''' </summary>
    Public Function ParseLatestBR(ByVal vsResponse As String, vObjectId As String, vdateFieldstr As String, ByRef rPropertiesList As List(Of String), ByRef rError As ObreNexAPIError) As Hashtable
        Dim token As JToken = Nothing
        Dim rHT As New Hashtable

        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try


        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return rHT
        End If

        If token.Type = JTokenType.Array Then   ''series data is always arrary type. Grab the first JO to get the ordered fields
            Dim vFirstJO As JObject = token(0)

            For Each prop As KeyValuePair(Of String, JToken) In vFirstJO
                Dim vKey As String = prop.Key.ToString
                If prop.Value.Type <> JTokenType.Object Then
                Else
                    Dim vValueObjJO As JObject = prop.Value
                    For Each vSeriesProp As KeyValuePair(Of String, JToken) In vValueObjJO
                        Dim vBatchKey As String = vSeriesProp.Key
                        If vBatchKey.Equals("id") Then
                            Dim vBatchVal As String = vSeriesProp.Value.ToString
                            rPropertiesList.Add("batchRun")
                        End If
                        If vBatchKey.Equals("batch") Then
                            For Each prop1 As JProperty In vSeriesProp.Value
                                If prop1.Name.Equals("entities") Then
                                Else
                                    rPropertiesList.Add(prop1.Name)
                                End If
                            Next
                        End If
                    Next

                End If

            Next
            If rPropertiesList.Count = 0 Then
                rPropertiesList.Add("id")
            End If

            If Not rPropertiesList.Contains(vdateFieldstr) Then
                rPropertiesList.Insert(0, vdateFieldstr)
            Else
                rPropertiesList.Remove(vdateFieldstr)
                rPropertiesList.Insert(0, vdateFieldstr)
            End If

            For Each jo As JObject In token
                Dim vTempHT As New Dictionary(Of String, String)
                Dim vBatchRunVal As String = ""

                For Each prop As KeyValuePair(Of String, JToken) In jo

                    Dim vKey As String = prop.Key.ToString
                    If prop.Value.Type <> JTokenType.Object Then
                        ' Scalar fields are kept under their own names. The object's "id" is
                        ' stored as "batchRun", and the nested batch members, including its "id",
                        ' are stored under their own names; that "id" becomes the row's key.
                        vTempHT.Add(prop.Key, CStr(prop.Value))
                    Else
                        Dim vValueObjJO As JObject = prop.Value

                        For Each vSeriesProp As KeyValuePair(Of String, JToken) In vValueObjJO
                            Dim vBatchKey As String = vSeriesProp.Key
                            If vBatchKey.Equals("id") Then
                                Dim vBatchIdstr As String = vSeriesProp.Value.ToString
                                vTempHT.Add("batchRun", vSeriesProp.Value.ToString)     'this will set the batchRun based and it will create id based on parsing (based on the value set by user) ''copied from LatestBR
                                ' GetNthIndex finds the second "-". For AB-CD-EF that is position
                                ' 5, so Substring(0, 4) gives AB-C. An id with fewer than two
                                ' dashes gives -1 and makes Substring throw
                                ' ArgumentOutOfRangeException.
                                Dim lastIndex As Integer = GetNthIndex(vBatchIdstr, "-", 2)     ''please check this logic need to remove date object (stupid one...but needed)
                                vBatchRunVal = vBatchIdstr.Substring(0, lastIndex - 1)      ''this is hack as the batchrun is fixed and set dynamic based on defaultid in dms. check the series attribute api response
                            End If
                            If vBatchKey.Equals("batch") Then
                                For Each prop1 As JProperty In vSeriesProp.Value
                                    If prop1.Name.Equals("entities") Then
                                    Else
                                        vTempHT.Add(prop1.Name, CStr(prop1.Value))
                                    End If
                                Next
                            End If
                        Next


                    End If

                Next
                If vTempHT.Count = 0 Then
                    vTempHT.Add("id", vBatchRunVal)
                End If
                If vTempHT.Count > 0 Then
                    If Not rHT.ContainsKey(vTempHT("id")) Then
                        rHT.Add(vTempHT("id"), vTempHT)
                    Else
                        rHT(vTempHT("id")) = vTempHT
                    End If

                End If


            Next
        End If
        Return rHT
    End Function

    ''' <summary>
    ''' Maps each field name in the rows to Nothing for scalar and object fields, or, for array
    ''' fields, to a table from tenor to the variable names found. A single tenor table is shared by
    ''' every array field and every row, so all array-valued names point to the same table, which
    ''' gathers tenors from all of them.
    ''' </summary>
    Public Function ParseForVarsAndData(vdsNamespace As String, vEntity As String, vsResponse As String, ByRef rError As ObreNexAPIError) As Dictionary(Of String, Hashtable)
        Dim vSeriesNames As New Dictionary(Of String, Hashtable)
        Dim token As JToken = Nothing
        Dim vItem As New Dictionary(Of String, String)

        Dim rEntityHT As Hashtable = GetNamespaceMetadata(vdsNamespace, rError)
        Dim lEntityHT As Dictionary(Of String, String) = rEntityHT(vEntity)
        Dim vIsTS As Boolean = CBool(lEntityHT("timeseries"))
        Dim vIsBatched As Boolean = CBool(lEntityHT("batched"))

        Dim vTStimeInsert As String = ""
        If vIsTS Then
            Dim lPropValue As String = lEntityHT("timeSeriesKeys")
            Dim vToken As String = Newtonsoft.Json.Linq.JToken.Parse(lPropValue).Type.ToString
            If Newtonsoft.Json.Linq.JToken.Parse(lPropValue).Type = JTokenType.Array Then
                For Each tv As String In Newtonsoft.Json.Linq.JToken.Parse(lPropValue)
                    If Not tv.Equals("id") Then
                        vTStimeInsert = tv
                    End If
                Next
            End If
        End If

        Dim keepLastVar As String = ""
        If vTStimeInsert.Length > 0 Then
            keepLastVar = vTStimeInsert
        End If

        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError = Nothing
        End Try

        If token Is Nothing OrElse token.Type <> JTokenType.Array Then
            Return vSeriesNames
        End If

        Dim vTenorList As New List(Of String)
        Dim vTenorVarsHT As New Hashtable
        Dim vRowCount As Integer = 0
        For Each jo As JObject In token
            Dim vDateValueOBJ As New DateValueObject

            For Each prop As KeyValuePair(Of String, JToken) In jo
                Dim vKey As String = prop.Key.ToString
                Dim vObj As Object = prop.Value
                Select Case prop.Value.Type
                    Case JTokenType.Array   ''collect the variables of each tenor
                        ' The variables listed for each tenor come from the array's first element,
                        ' not from that tenor's own object. For curve [{tenor 1Y, bid, ask},
                        ' {tenor 2Y, bid}], both 1Y and 2Y get [bid, ask].
                        For Each tenorObj As JObject In prop.Value
                            Dim vTenorStr As String = CStr(tenorObj("tenor"))
                            If Not vTenorList.Contains(vTenorStr) Then
                                vTenorList.Add(vTenorStr)
                            End If

                            Dim vFirstTenorJO As JObject = prop.Value(0)
                            Dim vVarList As New List(Of String)
                            If vTenorVarsHT(vTenorStr) IsNot Nothing Then
                                vVarList = vTenorVarsHT(vTenorStr)
                            End If

                            For Each vValuesProp As KeyValuePair(Of String, JToken) In vFirstTenorJO
                                Dim vKey2 As String = vValuesProp.Key.ToString
                                If Not vKey2.Equals("tenor") AndAlso vVarList IsNot Nothing AndAlso Not vVarList.Contains(vKey2) Then
                                    vVarList.Add(vKey2)
                                End If
                            Next

                            If Not vTenorVarsHT.Contains(vTenorStr) Then
                                vTenorVarsHT.Add(vTenorStr, vVarList)
                            End If
                        Next

                        If Not vSeriesNames.ContainsKey(vKey) Then
                            vSeriesNames.Add(vKey, vTenorVarsHT)
                        Else
                            vSeriesNames(vKey) = vTenorVarsHT
                        End If

                    Case JTokenType.Object
                        If Not vSeriesNames.ContainsKey(vKey) Then
                            vSeriesNames.Add(vKey, Nothing)
                        End If

                    Case Else
                        If Not vSeriesNames.ContainsKey(vKey) Then
                            vSeriesNames.Add(vKey, Nothing)
                        End If
                End Select
            Next

            vRowCount = vRowCount + 1
        Next
        Return vSeriesNames
    End Function

    ''' <summary>
    ''' Extracts one variable for one tenor from array-valued fields: lookupVars(1) is the tenor and
    ''' lookupVars(2) the variable name. A dotted field therefore needs three parts, such as
    ''' rates.1Y.mid; rates.1Y throws IndexOutOfRangeException when an array field is reached. It
    ''' fills ids and vals the same way ParseData does.
    ''' </summary>
    Public Function ParseForStructData(vdsNamespace As String, vEntity As String, vsResponse As String, ByRef vals As Object, ByRef ids As Object, ByRef rObsCount As Integer, ByRef rAddAttrs As Hashtable, ByRef rError As ObreNexAPIError, Optional lookupVars() As String = Nothing) As Boolean

        Dim vSeriesNames As New Dictionary(Of String, Hashtable)
        Dim token As JToken = Nothing
        Dim obsCount As Integer = 0
        Dim vSortHT As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Dim rEntityHT As Hashtable = GetNamespaceMetadata(vdsNamespace, rError)
        Dim lEntityHT As Dictionary(Of String, String) = rEntityHT(vEntity)
        Dim vIsTS As Boolean = CBool(lEntityHT("timeseries"))
        Dim vIsBatched As Boolean = CBool(lEntityHT("batched"))

        Dim vTStimeInsert As String = ""
        If vIsTS Then
            Dim lPropValue As String = lEntityHT("timeSeriesKeys")
            Dim vToken As String = Newtonsoft.Json.Linq.JToken.Parse(lPropValue).Type.ToString
            If Newtonsoft.Json.Linq.JToken.Parse(lPropValue).Type = JTokenType.Array Then
                For Each tv As String In Newtonsoft.Json.Linq.JToken.Parse(lPropValue)
                    If Not tv.Equals("id") Then
                        vTStimeInsert = tv
                    End If
                Next
            End If
        End If

        Dim keepLastVar As String = ""
        If vTStimeInsert.Length > 0 Then
            keepLastVar = vTStimeInsert
        End If

        Try
            token = JToken.Parse(vsResponse)
        Catch ex As Exception
            rError.errorMessage = ex.Message
        End Try

        ' As in ParseData, a reply that is not a JSON array is a read error.
        If token Is Nothing Then
            'data empty
            Return False
        Else
            If token.Type = JTokenType.Array Then
                ''For multiple series key, the series data starts with second propObj
                ''For first series key the series data starts always with first proObj
                rObsCount = 0
                For Each jo As JObject In token
                    Dim vDateValueOBJ As New DateValueObject
                    For Each prop As KeyValuePair(Of String, JToken) In jo ''each row
                        Select Case prop.Value.Type
                            Case JTokenType.Array   ''row with values..collect values and attributes
                                Dim vTenorStr As String = ""
                                For Each tenorObj As JObject In prop.Value
                                    vTenorStr = CStr(tenorObj("tenor")) ''place the tenor based lookup logic here
                                    ' Each array element's "tenor" is compared with the requested
                                    ' tenor; only a matching element supplies the value, and
                                    ' "tenor" and "varname" are stored once as extra attributes.
                                    If vTenorStr.Equals(lookupVars(1)) Then ''place the tenor based lookup logic here
                                        If Not rAddAttrs.ContainsKey("tenor") Then     ''add equiry name as additional attribute
                                            rAddAttrs.Add("tenor", vTenorStr)
                                        End If
                                        For Each vValuesProp As KeyValuePair(Of String, JToken) In tenorObj
                                            Dim vKey2 As String = vValuesProp.Key.ToString
                                            If vKey2.Equals(lookupVars(2)) Then
                                                Dim vValue As String = CStr(vValuesProp.Value)
                                                vDateValueOBJ.sValue = vValue
                                                If Not rAddAttrs.ContainsKey("varname") Then     ''add equiry name as additional attribute
                                                    rAddAttrs.Add("varname", vKey2)
                                                End If
                                            End If
                                        Next
                                    End If

                                Next

                            ' Every scalar field in a row overwrites the date, so the last scalar
                            ' field seen becomes the row's date. ReadSeries requests only the time
                            ' field and the struct field, so the time field is normally the only
                            ' scalar.
                            Case Else   ''eg for asOf
                                If prop.Value.Type <> JTokenType.Object Then

                                    Dim vValue As String = prop.Value.ToString
                                    vDateValueOBJ.sDate = vValue

                                End If
                        End Select
                    Next
                    ' Unlike ParseData, a repeated date keeps the first row's value.
                    If Not vSortHT.ContainsKey(vDateValueOBJ.sDate) Then
                        vSortHT.Add(vDateValueOBJ.sDate, vDateValueOBJ.sValue)
                    End If
                    ' rObsCount counts rows here; after the sort it is set to the number of
                    ' distinct dates, which sizes the arrays below.
                    rObsCount = rObsCount + 1    ''for testing
                Next
            Else
                rError.errorMessage = "No data returned"
                Return False
            End If

            Dim vSortedList As List(Of KeyValuePair(Of String, String)) = vSortHT.ToList()

            vSortedList.Sort(AddressOf CompareDateKeys)

            rObsCount = vSortedList.Count
            ids = New Object(rObsCount - 1) {}
            vals = New Object(rObsCount - 1) {}
            'set the array indices of r variables

            For Each vKVP As KeyValuePair(Of String, String) In vSortedList

                ids(obsCount) = vKVP.Key
                ' There is no NaN case here: when no element matched the tenor, the value stays
                ' Nothing, fails both tests and is stored as Nothing.
                If IsNumeric(vKVP.Value) Then
                    vals(obsCount) = CDbl(vKVP.Value)
                ElseIf IsDate(vKVP.Value) Then
                    vals(obsCount) = clsUtil.myCDate(vKVP.Value)
                Else
                    vals(obsCount) = vKVP.Value
                End If

                obsCount = obsCount + 1

            Next

        End If


        Return True
    End Function

    ''' <summary>
    ''' Returns the index of the n-th occurrence of subStringToFind, or -1 when there are fewer than
    ''' n. For AB-CD-EF with "-" and n = 2, the first search finds 2 and the next search from 3
    ''' finds 5. An n of 1 or less returns the first occurrence.
    ''' </summary>
    Function GetNthIndex(searchString As String, subStringToFind As String, n As Integer) As Integer
        Dim index As Integer = searchString.IndexOf(subStringToFind)
        Dim vN As Integer = 1

        While index > -1 AndAlso vN < n
            index = searchString.IndexOf(subStringToFind, index + 1)
            vN += 1
        End While
        Return index
    End Function

End Class
