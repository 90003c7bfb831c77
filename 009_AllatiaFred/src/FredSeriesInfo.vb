''' <summary>
''' What the parser keeps of a series, a category (also sources and releases, by id offset), a tag
''' and a tag group.
''' </summary>
Public Class FredSeriesInfo
    Public location As Long = -1
    Public parent As Integer = -1
    Public description As String
    Public freq As String
    Public startText As String
    Public endText As String
    Public lastUpdate As Date
    Public freqShort As String
    Public saShort As String
    Public unitsShort As String
End Class

Public Class FredCategoryInfo
    Public location As Long = -1
    Public parent As Integer = -1
    Public description As String
    Public link As String
End Class

Public Class FredTagInfo
    ''' <summary>
    ''' The tag group id.
    ''' </summary>
    Public parent As String
    Public description As String
    Public location As Integer
    Public popularity As Double
    Public seriesCount As Integer
End Class

Public Class FredTagGroupInfo
    Public tagGroupId As String
    Public tagGroupDescription As String
    ''' <summary>
    ''' "popularity" or "seriesCount": how TagGroupContents picks the top tags of a large group.
    ''' </summary>
    Public tagSortField As String
    Public includeTagInAddFilter As Boolean
    Public isLoaded As Boolean = False

    Public Sub New(ByVal tagGroupId As String, ByVal tagGroupDescription As String, ByVal tagSortField As String, ByVal includeTagInAddFilter As Boolean)
        Me.tagGroupId = tagGroupId
        Me.tagGroupDescription = tagGroupDescription
        Me.tagSortField = tagSortField
        Me.includeTagInAddFilter = includeTagInAddFilter
    End Sub
End Class
