''' <summary>
''' Holder for the server address, API key, last provider ID and shared reader.
''' </summary>
Public Class TradingEconomicsPrefs
    Public ServerURL As String
    Public LastproviderID As String
    Public parser As jsonResponseReader
    Public APIKey As String
End Class
