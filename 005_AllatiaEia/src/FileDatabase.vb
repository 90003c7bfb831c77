' Exposes one bulk data file as a read-only database and as the data source of a category browser.
' The constructor has the parser scan the whole file once. Counts, searches and the browser then
' work from what that scan cached. Searches share one enumerator field: SearchByAttributes or
' PrepareBrowserSelection fills it, and SearchNext drains it one row at a time and clears it at
' the end. Close releases the parser and the attached file, after which no other member can be
' used.
Imports EViewsAllatia

Public Class FileDatabase
    Implements IDatabase
    Implements CategoryBrowserControl.ICategorySource

    Dim tokenizer As JsonReader
    Dim parser As EiaParser
    ''' <summary>
    ''' Filled through ByRef arguments by ScanBulkFile in the constructor, and reported only by
    ''' GetAttributes.
    ''' </summary>
    Dim duplicateSeriesCount As Integer = 0, duplicateCategoryCount As Integer = 0

    ''' <summary>
    ''' Category the next browser opens on; the start value -1 is negative, so GetCategoryInfo turns
    ''' it into the root category.
    ''' </summary>
    Dim browserStartupCategory As Integer = -1
    ''' <summary>
    ''' Shared cursor over (series id, EiaSeriesInfo) entries for a SearchNext pass; Nothing when no
    ''' pass is active.
    ''' </summary>
    Dim searchEnumerator As System.Collections.IDictionaryEnumerator = Nothing


    Public Sub New(filePath As String)
        tokenizer = New JsonReader
        tokenizer.AttachToFile(filePath, "")
        Try
            parser = New EiaParser(tokenizer)
            parser.ScanBulkFile(True, duplicateSeriesCount, duplicateCategoryCount)
        Catch
            ' Detach before rethrowing, because a failed constructor returns no object on which
            ' Close could later be called.
            tokenizer.Detach()
            Throw
        End Try
    End Sub

    Public Sub Close() Implements IDatabase.Close
        parser = Nothing
        tokenizer.Detach()
        tokenizer = Nothing
        GC.Collect()
    End Sub

    Public Function GetAttributes() As Object Implements IDatabase.GetAttributes
        Dim numSeries As Integer, numCategories As Integer
        parser.GetCachedObjectCounts(numSeries, numCategories)
        ' With 120 series, 5 categories and 2 duplicate series, the text is the two count lines, a
        ' blank line, then "2 duplicate series found".
        Dim msg = numSeries & " series found" & vbCrLf & numCategories & " categories found"
        If duplicateSeriesCount > 0 Then
            msg = msg & vbCrLf & vbCrLf & duplicateSeriesCount & " duplicate series found"
        End If
        If duplicateCategoryCount > 0 Then
            msg = msg & vbCrLf & vbCrLf & duplicateCategoryCount & " duplicate categories found"
        End If
        ' A single-row name/value 2-D array, the same shape SearchNext builds for each series.
        Return New Object(,) {{"description", msg}}
    End Function

    Public Sub SetAttributes(attr As Object) Implements IDatabase.SetAttributes
    End Sub

    Public Sub ReadObject(objectId As String, destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements IDatabase.ReadObject
        ' A False result from the parser becomes a COMException with a fixed HRESULT; that
        ' exception is the caller's only sign of failure.
        If Not parser.ReadSeriesInBulkFile(objectId, attr, vals, ids) Then
            Throw New Runtime.InteropServices.COMException("", -2147220491)
        End If
    End Sub

    Public Sub ReadObjectAttributes(objectId As String, destFreqInfo As String, ByRef attr As Object) Implements IDatabase.ReadObjectAttributes
        If Not parser.ReadSeriesAttributesInBulkFile(objectId, attr) Then
            Throw New Runtime.InteropServices.COMException("", -2147220491)
        End If
    End Sub

    Public Sub ReadObjects(objectIds As Object, destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements IDatabase.ReadObjects
    End Sub

    Public Sub SearchByAttributes(searchExpression As String, attrNames As String) Implements IDatabase.SearchByAttributes
        ' The search expression and attribute names are not consulted, so the pass lists every
        ' cached series.
        searchEnumerator = parser.GetCachedSeriesEnumerator()
    End Sub

    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements IDatabase.SearchNext
        ' SearchByAttributes or PrepareBrowserSelection must come first; while the field is
        ' Nothing, MoveNext would raise a NullReferenceException.
        If searchEnumerator.MoveNext() Then
            objectId = searchEnumerator.Key
            Dim siInfo As EiaSeriesInfo = searchEnumerator.Value
            ' Bounds 4 and 1 give five name/value rows, one for each attribute set below.
            attr = New Object(4, 1) {}
            attr(0, 0) = "description" : attr(0, 1) = siInfo.description
            attr(1, 0) = "freq" : attr(1, 1) = siInfo.freq
            attr(2, 0) = "start" : attr(2, 1) = siInfo.startText
            attr(3, 0) = "end" : attr(3, 1) = siInfo.endText
            attr(4, 0) = "last_update" : attr(4, 1) = siInfo.lastUpdate

            Return True
        Else
            ' Because the cursor is cleared here, a new pass has to be started before SearchNext
            ' is called again.
            searchEnumerator = Nothing
            Return False
        End If
    End Function

    Public Sub SearchAbort() Implements IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    Public Function SearchByBrowser(browserArgs As Object, ByRef attrNames As String) As Object Implements IDatabase.SearchByBrowser
        attrNames = "name,description,freq,last_update"
        ' Passes this object to the control as its ICategorySource, together with the saved
        ' startup category.
        Return New CategoryBrowserControl(Me, browserStartupCategory, False)
    End Function

    Sub PrepareBrowserSelection(selectedIds() As String) Implements CategoryBrowserControl.ICategorySource.PrepareBrowserSelection
        ' Turns a browser selection into the same enumerator that SearchNext reads, so the next
        ' pass returns what the parser yields for those ids.
        searchEnumerator = parser.GetSelectedSeriesEnumerator(selectedIds)
    End Sub

    Public Sub ListObjectAttributes(ByRef attributeList As String, delim As String, ByRef scanForCustom As Boolean) Implements IDatabase.ListObjectAttributes

    End Sub

    ''' <summary>
    ''' The manager describes this format as readonly and nocreate, and the write, copy, rename and
    ''' delete members take no action.
    ''' </summary>
    Public Sub WriteObject(ByRef objectId As String, attr As Object, vals As Object, ids As Object, overwriteMode As WriteType) Implements IDatabase.WriteObject
    End Sub

    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, attr As Object, vals As Object, ids As Object, overwriteMode As WriteType) Implements IDatabase.WriteObjects
    End Sub

    Public Sub CopyObject(srcObjectId As String, ByRef destObjectId As String, Optional overwrite As Boolean = False) Implements IDatabase.CopyObject
    End Sub

    Public Sub DeleteObject(objectId As String) Implements IDatabase.DeleteObject
    End Sub

    Public Sub BeginWrite(label As String) Implements IDatabase.BeginWrite
    End Sub

    Public Sub EndWrite(reserved As Integer) Implements IDatabase.EndWrite
    End Sub

    Public Sub RenameObject(srcObjectId As String, destObjectId As String) Implements IDatabase.RenameObject
    End Sub

    Function GetCommandIds() As Object Implements IDatabase.GetCommandIds
        Return Nothing
    End Function

    Function DoCommand(commandId As String, args As Object) As Object Implements IDatabase.DoCommand
        Return Nothing
    End Function


    Function GetCategoryInfo(id As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds() As Integer, ByRef childDescriptions() As String, ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Integer Implements CategoryBrowserControl.ICategorySource.GetCategoryInfo
        ' Any negative id means the root category; the resolved id is returned so the caller
        ' learns which category it received.
        If id < 0 Then
            id = parser.GetRootCategory()
        End If
        parser.GetCategoryInfo(id, parentId, description, categoryPath, childIds, childDescriptions, childSeriesNames, childSeriesDescriptions)
        ' A parent whose state the parser reports as negative is returned as -1, the same value
        ' the info records use for no parent.
        If parser.GetCategoryState(parentId) < 0 Then
            parentId = -1
        End If
        Return id
    End Function

    Sub SaveStartupCategory(id As Integer) Implements CategoryBrowserControl.ICategorySource.SaveStartupCategory
        browserStartupCategory = id
    End Sub

    Sub DownloadCategoryContent(id As Integer) Implements CategoryBrowserControl.ICategorySource.DownloadCategoryContent
        ' no-op
    End Sub

    Public Sub SearchBy(vSearchTerm As String, vKeywords As String, pageNumber As Integer, ByRef pageCount As Integer, ByRef seriesObjects As Hashtable, ByRef totalResults As Integer) Implements CategoryBrowserControl.ICategorySource.SearchBy
        ' Matches the cached series as the server's search does, ignoring case: "series_id" by the
        ' start of the id, or the whole id where the text holds *; "name" by every word of the text
        ' in the description. Pages (zero-based) follow the file's order, 16 rows as on the server.
        Dim rows = 16
        ' Empty keywords give an empty word list, so a name search finds nothing, while the
        ' pattern reduces to ^ and a series_id search matches every id.
        Dim value = vKeywords.Trim()
        Dim words = value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' Example: ab.c* escapes to ab\.c\*, the star becomes .*, and the added $ gives ^ab\.c.*$;
        ' without a star, ab gives ^ab, which is a prefix match.
        Dim pattern = "^" & Text.RegularExpressions.Regex.Escape(value).Replace("\*", ".*") & If(value.Contains("*"), "$", "")
        ' Keying by location puts the matches in file order, whatever order the cache enumerates
        ' them in.
        Dim found As New SortedList ' file position -> cache entry (id, EiaSeriesInfo)
        Dim i As IDictionaryEnumerator = parser.GetCachedSeriesEnumerator()
        While i.MoveNext()
            Dim siInfo As EiaSeriesInfo = i.Value
            If (vSearchTerm = "series_id" AndAlso Text.RegularExpressions.Regex.IsMatch(i.Key, pattern, Text.RegularExpressions.RegexOptions.IgnoreCase)) OrElse
               (vSearchTerm = "name" AndAlso words.Length > 0 AndAlso words.All(Function(w) InStr(siInfo.description, w, CompareMethod.Text) > 0)) Then
                found.Add(siInfo.location, i.Entry)
            End If
        End While
        totalResults = found.Count
        ' Ceiling division: 33 matches give (33 + 15) \ 16 = 3 pages, and the last page holds one
        ' row; 0 matches give 0 pages.
        pageCount = (found.Count + rows - 1) \ rows
        seriesObjects = New Hashtable
        ' Skip and Take select the requested zero-based page; a page number past the end leaves
        ' seriesObjects empty instead of failing.
        For Each de As DictionaryEntry In found.Values.Cast(Of DictionaryEntry).Skip(pageNumber * rows).Take(rows)
            seriesObjects.Add(de.Key, CType(de.Value, EiaSeriesInfo).description)
        Next
    End Sub

    Function GetApiKeyFromSourceDb() As String Implements CategoryBrowserControl.ICategorySource.GetApiKeyFromSourceDb
        ' this function is a no-op for file databases
        Return Nothing
    End Function

End Class
