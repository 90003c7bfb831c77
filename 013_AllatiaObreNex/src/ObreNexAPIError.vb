''' <summary>
''' Carries an error code and message; ObreNexDb raises the message as a COMException.
''' </summary>
Public Class ObreNexAPIError
    Public errorCode As String
    Public errorMessage As String
End Class
