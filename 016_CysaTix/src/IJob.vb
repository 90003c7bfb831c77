''' <summary>
''' A download job that a progress form or a reader runs on a worker thread.
''' </summary>
Public Interface IJob
    Sub DownloadTask(data As Object)
    Function GetWorkUnits() As Integer
    Function GetTitle() As String
    Function GetErrorMsg() As String
End Interface
