Imports Newtonsoft.Json

Public Class jsondataRequest
    Public Property seriesid As List(Of String)
    Public Property registrationkey As String
    Public Property catalog As Boolean
    Public Property startyear As String
    Public Property endyear As String
    Public Const totalYearsOfData As Integer = 20

    Public Sub New(ByVal regKey As String, ByVal endyr As String)
        seriesid = New List(Of String)
        registrationkey = regKey
        catalog = True
        endyear = endyr 'The API returns up to 20 years of data and year range is inclusive on both ends.
        ' For endyr "2023", startyear is "2004", since 2004 through 2023 inclusive is 20 years. A
        ' non-numeric endyr throws here.
        Dim startyr = CInt(CDbl(endyr) - totalYearsOfData + 1)
        startyear = startyr.ToString
    End Sub
End Class
