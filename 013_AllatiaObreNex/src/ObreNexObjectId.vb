''' <summary>
''' Holds provider code, entity name, series key and field name, each starting empty.
''' </summary>
Public Class ObreNexObjectId
    Public providerCode As String = ""
    Public entityName As String = ""
    Public seriesKey As String = ""
    Public fieldName As String = ""
End Class
