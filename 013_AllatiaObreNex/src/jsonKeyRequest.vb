''' <summary>
''' Carries a username and password, both set by the constructor from its two arguments.
''' </summary>
Public Class jsonKeyRequest
    Public Property username() As String
    Public Property password() As String
    Sub New(user As String, userPassword As String)
        username = user
        password = userPassword
    End Sub
End Class
