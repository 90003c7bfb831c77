''' <summary>
''' One market entry as the reader lists it: mktSymbol is the id (symbol with its data type and
''' frequency suffix), mktType the market tab it was listed for.
''' </summary>
Public Class marketInfo
    Public mktFrequency As String
    Public mktType As String
    Public mktSymbol As String
    Public mktTicker As String
    Public mktData As String
    Public mktCountry As String
    Public mktGroup As String
    Public mktName As String
    Public mktUnit As String
End Class
