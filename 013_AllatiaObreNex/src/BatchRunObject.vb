''' <summary>
''' Holds a batch run id, batch id and as-of date, each initially empty.
''' </summary>
Public Class BatchRunObject
    Public batchRunId As String = ""
    Public batchId As String = ""
    Public asOfDate As String = ""
End Class
