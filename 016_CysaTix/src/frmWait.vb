' Runs one HTTP GET inside a modal wait dialog. The load handler starts a background thread that
' fetches the URL, sending the registration key as a request header, and stores the status code,
' body, content type and any error message in fields. A 400 ms timer waits until that thread has
' started. It then animates trailing dots in the label while the thread runs and, once it ends,
' sets DialogResult to OK, or to No if an error message was recorded. Callers read the results
' through the getters after the dialog returns.
Imports System.IO
Imports System.Net
Imports System.Threading

Public Class frmWait
    Inherits System.Windows.Forms.Form


    Private miDotCnt As Integer = 0
    Private mdLastEvent As Date

    Public mbCancelled As Boolean
    Private msMsg As String = ""
    Private msURL As String = ""
    Private msErrorMsg As String = ""
    Private msContentType As String = ""
    Private mThrd As Threading.Thread
    Private msContents As String = ""
    ''' <summary>
    ''' Starts as a value other than OK, so a caller that reads it before any response arrives does
    ''' not see success.
    ''' </summary>
    Private mStatusCode As HttpStatusCode = HttpStatusCode.MultipleChoices
    Private mbDownloadTaskStarted As Boolean = False

    ''' <summary>
    ''' Lock object that guards only mbDownloadTaskStarted, which the worker and the timer share.
    ''' </summary>
    Private mObj As New Object
    Private downloadData As New DownloadInputData
    ''' <summary>
    ''' The request header that carries the registration key; a service that takes its key under
    ''' another header name sets it before the dialog is shown.
    ''' </summary>
    Public KeyHeader As String = "token"
    Public Sub New(ByVal vsMsg As String, ByVal vsURL As String, ByVal registrationKey As String)
        ' This call is required by the Windows Form Designer.  
        InitializeComponent()
        miDotCnt = 0
        ' A date far in the past makes the first tick's one-second check pass at once, so the dots
        ' start right away.
        mdLastEvent = #1/1/1999#
        mbCancelled = False
        msMsg = "Getting " & vsMsg

        ' Add any initialization after the InitializeComponent() call.
        downloadData.surl = vsURL
        downloadData.vRegKey = registrationKey
    End Sub
    Public Function GetErrorMsg() As String
        Return msErrorMsg
    End Function
    Public Function GetContentType() As String
        Return msContentType
    End Function
    Public Function GetContent() As String
        Return msContents
    End Function
    Public Function GetResponseCode() As HttpStatusCode
        Return mStatusCode
    End Function

    Private Sub frmWait_Load( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
            ) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        If msMsg.Length > 0 Then
            Me.Label1.Text = msMsg
        End If
        mbDownloadTaskStarted = False
        mThrd = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf DownloadTask1))
        mThrd.IsBackground = True
        ' The input object carries the URL and key to the worker thread.
        mThrd.Start(downloadData)

        TimerProgress.Interval = 400
        TimerProgress.Enabled = True
    End Sub

    Public Sub DownloadTask1(ByVal data As Object)
        Dim separator As String = "?"
        SyncLock mObj
            ' Until this flag is set the timer ignores its ticks, so it cannot judge the outcome
            ' before the task has begun.
            mbDownloadTaskStarted = True
        End SyncLock

        Dim In1 As DownloadInputData = CType(data, DownloadInputData)

        Dim surl As String = In1.surl
        ' When Cancel aborts the thread, the outer handler catches the abort, so it is not stored
        ' as an error message.
        Try
            Dim request As WebRequest = Nothing
            Dim response As WebResponse = Nothing

            ' This sets the protocol for the whole process, not just this request, because
            ' ServicePointManager is shared.
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Try
                ' A malformed URL throws here and reaches the outer handler, which stores the
                ' exception's message.
                Dim uri As New Uri(surl)
                If InStr(surl, "?") > 0 Then
                    separator = "&"
                End If
                Dim Format As String = ""
                If InStr(surl, "format=json", CompareMethod.Text) = 0 Then
                    Format = "format=json&"
                End If

                request = WebRequest.Create(surl)
                Dim vRegKey As String = In1.vRegKey

                request.ContentType = "application/x-www-form-urlencoded"
                request.Method = "GET"
                ' The header name comes from KeyHeader, which the caller can change before showing
                ' the form.
                request.Headers(KeyHeader) = In1.vRegKey

                ' HttpWebRequest throws WebException for error statuses such as 404, so those go
                ' to the catch below rather than to the status check.
                response = request.GetResponse()
                mStatusCode = CType(response, HttpWebResponse).StatusCode

                ' Any other success code, such as 204, is still recorded in mStatusCode but is
                ' treated as an error, and the content stays empty.
                If CType(response, HttpWebResponse).StatusCode <> HttpStatusCode.OK Then
                    msErrorMsg = "Could not get response object"
                    Exit Sub
                End If

                If response Is Nothing Then
                    msErrorMsg = "Could not get response object"
                    Exit Sub
                End If

                Dim stream As Stream = response.GetResponseStream()
                Dim objReader As New StreamReader(stream)
                ' The whole body is read as one string, decoded as UTF-8 by StreamReader's default
                ' unless a byte order mark says otherwise.
                Dim contents As String = objReader.ReadToEnd()
                msContents = contents

                objReader.Close()

                msContentType = CType(response, HttpWebResponse).ContentType

            Catch e As WebException
                ' With no response, as in a name lookup or connection failure, only the message is
                ' available; otherwise the server's status code and description are kept.
                If e.Response Is Nothing Then
                    msErrorMsg = e.Message
                Else
                    mStatusCode = CType(e.Response, HttpWebResponse).StatusCode
                    msErrorMsg = CType(e.Response, HttpWebResponse).StatusDescription
                    e.Response.Close()
                End If
            Finally
                request = Nothing
                If Not response Is Nothing Then
                    response.Close()
                    response = Nothing
                End If
            End Try
        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            msErrorMsg = ex.Message
        Finally

        End Try

    End Sub
    Private Sub cmdCancel_Click( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
        ) Handles cmdCancel.Click
        ' The timer is stopped first so that a later tick cannot replace the Cancel result with OK
        ' or No.
        TimerProgress.Enabled = False
        cmdCancel.Enabled = False
        mbCancelled = True
        Me.Label1.Text = "Cancelling..."
        If mThrd.IsAlive Then
            mThrd.Abort()
        End If
        DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub


    Private Sub TimerProgress_Tick( _
        ByVal sender As System.Object, _
        ByVal e As System.EventArgs _
        ) Handles TimerProgress.Tick
        SyncLock mObj
            If mbDownloadTaskStarted = False Then
                Exit Sub
            End If
        End SyncLock

        If mThrd.IsAlive = False Then
            If msErrorMsg.Length > 0 Then
                ' Setting DialogResult closes a modal dialog; No tells the caller to read
                ' GetErrorMsg.
                DialogResult = DialogResult.No
                TimerProgress.Enabled = False
            Else
                DialogResult = DialogResult.OK
            End If
        Else
            If mbCancelled Then
                Exit Sub
            End If
            ' The dot count advances at most once per second, even though the timer fires every
            ' 400 ms.
            Dim val As Long = DateDiff(DateInterval.Second, mdLastEvent, Now())
            If val >= 1 Then
                mdLastEvent = Now()
                miDotCnt += 1
                ' The count cycles 1, 2, 3, 1, so the label never shows more than three dots.
                If miDotCnt = 4 Then
                    miDotCnt = 1
                End If

                Dim s As String = Label1.Text
                ' Existing dots are removed first, so "Getting data.." becomes "Getting data" and
                ' then gets the new number of dots, for example three.
                While s.EndsWith(".")
                    s = Mid(s, 1, s.Length - 1)
                End While
                For i As Integer = 1 To miDotCnt
                    s = s & "."
                Next
                Me.Label1.Text = s
            End If
        End If
    End Sub
End Class

''' <summary>
''' Of these fields, DownloadTask1 reads only surl and vRegKey.
''' </summary>
Public Class DownloadInputData
    Public surl As String
    Public vURL As String
    Public vRegKey As String
    Public lseriesList As List(Of String)
End Class
