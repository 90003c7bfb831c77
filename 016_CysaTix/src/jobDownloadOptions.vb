' Fetches the allowed values of every parameter of one dataset, sending one GetParameterValues GET
' request per key of the parameter list and reporting one work unit per key. Each response body is
' parsed into key-value pairs by the supplied reader. The pairs are stored in the shared hashtable
' under the upper-cased parameter name, while the raw body goes to the download cache under its
' URL. Cached bodies found before a request are also copied into the table, keyed by URL. An error
' on one parameter is recorded in msErrorMsg and the loop moves on, but cancellation or a non-OK
' status returns from the whole task without raising completion.
Imports System.Net
Imports System.IO
Imports System.Threading
Imports EViewsAllatia
Imports CysaTix.BEADatabase
Imports CysaTix.BEADatabaseMgr


Public Class jobDownloadOptions
    Inherits BaseJob

    Private msContentType As String = ""

    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As HttpStatusCode = HttpStatusCode.MultipleChoices
    Private mColl As New Hashtable
    Private mObj As New Object
    Private miWorkUnits As Integer = 1
    Private mbDownloadTaskStarted As Boolean = False

    ''' <summary>
    ''' rColl is the shared results table; rPrefs supplies the server URL and API key, and rdsInfo
    ''' the dataset name used in each request.
    ''' </summary>
    Public Sub New(ByRef rColl As Hashtable, vsJobTitle As String,
                   ParamsList As SortedList, vparser As clsJsonResponseReader,
                   ByRef rPrefs As BEAPrefs,
                   ByRef rdsInfo As DataSetInfo)
        MyBase.New(vsJobTitle)
        mColl = rColl
        mbCancelled = False

        mParamsList = ParamsList
        ' One work unit per parameter: a list with three keys reports 3.
        miWorkUnits = mParamsList.Count
        mPrefs = rPrefs
        mdsInfo = rdsInfo
        parser = vparser
    End Sub

    Private parser As clsJsonResponseReader
    Const Limit As Integer = 1000

    Private mParamsList As SortedList

    Public Overrides Sub DownloadTask(data As Object)
        Dim i As Integer = 0
        Dim wiCurrentWorkUnit As Integer
        SyncLock mObj
            mbDownloadTaskStarted = True
        End SyncLock

        wiCurrentWorkUnit = 0

        ' SortedList yields its keys in sorted order, so the requests go out in that order.
        For Each oItem In mParamsList.Keys
            Dim sUrl As String
            Dim ParamValues As New List(Of KeyValuePair(Of String, String))
            Dim dskey As String

            ' The dataset and parameter names are escaped so that an & or = inside them cannot
            ' break the query. For a parameter named Frequency, the URL ends with
            ' &ParameterName=Frequency&resultformat=json.
            sUrl = mPrefs.ServerURL + "?UserID=" + mPrefs.APIKey + "&method=GetParameterValues" +
                    "&datasetname=" + Uri.EscapeDataString(mdsInfo.dsName) + "&ParameterName=" & Uri.EscapeDataString(CStr(oItem)) & "&resultformat=json"

            wiCurrentWorkUnit += 1

            i += 1

            Dim sCacheFileContents As String = ""
            Dim sCacheFileContentType As String = ""
            ' The cached body is stored under the URL key, separate from the upper-cased name key
            ' used for parsed values below, so the table can hold both for one parameter.
            If clsDownloadCache.GetContent(sUrl, sCacheFileContents) Then
                If sCacheFileContentType IsNot Nothing Then
                    sCacheFileContentType = clsDownloadCache.GetContentType(sUrl)
                    If Not mColl.ContainsKey(sUrl) Then
                        mColl.Add(sUrl, sCacheFileContents)
                    End If
                End If
            End If
            ' This Try sits inside the loop, so an exception on one parameter is recorded and the
            ' next parameter is still processed.
            Try

                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                Dim request As System.Net.HttpWebRequest = Nothing
                Dim response As System.Net.WebResponse = Nothing

                Try

                    Dim uri As New Uri(sUrl)

                    Dim idx As Integer = InStr(sUrl, "?")
                    Dim idxFmt As Integer = InStr(sUrl, "format=json", CompareMethod.Text)

                    request = DirectCast(WebRequest.Create(New Uri(sUrl)), HttpWebRequest)

                    ' The question mark comes from the URL built above, so index 1 exists here; a
                    ' pair without an equals sign would still throw and be caught below.
                    Dim scol As String() = sUrl.Split("?")(1).Split("&")

                    Dim list As Hashtable = New Hashtable

                    For Each s In scol

                        Dim col1 As String() = s.Split("=")
                        list(col1(0)) = col1(1)
                    Next
                    RaiseUpdateProgress()
                    RaiseChangeProgressText("Getting results...")
                    request.ContentType = "application/x-www-form-urlencoded"
                    request.Method = "GET"
                    request.KeepAlive = False

                    response = request.GetResponse()

                    If mbCancelled Then
                        Exit Sub
                    End If

                    ' Unlike a thrown error, this returns from the whole task: the remaining
                    ' parameters are skipped and RaiseJobCompleted is not raised, though Finally
                    ' still closes the response.
                    If DirectCast(response, HttpWebResponse).StatusCode <> HttpStatusCode.OK Then
                        msErrorMsg = "Could not get response object"
                        Exit Sub
                    End If
                    If response Is Nothing Then
                        msErrorMsg = "Could not get response object"
                        Exit Sub
                    End If

                    Dim stream As Stream = response.GetResponseStream()
                    Dim reader As StreamReader = New StreamReader(stream)
                    Dim retVal As String = reader.ReadToEnd

                    msContents = retVal

                    reader.Close()
                    msContentType = DirectCast(response, HttpWebResponse).ContentType

                    ' Parse JSON response
                    Dim wResponseInfo As APIErrorInfo = Nothing

                    ' The reader fills ParamValues and may set wResponseInfo; a non-Nothing value
                    ' is taken as an API error below.
                    ParamValues = parser.ParseParameterValues(msContents, wResponseInfo, True)

                    ' The error text is recorded, but the parsed list is still stored and cached.
                    If Not wResponseInfo Is Nothing Then
                        msErrorMsg = wResponseInfo.errorDetailDescr
                    End If

                    ' Upper-casing makes the key independent of case: frequency and Frequency both
                    ' map to FREQUENCY, and only the first value added under it is kept.
                    dskey = oItem.ToString.ToUpper
                    If Not mColl.ContainsKey(dskey) Then
                        mColl.Add(dskey, ParamValues)
                    End If

                    clsDownloadCache.AddFile(sUrl, msContents, msContentType)

                    If mbCancelled Then
                        Exit Sub
                    End If
                Catch wwe As WebException
                    If Not wwe.Response Is Nothing Then
                        msErrorMsg = DirectCast(wwe.Response, HttpWebResponse).StatusDescription
                        wwe.Response.Close()
                    Else
                        msErrorMsg = wwe.Message
                    End If
                Finally
                    request = Nothing
                    If Not response Is Nothing Then
                        response.Close()
                        response = Nothing
                    End If
                End Try
            Catch tae As System.Threading.ThreadAbortException
            Catch ex As Exception
                ' msErrorMsg holds a single message, so a later failing parameter overwrites an
                ' earlier one.
                msErrorMsg = ex.Message
            End Try

        Next
        RaiseJobCompleted()
    End Sub


    Public Overrides Function GetWorkUnits() As Integer
        Return miWorkUnits
    End Function

    ''' <summary>
    ''' Public, unlike the other fields; its server URL and API key go into every request URL.
    ''' </summary>
    Public mPrefs As BEADatabaseMgr.BEAPrefs
    Private mdsInfo As DataSetInfo

End Class
