''' <summary>
''' Base of the download jobs. A job reports through the four events; FrmJobProgress handles them
''' and closes on JobCompleted. The error text stays empty on success.
''' </summary>
Public MustInherit Class BaseJob
    Implements IJob

    Protected mbCancelled As Boolean
    Protected msErrorMsg As String = ""
    Private msTitle As String

    Public Event ChangeProgressText(vsText As String)
    Public Event JobCompleted()
    Public Event ResetProgress(viWorkUnits As Integer)
    Public Event UpdateProgress()

    Public Sub New(vsJobTitle As String)
        msTitle = vsJobTitle
    End Sub

    Public MustOverride Sub DownloadTask(data As Object) Implements IJob.DownloadTask
    Public MustOverride Function GetWorkUnits() As Integer Implements IJob.GetWorkUnits

    Public Function GetTitle() As String Implements IJob.GetTitle
        Return msTitle
    End Function

    Public Function GetErrorMsg() As String Implements IJob.GetErrorMsg
        Return msErrorMsg
    End Function

    Protected Sub RaiseChangeProgressText(vsText As String)
        RaiseEvent ChangeProgressText(vsText)
    End Sub

    Protected Sub RaiseJobCompleted()
        RaiseEvent JobCompleted()
    End Sub

    Protected Sub RaiseResetProgress(viWorkUnits As Integer)
        RaiseEvent ResetProgress(viWorkUnits)
    End Sub

    Protected Sub RaiseUpdateProgress()
        RaiseEvent UpdateProgress()
    End Sub
End Class
