''' <summary>
''' Settings shared by ObreNexDb and its reader: server, credentials, API key and reader
''' back-reference.
''' </summary>
Public Class ObreNexPrefs
    Public ServerURL As String
    Public userName As String
    Public userPswd As String
    Public apiKey As String
    Public parser As jsonResponseReader
End Class
