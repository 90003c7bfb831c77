' Opens a session by asking jsonResponseReader for an API key with the given server and
' credentials, then serves reads and browser selections through IDatabase. Reads go straight to
' the reader, and a False result becomes a COMException carrying the reader's message. Browsing
' runs in order: SearchByBrowser hands out a BrowseControl bound to this object, the control
' passes the chosen series to PrepareBrowserSelection, and the host calls SearchNext until it
' returns False.
Imports System.Runtime.InteropServices
Imports EViewsAllatia

''' <summary>
''' This is the main GARRALIN Caldera database object. It creates the connection session and performs high-
''' level tasks before passing along the requests to the API helper.
''' </summary>
Public Class ObreNexDb
    Implements EViewsAllatia.IDatabase
    Implements BrowseControl.ICategorySource

    ''' <summary>
    ''' Created per connection and given to jreader; parser points back at the reader, so the two
    ''' reference each other until Close.
    ''' </summary>
    Private mPrefs As ObreNexPrefs
    Private manager As ObreNexDbMgr

    ' helper object
    Private jreader As jsonResponseReader

    'Internal Browse Only Variables
    Private browserStartupCategory As Integer = -1
    ''' <summary>
    ''' Holds the browser selection between PrepareBrowserSelection and SearchNext; Nothing means no
    ''' search is in progress.
    ''' </summary>
    Private searchEnumerator As IDictionaryEnumerator = Nothing

    ''' <summary>
    ''' Our parent can open one or more of us. 
    ''' </summary>
    Public Sub New(ByRef mgr As ObreNexDbMgr, ByVal defaultDb As String, ByVal server As String, ByVal user As String, ByVal password As String)
        ' Filled by GetNewAPIKey when no key is obtained; its message becomes the exception text
        ' below.
        Dim apiError As New ObreNexAPIError
        manager = mgr
        mPrefs = New ObreNexPrefs

        ' Server and credentials are stored before the reader is built around this prefs object
        ' and before GetNewAPIKey runs.
        mPrefs.ServerURL = server
        mPrefs.userName = user
        mPrefs.userPswd = password
        jreader = New jsonResponseReader(mPrefs)
        mPrefs.parser = jreader
        mPrefs.apiKey = jreader.GetNewAPIKey(apiError)

        ' An empty key counts as a failed login, so the constructor throws and OpenDb returns no
        ' database.
        If (mPrefs.apiKey.Length = 0) Then
            Throw New COMException(apiError.errorMessage, -2147219387)
        End If
    End Sub


    ''' <summary> Process a case where the user changed their API-Key/updated.</summary>
    Public Sub UpdateRegistrationKey(ByVal newKey As String)

    End Sub




    Public Sub BeginWrite(label As String) Implements EViewsAllatia.IDatabase.BeginWrite

    End Sub

    Public Sub Close() Implements EViewsAllatia.IDatabase.Close
        ' Removes the prefs-to-reader link, then forces a garbage collection.
        mPrefs.parser = Nothing
        GC.Collect()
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
        Dim apiError As New ObreNexAPIError()
        ' ReadSeries fills attr, vals and ids by reference; on False, apiError holds the reason,
        ' raised with the constructor's error code.
        If Not jreader.ReadSeries(objectId, attr, vals, ids, apiError, "") Then Throw New COMException(apiError.errorMessage, -2147219387)

    End Sub

    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) Implements EViewsAllatia.IDatabase.ReadObjectAttributes
        Dim apiError As New ObreNexAPIError()
        ' Same pattern as ReadObject, but only the attribute table is filled.
        If Not jreader.ReadSeriesAttributes(objectId, attr, apiError) Then Throw New COMException(apiError.errorMessage, -2147219387)

    End Sub

    Public Sub ReadObjects(objectIds As Object, destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObjects

    End Sub

    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) Implements EViewsAllatia.IDatabase.RenameObject

    End Sub

    Public Sub SearchAbort() Implements EViewsAllatia.IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    Public Sub SearchByAttributes(searchExpression As String, attrNames As String) Implements EViewsAllatia.IDatabase.SearchByAttributes
        ' Clearing the enumerator makes the next SearchNext return False at once, so attribute
        ' searches yield no results.
        searchEnumerator = Nothing
    End Sub

    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsAllatia.IDatabase.SearchByBrowser

        ' A new control per call, given Me as its ICategorySource so it can report the user's
        ' choice back through PrepareBrowserSelection.
        Return New BrowseControl(Me, mPrefs)

    End Function

    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsAllatia.IDatabase.SearchNext
        ' At the end of the selection the enumerator is released, so later calls keep returning
        ' False until a new selection is prepared.
        If searchEnumerator IsNot Nothing AndAlso searchEnumerator.MoveNext() Then
            objectId = searchEnumerator.Key
            ' Each value must be a Hashtable. The screens key it by their column names
            ' ("Description"), so names are matched without case. Keys that are missing give
            ' Nothing in attr rather than an error.
            Dim seriesInfo As New Hashtable(CType(searchEnumerator.Value, IDictionary), StringComparer.OrdinalIgnoreCase)

            ' Bounds are inclusive, so this is a 5-by-2 table: column 0 holds the attribute name
            ' and column 1 its value.
            attr = New Object(4, 1) {}
            attr(0, 0) = "description"
            attr(0, 1) = seriesInfo("description")
            attr(1, 0) = "freq"
            attr(1, 1) = seriesInfo("freq")
            attr(2, 0) = "start"
            attr(2, 1) = seriesInfo("start")
            attr(3, 0) = "end"
            attr(3, 1) = seriesInfo("end")
            attr(4, 0) = "last_update"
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
        ' If the user selected a series in the browser, get that series list so we can step through it
        ' in SearchNext()
        searchEnumerator = selectedSeries.GetEnumerator
    End Sub
End Class
