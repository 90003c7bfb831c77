' Serves a read-only remote time-series service to a database host through IDatabase and to a
' category browser through ICategorySource. Each request builds an HTTPS query URL from serverUrl,
' apiKey and per-call criteria, fetches the bytes with FetchUrl, and hands them to the shared
' parser, which both checks the JSON reply and caches categories, series and tags. Later reads
' such as GetCategoryInfo, ReadSeriesFromCache and the search enumerators are served from that
' cache. Category ids are packed into bands of 100000000, so one integer selects catalog
' categories, sources, releases, searches, the calendar or the root. Searching takes two steps:
' SearchByAttributes or PrepareBrowserSelection sets up an enumerator plus optional id suffixes,
' and SearchNext then drains it one series per call.
Option Explicit On

Imports System.Net
Imports System.IO
Imports EViewsAllatia

''' <summary>
''' One instance serves both the host and the browser control that SearchByBrowser creates on it.
''' Browser choices such as the saved realtime date and the startup category therefore feed straight
''' into later reads and searches on the same object.
''' </summary>
Public Class ServerDatabase
    Implements IDatabase
    Implements CategoryBrowserControl.ICategorySource

    ''' <summary>
    ''' Holds every cached reply for this instance. Close sets it to Nothing, so no other member may
    ''' be called after Close.
    ''' </summary>
    Private parser As FredParser_v2
    Private serverUrl As String
    ''' <summary>
    ''' Holds the user argument of the constructor, which is sent as the api_key parameter on every
    ''' request.
    ''' </summary>
    Private apiKey As String

    'control for realtime vintages -- 9999-12-31 means no vintages
    Public defaultRealtime As Date = New Date(9999, 12, 31)
    ''' <summary>
    ''' Set by SaveSearchText with surrounding blanks trimmed.
    ''' </summary>
    Public seriesSearchText As String = Nothing

    ''' <summary>
    ''' Starts at -1, which CacheCategoryInfo maps to the root 500000000. SaveStartupCategory
    ''' replaces it, so the next browser opens where the user left off.
    ''' </summary>
    Private browserStartupCategory As Integer = -1

    ''' <summary>
    ''' Keeps server as the URL prefix and user as the API key. It then ORs TLS 1.1 and 1.2 into the
    ''' process-wide ServicePointManager protocol set, which affects every web request in the
    ''' process, not only this instance's.
    ''' </summary>
    Public Sub New(defaultDb As String, ByVal server As String, ByVal user As String, ByVal password As String)
        serverUrl = server
        apiKey = user

        'enable TLS 1.1 and 1.2 for .NET 4.5+ connections
        ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12

        ' The category and series cache lives in this parser instance. Tag and tag-group lookups
        ' elsewhere go through FredParser_v2's Shared members, so those lookups are not tied to
        ' this instance.
        parser = New FredParser_v2()
    End Sub
    ''' <summary>
    ''' Drops the parser with all its cached replies and forces a garbage collection, so the memory
    ''' is released at once rather than at the next collection.
    ''' </summary>
    Public Sub Close() Implements IDatabase.Close
        parser = Nothing
        GC.Collect()
    End Sub
    Public Function GetAttributes() As Object Implements IDatabase.GetAttributes
        'no attributes in this release
        Return Nothing
    End Function
    Public Sub ListObjectAttributes(ByRef attributeList As String, ByVal delim As String, ByRef scanForCustom As Boolean) Implements IDatabase.ListObjectAttributes
        'no attributes
    End Sub
    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements IDatabase.ReadObject
        Dim realtime As Date
        ReadObjectAttributesCore(objectId, destFreqInfo, attr, realtime)

        'make the request
        Dim realtimeString As String
        Dim url As String
        ' The 9999-12-31 sentinel means latest values, and no realtime parameters are sent. Any
        ' other date is sent as both realtime_start and realtime_end, which pins the request to
        ' that one vintage day.
        If realtime = New Date(9999, 12, 31) Then
            ' The series id is upper-cased before it is sent, so "gdp" and "GDP" build the same
            ' URL.
            url = "https://" & serverUrl & "/series/observations?" &
                "series_id=" & StrConv(objectId, VbStrConv.Uppercase) &
                "&file_type=json" &
                "&api_key=" & apiKey
        Else
            realtimeString = realtime.ToString("yyyy-MM-dd")
            url = "https://" & serverUrl & "/series/observations?" &
                "series_id=" & StrConv(objectId, VbStrConv.Uppercase) &
                "&realtime_start=" & realtimeString &
                "&realtime_end=" & realtimeString &
                "&file_type=json" &
                "&api_key=" & apiKey
        End If
        Dim content As Byte() = Nothing
        Dim status As HttpStatusCode
        ' FetchUrl returns True only for a status below 400 with JSON content. On an error status
        ' it still fills content, so the Else branch parses the error reply and rethrows its
        ' message as a COMException. When the error reply itself cannot be parsed, the generic
        ' "unexpected content" error is thrown instead.
        If FetchUrl(url, content, status) Then
            If Not parser.ReadSeriesObservationsReply(content) Then Throw New System.Runtime.InteropServices.COMException("unexpected content from server", -2147219387)
        Else
            ' errorStatus is seeded with 500 for ReadErrorReply; only errorMessage is used
            ' afterwards.
            Dim errorStatus As Integer = 500
            Dim errorMessage As String = Nothing
            If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("unexpected content from server", -2147219387)
            Throw New System.Runtime.InteropServices.COMException(errorMessage, -2147219387)
        End If

        parser.ReadSeriesFromCache(attr, vals, ids)
    End Sub
    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) Implements IDatabase.ReadObjectAttributes
        Dim realtime As Date
        ReadObjectAttributesCore(objectId, destFreqInfo, attr, realtime)
    End Sub
    ''' <summary>
    ''' Splits an optional vintage suffix off objectId, fetches series metadata for that vintage
    ''' into the parser's cache, and copies it into attr. objectId and realtime are both ByRef
    ''' outputs: callers get back the bare series id and the date to use for any follow-up request.
    ''' </summary>
    Private Sub ReadObjectAttributesCore(ByRef objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef realtime As Date)
        ' Only the last @ counts, so everything after the final @ is taken as the vintage text.
        Dim p As Integer = objectId.LastIndexOf("@")

        realtime = New Date(9999, 12, 31)
        If p >= 0 Then
            'realtime vintage specified, p is the index of the @ symbol
            Dim vintageText As String = Trim(Mid(objectId, p + 2))

            ' The length of the vintage picks the format. Four characters is a year, giving 1
            ' January of that year. Six is year and month, giving the first of that month.
            ' Anything else must be yyyyMMdd, or ParseExact throws a FormatException that reaches
            ' the caller.
            If Len(vintageText) = 4 Then
                realtime = Date.ParseExact(vintageText, "yyyy", Nothing)
            ElseIf Len(vintageText) = 6 Then
                realtime = Date.ParseExact(vintageText, "yyyyMM", Nothing)
            Else
                realtime = Date.ParseExact(vintageText, "yyyyMMdd", Nothing)
            End If

            ' Left keeps the p characters before the @, so "GDP@201503" becomes "GDP".
            objectId = Left(objectId, p)
        Else
            ' With no suffix the browser's saved default applies, and that may itself be the
            ' sentinel.
            realtime = defaultRealtime
        End If

        'make the request
        Dim url As String
        ' Uses the same sentinel rule as ReadObject, but against /series, which returns the series
        ' description rather than its observations.
        If realtime = New Date(9999, 12, 31) Then
            url =
             "https://" & serverUrl & "/series?" &
             "series_id=" & StrConv(objectId, VbStrConv.Uppercase) &
             "&file_type=json" &
             "&api_key=" & apiKey
        Else
            Dim realtimeText As String = realtime.ToString("yyyy-MM-dd")
            url =
             "https://" & serverUrl & "/series?" &
             "series_id=" & StrConv(objectId, VbStrConv.Uppercase) &
             "&realtime_start=" & realtimeText &
             "&realtime_end=" & realtimeText &
             "&file_type=json" &
             "&api_key=" & apiKey
        End If
        Dim content As Byte() = Nothing
        Dim status As HttpStatusCode
        If FetchUrl(url, content, status) Then
            If Not parser.ReadSeriesAttributesReply(content) Then Throw New System.Runtime.InteropServices.COMException("unexpected content from server", -2147219387)
        Else
            Dim errorStatus As Integer = 500
            Dim errorMessage As String = Nothing
            If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("unexpected content from server", -2147219387)
            ' A missing series is mapped to its own COM error code with an empty message, separate
            ' from the code used for all other failures. An error mentioning api_key is reworded
            ' to point the user at the preference that holds the key.
            If errorMessage.Contains("series does not exist") Then
                Throw New System.Runtime.InteropServices.COMException("", -2147220491)
            ElseIf errorMessage.Contains("api_key") Then
                Throw New System.Runtime.InteropServices.COMException("invalid or unregistered FRED API key - use View/Preferences from the Database menu to adjust the key value.", -2147219387)
            Else
                Throw New System.Runtime.InteropServices.COMException(errorMessage, -2147219387)
            End If
        End If

        parser.ReadSeriesAttributesFromCache(attr)
    End Sub
    Public Sub ReadObjects(ByVal objectIds As Object, ByVal destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements IDatabase.ReadObjects
    End Sub
    ''' <summary>
    ''' searchExpression must look like "namePattern|descriptionPattern". Text without a | makes
    ''' patterns(1) throw IndexOutOfRangeException. A description pattern that is non-empty and not
    ''' a lone * wins and runs as a full-text search. Otherwise the name pattern drives a series-id
    ''' search. The query is run through the search category 300000000, and SearchNext then walks
    ''' its child series.
    ''' </summary>
    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) Implements IDatabase.SearchByAttributes
        Dim patterns As String() = searchExpression.Split("|"c)
        Dim namePattern As String = patterns(0)
        ' ? becomes * because CacheCategoryInfo chooses a series-id wildcard search only when the
        ' text contains *. For example, "GD?@2010" becomes "GD*@2010".
        namePattern = namePattern.Replace("?", "*")
        Dim descPattern As String = patterns(1)

        If Len(descPattern) > 0 And descPattern <> "*" Then
            searchExpression = descPattern
        Else
            searchExpression = namePattern
        End If

        ' The suffix state is reset so a suffix from an earlier search or browser selection cannot
        ' attach to these results.
        searchSuffix = Nothing
        currentSearchSuffix = 0

        ' A wildcard name with a vintage, such as "GDP*@2010", keeps "@2010" as the only suffix
        ' (Mid at the 1-based position i + 1 starts on the @) and searches for "GDP*". Setting
        ' currentSearchSuffix to the count, here 1, makes the first SearchNext advance the
        ' enumerator before it appends the suffix.
        If searchExpression.Contains("*") AndAlso searchExpression.Contains("@") Then
            Dim i As Integer = searchExpression.IndexOf("@")
            ReDim searchSuffix(0)
            searchSuffix(0) = Mid(searchExpression, i + 1)
            currentSearchSuffix = searchSuffix.Count
            searchExpression = Left(searchExpression, i)
        End If

        ' Refetches the search category, which is cleared and refilled on every call, then takes
        ' an enumerator over its child series.
        CacheCategoryInfo(300000000, Nothing, searchExpression, Nothing)
        searchEnumerator = parser.GetChildSeriesEnumerator(300000000)
    End Sub

    ''' <summary>
    ''' Set by SearchByAttributes or PrepareBrowserSelection, consumed by SearchNext, and set to
    ''' Nothing when the enumeration ends or is aborted.
    ''' </summary>
    Private searchEnumerator As IDictionaryEnumerator = Nothing
    ''' <summary>
    ''' Suffixes appended in turn to each returned id. With k suffixes, every enumerated series is
    ''' returned k times, once with each suffix.
    ''' </summary>
    Private searchSuffix As String() = Nothing
    ''' <summary>
    ''' Index of the next suffix to use. A value equal to the suffix count means the enumerator must
    ''' move to the next series first.
    ''' </summary>
    Private currentSearchSuffix As Integer = 0

    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements IDatabase.SearchNext
        ' With no suffixes, or after the last suffix of the current series, the enumerator
        ' advances. If it has no more items, it is released and the search ends. An empty suffix
        ' array behaves like no suffixes.
        If (searchSuffix Is Nothing OrElse currentSearchSuffix >= searchSuffix.Count) AndAlso (Not searchEnumerator.MoveNext) Then
            searchEnumerator = Nothing
            Return False
        End If

        objectId = CStr(searchEnumerator.Key)
        If searchSuffix IsNot Nothing Then
            If currentSearchSuffix >= searchSuffix.Count Then currentSearchSuffix = 0
            If searchSuffix.Count > 0 Then
                objectId &= searchSuffix(currentSearchSuffix)
                currentSearchSuffix += 1
            End If
        End If

        ' Every enumerator value must be a FredSeriesInfo, or the CType cast throws
        ' InvalidCastException.
        Dim series = CType(searchEnumerator.Value, FredSeriesInfo)

        ' VB array bounds are inclusive, so New Object(4, 1) is 5 rows by 2 columns. Column 0
        ' holds the attribute names and column 1 their values.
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
    End Function
    ''' <summary>
    ''' After this, SearchByAttributes or PrepareBrowserSelection must run again before the next
    ''' SearchNext.
    ''' </summary>
    Public Sub SearchAbort() Implements IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    ''' <summary>
    ''' attrNames tells the host which attributes to show for browser results. The control is built
    ''' over this instance and opens at the saved startup category.
    ''' </summary>
    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements IDatabase.SearchByBrowser
        attrNames = "name,description,freq,last_update"
        Return New CategoryBrowserControl(Me, browserStartupCategory, True)
    End Function
    ''' <summary>
    ''' Sets up SearchNext over the series the user picked in the browser. When suffixes are given,
    ''' the index starts at their count, so the first SearchNext moves to the first selected series
    ''' before it applies the first suffix.
    ''' </summary>
    Public Sub PrepareBrowserSelection(ByVal selectedIds As String(), Optional ByVal suffix As String() = Nothing) Implements CategoryBrowserControl.ICategorySource.PrepareBrowserSelection
        searchEnumerator = parser.GetSelectedSeriesEnumerator(selectedIds)
        searchSuffix = suffix
        If suffix IsNot Nothing Then
            currentSearchSuffix = searchSuffix.Count
        Else
            currentSearchSuffix = 0
        End If
    End Sub
    Public Sub SetAttributes(ByVal attr As Object) Implements IDatabase.SetAttributes
        'no attributes in this release
    End Sub
    Public Sub WriteObject(ByRef objectId As String, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As WriteType) Implements IDatabase.WriteObject
        'read only database
    End Sub
    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, ByVal attr As Object, ByVal vals As Object, ByVal ids As Object, ByVal overwriteMode As WriteType) Implements IDatabase.WriteObjects
        'read only database
    End Sub
    Public Sub BeginWrite(ByVal label As String) Implements IDatabase.BeginWrite
        'read only database
    End Sub
    Public Sub EndWrite(ByVal reserved As Integer) Implements IDatabase.EndWrite
        'read only database
    End Sub
    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional ByVal overwrite As Boolean = False) Implements IDatabase.CopyObject
        'read only database
    End Sub
    Public Sub DeleteObject(ByVal objectId As String) Implements IDatabase.DeleteObject
        'read only database
    End Sub
    Public Sub RenameObject(ByVal srcObjectId As String, ByVal destObjectId As String) Implements IDatabase.RenameObject
        'read only database
    End Sub
    ''' <summary>
    ''' No custom commands are offered, and DoCommand returns Nothing for any id.
    ''' </summary>
    Public Function GetCommandIds() As Object Implements IDatabase.GetCommandIds
        Return Nothing
    End Function
    Public Function DoCommand(ByVal commandId As String, ByVal args As Object) As Object Implements IDatabase.DoCommand
        Return Nothing
    End Function
    ''' <summary>
    ''' Saves the category the browser closed on, so the next SearchByBrowser opens the control
    ''' there.
    ''' </summary>
    Public Sub SaveStartupCategory(ByVal categoryId As Integer) Implements CategoryBrowserControl.ICategorySource.SaveStartupCategory
        browserStartupCategory = categoryId
    End Sub

    ''' <summary>
    ''' Maps a sort label to a query fragment that ends in &amp;, so it can sit directly in front of
    ''' paramblock. An unknown label, Nothing included, yields Nothing, which concatenates as an
    ''' empty string, so no ordering parameters are sent.
    ''' </summary>
    Private Sub ParseSortOrder(ByRef SortOrderCriteria As String, sortOrderText As String)
        If sortOrderText = "Description" Then
            SortOrderCriteria = "order_by=title&sort_order=asc&"
        ElseIf sortOrderText = "Most Popular" Then
            SortOrderCriteria = "order_by=popularity&sort_order=desc&"
        ElseIf sortOrderText = "Recently Updated" Then
            SortOrderCriteria = "order_by=last_updated&sort_order=desc&"
        ElseIf sortOrderText = "Earliest Values" Then
            SortOrderCriteria = "order_by=observation_start&sort_order=asc&"
        ElseIf sortOrderText = "Latest Values" Then
            SortOrderCriteria = "order_by=observation_end&sort_order=desc&"
        ElseIf sortOrderText = "Highest Frequency" Then
            SortOrderCriteria = "order_by=frequency&sort_order=desc&"
        ElseIf sortOrderText = "Lowest Frequency" Then
            SortOrderCriteria = "order_by=frequency&sort_order=asc&"
        Else
            SortOrderCriteria = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Makes sure the parser holds a category with its children and child series, fetching from the
    ''' server as needed. It returns the id actually loaded, and a negative id becomes the root
    ''' 500000000. The bands are: below 100000000 for catalog categories; 100000000 for the source
    ''' list, plus 100000000 + source id; 200000000 for the release list, plus 200000000 + release
    ''' id; 300000000 and 300000001 for the two searches; 400000000 to 400000005 for the calendar;
    ''' 500000000 for the root.
    ''' </summary>
    Public Function CacheCategoryInfo(categoryId As Integer, filterTags As String(), searchText As String, ByVal sortOrderText As String) As Integer
        ' Page size for a series-id wildcard search other than a lone *. Every other search in the
        ' Search branch asks for 50 results.
        Const seriesLimit As Integer = 1000

        Dim serverLink As String = "https://" & serverUrl  'serverLink is like https://api.stlouisfed.org/fred
        Dim realtimeCriteria As Object = Nothing

        ' When the parser reports a positive state for the category, its cached contents are
        ' returned with no request. The two search categories bypass this check, because their
        ' contents depend on searchText and must be refetched on every call.
        If parser.GetCategoryState(categoryId) > 0 And categoryId <> 300000000 And categoryId <> 300000001 Then
            Return categoryId
        End If
        ' A dated default adds realtime criteria to every catalog request below, and the fragment
        ' ends in &. The sentinel date adds nothing, so the server returns current data.
        If defaultRealtime <> New Date(9999, 12, 31) Then
            Dim dateText As String = defaultRealtime.ToString("yyyy-MM-dd")
            realtimeCriteria = "realtime_start=" & dateText & "&realtime_end=" & dateText & "&"
        End If

        ' paramblock comes last in every catalog URL. Each criteria fragment placed before it ends
        ' in its own &, so the pieces join into one query string without further separators.
        Dim paramblock As String = "file_type=json&api_key=" & apiKey
        If Len(realtimeCriteria) > 0 Then paramblock &= "&" & realtimeCriteria

        Dim filterTagCriteria As String = Nothing
        ' Tags are escaped and joined with ;, so {"usa","gdp"} becomes "tag_names=usa;gdp&".
        ' Nothing or an empty array adds no tag filter.
        If filterTags IsNot Nothing AndAlso filterTags.Count > 0 Then
            filterTagCriteria = Join(EscapeParameterValues(filterTags), ";")
            filterTagCriteria = "tag_names=" & filterTagCriteria & "&"
        End If

        Dim SortOrderCriteria As String = Nothing
        ParseSortOrder(SortOrderCriteria, sortOrderText)

        ' A negative id, such as the initial browserStartupCategory of -1, selects the root.
        If (categoryId < 0) Then
            categoryId = 500000000
        End If

        ' Catalog categories take three requests, for child categories, related categories and
        ' child series, and then a walk up the parent chain. Any request failure throws, and the
        ' category state is left as it was.
        If categoryId < 100000000 Then
            ' Category 0 is the top of the catalog tree. It is added with no parent here and is
            ' also added under the root in the root branch.
            If categoryId = 0 Then
                parser.AddCategory(categoryId, "Categories", -1)
            End If

            Dim status As HttpStatusCode

            Dim CatalogLink As String =
                  serverLink + "/category/children?category_id=" &
                  categoryId & "&" & paramblock
            Dim content As Byte() = Nothing
            If FetchUrl(CatalogLink, content, status) Then
                Dim childCategoryIds As ArrayList = Nothing
                If Not parser.ReadCategoriesReply(content, categoryId, childCategoryIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Dim errorStatus As Integer = Nothing
                Dim errorMessage As String = Nothing
                If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                ' A key problem is reported with a message that points the user at the preference
                ' holding the key. Any other server message is prefixed with what was being
                ' fetched.
                If errorMessage.Contains("api_key") Then
                    Throw New System.Runtime.InteropServices.COMException("invalid or unregistered FRED API key - use View/Preferences from the Database menu to adjust the key value.", -2147219387)
                Else
                    Throw New System.Runtime.InteropServices.COMException("unable to fetch child categories: " & errorMessage, -2147219387)
                End If
            End If


            ' Related categories are read with the same categoryId argument as the child
            ' categories.
            Dim relatedLink As String = serverLink + "/category/related?category_id=" &
                     categoryId & "&" & paramblock
            content = Nothing
            If FetchUrl(relatedLink, content, status) Then
                Dim relatedCategoryIds As ArrayList = Nothing
                If Not parser.ReadCategoriesReply(content, categoryId, relatedCategoryIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Dim errorStatus As Integer = Nothing
                Dim errorMessage As String = Nothing
                If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Throw New System.Runtime.InteropServices.COMException("unable to fetch related categories: " & errorMessage, -2147219387)
            End If

            ' Child series honour the tag filter and sort order, both empty when not given.
            Dim childSeriesLink As String = serverLink + "/category/series?category_id=" &
                     categoryId & "&" & filterTagCriteria & SortOrderCriteria & paramblock
            content = Nothing
            If FetchUrl(childSeriesLink, content, status) Then
                If Not parser.ReadChildSeriesReply(content, categoryId) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Dim errorStatus As Integer = Nothing
                Dim errorMessage As String = Nothing
                If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Throw New System.Runtime.InteropServices.COMException("unable to fetch child series: " & errorMessage, -2147219387)
            End If

            ' Walks up from categoryId while the parser reports a negative state for the current
            ' node's parent. For each such node it fetches /category for that node and lets
            ' ReadCategoriesReply record it, then moves to the node's parent and repeats. The walk
            ' stops at a parent with a known state or when the id goes negative.
            Dim idx, parentIdx As Integer
            idx = categoryId : parentIdx = parser.GetCategoryParent(idx)
            Do While idx >= 0 And parser.GetCategoryState(parentIdx) < 0
                Dim parentsLink As String = serverLink + "/category?category_id=" &
                         idx & "&" & paramblock
                content = Nothing
                If FetchUrl(parentsLink, content, status) Then
                    Dim parentIds As ArrayList = Nothing
                    If Not parser.ReadCategoriesReply(content, -1, parentIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Else
                    Dim errorStatus As Integer = Nothing
                    Dim errorMessage As String = Nothing
                    If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                    Throw New System.Runtime.InteropServices.COMException("unable to fetch child series: " & errorMessage, -2147219387)
                End If
                idx = parser.GetCategoryParent(idx) : parentIdx = parser.GetCategoryParent(idx)
            Loop

        ElseIf categoryId = 100000000 Then
            parser.AddCategory(categoryId, "Sources", -1)

            Dim status As HttpStatusCode

            Dim CatalogLink As String = serverLink + "/sources?" + paramblock
            Dim content As Byte() = Nothing
            If FetchUrl(CatalogLink, content, status) Then
                If Not parser.ReadSourcesReply(content, categoryId, Nothing) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Dim errorStatus As Integer = Nothing
                Dim errorMessage As String = Nothing
                If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Throw New System.Runtime.InteropServices.COMException("unable to fetch sources: " & errorMessage, -2147219387)
            End If

        ElseIf categoryId = 200000000 Then

            ' The release list has no parent of its own. A release appears later as category
            ' 200000000 + release id.
            parser.AddCategory(categoryId, "Releases", -1)

            Dim status As HttpStatusCode

            Dim CatalogLink As String = serverLink + "/releases?" + paramblock
            Dim content As Byte() = Nothing
            If FetchUrl(CatalogLink, content, status) Then
                If Not parser.ReadReleasesReply(content, categoryId, Nothing) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Dim errorStatus As Integer = Nothing
                Dim errorMessage As String = Nothing
                If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Throw New System.Runtime.InteropServices.COMException("unable to fetch sources: " & errorMessage, -2147219387)
            End If

        ElseIf categoryId < 200000000 Then
            ' Recovers the source id from the band, so category 100000012 lists the releases of
            ' source 12.
            Dim sourceId As Integer = categoryId - 100000000

            Dim status As HttpStatusCode

            Dim CatalogLink As String = serverLink + "/source/releases?source_id=" & CInt(sourceId) & "&" & paramblock
            Dim content As Byte() = Nothing
            If FetchUrl(CatalogLink, content, status) Then
                If Not parser.ReadReleasesReply(content, categoryId, Nothing) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Dim errorStatus As Integer = Nothing
                Dim errorMessage As String = Nothing
                If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Throw New System.Runtime.InteropServices.COMException("unable to fetch sources: " & errorMessage, -2147219387)
            End If

        ElseIf categoryId < 300000000 Then

            ' Recovers the release id, so category 200000053 lists the series of release 53.
            Dim releaseId As Integer = categoryId - 200000000
            Dim status As HttpStatusCode

            Dim childSeriesLink As String = serverLink + "/release/series?release_id=" & releaseId &
                    "&" & filterTagCriteria & SortOrderCriteria & paramblock

            Dim content As Byte() = Nothing
            If FetchUrl(childSeriesLink, content, status) Then
                If Not parser.ReadChildSeriesReply(content, categoryId) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Dim errorStatus As Integer = Nothing
                Dim errorMessage As String = Nothing
                If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Throw New System.Runtime.InteropServices.COMException("unable to fetch sources: " & errorMessage, -2147219387)
            End If

            ' When the release has no cached parent, for example after PrepareJump cleared it, the
            ' release's sources are fetched. The first id returned becomes the release's parent,
            ' below a freshly added Sources root. If the reply lists no sources, the release keeps
            ' no parent.
            If parser.GetCategoryParent(categoryId) < 0 Then
                'get the release sources

                Dim parentSourcesLink As String = serverLink + "/release/sources?release_id=" & releaseId &
                        "&" & paramblock

                content = Nothing
                If FetchUrl(parentSourcesLink, content, status) Then
                    'define the sources category
                    parser.AddCategory(100000000, "Sources", -1)
                    'read the sources link
                    Dim parentSourceIds As New ArrayList
                    If Not parser.ReadSourcesReply(content, 100000000, parentSourceIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                    If parentSourceIds.Count > 0 Then parser.SetCategoryParent(categoryId, CType(parentSourceIds(0), Integer))
                Else
                    Dim errorStatus As Integer = Nothing
                    Dim errorMessage As String = Nothing
                    If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                    Throw New System.Runtime.InteropServices.COMException("unable to fetch child series: " & errorMessage, -2147219387)
                End If
            End If

        ElseIf categoryId = 300000000 Then

            'make sure the fred category is loaded
            If parser.GetCategoryState(500000000) < 0 Then
                ' The root must exist before Search can be added under it. This nested call takes
                ' the root branch, which only adds categories and sends no request.
                CacheCategoryInfo(500000000, Nothing, Nothing, Nothing)
            End If

            parser.AddCategory(categoryId, "Search", 500000000)

            Dim searchCriteria As String = Nothing
            ' "GDP*" asks for up to 1000 matches, while a lone "*" or a full-text phrase asks for
            ' 50.
            Dim effLimit As Integer = 50

            ' Empty search text sends no request. The results are still cleared below, so the
            ' search category ends up with no child series.
            If Len(searchText) > 0 Then
                ' A * anywhere in the text selects a series-id pattern search; any other text is
                ' sent as a full-text search. In both cases the text is percent-escaped first.
                If searchText.Contains("*") Then
                    'series id wildcard search
                    searchCriteria = "search_type=series_id&search_text=" & EscapeParameterValue(searchText) & "&"
                    If searchText <> "*" Then effLimit = seriesLimit
                Else
                    'full text search
                    searchCriteria = "search_type=full_text&search_text=" & EscapeParameterValue(searchText) & "&"
                End If
            End If

            ' Earlier results are cleared first, so the results of successive searches never pile
            ' up in this category.
            parser.ClearChildSeries(categoryId)

            If searchCriteria IsNot Nothing Then
                Dim status As HttpStatusCode
                Dim childSeriesLink As String = serverLink + "/series/search?" & searchCriteria &
                       "limit=" & effLimit & "&" & filterTagCriteria & SortOrderCriteria & paramblock

                Dim content As Byte() = Nothing
                If FetchUrl(childSeriesLink, content, status) Then
                    If Not parser.ReadChildSeriesReply(content, categoryId) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Else
                    Dim errorStatus As Integer = Nothing
                    Dim errorMessage As String = Nothing
                    If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                    Throw New System.Runtime.InteropServices.COMException("unable to fetch series: " & errorMessage, -2147219387)
                End If

            End If

        ElseIf categoryId = 300000001 Then

            ' The series-id search sends no limit parameter and takes the text as given, with no
            ' check for *. Its results are cleared before each read, just like the free search.
            parser.AddCategory(categoryId, "SeriesSearch", -1)

            Dim idSearchCriteria As String = "search_type=series_id&search_text=" & EscapeParameterValue(searchText) & "&"
            Dim status As HttpStatusCode
            Dim childSeriesLink As String = serverLink + "/series/search?" & idSearchCriteria &
                    filterTagCriteria & SortOrderCriteria & paramblock

            parser.ClearChildSeries(categoryId)
            Dim content As Byte() = Nothing
            If FetchUrl(childSeriesLink, content, status) Then
                If Not parser.ReadChildSeriesReply(content, categoryId) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Dim errorStatus As Integer = Nothing
                Dim errorMessage As String = Nothing
                If Not parser.ReadErrorReply(content, errorStatus, errorMessage) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                Throw New System.Runtime.InteropServices.COMException("unable to fetch series: " & errorMessage, -2147219387)
            End If

        ElseIf categoryId = 400000000 Then

            'create calendar root category
            parser.AddCategory(categoryId, "Calendar", -1)
            ' The calendar children use offsets 1 to 5 from 400000000, which the next branch turns
            ' into date windows.
            parser.AddCategory(400000001, "Tomorrow", categoryId)
            parser.AddCategory(400000002, "Today", categoryId)
            parser.AddCategory(400000003, "Yesterday", categoryId)
            parser.AddCategory(400000004, "Last 7 Days", categoryId)
            parser.AddCategory(400000005, "Next 7 Days", categoryId)

        ElseIf categoryId < 500000000 Then
            ' Turns the calendar offset into an inclusive date window around the current time;
            ' only the yyyy-MM-dd part is sent. Offset 1 is tomorrow, 2 is today and 3 is
            ' yesterday. Offset 4 runs from today minus 6 through today, which is seven days.
            ' Offset 5 runs from tomorrow through tomorrow plus 6.
            Dim curDate As Date = Now
            Dim fromDate As Date
            Dim toDate As Date
            Dim idOffset As Integer

            idOffset = categoryId - 400000000
            If idOffset = 1 Then
                fromDate = curDate.AddDays(1)
                toDate = fromDate
            ElseIf idOffset = 2 Then
                fromDate = curDate
                toDate = fromDate
            ElseIf idOffset = 3 Then
                fromDate = curDate.AddDays(-1)
                toDate = fromDate
            ElseIf idOffset = 4 Then
                'last 7 days
                toDate = curDate
                fromDate = toDate.AddDays(-6)
            ElseIf idOffset = 5 Then
                'next 7 days
                fromDate = curDate.AddDays(1)
                toDate = fromDate.AddDays(6)
            End If

            'get the calendar page for this date
            Dim limitDate As Date = curDate.Add(New TimeSpan(366, 0, 0, 0))
            Dim limitDateText As String = limitDate.ToString("yyyy-MM-dd")

            ' The window is sent as the realtime range and release dates come back newest first,
            ' at most 1000 of them. Release dates with no data are included.
            Dim url As String = "https://" & serverUrl &
               "/releases/dates?" &
               "order_by=release_date" &
               "&sort_order=desc" &
               "&realtime_start=" & fromDate.ToString("yyyy-MM-dd") &
               "&realtime_end=" & toDate.ToString("yyyy-MM-dd") &
               "&limit=1000" &
               "&include_release_dates_with_no_data=true" &
               "&file_type=json" &
               "&api_key=" & apiKey
            Dim content As Byte() = Nothing
            Dim status As HttpStatusCode
            If FetchUrl(url, content, status) Then
                If Not parser.ReadReleasesDatesReply(content, categoryId, Nothing) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                ' Unlike the other branches, the error reply is not parsed here; a single fixed
                ' message is thrown instead.
                Throw New System.Runtime.InteropServices.COMException("unable to fetch release update information from server", -2147219387)
            End If

        ElseIf categoryId = 500000000 Then

            ' Builds the root and its five top-level children in the parser without any request.
            ' Their contents load only when each child is itself passed to this function.
            parser.AddCategory(categoryId, "FRED", -1)
            parser.AddCategory(300000000, "All Series Search", categoryId)
            parser.AddCategory(400000000, "Calendar", categoryId)
            parser.AddCategory(0, "Categories", categoryId)
            parser.AddCategory(100000000, "Sources", categoryId)
            parser.AddCategory(200000000, "Releases", categoryId)

        End If

        ' Every branch that finishes marks the category with state 0. An exception from any
        ' request skips this line and leaves the previous state in place.
        parser.SetCategoryState(categoryId, 0)

        Return categoryId
    End Function
    ''' <summary>
    ''' Loads or refreshes the category, then reads everything out of the parser's cache. It returns
    ''' the effective id, so a caller that passed a negative id learns that the root was opened.
    ''' </summary>
    Public Function GetCategoryInfo(ByVal categoryId As Integer, filterTags As String(), ByVal searchText As String, ByVal sortOrderText As String, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds As Integer(), ByRef childDescriptions As String(), ByRef childSeriesNames As String(), ByRef childSeriesDescriptions As String()) As Integer Implements CategoryBrowserControl.ICategorySource.GetCategoryInfo
        categoryId = CacheCategoryInfo(categoryId, filterTags, searchText, sortOrderText)
        parser.GetCategoryInfo(categoryId,
           parentId, description, categoryPath, childIds, childDescriptions, childSeriesNames, childSeriesDescriptions)
        Return categoryId
    End Function
    ''' <summary>
    ''' Fills updates with the series' vintage dates, newest first. A failed fetch or an unreadable
    ''' reply throws rather than returning False, so any normal return is True.
    ''' </summary>
    Public Function GetSeriesUpdateInfo(seriesId As String, ByRef updates() As String) As Boolean Implements CategoryBrowserControl.ICategorySource.GetSeriesUpdateInfo
        Dim url As String = "https://" & serverUrl &
            "/series/vintagedates?" &
            "series_id=" & StrConv(seriesId, VbStrConv.Uppercase) &
            "&sort_order=desc" &
            "&file_type=json" &
            "&api_key=" & apiKey
        Dim content As Byte() = Nothing
        Dim status As HttpStatusCode
        If FetchUrl(url, content, status) Then
            If Not parser.ReadSeriesVintagesReply(content, updates) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
        Else
            Throw New System.Runtime.InteropServices.COMException("unable to fetch series update information from server", -2147219387)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Handles only the release band. All release dates from 1900 up to a year ahead are fetched
    ''' newest first. The list is then cut so it starts with the first upcoming date, followed by
    ''' all past dates. Ids outside the band return False with no request.
    ''' </summary>
    Public Function GetCategoryUpdateInfo(categoryId As Integer, ByRef updates() As String) As Boolean Implements CategoryBrowserControl.ICategorySource.GetCategoryUpdateInfo
        If categoryId >= 200000000 And categoryId < 300000000 Then
            Dim releaseId As Integer = categoryId - 200000000

            Dim now As Date = Date.Now
            Dim limitDate As Date = now.Add(New TimeSpan(366, 0, 0, 0))
            Dim limitDateText As String = limitDate.ToString("yyyy-MM-dd")
            Dim url As String = "https://" & serverUrl &
               "/release/dates?" &
               "release_id=" & releaseId &
               "&sort_order=desc" &
               "&realtime_start=1900-01-01" &
               "&realtime_end=" & limitDateText &
               "&limit=1000" &
               "&include_release_dates_with_no_data=true" &
               "&file_type=json" &
               "&api_key=" & apiKey

            Dim content As Byte() = Nothing
            Dim status As HttpStatusCode
            If FetchUrl(url, content, status) Then
                If Not parser.ReadReleaseDatesReply(content, updates) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Throw New System.Runtime.InteropServices.COMException("unable to fetch release update information from server", -2147219387)
            End If

            'find last published release
            Dim i As Integer = 0
            ' The dates are in descending order, so the first one not after now is the most recent
            ' past release. CType parses each string as a Date. If every date lies in the future,
            ' the loop ends with i equal to the count.
            For i = 0 To updates.Count - 1
                If CType(updates(i), Date) <= now Then Exit For
            Next

            'truncate the array
            Dim startIndex As Integer = 1
            ' Keeps the array from index i - 1, which is the nearest upcoming date. For [F3, F2,
            ' F1, P1, P2], i is 3, the tail from index 2 is shifted to the front, and the array
            ' shrinks to [F1, P1, P2]. When i is 0 or 1 the array is already in that shape and is
            ' left alone, and that also covers an empty array.
            If i > startIndex Then
                For j As Integer = i - startIndex To updates.Count - 1
                    updates(j - (i - startIndex)) = updates(j)
                Next
                ReDim Preserve updates(updates.Count - (i - startIndex) - 1)
            End If

            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the catalog categories that hold a series, placed into a list that is created or
    ''' emptied first so earlier ids do not remain. Unlike the read methods, the series id is sent
    ''' as given, without upper-casing.
    ''' </summary>
    Public Function GetSeriesCategories(seriesid As String, ByRef categoryIds As ArrayList) As Boolean Implements CategoryBrowserControl.ICategorySource.GetSeriesCategories
        Dim url As String = "https://" & serverUrl &
            "/series/categories?" &
            "series_id=" & seriesid &
            "&file_type=json" &
            "&api_key=" & apiKey
        Dim content As Byte() = Nothing
        Dim status As HttpStatusCode
        If FetchUrl(url, content, status) Then
            If categoryIds Is Nothing Then
                categoryIds = New ArrayList()
            Else
                categoryIds.Clear()
            End If
            If Not parser.ReadCategoriesReply(content, -1, categoryIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
        Else
            Throw New System.Runtime.InteropServices.COMException("unable to fetch series category information from server", -2147219387)
        End If
        Return True
    End Function
    ''' <summary>
    ''' releaseId stays -1 unless the reply lists at least one release, in which case the first one
    ''' is used.
    ''' </summary>
    Public Function GetSeriesRelease(ByVal seriesid As String, ByRef releaseId As Integer) As Boolean Implements CategoryBrowserControl.ICategorySource.GetSeriesRelease
        Dim url As String = "https://" & serverUrl &
            "/series/release?" &
            "series_id=" & seriesid &
            "&file_type=json" &
            "&api_key=" & apiKey
        Dim content As Byte() = Nothing
        Dim status As HttpStatusCode
        releaseId = -1
        If FetchUrl(url, content, status) Then
            Dim releaseIds As ArrayList = New ArrayList()
            If Not parser.ReadReleasesReply(content, -1, releaseIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            If releaseIds.Count > 0 Then releaseId = CType(releaseIds(0), Integer)
        Else
            Throw New System.Runtime.InteropServices.COMException("unable to fetch series category information from server", -2147219387)
        End If
        Return True
    End Function
    Public Sub DownloadCategoryContent(ByVal id As Integer) Implements CategoryBrowserControl.ICategorySource.DownloadCategoryContent
        'don't download content here the FRED database is always up to date
    End Sub

    'Returns True for success, False for error.
    'If status and content are specified, on true returns
    'the HTTP status; on HTTP.OK, returns the content.
    Private Shared Function FetchUrl(ByVal url As String, ByRef content As Byte(), ByRef status As HttpStatusCode, Optional requireJsonContent As Boolean = True) As Boolean
        ' FetchUrl retries only when a WebException message mentions Gateway Timeout, waiting one
        ' second before each retry, for at most three attempts in all. Other failures return
        ' False: any other exception, no response at all, a body that ends early, or a successful
        ' reply that is not JSON.
        Dim retryCount As Integer = 0
        Dim success As Boolean = False
        ' Callers put "https://" before the server; a server setting that holds its own scheme is
        ' taken as it is.
        If url.StartsWith("https://http://") OrElse url.StartsWith("https://https://") Then url = url.Substring(8)
        Do
            If retryCount > 0 Then Threading.Thread.Sleep(1000)
            Try
                Dim req As HttpWebRequest = WebRequest.Create(url)
                req.UseDefaultCredentials = True
                ' KeepAlive is False, so every attempt opens and closes its own connection.
                req.KeepAlive = False
                Dim resp As HttpWebResponse = Nothing
                Try
                    resp = req.GetResponse
                    success = True
                Catch ex As WebException
                    If InStr(ex.Message, "Gateway Timeout", CompareMethod.Text) > 0 Then
                        retryCount += 1
                        If retryCount <= 2 Then
                            Continue Do
                        End If
                    End If
                    resp = ex.Response
                    ' With no response at all, such as a connection failure, False is returned and
                    ' content keeps whatever value the caller passed in.
                    If resp Is Nothing Then Return False
                End Try

                status = resp.StatusCode
                Dim s As Stream = resp.GetResponseStream()
                ' Error bodies are always read, so callers can parse the server's message.
                ' Successful bodies are read only when the content type begins with
                ' application/json, or when requireJsonContent is False.
                If status >= 400 OrElse (Left(req.GetResponse.ContentType, 16) = "application/json" Or Not requireJsonContent) Then
                    ' ContentLength is -1 when the server does not state a length. A stated length
                    ' of 0 gives an empty array and the read loop never runs.
                    Dim contentLength As Integer = CInt(resp.ContentLength)
                    If contentLength >= 0 Then
                        'we have a valid content-length
                        'allocate a buffer of the appropriate size
                        ReDim content(contentLength - 1)
                        Dim pos As Integer = 0
                        Dim tot As Integer
                        Do While pos < contentLength
                            tot = s.Read(content, pos, contentLength - pos)
                            ' Stream.Read returns 0 at end of stream, so reaching 0 before the
                            ' stated length means the body was cut short.
                            If tot = 0 Then Return False 'premature end of stream
                            pos += tot
                        Loop
                    Else
                        'we have an unknown content-length
                        contentLength = 4000
                        ReDim content(contentLength - 1)
                        Dim pos As Integer = 0
                        Dim tot As Integer
                        Do While pos < contentLength
                            tot = s.Read(content, pos, contentLength - pos)
                            If tot = 0 Then Exit Do
                            pos += tot
                            If pos = contentLength Then
                                ReDim Preserve content(contentLength * 2 - 1)
                                contentLength *= 2
                            End If
                        Loop
                        ReDim Preserve content(pos - 1)
                    End If
                    ' Content is filled for error statuses too, but the result is False, which
                    ' callers take as the cue to parse an error reply. Closing hands the
                    ' connection back, so later requests do not wait for one.
                    resp.Close()
                    Return status < 400
                Else
                    'don't know what we got back, but it's not the json content that
                    'we asked for.
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        Loop While Not success AndAlso retryCount <= 2
        Return success
    End Function
    ''' <summary>
    ''' Choosing today's date stores the sentinel, meaning latest values, rather than a dated
    ''' vintage. Today is compared at midnight, so a value that carries a time of day is stored as
    ''' given.
    ''' </summary>
    Public Sub SaveRealtime(realtime As Date) Implements CategoryBrowserControl.ICategorySource.SaveRealtime
        If realtime <> Date.Today Then
            defaultRealtime = realtime
        Else
            defaultRealtime = New Date(9999, 12, 31)
        End If
    End Sub
    Public Sub SaveSearchText(ByVal searchText As String) Implements CategoryBrowserControl.ICategorySource.SaveSearchText
        seriesSearchText = Trim(searchText)
    End Sub
    Public Function GetCategoryDescription(ByVal categoryId As Integer, ByRef parentId As Integer) As String Implements CategoryBrowserControl.ICategorySource.GetCategoryDescription
        Return parser.GetCategoryDescription(categoryId, parentId)
    End Function
    ''' <summary>
    ''' Returns the cached link when there is one. For a single release without a cached link, the
    ''' release is fetched so the parser can record it, and the link is looked up again. Only ids
    ''' strictly between 200000000 and 300000000 trigger the fetch.
    ''' </summary>
    Public Function GetCategoryLink(ByVal categoryId As Integer) As String Implements CategoryBrowserControl.ICategorySource.GetCategoryLink
        'first try to get from the cache
        Dim categoryLink As String = parser.GetCategoryLink(categoryId)

        'if not cached, try to get the link directly from the category
        If Len(categoryLink) = 0 AndAlso (categoryId > 200000000 And categoryId < 300000000) Then
            Dim releaseId As Integer = categoryId - 200000000
            Dim url As String = "https://" & serverUrl &
                "/release?" &
                "release_id=" & releaseId &
                "&file_type=json" &
                "&api_key=" & apiKey
            Dim content As Byte() = Nothing
            Dim status As HttpStatusCode
            Dim parentId As Integer = -1
            If FetchUrl(url, content, status) Then
                Dim releaseIds As ArrayList = New ArrayList()
                If Not parser.ReadReleasesReply(content, -1, releaseIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
                If releaseIds.Count > 0 Then parentId = CType(releaseIds(0), Integer)
            Else
                Throw New System.Runtime.InteropServices.COMException("unable to fetch series category information from server", -2147219387)
            End If
            ' The cache is read again only when the reply listed a release; otherwise the empty
            ' first result is returned.
            If parentId >= 0 Then categoryLink = parser.GetCategoryLink(categoryId)
        End If

        Return categoryLink
    End Function
    ''' <summary>
    ''' Percent-encodes a value with Uri.EscapeDataString and then replaces any remaining apostrophe
    ''' with its %27 hex escape. Nothing is returned unchanged.
    ''' </summary>
    Private Function EscapeParameterValue(ByVal val As String) As String
        If val IsNot Nothing Then
            val = Uri.EscapeDataString(val)
            val = Replace(val, "'", Uri.HexEscape("'"c))
        End If
        Return val
    End Function
    ''' <summary>
    ''' Escapes the elements in place, so the caller's array also holds the escaped values
    ''' afterwards.
    ''' </summary>
    Private Function EscapeParameterValues(ByVal vals As String()) As String()
        If vals IsNot Nothing Then
            For i As Integer = 0 To vals.Count - 1
                vals(i) = EscapeParameterValue(vals(i))
            Next
        End If
        Return vals
    End Function

    ''' <summary>
    ''' Pages through the series' tags 1000 at a time, adding each page to tagIds. ReadTagsReply
    ''' reports the page size in Limit, and a short page ends the loop. 2300 tags take requests at
    ''' offsets 0, 1000 and 2000. Exactly 1000 tags take one more request, which comes back with an
    ''' empty page.
    ''' </summary>
    Public Function GetSeriesTags(ByVal seriesId As String, ByRef tagIds As ArrayList) As Boolean Implements CategoryBrowserControl.ICategorySource.GetSeriesTags
        Const fetchLimit As Integer = 1000

        'make the request
        Dim url As String = "https://" & serverUrl &
            "/series/tags?" &
            "series_id=" & seriesId &
            "&limit=" & fetchLimit &
            "&order_by=group_id" &
            "&sort_order=asc" &
            "&file_type=json" &
            "&api_key=" & apiKey
        Dim content As Byte() = Nothing
        Dim offset As Integer = 0
        Do
            Dim Limit As Integer = 0
            Dim status As HttpStatusCode
            If FetchUrl(url & "&offset=" & offset, content, status) Then
                If Not parser.ReadTagsReply(content, Limit, tagIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Throw New System.Runtime.InteropServices.COMException("unable to fetch tag information from server", -2147219387)
            End If

            If Limit < fetchLimit Then Exit Do
            offset += fetchLimit
        Loop
        Return True
    End Function
    ''' <summary>
    ''' Works for catalog categories and single releases. When active tags are given, the
    ''' related_tags endpoint is queried with them, escaped and joined with ;. Paging follows
    ''' GetSeriesTags. Any other id returns False without a request.
    ''' </summary>
    Public Function GetCategoryTags(categoryId As Integer, activeTags As String(), ByRef tagIds As ArrayList) As Boolean Implements CategoryBrowserControl.ICategorySource.GetCategoryTags
        Const fetchLimit As Integer = 1000

        'make the request
        Dim url As String
        If categoryId < 100000000 Then
            If activeTags Is Nothing OrElse activeTags.Count = 0 Then
                url = "https://" & serverUrl &
                     "/category/tags?" &
                     "category_id=" & categoryId &
                     "&limit=" & fetchLimit &
                     "&order_by=group_id" &
                     "&sort_order=asc" &
                     "&file_type=json" &
                     "&api_key=" & apiKey
            Else
                Dim tagText As String = Join(EscapeParameterValues(activeTags), ";")
                url = "https://" & serverUrl &
                    "/category/related_tags?" &
                    "category_id=" & categoryId &
                    "&tag_names=" & tagText &
                    "&limit=" & fetchLimit &
                    "&order_by=group_id" &
                    "&sort_order=asc" &
                    "&file_type=json" &
                    "&api_key=" & apiKey
            End If
        ElseIf categoryId > 200000000 And categoryId < 300000000 Then
            Dim releaseId As Integer = categoryId - 200000000
            If activeTags Is Nothing OrElse activeTags.Count = 0 Then
                url = "https://" & serverUrl &
                    "/release/tags?" &
                    "release_id=" & releaseId &
                    "&limit=" & fetchLimit &
                    "&order_by=group_id" &
                    "&sort_order=asc" &
                    "&file_type=json" &
                    "&api_key=" & apiKey
            Else
                Dim tagText As String = Join(EscapeParameterValues(activeTags), ";")
                url = "https://" & serverUrl &
                    "/release/related_tags?" &
                    "release_id=" & releaseId &
                    "&tag_names=" & tagText &
                    "&limit=" & fetchLimit &
                    "&order_by=group_id" &
                    "&sort_order=asc" &
                    "&file_type=json" &
                    "&api_key=" & apiKey
            End If
        Else
            Return False
        End If
        Dim content As Byte() = Nothing
        Dim offset As Integer = 0
        Do
            Dim Limit As Integer = 0
            Dim status As HttpStatusCode
            If FetchUrl(url & "&offset=" & offset, content, status) Then
                If Not parser.ReadTagsReply(content, Limit, tagIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Throw New System.Runtime.InteropServices.COMException("unable to fetch tag information from server", -2147219387)
            End If

            If Limit < fetchLimit Then Exit Do
            offset += fetchLimit
        Loop
        Return True
    End Function
    ''' <summary>
    ''' Loads tags into the parser's shared tag tables, paging 1000 at a time and sorted by
    ''' popularity. Tag names, when given, take precedence over the group id. At the end the
    ''' matching group, if it exists, is marked loaded, and GetTagGroupContents checks that flag
    ''' before fetching again.
    ''' </summary>
    Public Function CacheTagInfo(tagNames As String(), ByVal tagGroupId As String, Optional ByRef tagIds As ArrayList = Nothing) As Boolean
        Const fetchLimit As Integer = 1000

        'make the request
        Dim tagTableQualifier As String = Nothing
        If tagNames IsNot Nothing AndAlso tagNames.Count > 0 Then
            tagTableQualifier = Join(EscapeParameterValues(tagNames), ";")
            tagTableQualifier = "tag_names=" & tagTableQualifier & "&"
        Else
            tagTableQualifier = "tag_group_id=" & tagGroupId
        End If
        Dim url As String = "https://" & serverUrl &
           "/tags?" &
           tagTableQualifier &
           "&limit=" & fetchLimit &
           "&order_by=popularity" &
           "&sort_order=desc" &
           "&file_type=json" &
           "&api_key=" & apiKey
        Dim content As Byte() = Nothing
        Dim offset As Integer = 0
        Do
            Dim Limit As Integer = 0
            Dim status As HttpStatusCode
            If FetchUrl(url & "&offset=" & offset, content, status) Then
                If Not parser.ReadTagsReply(content, Limit, tagIds) Then Throw New System.Runtime.InteropServices.COMException("server returned unexpected content", -2147219387)
            Else
                Throw New System.Runtime.InteropServices.COMException("unable to fetch tag information from server", -2147219387)
            End If

            If Limit < fetchLimit Then Exit Do
            offset += fetchLimit
        Loop
        Dim tagGroupInfo As FredTagGroupInfo = FredParser_v2.TagGroupLookup(tagGroupId)
        If tagGroupInfo IsNot Nothing Then tagGroupInfo.isLoaded = True
        Return True
    End Function
    ''' <summary>
    ''' Looks in the shared tag table first. On a miss it fetches that single tag by name and looks
    ''' again, and the result can still be Nothing if the reply did not add the tag.
    ''' </summary>
    Public Function GetTagInfo(tagId As String) As FredTagInfo
        Dim tagInfo As FredTagInfo = FredParser_v2.TagLookup(tagId)
        If tagInfo Is Nothing Then
            If CacheTagInfo(New String() {tagId}, Nothing, Nothing) = False Then
                Return Nothing
            Else
                Return FredParser_v2.TagLookup(tagId)
            End If
        Else
            Return tagInfo
        End If
    End Function
    Public Function GetTagGroups(ByVal includeInAddList As Boolean) As String()
        Return FredParser_v2.GetTagGroups(includeInAddList)
    End Function
    Public Function GetTagGroupInfo(tagGroupId As String) As FredTagGroupInfo
        Return FredParser_v2.TagGroupLookup(tagGroupId)
    End Function
    ''' <summary>
    ''' Loads the group's tags the first time it is asked for, or while it is not yet marked loaded.
    ''' It then returns up to itemLimit names, and limitExceeded reports whether the limit was hit.
    ''' </summary>
    Public Function GetTagGroupContents(tagGroupId As String, itemLimit As Integer, ByRef limitExceeded As Boolean, requiredItem As String) As String() Implements CategoryBrowserControl.ICategorySource.GetTagGroupContents
        Dim tagGroupInfo As FredTagGroupInfo = FredParser_v2.TagGroupLookup(tagGroupId)
        If tagGroupInfo Is Nothing OrElse Not tagGroupInfo.isLoaded Then
            If CacheTagInfo(Nothing, tagGroupId, Nothing) = False Then
                limitExceeded = False
                Return Nothing
            Else
                tagGroupInfo = FredParser_v2.TagGroupLookup(tagGroupId)
            End If
        End If
        Return FredParser_v2.TagGroupContents(tagGroupId, itemLimit, limitExceeded, requiredItem)
    End Function
    ''' <summary>
    ''' GetTagInfo may send a request for an uncached tag; an unknown tag yields Nothing.
    ''' </summary>
    Public Function GetTagDescription(tagid As String) As String Implements CategoryBrowserControl.ICategorySource.GetTagDescription
        Dim tagInfo As FredTagInfo = GetTagInfo(tagid)
        If tagInfo Is Nothing Then
            Return Nothing
        Else
            Return tagInfo.description
        End If
    End Function
    ''' <summary>
    ''' A tag's parent field holds the id of its tag group.
    ''' </summary>
    Public Function GetTagGroupId(tagid As String) As String Implements CategoryBrowserControl.ICategorySource.GetTagGroupId
        Dim tagInfo As FredTagInfo = GetTagInfo(tagid)
        If tagInfo Is Nothing Then
            Return Nothing
        Else
            Return tagInfo.parent
        End If
    End Function
    ''' <summary>
    ''' Returns the whole group the tag belongs to, and passes that group id back through
    ''' tagGroupId. An unknown tag returns Nothing and leaves tagGroupId and limitExceeded
    ''' untouched.
    ''' </summary>
    Public Function GetTagSiblings(tagId As String, ByRef tagGroupId As String, itemLimit As Integer, ByRef limitExceeded As Boolean, requiredItem As String) As String() Implements CategoryBrowserControl.ICategorySource.GetTagSiblings
        Dim tagInfo As FredTagInfo = GetTagInfo(tagId)
        If tagInfo Is Nothing Then
            Return Nothing
        Else
            tagGroupId = tagInfo.parent
            Return GetTagGroupContents(tagGroupId, itemLimit, limitExceeded, requiredItem)
        End If
    End Function
    ''' <summary>
    ''' A single release keeps its cached parent only when that parent lies strictly between
    ''' 100000000 and 200000000, that is, a single source. Any other parent is cleared to -1, so the
    ''' next CacheCategoryInfo for the release fetches its sources and links it under the first one.
    ''' </summary>
    Public Sub PrepareJump(ByVal categoryId As Integer) Implements CategoryBrowserControl.ICategorySource.PrepareJump
        If categoryId > 200000000 And categoryId < 300000000 Then
            Dim id As Integer = parser.GetCategoryParent(categoryId)
            If id <= 100000000 Or id >= 200000000 Then
                parser.SetCategoryParent(categoryId, -1)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reads the same shared list as GetTagGroups; forAddFilter is passed through as its
    ''' includeInAddList flag.
    ''' </summary>
    Public Function GetTagGroupIds(ByVal forAddFilter As Boolean) As String() Implements CategoryBrowserControl.ICategorySource.GetTagGroupIds
        Return FredParser_v2.GetTagGroups(forAddFilter)
    End Function
    ''' <summary>
    ''' Returns the group's description, or Nothing when the group id is not known to the shared tag
    ''' tables.
    ''' </summary>
    Public Function GetTagGroupLabel(ByVal tagGroupId As String) As String Implements CategoryBrowserControl.ICategorySource.GetTagGroupLabel
        Dim tagGroupInfo As FredTagGroupInfo = GetTagGroupInfo(tagGroupId)
        If tagGroupInfo IsNot Nothing Then
            Return tagGroupInfo.tagGroupDescription
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Forwards the browser's request to the parser.
    ''' </summary>
    Public Sub FlushChildSeries() Implements CategoryBrowserControl.ICategorySource.FlushChildSeries
        parser.FlushChildSeries()
    End Sub
End Class
