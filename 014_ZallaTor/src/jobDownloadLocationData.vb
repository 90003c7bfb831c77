' Fetches the body of each URL in a fixed list and stores it in a caller-supplied Hashtable keyed
' by that URL. The constructor only records the URL list, token, parser and shared table.
' DownloadTask walks the list in order. Each URL is served from clsDownloadCache when present;
' otherwise an authenticated GET fetches it and the result is added to that cache. Request errors
' are recorded in msErrorMsg, and RaiseJobCompleted fires only when the loop reaches its end.
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Net
Imports System.IO
Imports Newtonsoft.Json.Linq

Public Class jobDownloadLocationData
    Inherits BaseJob
    Private msContentType As String = ""
    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As System.Net.HttpStatusCode = HttpStatusCode.MultipleChoices
    ''' <summary>
    ''' Holds the caller's table, not a copy: the constructor replaces this New instance with rColl,
    ''' so every body written here is what the caller reads after the job.
    ''' </summary>
    Private mColl As New Hashtable
    Private mObj As New Object
    Private miWorkUnits As Integer = 1
    Private mbDownloadTaskStarted As Boolean = False
    Private _p3 As String
    Private _p4 As String
    Private murlList As List(Of String)
    Private mRegistrationKey As String
    Private parser As clsJsonResponseReader
    Private msProgress As String

    Public Sub New(ByRef rColl As Hashtable, workUnits As Integer, vsJobTitle As String, vurlList As List(Of String), locCategory As String, locname As String, vRegistrationKey As String, vparser As clsJsonResponseReader)
        MyBase.New(vsJobTitle)
        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        murlList = vurlList
        mRegistrationKey = vRegistrationKey
        parser = vparser
        ' The progress text is fixed at construction, so every URL reports the same location name.
        msProgress = "Getting results for " & locname
    End Sub

    Overrides Sub DownloadTask(data As Object)
        Dim delim As String = "?"

        Dim iTotalResults As Integer = 0

        'Set flag that task has begun.
        SyncLock mObj
            mbDownloadTaskStarted = True
        End SyncLock

        Dim i As Integer = 0
        Dim iCount As Integer = murlList.Count

        For Each aUrl In murlList
            i = i + 1
            iTotalResults = iTotalResults + 1
            ' Progress advances once per URL, before its content is known, so a URL that later
            ' fails still counts.
            Me.RaiseUpdateProgress()
            RaiseChangeProgressText(msProgress)

            Dim sUrl As String = aUrl
            Dim sContent As String = ""
            Dim sShortContent As String = ""
            Dim sContentType As String = ""
            ' On a cache hit the stored body goes straight into mColl and no request is made.
            ' Hashtable.Add throws on a key already present, so a URL listed twice raises here,
            ' outside any Try in this method.
            If clsDownloadCache.GetContent(sUrl, sContent) Then
                If sContentType IsNot Nothing Then
                    sContentType = clsDownloadCache.GetContentType(aUrl)
                    mColl.Add(aUrl, sContent)
                End If
            Else
                Try
                    Dim wRequest As WebRequest = Nothing
                    Dim wResponse As WebResponse = Nothing

                    ' This is a process-wide setting, reapplied before each request, that forces
                    ' TLS 1.2 for the connection.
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
                        ' The registration key travels as a "token" request header, not in the
                        ' query string.
                        wRequest.Headers("token") = mRegistrationKey

                        wResponse = wRequest.GetResponse
                        ' Check request for Abort/Cancel before moving on
                        If mbCancelled Then Exit Sub
                        ' We should receive a response by now
                        If Not CType(wResponse, HttpWebResponse).StatusCode = HttpStatusCode.OK Then
                            ' Leaving the Sub here skips all remaining URLs and RaiseJobCompleted;
                            ' the cancel checks leave the same way.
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
                        Me.msContents = s
                        sr.Close()

                        msContentType = CType(wResponse, HttpWebResponse).ContentType
                        ' This Add also throws for a URL already stored, and the outer Catch turns
                        ' that into msErrorMsg.
                        mColl.Add(aUrl, msContents)

                        'add file to cache
                        clsDownloadCache.AddFile(aUrl, msContents, msContentType)

                        ' Check request for Abort/Cancel before moving on
                        If mbCancelled Then Exit Sub
                    Catch ex As System.Net.WebException
                        ' An HTTP error status arrives as a WebException that carries the
                        ' response. Its status description becomes the message, and that response
                        ' is closed. The loop then continues with the next URL, so msErrorMsg
                        ' keeps only the last failure.
                        If ex.Response IsNot Nothing Then
                            msErrorMsg = CType(ex.Response, HttpWebResponse).StatusDescription
                            ex.Response.Close()
                        Else
                            msErrorMsg = ex.Message
                        End If

                    Finally
                        wRequest = Nothing
                        If wResponse IsNot Nothing Then
                            ' Closing here releases the connection whether the read succeeded or
                            ' failed.
                            wResponse.Close()
                            wResponse = Nothing
                        End If
                    End Try
                Catch threadAbort As Threading.ThreadAbortException

                Catch ex As System.Exception
                    ' Any other failure only records its message, and the For Each then moves on
                    ' to the next URL.
                    msErrorMsg = ex.Message
                    Exit Try
                Finally

                End Try
            End If
        Next

        ' Reached only when every URL was tried without an early Exit Sub.
        RaiseJobCompleted()
    End Sub

    Public Overrides Function GetWorkUnits() As Integer
        ' Returns the unit count given to the constructor, which need not equal the URL count.
        Return miWorkUnits
    End Function
End Class
