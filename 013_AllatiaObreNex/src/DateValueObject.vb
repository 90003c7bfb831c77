''' <summary>
''' Pairs a date string with a value string; both start as Nothing.
''' </summary>
Public Class DateValueObject
    Public sDate As String
    Public sValue As String
End Class
