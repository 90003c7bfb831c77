' Downloads the contents of one URL with an HTTPS GET request and stores the response text in a
' hashtable shared with the caller, keyed by that URL. DownloadTask first copies any cached copy
' of the URL into the table. It then always sends the request, adds the fresh body if the key is
' still free, and writes the body to the download cache with its content type. Progress events are
' raised before the request and failures are kept in msErrorMsg. RaiseJobCompleted ends every run
' that is not cancelled or aborted.
Imports System.Net
Imports System.IO
Imports System.Threading
Imports CysaTix.BEADatabase
Imports EViewsAllatia
Imports Newtonsoft.Json

Public Class jobDownloadData
    Inherits BaseJob

    Private msContentType As String = ""

    Private mThrd As Thread
    Private msContents As String = ""
    Private mStatusCode As HttpStatusCode = HttpStatusCode.MultipleChoices
    ''' <summary>
    ''' Results table shared with the caller through the constructor; keys are URLs and values are
    ''' response bodies.
    ''' </summary>
    Private mColl As New Hashtable
    Private mObj As New Object
    Private miWorkUnits As Integer = 1
    Private mbDownloadTaskStarted As Boolean = False

    ''' <summary>
    ''' rColl becomes the shared results table, and workUnits is only echoed back by GetWorkUnits.
    ''' vurl must contain a query string, or DownloadTask fails at its parsing step.
    ''' </summary>
    Public Sub New(ByRef rColl As Hashtable, workUnits As Integer, vsJobTitle As String, vurl As String,
                   vparser As clsJsonResponseReader)
        MyBase.New(vsJobTitle)
        mColl = rColl
        mbCancelled = False
        miWorkUnits = workUnits
        murl = vurl
        parser = vparser
    End Sub

    Private murl As String
    Private parser As clsJsonResponseReader
    Const Limit As Integer = 1000

    Public Overrides Sub DownloadTask(data As Object)
        Dim i As Integer = 0
        Dim wiCurrentWorkUnit As Integer

        SyncLock mObj
            mbDownloadTaskStarted = True
        End SyncLock

        wiCurrentWorkUnit = 0

        Dim wSeriesBlock As String = murl

        wiCurrentWorkUnit += 1

        i += 1

        Dim sCacheFileContents As String = ""
        Dim sCacheFileContentType As String = ""
        ' The cached copy goes in first, so when both exist the cached body stays under the URL
        ' key and the later add after the download is skipped.
        If clsDownloadCache.GetContent(murl, sCacheFileContents) Then
            If sCacheFileContentType IsNot Nothing Then
                sCacheFileContentType = clsDownloadCache.GetContentType(murl)
                If Not mColl.ContainsKey(murl) Then
                    mColl.Add(murl, sCacheFileContents)
                End If
            End If
        End If
        Try

            ' Sets the protocol for the whole process through ServicePointManager, not only for
            ' this request.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            Dim request As System.Net.HttpWebRequest = Nothing
            Dim response As System.Net.WebResponse = Nothing

            Try

                Dim uri As New Uri(murl)

                Dim idx As Integer = InStr(murl, "?")
                Dim idxFmt As Integer = InStr(murl, "format=json", CompareMethod.Text)

                request = DirectCast(WebRequest.Create(New Uri(murl)), HttpWebRequest)

                ' A URL without a question mark makes index 1 fail here, and a pair without an
                ' equals sign fails below; both reach the outer Catch and become msErrorMsg.
                Dim scol As String() = murl.Split("?")(1).Split("&")

                Dim list As Hashtable = New Hashtable

                For Each s In scol

                    Dim col As String() = s.Split("=")
                    list(col(0)) = col(1)
                Next
                RaiseUpdateProgress()
                RaiseChangeProgressText("Getting results...")
                request.ContentType = "application/x-www-form-urlencoded"
                request.Method = "GET"
                request.KeepAlive = False

                ' HttpWebRequest throws WebException for error statuses such as 404 or 500, so
                ' those go to the WebException handler rather than the status check below.
                response = request.GetResponse()

                ' Returning here skips RaiseJobCompleted, though the Finally block still closes
                ' the response.
                If mbCancelled Then
                    Exit Sub
                End If

                ' Exit Try leaves the inner block, runs Finally, and still reaches
                ' RaiseJobCompleted.
                If DirectCast(response, HttpWebResponse).StatusCode <> HttpStatusCode.OK Then
                    msErrorMsg = "Could not get response object"
                    Exit Try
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


                If Not mColl.ContainsKey(murl) Then
                    mColl.Add(murl, msContents)
                End If
                clsDownloadCache.AddFile(murl, msContents, msContentType)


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
            msErrorMsg = ex.Message
        End Try
        RaiseJobCompleted()
    End Sub


    Public Overrides Function GetWorkUnits() As Integer
        Return miWorkUnits
    End Function

End Class
