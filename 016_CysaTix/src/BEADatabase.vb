' Implements the EViews database interface as a read-only source: reads go to a JSON response
' reader bound to the shared preferences, and browsing shows a selection form whose chosen series
' are then handed out one at a time. SearchByBrowser must run before SearchNext, because
' searchEnumerator is the only state linking them and it is Nothing otherwise. SearchNext,
' SearchAbort and SearchByAttributes all clear that enumerator, so a new browse is needed after
' any of them. Read failures and refused searches become COMExceptions carrying fixed codes.
Imports System.Runtime.InteropServices
Imports EViewsAllatia

Public Class BEADatabase
    Implements EViewsAllatia.IDatabase

    Private manager As BEADatabaseMgr
    Private mPrefs As BEADatabaseMgr.BEAPrefs

    ' Parser for server responses
    Private parser As clsJsonResponseReader

    Private browserStartupCategory As Integer = -1

    ' Enumerator for keeping SearchByBrowser results
    Private searchEnumerator As IDictionaryEnumerator = Nothing

    ''' <summary>
    ''' BEAPrefs is a class, so mPrefs is the same object the manager holds. Storing the new parser
    ''' on it makes that parser reachable from anything later given these prefs, such as the browse
    ''' form created in SearchByBrowser.
    ''' </summary>
    Public Sub New(ByRef mgr As BEADatabaseMgr, ByRef rPrefs As BEADatabaseMgr.BEAPrefs)
        manager = mgr
        mPrefs = rPrefs
        parser = New clsJsonResponseReader(mPrefs)
        mPrefs.parser = parser
    End Sub

    ''' <summary>
    ''' Write, copy, delete, rename and listing members are accepted without effect, and the command
    ''' and attribute queries return Nothing.
    ''' </summary>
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
    ''' <summary>
    ''' The parser fills attr, vals and ids through their ByRef parameters and reports success as a
    ''' Boolean. On failure it may leave an explanation in errInfo.
    ''' </summary>
    Public Sub ReadObject(
        ByVal objectId As String,
        ByVal destFreqInfo As String,
        ByRef attr As Object,
        ByRef vals As Object,
        ByRef ids As Object
    ) Implements EViewsAllatia.IDatabase.ReadObject

        Dim errInfo As APIErrorInfo = New APIErrorInfo()
        If Not parser.ReadSeries(objectId, attr, vals, ids, errInfo) Then
            Dim errMessage As String = ""
            ' An empty description gives the generic message. Otherwise the parser's description
            ' is appended after a colon.
            If errInfo.errorDescription.Length = 0 Then
                errMessage = "BEA does not return any data."
            Else
                errMessage = "BEA does not return any data: " + errInfo.errorDescription
            End If
            Throw New COMException(errMessage, -2147219387)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ReadObject, but only attributes are requested. Nothing is passed as the
    ''' parser's fourth argument.
    ''' </summary>
    Public Sub ReadObjectAttributes(
        ByVal objectId As String,
        ByVal destFreqInfo As String,
        ByRef attr As Object
    ) Implements EViewsAllatia.IDatabase.ReadObjectAttributes

        Dim errInfo As APIErrorInfo = New APIErrorInfo()
        If Not parser.ReadSeriesAttributes(objectId, attr, errInfo, Nothing) Then
            Dim errMessage As String = ""
            If errInfo.errorDescription.Length = 0 Then
                errMessage = "BEA does not return any data. "
            Else
                errMessage = "BEA does not return any data: " + errInfo.errorDescription
            End If
            Throw New COMException(errMessage, -2147219387)
        End If
    End Sub
    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObjects
    End Sub

    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) Implements EViewsAllatia.IDatabase.RenameObject
    End Sub

    ''' <summary>
    ''' Dropping the enumerator ends the current browse, so SearchNext cannot continue until
    ''' SearchByBrowser runs again.
    ''' </summary>
    Public Sub SearchAbort() Implements EViewsAllatia.IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    ''' <summary>
    ''' Attribute or wildcard searches are always refused. Earlier browse results are cleared first
    ''' so a stale enumerator is not resumed.
    ''' </summary>
    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) Implements EViewsAllatia.IDatabase.SearchByAttributes
        searchEnumerator = Nothing
        Throw New COMException("BEA does not support wildcard searches.", -2147219387)
    End Sub

    ''' <summary>
    ''' The form is shown modally. On OK, its mSelectedSeries collection is kept as a dictionary
    ''' enumerator for SearchNext to walk. The return value is always Nothing, because results reach
    ''' EViews only through SearchNext.
    ''' </summary>
    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsAllatia.IDatabase.SearchByBrowser
        Using myform As frmMain = New frmMain(mPrefs)
        If myform.ShowDialog() = DialogResult.OK Then
            searchEnumerator = myform.mSelectedSeries.GetEnumerator()
        Else
            'user hit cancel.  Throw exception
            'this tells ev to abort this operation
            Throw New COMException("", -2147220090)
        End If
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Each call advances one entry. The entry's key becomes objectId, and its value is read as a
    ''' Hashtable of attribute values.
    ''' </summary>
    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsAllatia.IDatabase.SearchNext
        If searchEnumerator.MoveNext() Then
            objectId = CStr(searchEnumerator.Key)
            Dim valueHash As Hashtable = searchEnumerator.Value
            ' Bounds 4 and 1 give 5 rows by 2 columns: column 0 holds the attribute name and
            ' column 1 its value, so rows 0 to 4 cover the five attributes set below.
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
            attr(4, 1) = valueHash("end")

            Return True
        Else
            ' At the end of the selection, the enumerator is released and False tells the caller
            ' the search is finished.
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
