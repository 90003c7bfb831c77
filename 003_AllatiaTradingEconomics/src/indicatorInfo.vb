''' <summary>
''' One indicator entry as the reader lists it: the id (symbol with its data type and frequency
''' suffix) and the fields of the service's indicator record that the search panel shows.
''' </summary>
Public Class indicatorInfo
    Public HistoricalDataSymbol As String
    Public Category As String
    Public Title As String
    Public Source As String
    Public Frequency As String
    Public Country As String
    Public LatestValueDate As String
    Public CategoryGroup As String
    Public Adjustment As String
    Public ObsDataType As String
    Public CreateDate As String
End Class
