' Serves series and category data from a remote JSON web service to a host application through
' IDatabase, and feeds a category browser control through ICategorySource. Each request builds a
' URL from scheme, serverUrl and the API key read from the manager, downloads the bytes with
' FetchUrl, and attaches them to the shared JsonReader. The EiaParser then parses the reply and
' exposes lastObjectType, lastErrorMessage and its cache. Because every request reuses that one
' tokenizer and parser, calls must run one at a time, and Close must come last. Searching has two
' steps: SearchByAttributes or PrepareBrowserSelection sets searchEnumerator, then SearchNext
' walks it until it returns False.
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.IO
Imports System
Imports System.Collections
Imports EViewsAllatia

'*
'* ServerDatabase implements the IDatabase interface,
'* which provides access to the EIA database.
'*
'*
Public Class ServerDatabase
    Implements IDatabase, CategoryBrowserControl.ICategorySource

    ''' <summary>
    ''' Owning manager; the API key is read from it at each request, so a key changed in the
    ''' preferences dialog applies to the next call.
    ''' </summary>
    Private manager As ServerDatabaseManager
    ''' <summary>
    ''' Holds the bytes of the most recent reply; every fetch attaches its bytes here before the
    ''' parser reads them.
    ''' </summary>
    Private tokenizer As EViewsAllatia.JsonReader
    ''' <summary>
    ''' Built once over tokenizer in the constructor, so it always reads whatever was attached last;
    ''' its cache also answers GetCategoryState and the search enumerators.
    ''' </summary>
    Private parser As EiaParser
    ''' <summary>
    ''' Host part of every request URL; paths such as "/series/" and "/category/" are appended
    ''' directly.
    ''' </summary>
    Private serverUrl As String
    ''' <summary>
    ''' Put before serverUrl: empty when the server value already holds a scheme.
    ''' </summary>
    Private scheme As String = "https://"

    ''' <summary>
    ''' Category the browser opens on; -1 makes GetCategoryInfo ask for the root category.
    ''' </summary>
    Private browserStartupCategory As Integer = -1

    ''' <summary>
    ''' Enumerator shared by SearchByAttributes, PrepareBrowserSelection, SearchNext and
    ''' SearchAbort; Nothing when no search is running.
    ''' </summary>
    Dim searchEnumerator As IDictionaryEnumerator = Nothing

    Public Sub New(ByRef mgr As ServerDatabaseManager, ByVal defaultDb As String, ByVal server As String, ByVal user As String, ByVal password As String)
        manager = mgr
        serverUrl = server
        If server.Contains("://") Then scheme = ""
        tokenizer = New JsonReader()
        parser = New EiaParser(tokenizer)
    End Sub

    '
    ' implement IDatabase interface
    '
    Public Sub Close() Implements EViewsAllatia.IDatabase.Close
        ' Once this has run, no other member may be called, because parser and tokenizer are left
        ' as Nothing.
        parser = Nothing
        tokenizer.Detach()
        tokenizer = Nothing
        System.GC.Collect()
    End Sub

    Public Function GetAttributes() As Object Implements EViewsAllatia.IDatabase.GetAttributes
        ' No database-level attributes are reported.
        Return Nothing
    End Function
    ''' <summary>
    ''' The id is uppercased before it goes into the query, so "abc.def" is requested as "ABC.DEF".
    ''' On success, attr, vals and ids are filled from the parser's cache; every other outcome
    ''' throws a COMException.
    ''' </summary>
    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObject
        Dim apikey As String = manager.GetApiKey()
        Dim url As String = scheme + serverUrl _
            + "/series/?series_id=" + _
            StrConv(objectId, VbStrConv.Uppercase) _
            + "&api_key=" + apikey

        Dim json() As Byte = Nothing
        If FetchUrl(url, json) = True Then
            tokenizer.AttachToData(json)
            If parser.ReadWebReply() = True Then
                ' An error reply whose message mentions an invalid series_id gets its own code
                ' with an empty message. Any other error reply passes the server's message on
                ' under the general code.
                If parser.lastObjectType = "series" Then
                    parser.FetchSeriesFromCache(attr, vals, ids)
                    Return
                ElseIf (parser.lastObjectType = "error") And (parser.lastErrorMessage.Contains("invalid series_id")) Then
                    Throw New COMException("", -2147220491)
                ElseIf parser.lastObjectType = "error" Then
                    Throw New COMException(parser.lastErrorMessage, -2147219387)
                End If
            End If
            ' Reached when the reply did not parse, or parsed but was neither a series nor an error.
            Throw New COMException("unexpected reply from server", -2147219387)
        Else
            Throw New COMException("unable to fetch series from server", -2147219387)
        End If
    End Sub
    ''' <summary>
    ''' Returns the same attribute set as ReadObject, but the request asks for no observations, and
    ''' the values and ids the parser returns are discarded.
    ''' </summary>
    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) Implements EViewsAllatia.IDatabase.ReadObjectAttributes
        ' Fetch the EIA attributes for the series by asking for
        ' the series, but specifying a zero for num observations.
        ' We'll get back everything but observations.

        Dim url As String = scheme + serverUrl + "/series/?series_id=" + StrConv(objectId, VbStrConv.Uppercase) + "&api_key=" & manager.GetApiKey() & "&num=0"
        Dim json() As Byte = Nothing
        If FetchUrl(url, json) = True Then
            tokenizer.AttachToData(json)
            If parser.ReadWebReply() = True Then
                If parser.lastObjectType = "series" Then
                    Dim tmpVals As Object = Nothing
                    Dim tmpIds As Object = Nothing
                    parser.FetchSeriesFromCache(attr, tmpVals, tmpIds)
                    Return
                ElseIf (parser.lastObjectType = "error") And (parser.lastErrorMessage.Contains("invalid series_id")) Then
                    Throw New COMException("", -2147220491)
                ElseIf parser.lastObjectType = "error" Then
                    Throw New COMException(parser.lastErrorMessage, -2147219387)
                End If
            End If
            Throw New COMException("unexpected reply from server", -2147219387)
        Else
            Throw New COMException("unable to fetch series information from server", -2147219387)
        End If
    End Sub

    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements EViewsAllatia.IDatabase.ReadObjects
    End Sub

    ''' <summary>
    ''' The search expression and attribute names are ignored; the enumeration covers whatever
    ''' series the parser already has cached.
    ''' </summary>
    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) Implements EViewsAllatia.IDatabase.SearchByAttributes
        searchEnumerator = parser.GetCachedSeriesEnumerator()
    End Sub
    ''' <summary>
    ''' Requires a prior SearchByAttributes or PrepareBrowserSelection. Each hit gives a 5x2 array
    ''' (bounds 4 and 1 are inclusive) of name/value rows. At the end the enumerator is cleared and
    ''' False is returned.
    ''' </summary>
    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements EViewsAllatia.IDatabase.SearchNext
        If (searchEnumerator.MoveNext) Then
            objectId = searchEnumerator.Key()
            Dim series As EiaSeriesInfo = searchEnumerator.Value
            attr = New Object(4, 1) {}
            attr(0, 0) = "description"
            attr(0, 1) = series.description
            attr(1, 0) = "freq"
            attr(1, 1) = series.freq
            attr(2, 0) = "start"
            attr(2, 1) = series.startText
            attr(3, 0) = "end"
            attr(3, 1) = series.endText
            attr(4, 0) = "last_update"
            attr(4, 1) = series.lastUpdate
            Return True
        End If
        searchEnumerator = Nothing
        Return False
    End Function
    Public Sub SearchAbort() Implements EViewsAllatia.IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    ''' <summary>
    ''' The returned control calls back into this instance through ICategorySource and opens on the
    ''' last saved category.
    ''' </summary>
    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements EViewsAllatia.IDatabase.SearchByBrowser
        attrNames = "name,description,freq,last_update"
        Return New CategoryBrowserControl(Me, browserStartupCategory, True)
    End Function

    ''' <summary>
    ''' Narrows the next SearchNext loop to the series the user picked in the browser.
    ''' </summary>
    Public Sub PrepareBrowserSelection(ByVal selectedIds() As String) Implements CategoryBrowserControl.ICategorySource.PrepareBrowserSelection
        searchEnumerator = parser.GetSelectedSeriesEnumerator(selectedIds)
    End Sub

    Public Sub SetAttributes(ByVal attr As Object) Implements EViewsAllatia.IDatabase.SetAttributes
    End Sub
    Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String, ByRef scanForCustom As Boolean) Implements EViewsAllatia.IDatabase.ListObjectAttributes
    End Sub
    Public Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsAllatia.WriteType) Implements EViewsAllatia.IDatabase.WriteObject
    End Sub
    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As EViewsAllatia.WriteType) Implements EViewsAllatia.IDatabase.WriteObjects
    End Sub
    Public Sub BeginWrite(ByVal label As String) Implements EViewsAllatia.IDatabase.BeginWrite
    End Sub
    Public Sub EndWrite(ByVal reserved As Integer) Implements EViewsAllatia.IDatabase.EndWrite
    End Sub
    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional ByVal overwrite As Boolean = Nothing) Implements EViewsAllatia.IDatabase.CopyObject
    End Sub
    Public Sub DeleteObject(ByVal objectId As String) Implements EViewsAllatia.IDatabase.DeleteObject
    End Sub
    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) Implements EViewsAllatia.IDatabase.RenameObject
    End Sub
    Public Function GetCommandIds() As Object Implements EViewsAllatia.IDatabase.GetCommandIds
        Return Nothing
    End Function
    Public Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object Implements EViewsAllatia.IDatabase.DoCommand
        Return Nothing
    End Function

    '*
    '* following functions implement the ICategorySource interface they are
    '* intended to support a graphical GUI tree browser of the available database
    '* series.
    '*

    Public Sub SaveStartupCategory(ByVal categoryId As Integer) Implements CategoryBrowserControl.ICategorySource.SaveStartupCategory
        ' Remembered so that the next SearchByBrowser opens the browser at this category.
        browserStartupCategory = categoryId
    End Sub

    ''' <summary>
    ''' Returns the id of the category actually described. For a negative id that is the root's real
    ''' id, taken from the reply, so the caller learns it. A category whose state is positive is
    ''' served from the parser's cache without a request.
    ''' </summary>
    Public Function GetCategoryInfo(ByVal categoryId As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds() As Integer, ByRef childDescriptions() As String, ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Integer Implements CategoryBrowserControl.ICategorySource.GetCategoryInfo
        ' Have we downloaded/cached the specified category in the
        ' current EiaParser? If not, then request it from the server,
        ' wait for the response, then parse the response.

        If parser.GetCategoryState(categoryId) <= 0 Then
            Dim url As String
            ' Zero counts as a real id and is requested by number; only negative ids ask for the
            ' root.
            If categoryId >= 0 Then
                url = scheme + serverUrl + "/category/?category_id=" + CStr(categoryId) + "&api_key=" & manager.GetApiKey()
            Else
                url = scheme + serverUrl + "/category/?api_key=" & manager.GetApiKey() ' get root category
            End If

            Dim json() As Byte = Nothing
            If FetchUrl(url, json) = True Then
                tokenizer.AttachToData(json)
                If parser.ReadWebReply() = True Then
                    If parser.lastObjectType = "category" Then
                        ' Only the root request needs the id copied back, so that the cache lookup
                        ' below uses the id the server assigned.
                        If categoryId < 0 Then
                            categoryId = parser.lastCategoryId
                        End If
                    ElseIf parser.lastObjectType = "error" Then
                        Throw New COMException(parser.lastErrorMessage, -2147219387)
                    Else
                        Throw New COMException("unexpected reply from server", -2147219387)
                    End If
                Else
                    Throw New COMException("unexpected reply from server", -2147219387)
                End If
            Else
                Throw New COMException("unable to fetch category information from server", -2147219387)
            End If
        End If

        ' Reached both for cached categories and for categories just parsed, so the outputs always
        ' come from the parser's cache.
        parser.GetCategoryInfo(categoryId, parentId, description, categoryPath, childIds, childDescriptions, childSeriesNames, childSeriesDescriptions)
        Return categoryId
    End Function

    ''' <summary>
    ''' Fetches the bulk manifest without requiring a JSON content type, asks the parser for the
    ''' bulk file URL and creation date belonging to this id, then hands the download to a modal
    ''' dialog. A failed fetch or a manifest without a match returns silently.
    ''' </summary>
    Public Sub DownloadCategoryContent(ByVal id As Integer) Implements CategoryBrowserControl.ICategorySource.DownloadCategoryContent
        ' open manifest file
        Dim url As String = scheme + serverUrl + "/bulk/manifest.txt"
        Dim json() As Byte = Nothing
        Dim bulkFileUrl As String
        Dim bulkFileDateCreated As Date
        If FetchUrl(url, json, False) = True Then
            tokenizer.AttachToData(json)
            bulkFileUrl = Nothing
            If True = parser.ReadManifest(id, bulkFileUrl, bulkFileDateCreated) Then
                Dim index = bulkFileUrl.LastIndexOf("/"c)
                Dim filename = ""
                If index >= 0 Then filename = Strings.Mid(bulkFileUrl, index + 2)
                Dim urlWithKey = bulkFileUrl & "?&api_key=" & manager.GetApiKey()
                Dim downloadDialog = New DownloadDialog(CStr(urlWithKey), filename, bulkFileDateCreated)
                downloadDialog.ShowDialog()
            End If
        End If
    End Sub

    ''' <summary>
    ''' On success, returns True with content holding exactly the body bytes. On a WebException it
    ''' shows the message and returns False with content set to Nothing. If the stream ends before
    ''' the announced length, it returns False with content still holding the partly filled array.
    ''' Exceptions of other types propagate to the caller.
    ''' </summary>
    Private Function FetchUrl(ByVal url As String, ByRef content() As Byte, Optional ByVal requireJsonContentType As Boolean = True) As Boolean
        Try
            ' allow TLS 1.1 and 1.2
            ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            ' prepare request
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            ' The response is closed on every way out, which frees its connection for the next request.
            Using response As WebResponse = request.GetResponse()
            ' get response
            Dim stream As Stream = request.GetResponse().GetResponseStream()
            Dim headers = request.GetResponse().Headers

            ' read content
            Dim length As Long = request.GetResponse().ContentLength
            ' A known length is read into an exact-size array; a length of 0 gives an empty array
            ' and True.
            If length >= 0 Then
                content = New Byte(length - 1) {}
                Dim p As Integer = 0
                Dim n As Integer
                ' Read may return fewer bytes than asked, so the loop keeps going from offset p
                ' until the buffer is full.
                Do While p < length
                    n = stream.Read(content, p, length - p)
                    If n = 0 Then Return False
                    p = p + n
                Loop
                Return True
            Else
                ' With no announced length (-1), the buffer starts at 4000 bytes and doubles
                ' whenever it fills. For a 9000-byte body it grows to 8000 at p=4000, then to
                ' 16000 at p=8000. It is trimmed to 9000 when Read returns 0.
                length = 4000
                content = New Byte(length - 1) {}
                Dim p As Integer = 0, n As Integer
                Do While True
                    n = stream.Read(content, p, length - p)
                    ' end of stream?
                    If n = 0 Then Exit Do
                    p = p + n
                    If p = length Then
                        ReDim Preserve content(length * 2 - 1)
                        length = length * 2
                    End If
                Loop
                ' Trims the buffer to the bytes actually read; an empty body gives an empty array.
                ReDim Preserve content(p - 1)
                Return True
            End If
            End Using
        Catch ex As WebException
            MsgBox(ex.Message)
        End Try
        content = Nothing
        Return False
    End Function

    Public Sub SearchBy(ByVal vSearchTerm As String, ByVal vKeywords As String, ByVal pageNumber As Integer, ByRef pageCount As Integer, ByRef seriesObjects As Hashtable, ByRef totalResults As Integer) Implements CategoryBrowserControl.ICategorySource.SearchBy
        ' Results come 16 per page. The keywords are wrapped in double quotes in the query, and
        ' pageNumber picks the page.
        Dim rows = 16
        Dim url As String = scheme + serverUrl + "/search/?search_term=" + vSearchTerm + "&search_value=" + """" + vKeywords + """" + "&rows_per_page=" + CStr(rows) + "&page_num=" + CStr(pageNumber) + "&api_key=" & manager.GetApiKey()
        Dim json() As Byte = Nothing
        ' On a failed fetch, seriesObjects, pageCount and totalResults are left as they were. The
        ' reply is parsed from the bytes directly, without the shared tokenizer.
        If FetchUrl(url, json, True) = True Then
            seriesObjects = parser.ParseSeriesByKeywordSearch(json, rows, pageCount, totalResults)
        End If
    End Sub

    ''' <summary>
    ''' Gives the browser control the manager's current key, so it authenticates the same way as
    ''' this database.
    ''' </summary>
    Public Function GetApiKeyFromSourceDb() As String Implements CategoryBrowserControl.ICategorySource.GetApiKeyFromSourceDb
        Return manager.GetApiKey()
    End Function
End Class
