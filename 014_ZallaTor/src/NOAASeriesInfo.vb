''' <summary>
''' Plain data holder for one series: its id, name, description, frequency, start and end text, and
''' server URL.
''' </summary>
Public Class NOAASeriesInfo
    Public seriesId As String
    Public seriesDescr As String
    Public seriesName As String
    Public seriesFreq As String
    Public startText As String
    Public endText As String
    Public serverUrl As String

End Class
