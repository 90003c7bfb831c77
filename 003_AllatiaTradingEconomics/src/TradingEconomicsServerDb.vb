' Gives the host read-only access to Trading Economics series through IDatabase, and feeds the
' browser control through ICategorySource. Every read splits the object id into a symbol and a
' part holding the type letter and the frequency. It then picks one of the jsonResponseReader's
' fetch and parse pairs, based on whether the id contains a colon and whether the type letter is
' F. Series chosen in the browser arrive in PrepareBrowserSelection, and SearchNext hands them out
' one at a time. On construction the reader, key and server are written into the manager's shared
' mPrefs.
Imports EViewsAllatia
Imports System.Data.OleDb

Public Class TradingEconomicsServerDb
    Implements IDatabase, BrowseControl.ICategorySource

    ''' <summary>
    ''' Owning manager; its mPrefs is what the browser control receives.
    ''' </summary>
    Private manager As TradingEconomicsDbMgr
    ''' <summary>
    ''' Single reader used for every request; UpdateRegistrationKey changes its key in place rather
    ''' than building a new reader.
    ''' </summary>
    Public jreader As jsonResponseReader
    Private defaultApiKey As String
    Private serverUrl As String
    ''' <summary>
    ''' user carries the API key from the manager's OpenDb, not a login name. Writing the key,
    ''' reader and server into mPrefs makes the browser control built from those prefs share this
    ''' database's reader.
    ''' </summary>
    Public Sub New(ByRef mgr As TradingEconomicsDbMgr, defaultDb As String, server As String, user As String, password As String)
        manager = mgr
        serverUrl = server
        defaultApiKey = user
        jreader = New jsonResponseReader(serverUrl, defaultApiKey)
        manager.mPrefs.APIKey = defaultApiKey
        manager.mPrefs.parser = jreader
        manager.mPrefs.ServerURL = server

    End Sub

    Public Sub Close() Implements IDatabase.Close
        ' Only forces a garbage collection; nothing else is released here.
        GC.Collect()
    End Sub
    Public Function GetAttributes() As Object Implements IDatabase.GetAttributes
        Return Nothing
    End Function

    Public Sub SetAttributes(attr As Object) Implements IDatabase.SetAttributes
    End Sub

    ''' <summary>
    ''' Called by the manager after the key changes in its preferences dialog, so requests made
    ''' afterwards use the new key.
    ''' </summary>
    Public Sub UpdateRegistrationKey(newKey As String)
        defaultApiKey = newKey
        jreader.SetNewRegistrationKey(newKey)
    End Sub

    ''' <summary>
    ''' Holds the browser's selection between PrepareBrowserSelection and SearchNext; Nothing means
    ''' there are no pending results.
    ''' </summary>
    Dim searchEnumerator As IDictionaryEnumerator = Nothing

    Public Function SearchByBrowser(browserArgs As Object, ByRef attrNames As String) As Object Implements IDatabase.SearchByBrowser
        ' The browse control gets this database as its category source, so its selection comes
        ' back through PrepareBrowserSelection.
        Return New BrowseControl(Me, manager.mPrefs)
    End Function

    Public Sub SearchByAttributes(searchExpression As String, attrNames As String) Implements IDatabase.SearchByAttributes
        ' Attribute searches return nothing: clearing the enumerator makes the next SearchNext
        ' return False.
        searchEnumerator = Nothing
    End Sub

    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements IDatabase.SearchNext
        ' Each entry's key is the object id, and its value is a Hashtable with description, freq,
        ' start and end.
        If searchEnumerator IsNot Nothing AndAlso searchEnumerator.MoveNext Then
            objectId = CType(searchEnumerator.Key, String)
            Dim item As Hashtable = CType(searchEnumerator.Value, Hashtable)
            ' VB bounds are inclusive, so this is a 5-by-2 array of name/value rows; last_update
            ' reuses the end value.
            attr = New Object(4, 1) {}
            attr(0, 0) = "description"
            attr(0, 1) = item("description")
            attr(1, 0) = "freq"
            attr(1, 1) = item("freq")
            attr(2, 0) = "start"
            attr(2, 1) = item("start")
            attr(3, 0) = "end"
            attr(3, 1) = item("end")
            attr(4, 0) = "last_update"
            attr(4, 1) = item("end")
            Return True
        End If
        ' Once the selection is exhausted it is dropped, so further calls return False until a new
        ' selection is prepared.
        searchEnumerator = Nothing
        Return False
    End Function
    Public Sub SearchAbort() Implements IDatabase.SearchAbort
        Throw New NotImplementedException()
    End Sub

    Public Sub ReadObjectAttributes(objectId As String, destFreqInfo As String, ByRef attr As Object) Implements IDatabase.ReadObjectAttributes
        Dim msgBoxMes As String = ""
        Dim seriesValues As Object = Nothing
        Dim seriesDates As Object = Nothing
        Dim tempvals As String = ""
        Dim separators As Char() = {"_"c}
        ' A colon in the id routes the read to the market calls; without one, it goes to the
        ' series calls.
        Dim pos As Integer = objectId.IndexOf(":"c)
        ' Empty parts are removed, so "GDPX__Fyearly" splits like "GDPX_Fyearly" into GDPX and
        ' Fyearly. The id needs at least two non-empty parts because symbol(1) is read. The first
        ' letter of that part, in any case, is the type and the rest is the frequency.
        Dim symbol As String() = objectId.Split(separators, System.StringSplitOptions.RemoveEmptyEntries)
        Dim typeofseriesA As String = UCase(symbol(1).First)
        If pos > -1 Then
            If typeofseriesA.Equals("F") Then
                Dim errorMessage As String = ""
                ' seriesDates and seriesValues only catch the parser's values and ids; this method
                ' returns attr alone.
                Dim tempvar = jreader.GetMarketsForecastData(symbol(0), errorMessage)

                ' A False parse raises the COM error with the parser's message, or with a generic
                ' message when the parser gave none.
                If Not jreader.ParseMarketsForecastObservationsResponse(objectId, tempvar, attr, seriesDates, seriesValues, msgBoxMes) Then
                    If msgBoxMes.Length = 0 Then
                        msgBoxMes = "Trading Economics does not return any data. "
                    End If
                    Throw New Runtime.InteropServices.COMException(msgBoxMes, -2147219387)
                End If
                ' A fetch error only surfaces when the parse reported success but produced no
                ' attributes.
                If errorMessage.Length > 0 AndAlso attr Is Nothing Then
                    Throw New Runtime.InteropServices.COMException(errorMessage, -2147219387)
                End If
            Else
                ' Market series that are not of type F get their attributes from the reader by id
                ' alone, with no fetch here.
                If Not jreader.ReadMarketSeriesAttributes(objectId, attr, msgBoxMes) Then
                    If msgBoxMes.Length = 0 Then
                        msgBoxMes = "Trading Economics does not return any data. "
                    End If
                    Throw New Runtime.InteropServices.COMException(msgBoxMes, -2147219387)
                End If
            End If
        Else
            ' "Fquarterly" yields quarterly; the frequency is only checked on the type F branch.
            Dim freqInfo As String = symbol(1).Substring(1)

            If Not typeofseriesA.Equals("F") Then
                Dim errorMessage As String = ""
                tempvals = jreader.GetData(symbol(0), errorMessage)

                If Not jreader.ParseSeriesObservationsResponse(objectId, tempvals, attr, seriesDates, seriesValues, msgBoxMes) Then
                    If msgBoxMes.Length = 0 Then
                        msgBoxMes = "Trading Economics does not return any data. "
                    End If
                    Throw New Runtime.InteropServices.COMException(msgBoxMes, -2147219387)
                End If
                If errorMessage.Length > 0 AndAlso attr Is Nothing Then
                    Throw New Runtime.InteropServices.COMException(errorMessage, -2147219387)
                End If
            Else
                ' Non-market series of type F are read only at quarterly or yearly frequency,
                ' compared without case; any other frequency returns with attr unchanged and no
                ' error.
                If freqInfo.Equals("quarterly", StringComparison.InvariantCultureIgnoreCase) OrElse freqInfo.Equals("yearly", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim errorMessage As String = ""
                    tempvals = jreader.GetForecastData(symbol(0), errorMessage)

                    If Not jreader.ParseForecastSeriesObservationsResponse(objectId, tempvals, attr, seriesDates, seriesValues, msgBoxMes) Then
                        If msgBoxMes.Length = 0 Then
                            msgBoxMes = "Trading Economics does not return any data. "
                        End If
                        Throw New Runtime.InteropServices.COMException(msgBoxMes, -2147219387)
                    End If
                    If errorMessage.Length > 0 AndAlso attr Is Nothing Then
                        Throw New Runtime.InteropServices.COMException(errorMessage, -2147219387)
                    End If
                End If
                End If
            End If
    End Sub

    ''' <summary>
    ''' Uses the same routing as ReadObjectAttributes, but the parser fills attr, vals and ids for
    ''' the host, and a fetch error is raised when vals stays Nothing. For example, "ABC:XY_Fq" has
    ''' a colon and type F, so GetMarketsForecastData is called with ABC:XY.
    ''' </summary>
    Public Sub ReadObject(objectId As String, destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements IDatabase.ReadObject
        Dim msgBoxMes As String = ""

        Dim tempvals As String = ""
        Dim separators As Char() = {"_"c}
        Dim symbol As String() = objectId.Split(separators, System.StringSplitOptions.RemoveEmptyEntries)
        Dim typeofseries As String = UCase(symbol(1).First)
        Dim freq As String = symbol(1).Substring(1)
        If objectId.IndexOf(":"c) > -1 Then
            If typeofseries.Equals("F") Then
                Dim errorMessage1 As String = ""
                Dim tempvar = jreader.GetMarketsForecastData(symbol(0), errorMessage1)

                If Not jreader.ParseMarketsForecastObservationsResponse(objectId, tempvar, attr, vals, ids, msgBoxMes) Then
                    If msgBoxMes.Length = 0 Then
                        msgBoxMes = "Trading Economics does not return any data. "
                    End If
                    Throw New Runtime.InteropServices.COMException(msgBoxMes, -2147219387)
                End If
                If errorMessage1.Length > 0 AndAlso vals Is Nothing Then
                    Throw New Runtime.InteropServices.COMException(errorMessage1, -2147219387)
                End If
            Else
                ' Market series of other types are parsed from the id alone, so no fetch error can
                ' arise on this path.
                If Not jreader.ParseMarketsObservationsResponse(objectId, attr, vals, ids, msgBoxMes) Then
                    If msgBoxMes.Length = 0 Then
                        msgBoxMes = "Trading Economics does not return any data. "
                    End If
                    Throw New Runtime.InteropServices.COMException(msgBoxMes, -2147219387)
                End If
            End If
        Else
            If Not typeofseries.Equals("F") Then
                Dim errorMessages As String = ""
                    tempvals = jreader.GetData(symbol(0), errorMessages)

                    If Not jreader.ParseSeriesObservationsResponse(objectId, tempvals, attr, vals, ids, msgBoxMes) Then
                        If msgBoxMes.Length = 0 Then
                            msgBoxMes = "Trading Economics does not return any data. "
                        End If
                        Throw New Runtime.InteropServices.COMException(msgBoxMes, -2147219387)
                    End If
                    If errorMessages.Length > 0 AndAlso vals Is Nothing Then
                        Throw New Runtime.InteropServices.COMException(errorMessages, -2147219387)
                    End If
                Else

                    ' As in ReadObjectAttributes, type F at any other frequency leaves attr, vals
                    ' and ids as passed and raises nothing.
                    If freq.Equals("quarterly", StringComparison.InvariantCultureIgnoreCase) OrElse freq.Equals("yearly", StringComparison.InvariantCultureIgnoreCase) Then
                        Dim errorMessage2 As String = ""
                        tempvals = jreader.GetForecastData(symbol(0), errorMessage2)

                        If Not jreader.ParseForecastSeriesObservationsResponse(objectId, tempvals, attr, vals, ids, msgBoxMes) Then
                            If msgBoxMes.Length = 0 Then
                                msgBoxMes = "Trading Economics does not return any data. "
                            End If
                            Throw New Runtime.InteropServices.COMException(msgBoxMes, -2147219387)
                        End If
                        If errorMessage2.Length > 0 AndAlso vals Is Nothing Then
                            Throw New Runtime.InteropServices.COMException(errorMessage2, -2147219387)
                        End If
                    End If
                End If
            End If
    End Sub

    Public Sub ReadObjects(objectIds As Object, destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements IDatabase.ReadObjects
        Throw New NotImplementedException()
    End Sub


    ''' <summary>
    ''' Writes, deletes, copies and renames are accepted and do nothing, in line with the readonly
    ''' flag the manager reports.
    ''' </summary>
    Public Sub WriteObject(ByRef objectId As String, attr As Object, vals As Object, ids As Object, overwriteMode As WriteType) Implements IDatabase.WriteObject
    End Sub

    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, attr As Object, vals As Object, ids As Object, overwriteMode As WriteType) Implements IDatabase.WriteObjects
    End Sub

    Public Sub DeleteObject(objectId As String) Implements IDatabase.DeleteObject
    End Sub

    Public Sub CopyObject(srcObjectId As String, ByRef destObjectId As String, Optional overwrite As Boolean = False) Implements IDatabase.CopyObject
    End Sub

    Public Sub RenameObject(srcObjectId As String, destObjectId As String) Implements IDatabase.RenameObject
    End Sub

    Public Sub ListObjectAttributes(ByRef attributeList As String, delim As String, ByRef scanForCustom As Boolean) Implements IDatabase.ListObjectAttributes
    End Sub

    Public Sub BeginWrite(label As String) Implements IDatabase.BeginWrite
    End Sub

    Public Sub EndWrite(reserved As Integer) Implements IDatabase.EndWrite
    End Sub

    ''' <summary>
    ''' No custom commands are offered, and DoCommand returns Nothing for any id.
    ''' </summary>
    Public Function GetCommandIds() As Object Implements IDatabase.GetCommandIds
        Return Nothing
    End Function

    Public Function DoCommand(commandId As String, args As Object) As Object Implements IDatabase.DoCommand
        Return Nothing

    End Function

    Public Sub PrepareBrowserSelection(selectedSeries As Hashtable) Implements BrowseControl.ICategorySource.PrepareBrowserSelection
        ' Captures an enumerator over the browser's selection for SearchNext. Hashtable order is
        ' unspecified, so results come back in no set order, and the table must not change while
        ' SearchNext reads it.
        searchEnumerator = selectedSeries.GetEnumerator
    End Sub

End Class
