' Holds four error text fields, each empty until a failed read fills them.
Imports EViewsAllatia
Imports Newtonsoft.Json.Linq

Public Class APIErrorInfo
    Public errorDescription As String = ""
    Public errorCode As String = ""
    Public errorDetailDescr As String = ""
    Public errorAdditionalDetail As String = ""
End Class
