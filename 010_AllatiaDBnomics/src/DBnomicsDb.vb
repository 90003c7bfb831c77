Imports System.Runtime.InteropServices

''' <summary>
''' The DBnomics database object: it hands the browse control to the host, steps through the
''' series chosen there and reads series through the reader.
''' </summary>
Public Class DBnomicsDb
    Implements EViewsAllatia.IDatabase
    Implements BrowseControl.ICategorySource

    ''' <summary>
    ''' The same prefs instance is passed to BrowseControl, so the browse screens reach the server
    ''' URL and the reader through it.
    ''' </summary>
    Private mPrefs As DBNomicsPrefs
    Private manager As DBnomicsDbMgr
    Private jreader As jsonResponseReader

    ''' <summary>
    ''' Nothing means no selection is pending. PrepareBrowserSelection sets it; SearchAbort and
    ''' SearchByAttributes clear it, and SearchNext clears it once it is exhausted.
    ''' </summary>
    Private searchEnumerator As IDictionaryEnumerator = Nothing

    ''' <summary>
    ''' The reader is built from the server URL and stored in the shared prefs. ReadObject,
    ''' ReadObjectAttributes and the browse screens therefore all use one reader.
    ''' </summary>
    Public Sub New(ByRef mgr As DBnomicsDbMgr, ByVal defaultDb As String, ByVal server As String)
        manager = mgr
        mPrefs = New DBNomicsPrefs
        mPrefs.ServerURL = server
        jreader = New jsonResponseReader(mPrefs.ServerURL)
        mPrefs.parser = jreader
    End Sub

    Public Sub BeginWrite(label As String) Implements EViewsAllatia.IDatabase.BeginWrite
    End Sub

    Public Sub Close() Implements EViewsAllatia.IDatabase.Close
        ' Only the reader in the shared prefs is cleared, so screens that later read mPrefs.parser
        ' get Nothing. The jreader field keeps its reference.
        mPrefs.parser = Nothing
    End Sub

    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional overwrite As Boolean = False) Implements EViewsAllatia.IDatabase.CopyObject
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
        Dim errorMessage As String = ""
        ' ReadSeries reports failure through its return value and errorMessage rather than by
        ' throwing. A failure is raised to the host as a COMException carrying that message and
        ' the fixed HRESULT shown.
        If Not jreader.ReadSeries(objectId, attr, vals, ids, errorMessage) Then Throw New COMException(errorMessage, -2147219387)
    End Sub

    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) Implements EViewsAllatia.IDatabase.ReadObjectAttributes
        Dim errorMessage As String = ""
        ' This follows the same pattern as ReadObject: a False result from the reader becomes a
        ' COMException with the reader's message.
        If Not jreader.ReadSeriesAttributes(objectId, attr, errorMessage) Then Throw New COMException(errorMessage, -2147219387)
    End Sub

    Public Sub ReadObjects(objectIds As Object, destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObjects
    End Sub

    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) Implements EViewsAllatia.IDatabase.RenameObject
    End Sub

    Public Sub SearchAbort() Implements EViewsAllatia.IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    Public Sub SearchByAttributes(searchExpression As String, attrNames As String) Implements EViewsAllatia.IDatabase.SearchByAttributes
        ' Only browsing is offered ("search=browser"), so an attribute search finds nothing.
        searchEnumerator = Nothing
    End Sub

    ''' <summary>
    ''' attrNames is left as received. The returned control is the object the host shows for
    ''' browsing.
    ''' </summary>
    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsAllatia.IDatabase.SearchByBrowser
        ' The chosen series come back through PrepareBrowserSelection, which feeds SearchNext.
        Return New BrowseControl(Me, mPrefs)
    End Function

    ''' <summary>
    ''' Steps through the series chosen in the browser. The screens key each series' values by their
    ''' column names (SeriesCode, SeriesName); the name is the description. Frequency and dates are
    ''' not known before the series is read.
    ''' </summary>
    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsAllatia.IDatabase.SearchNext
        ' A null enumerator and an exhausted one both return False. Clearing it at the end makes
        ' later calls return False at once.
        If searchEnumerator IsNot Nothing AndAlso searchEnumerator.MoveNext() Then
            objectId = searchEnumerator.Key
            ' The key becomes the series id, and the value is that series' Hashtable of column
            ' values from the browse screens.
            Dim seriesInfo As Hashtable = searchEnumerator.Value

            ' New Object(4, 1) holds 5 rows of 2 columns, with the attribute name in column 0 and
            ' its value in column 1. For example, row 0 is ("description", the series'
            ' SeriesName).
            attr = New Object(4, 1) {}
            attr(0, 0) = "description"
            attr(0, 1) = seriesInfo("SeriesName")
            attr(1, 0) = "freq"
            ' A Hashtable returns Nothing for a missing key, so freq, start and end are Nothing
            ' when the screens did not store them.
            attr(1, 1) = seriesInfo("freq")
            attr(2, 0) = "start"
            attr(2, 1) = seriesInfo("start")
            attr(3, 0) = "end"
            attr(3, 1) = seriesInfo("end")
            attr(4, 0) = "last_update"
            ' last_update takes the value stored under "end", the same value as row 3.
            attr(4, 1) = seriesInfo("end")
            Return True
        Else
            searchEnumerator = Nothing
            Return False
        End If
    End Function

    Public Sub SetAttributes(attr As Object) Implements EViewsAllatia.IDatabase.SetAttributes
    End Sub

    Public Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsAllatia.WriteType) Implements EViewsAllatia.IDatabase.WriteObject
    End Sub

    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, attr As Object, vals As Object, ids As Object, overwriteMode As EViewsAllatia.WriteType) Implements EViewsAllatia.IDatabase.WriteObjects
    End Sub

    Public Sub PrepareBrowserSelection(selectedSeries As Hashtable) Implements BrowseControl.ICategorySource.PrepareBrowserSelection
        ' A new selection replaces any pending one. SearchNext then walks it in the Hashtable's
        ' own enumeration order, which is not the order in which the series were picked.
        searchEnumerator = selectedSeries.GetEnumerator
    End Sub
End Class
