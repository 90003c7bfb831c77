''' <summary>
''' Keeps downloaded text in a process-wide Hashtable keyed by URL, shared by every caller. AddFile
''' replaces any existing entry and stamps it with the current time. GetContent reports a hit only
''' while the entry is under five elapsed whole minutes old: an entry 4 minutes 59 seconds old is
''' returned, while one 5 minutes old is removed and reported as a miss. GetContentType never checks
''' age.
''' </summary>
Public Class clsDownloadCache
    Private Structure CacheItem
        Dim lastdownloaded As Date
        Dim contenttype As String
        Dim contents As String
    End Structure
    Private Shared mhtList As Hashtable = New Hashtable()

    Public Shared Sub AddFile(ByVal vsURL As String, ByVal vsContent As String, ByVal vsContentType As String)
        If mhtList.ContainsKey(vsURL) Then mhtList.Remove(vsURL)
        Dim tfNew As CacheItem
        tfNew.contents = vsContent
        tfNew.lastdownloaded = Now
        tfNew.contenttype = vsContentType
        mhtList.Add(vsURL, tfNew)
    End Sub

    Public Shared Function GetContent(ByVal vsURL As String, ByRef rsContent As String) As Boolean
        If Not mhtList.ContainsKey(vsURL) Then Return False
        Dim tfItem As CacheItem = mhtList(vsURL)
        Dim nMinutes As Long = DateDiff(DateInterval.Minute, tfItem.lastdownloaded, Now())
        If nMinutes >= 5 Then
            mhtList.Remove(vsURL)
            Return False
        Else
            rsContent = tfItem.contents
            Return True
        End If
    End Function

    Public Shared Function GetContentType(ByVal vsURL As String) As String
        If Not mhtList.ContainsKey(vsURL) Then Return Nothing
        Dim ci As CacheItem = mhtList(vsURL)
        Return ci.contenttype
    End Function
End Class
