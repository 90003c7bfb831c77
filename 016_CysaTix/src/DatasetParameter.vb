''' <summary>
''' Plain record for one dataset parameter, with flags held as strings and two defaults empty.
''' </summary>
Public Class DatasetParameter
    Public parameterName As String
    Public parameterDataType As String
    Public parameterDescription As String
    Public parameterIsRequiredFlag As String
    Public parameterDefaultValue As String = ""
    Public multipleAcceptedFlag As String
    Public paramAllVal As String = ""
End Class
