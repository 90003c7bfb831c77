''' <summary>
''' Holds a dataset's description, name and namespace as plain strings.
''' </summary>
Public Class ObreNexDataset
    Public dsdescription As String
    Public dsname As String
    Public dsnamespace As String
End Class
