' Modal wait dialog that fetches a URL's text on a background thread while animating dots in its
' label. The constructor stores the URL, and Load starts DownloadTask1 with a 400 ms timer. The
' thread writes the status code, content, content type or error message into fields. The timer
' polls the thread and sets DialogResult to OK, or to No when an error message exists, which
' closes the form when shown with ShowDialog. Cancel aborts the thread and returns Cancel; callers
' then read results through the getters.
Option Strict On

Imports System.Windows.Forms
Imports System.Net
Imports System.Threading

Public Class frmWait

	Private miDotCnt As Integer = 0
	Private mdLastEvent As DateTime
	Public mbCancelled As Boolean
	Private msMsg As String = ""
	Private msURL As String = ""
	Private msErrorMsg As String = ""
	Private msContentType As String = ""
	Private mThrd As Threading.Thread
	Private msContents As String = ""
	''' <summary>
	''' Starts at a value other than OK, so GetResponseCode reports OK only when a response actually
	''' returned it.
	''' </summary>
	Private mStatusCode As HttpStatusCode = HttpStatusCode.MultipleChoices
	Private mbDownloadTaskStarted As Boolean = False
	''' <summary>
	''' Lock object guarding mbDownloadTaskStarted between the download thread and the timer.
	''' </summary>
	Private mObj As Object = New Object
	''' <summary>
	''' Passed as the thread's Start argument; DownloadTask1 reads surl back from it.
	''' </summary>
	Dim downloadData As DownloadInputData = New DownloadInputData()


	Sub New(vsMsg As String, vsURL As String)
		InitializeComponent()

		miDotCnt = 0
		' A date far in the past makes the first tick with a running thread add a dot at once.
		mdLastEvent = #1/1/1999#
		mbCancelled = False
		msMsg = "Getting " & vsMsg
		downloadData.surl = vsURL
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


	Private Sub frmWait_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		Me.Cursor = Cursors.WaitCursor
		If msMsg.Length > 0 Then
			Me.Label1.Text = msMsg
		End If
		mbDownloadTaskStarted = False
		'threading
		mThrd = New System.Threading.Thread(AddressOf DownloadTask1)
		mThrd.IsBackground = True ' so that it doesn't block closing the form
		mThrd.Start(downloadData)
		TimerProgress.Interval = 400
		TimerProgress.Enabled = True


	End Sub

	Sub DownloadTask1(data As Object)

		SyncLock mObj
			mbDownloadTaskStarted = True
		End SyncLock


		Dim sURL = CType(data, DownloadInputData).surl

		Try

			Dim response As WebResponse = Nothing

			' Sets TLS 1.2 for the whole process, not only this request.
			System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
			Dim reqFTP As HttpWebRequest = CType(HttpWebRequest.Create(New Uri(sURL)), HttpWebRequest)
			Try
				reqFTP.Method = "GET"
				reqFTP.KeepAlive = False
				response = reqFTP.GetResponse
				mStatusCode = CType(response, HttpWebResponse).StatusCode

				' A non-OK status that did not throw leaves the content empty and sets an error,
				' so the timer returns No.
				If CType(response, HttpWebResponse).StatusCode <> HttpStatusCode.OK Then
					msErrorMsg = "Could not get response object"
					Return
				End If


				If response Is Nothing Then
					msErrorMsg = "Could not get response object"
					Return
				End If

				Dim responseStream As System.IO.Stream = response.GetResponseStream
				Dim responseStreamReader = New System.IO.StreamReader(responseStream)
				Dim sContents As String = responseStreamReader.ReadToEnd()
				msContents = sContents
				responseStreamReader.Close()
				msContentType = CType(response, HttpWebResponse).ContentType

			Catch webex As System.Net.WebException
				' HTTP error statuses carry a response, so its code and description are kept;
				' failures without one keep only the exception message.
				If Not webex.Response Is Nothing Then
					mStatusCode = CType(webex.Response, HttpWebResponse).StatusCode
					msErrorMsg = CType(webex.Response, HttpWebResponse).StatusDescription
					webex.Response.Close()
				Else
					msErrorMsg = webex.Message
				End If

			Finally
				'close connection objects
				reqFTP = Nothing
				If Not response Is Nothing Then
					response.Close()
					response = Nothing
				End If

			End Try

		Catch threadex As Threading.ThreadAbortException
			' do nothing, ending thread is ok
		Catch ex As Exception
			' A thread abort from Cancel is swallowed above; any other failure becomes the error
			' that makes the timer return No.
			msErrorMsg = ex.Message
		End Try

	End Sub

	Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
		'Cancel the show operation and the form. Stop the thread

		TimerProgress.Enabled = False
		Me.cmdCancel.Enabled = False
		mbCancelled = True

		Label1.Text = "Cancelling..."

		If mThrd.IsAlive Then
			' abort the thread 
			mThrd.Abort()

		End If
		' Setting Cancel before hiding lets the ShowDialog caller tell a cancel from a finished
		' download.
		Me.DialogResult = Global.System.Windows.Forms.DialogResult.Cancel
		Me.Hide()
	End Sub

	Private Sub TimerProgress_Tick(sender As Object, e As EventArgs) Handles TimerProgress.Tick
		Dim sPrevLbl As String

		SyncLock mObj
			' Skips ticks until the worker has signalled that it is running.
			If (Not mbDownloadTaskStarted) Then
				Return
			End If
		End SyncLock
		If Not mThrd.IsAlive Then
			If (msErrorMsg.Length > 0) Then
				' The timer is stopped only on error; on success, setting OK closes the modal
				' form.
				DialogResult = DialogResult.No
				TimerProgress.Enabled = False
			Else
				DialogResult = DialogResult.OK
			End If
		Else
			If Not mbCancelled Then
				' Ticks come every 400 ms, but dots change at most once per second, cycling 1, 2,
				' 3, 1.
				If DateDiff(DateInterval.Second, mdLastEvent, Now) >= 1 Then
					mdLastEvent = Now
					miDotCnt += 1
					If miDotCnt = 4 Then miDotCnt = 1

					sPrevLbl = Label1.Text
					' Strips all trailing dots before adding miDotCnt of them; for example,
					' "Getting data..." with a count of 1 becomes "Getting data.".
					Do While sPrevLbl.EndsWith(".")
						sPrevLbl = Mid(sPrevLbl, 1, sPrevLbl.Length - 1)
					Loop

					For i = 1 To miDotCnt
						sPrevLbl &= "."
					Next
					Me.Label1.Text = sPrevLbl
				End If
			End If
		End If
	End Sub

End Class

#If False Then ' Built once, in 016 (CysaTix.DownloadInputData), which this part references.
Public Class DownloadInputData
	Public surl As String
End Class
#End If
