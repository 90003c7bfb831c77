''' <summary>
''' Holds provider, dataset and series codes; only seriesName starts non-null, as an empty string.
''' </summary>
Public Class DBNomicsObjectId

    Public providerCode As String
    Public datasetCode As String
    Public seriesCode As String
    Public seriesName As String = ""

End Class
