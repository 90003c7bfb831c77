''' <summary>
''' Plain records for one series and one category, each with a location and parent index defaulting
''' to -1, plus descriptive text.
''' </summary>
Public Class EiaSeriesInfo
    Public location As Long = -1
    Public parent As Integer = -1
    Public description As String
    Public freq As String
    Public startText As String
    Public endText As String
    Public lastUpdate As Date
End Class

Public Class EiaCategoryInfo
    Public location As Long = -1
    Public parent As Integer = -1
    Public description As String
    Public notes As String
End Class
