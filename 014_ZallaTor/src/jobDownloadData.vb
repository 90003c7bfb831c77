''' <summary>
''' The data job that ReadSeries runs: fetches each slice URL with the key in the token header and
''' stores the response text in rColl under that URL, as jobDownloadLocationData does.
''' </summary>
Public Class jobDownloadData
    Inherits jobDownloadLocationData

    Public Sub New(ByRef rColl As Hashtable, workUnits As Integer, vsJobTitle As String, vurlList As List(Of String), vRegistrationKey As String, vparser As clsJsonResponseReader)
        MyBase.New(rColl, workUnits, vsJobTitle, vurlList, "", "data", vRegistrationKey, vparser)
    End Sub
End Class
