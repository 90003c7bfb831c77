Imports System.Runtime.InteropServices
Imports EViewsAllatia
Imports Newtonsoft.Json.Linq

''' <summary>
''' Read-only database over the BLS web service. The write, copy, rename and delete members are
''' left empty, and the manager's attributes string declares the database read-only.
''' </summary>
Public Class BLSWebServerDb
    Implements EViewsAllatia.IDatabase

    ''' <summary>
    ''' Kept from the constructor. Every read and browse request goes through parser instead.
    ''' </summary>
    Private manager As BlsServerDbMgr
    ''' <summary>
    ''' Holds the endpoint URL built in the constructor and the registration key. ReadObject,
    ''' ReadObjectAttributes and SearchByBrowser all download through it.
    ''' </summary>
    Private parser As JsonResponseReader

    ' Enumerator over the series picked in SearchByBrowser
    Private searchEnumerator As IDictionaryEnumerator = Nothing

    ''' <summary>
    ''' username carries the registration key. A server without a scheme gets https://, and
    ''' an empty one the manager's default.
    ''' </summary>
    Public Sub New(ByVal mgr As BlsServerDbMgr, ByVal databaseId As String, ByVal server As String, ByVal username As String, ByVal password As String)
        manager = mgr
        ' Len returns 0 for Nothing as well as for an empty string, so both fall back to the fixed
        ' host before Contains runs on the value.
        If Len(server) = 0 Then server = "api.bls.gov"
        If Not server.Contains("://") Then server = "https://" & server
        parser = New JsonResponseReader(server.TrimEnd("/"c) & "/publicAPI/v2/timeseries/data/", username)
    End Sub

    ''' <summary>
    ''' Replaces only the key sent with later downloads; the URL fixed in the constructor stays as
    ''' it is.
    ''' </summary>
    Public Sub UpdateRegistrationKey(ByVal newKey As String)
        parser.SetRegistrationKey(newKey)
    End Sub

    Public Sub BeginWrite(ByVal label As String) Implements EViewsAllatia.IDatabase.BeginWrite
    End Sub
    Public Sub Close() Implements EViewsAllatia.IDatabase.Close
    End Sub
    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional ByVal overwrite As Boolean = False) Implements EViewsAllatia.IDatabase.CopyObject
    End Sub
    Public Sub DeleteObject(ByVal objectId As String) Implements EViewsAllatia.IDatabase.DeleteObject
    End Sub
    Public Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object Implements EViewsAllatia.IDatabase.DoCommand
        Return Nothing
    End Function
    Public Sub EndWrite(ByVal reserved As Integer) Implements EViewsAllatia.IDatabase.EndWrite
    End Sub
    Public Function GetAttributes() As Object Implements EViewsAllatia.IDatabase.GetAttributes
        Return Nothing
    End Function
    Public Function GetCommandIds() As Object Implements EViewsAllatia.IDatabase.GetCommandIds
        Return Nothing
    End Function
    Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String, ByRef scanForCustom As Boolean) Implements EViewsAllatia.IDatabase.ListObjectAttributes
    End Sub

    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObject
        ' The id is upper-cased because the reader looks it up in a case-sensitive Hashtable and
        ' compares it to each response's seriesID with a case-sensitive <>. The browse dialog also
        ' returns upper-cased ids.
        parser.ReadSeries(UCase(objectId), attr, vals, ids)
    End Sub

    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) Implements EViewsAllatia.IDatabase.ReadObjectAttributes
        Dim vals As Object = Nothing, ids As Object = Nothing
        ' The reader always fills values and ids too, so reading only the attributes still
        ' downloads the whole history. The two locals just receive data that is then dropped.
        parser.ReadSeries(UCase(objectId), attr, vals, ids)
    End Sub

    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObjects
    End Sub
    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) Implements EViewsAllatia.IDatabase.RenameObject
    End Sub

    Public Sub SearchAbort() Implements EViewsAllatia.IDatabase.SearchAbort
        ' With the enumerator gone, the next SearchNext returns False.
        searchEnumerator = Nothing
    End Sub

    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) Implements EViewsAllatia.IDatabase.SearchByAttributes
        ' The enumerator is cleared before throwing, so a SearchNext after this failed search
        ' cannot replay an earlier browse result.
        searchEnumerator = Nothing
        Throw New COMException("BLS does not support wildcard searches.", -2147219387)
    End Sub

    ''' <summary>
    ''' Modal dialog for BLS series ids. On OK their catalog is downloaded and becomes the result
    ''' set that SearchNext walks; Cancel tells the host to abort.
    ''' </summary>
    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsAllatia.IDatabase.SearchByBrowser
        Using dlg As New frmEnterSeriesIds
        ' Any result other than OK, including closing the window, throws instead of returning. The
        ' host therefore gets an error code, not an empty result set.
        If dlg.ShowDialog() <> DialogResult.OK Then
            Throw New COMException("", -2147220090)
        End If
        Dim responses As List(Of JToken) = Nothing
        ' One download covers every id entered. Only the catalog table coll is used here; the raw
        ' responses are ignored.
        Dim coll = parser.DownloadSeries(dlg.SeriesIds, responses)
        Dim selected As New Hashtable
        ' The dialog's ids are already upper-cased and de-duplicated. If any id has no data,
        ' GetSeriesAttributes throws, which ends the whole browse before searchEnumerator is
        ' reassigned.
        For Each id In dlg.SeriesIds
            selected(id) = parser.GetSeriesAttributes(id, coll)
        Next
        ' Hashtable order is not the order the ids were typed in, so SearchNext hands the series
        ' back in hash order.
        searchEnumerator = selected.GetEnumerator()
        End Using
        ' Results reach the host through SearchNext, not through this return value.
        Return Nothing
    End Function

    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsAllatia.IDatabase.SearchNext
        ' The IsNot test keeps MoveNext from being called on Nothing. Once the last entry is
        ' passed, MoveNext returns False and the Else branch runs.
        If searchEnumerator IsNot Nothing AndAlso searchEnumerator.MoveNext() Then
            objectId = CStr(searchEnumerator.Key)
            ' Each value is the Hashtable built by GetSeriesAttributes. A key it lacks reads as
            ' Nothing and is stored that way in the array.
            Dim valueHash As Hashtable = searchEnumerator.Value
            ' New Object(4, 1) is a 5 by 2 array: row k holds an attribute name in column 0 and
            ' its value in column 1.
            attr = New Object(4, 1) {}
            attr(0, 0) = "description"
            attr(0, 1) = valueHash("description")
            attr(1, 0) = "freq"
            attr(1, 1) = valueHash("freq")
            attr(2, 0) = "start"
            attr(2, 1) = valueHash("start")
            attr(3, 0) = "end"
            attr(3, 1) = valueHash("end")
            attr(4, 0) = "last_update"
            attr(4, 1) = valueHash("last_update")
            Return True
        Else
            ' Clearing on exhaustion makes every further call return False straight away.
            searchEnumerator = Nothing
            Return False
        End If
    End Function

    Public Sub SetAttributes(ByVal attr As Object) Implements EViewsAllatia.IDatabase.SetAttributes
    End Sub
    Public Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsAllatia.WriteType) Implements EViewsAllatia.IDatabase.WriteObject
    End Sub
    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsAllatia.WriteType) Implements EViewsAllatia.IDatabase.WriteObjects
    End Sub
End Class
