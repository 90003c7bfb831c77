''' <summary>
''' One instance exists per opened database and is shared with the browse control and its screens.
''' DBnomics is open, so there is no key or sign-in: only the server and the reader.
''' </summary>
Public Class DBNomicsPrefs
    Public ServerURL As String
    Public parser As jsonResponseReader
End Class
