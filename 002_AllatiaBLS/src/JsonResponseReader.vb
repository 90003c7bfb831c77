Imports System.Runtime.InteropServices
Imports Newtonsoft.Json.Linq

''' <summary>
''' Reads BLS series for the database: runs DownloadData_Job in FrmJobProgress and maps its
''' catalog table and raw responses to the host's attributes, values and period ids.
''' </summary>
Public Class JsonResponseReader
    Private msURL As String
    Private msRegKey As String

    Public Sub New(ByVal vsURL As String, ByVal vsRegKey As String)
        msURL = vsURL
        msRegKey = vsRegKey
    End Sub

    Public Sub SetRegistrationKey(ByVal vsRegKey As String)
        msRegKey = vsRegKey
    End Sub

    ''' <summary>
    ''' Downloads every 20-year block of the listed series. Returns the table of series id to
    ''' catalog fields (with start, end, freq, last_update) and fills the raw responses. A failed
    ''' download throws the service's message as a COMException; Stop throws "cancelled".
    ''' </summary>
    Public Function DownloadSeries(ByVal seriesList As List(Of String), ByRef rResponses As List(Of JToken)) As Hashtable
        Dim coll As New Hashtable
        rResponses = New List(Of JToken)
        Dim job As New DownloadData_Job(coll, rResponses, 10, "Downloading BLS data", msURL, msRegKey, seriesList, CStr(Now.Year), Me)
        Dim frm As New FrmJobProgress(job)
        Dim result = frm.ShowDialog()
        If job.GetErrorMsg().Length > 0 Then
            Throw New COMException(job.GetErrorMsg(), -2147220491)
        End If
        If result = DialogResult.Cancel Then
            Throw New COMException("", -2147220090)
        End If
        Return coll
    End Function

    ''' <summary>
    ''' Attributes of one series from the downloaded table: the catalog fields, the series
    ''' title as description, and start/end/last_update as period ids.
    ''' </summary>
    Public Function GetSeriesAttributes(ByVal seriesId As String, ByVal coll As Hashtable) As Hashtable
        Dim entry As Hashtable = coll(seriesId)
        If entry Is Nothing OrElse entry("hasData") <> "True" Then
            Dim msg As String = If(entry Is Nothing, Nothing, If(entry("error"), entry("message")))
            Throw New COMException(If(msg, "BLS does not return any data for " & seriesId), -2147220491)
        End If
        Dim attrs As New Hashtable
        For Each de As DictionaryEntry In entry
            Select Case CStr(de.Key)
                Case "obs", "hasData", "message", "error"
                Case "start", "end", "last_update"
                    attrs(de.Key) = ToPeriodId(Left(de.Value, 4), Mid(de.Value, 5))
                Case Else
                    attrs(de.Key) = de.Value
            End Select
        Next
        attrs("description") = entry("series_title")
        Return attrs
    End Function

    Public Sub ReadSeries(ByVal seriesId As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object)
        Dim responses As List(Of JToken) = Nothing
        Dim coll = DownloadSeries(New List(Of String) From {seriesId}, responses)
        ConvertHT_2_ObjectArray(attr, GetSeriesAttributes(seriesId, coll))

        ' Blocks arrive newest first and each block lists its observations newest first.
        Dim obs As New SortedDictionary(Of String, String)(StringComparer.Ordinal)
        For Each response In responses
            Dim series = response("Results")("series")
            If series Is Nothing Then Continue For
            For Each s In series
                If CStr(s("seriesID")) <> seriesId Then Continue For
                For Each o In s("data")
                    Dim id = ToPeriodId(CStr(o("year")), CStr(o("period")))
                    If id IsNot Nothing Then obs(id) = CStr(o("value"))
                Next
            Next
        Next
        Dim ordered As New Dictionary(Of String, String)(obs)
        ConvertHT_2_ObjectArray(ordered, vals, ids)
    End Sub

    ''' <summary>
    ''' "2020","M03" gives "2020M03", "Q02" gives "2020Q2", "S01" gives "2020S1", "A01" gives
    ''' "2020". Annual averages (M13, Q05, S03) give Nothing.
    ''' </summary>
    Public Shared Function ToPeriodId(ByVal year As String, ByVal period As String) As String
        Dim n = CInt(Mid(period, 2))
        Select Case Left(period, 1)
            Case "M"
                Return If(n > 12, Nothing, year & "M" & n.ToString("00"))
            Case "Q"
                Return If(n > 4, Nothing, year & "Q" & n)
            Case "S"
                Return If(n > 2, Nothing, year & "S" & n)
            Case Else
                Return year
        End Select
    End Function
End Class
