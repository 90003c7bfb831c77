''' <summary>
''' Request settings whose constructor stores the registration key and sets catalog to True, leaving
''' the series list empty and both years unset.
''' </summary>
Public Class jsondataRequest
    Public Property seriesid As New List(Of String)
    Public Property registrationkey As String
    Public Property catalog As Boolean
    Public Property startyear As String
    Public Property endyear As String

    Public Const totalYearsOfData As Integer = 20
    Public Sub New(regKey As String)

        registrationkey = regKey
        catalog = True
    End Sub

End Class
