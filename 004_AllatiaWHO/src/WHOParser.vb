Option Compare Text

Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Keeps two caches filled from service replies: category id to GHOCategoryInfo, which forms
''' the browse tree through parent ids, and series name to GHOSeriesInfo. Option Compare Text
''' makes = and &lt;&gt; on strings case-insensitive, but the Equals and Contains calls and
''' Hashtable key checks below stay case-sensitive.
''' </summary>
Public Class WHOParser

    ' Request: /gho/athena/meta/GHO.json - List of Indicators
    ' Request: /gho/athena/data/GHO/AIR_DALY__REGION:EUR__COUNTRY:DEU,FIN.json?profile=simple
    ' Returns:   $.fact[0]["Dim"][0]["code"] = REGION:EUR
    '              $.fact[0]["Dim"][1]["code"] = COUNTRY:DEU
    '              $.fact[0]["Attr"][1]["code"] = {MEASURE:TOTAL}
    '              $.fact[0]["Attr"][1]["code"] = {UNIT:PER_100000_POP}

    Public lastCategoryId As Integer
    Public lastObjectType As String = Nothing
    Public lastErrorMessage As String = Nothing

    ''' <summary>
    ''' Cached info from Get Series Data call, Hashtable with key of series name
    ''' </summary>
    ''' <remarks></remarks>
    Public cachedSeriesInfo As Hashtable = Nothing
    ''' <summary>
    ''' Keys are boxed Integers, so a lookup with another numeric type such as Long finds
    ''' nothing.
    ''' </summary>
    Public cachedCategoryInfo As Hashtable = Nothing
    Public DimensionArray As ArrayList

    Public Sub New()
        ' Initialize the series name to information hashtable.
        cachedSeriesInfo = New Hashtable
        cachedCategoryInfo = New Hashtable
    End Sub


    ''' <summary>
    ''' Returns the current state of the category in the category cache
    ''' </summary>
    ''' <param name="categoryid"></param>
    ''' <returns>
    ''' -1: category not found, 
    ''' 0 category exists, children have not been read
    ''' 1 category exists, children have been read
    ''' </returns>
    ''' <remarks></remarks>
    Public Function GetCategoryState(ByVal categoryid As Integer) As Integer

        ' Hashtable returns Nothing for a missing key, which the -1 branch relies on.
        Dim objCategoryInfo = cachedCategoryInfo(categoryid)
        If Not objCategoryInfo Is Nothing Then
            ' Category is in cache
            If objCategoryInfo.location >= 0 Then
                ' Category has been read as a parent
                Return 1
            Else
                ' Category has not been read as a parent
                Return 0
            End If
        Else
            ' Category not found in cache
            Return -1
        End If
    End Function


    ''' <summary>
    ''' Returns the current description of the category in the category cache
    ''' </summary>
    ''' <param name="categoryId"></param>
    ''' <returns>Description of the category or Nothing if category is not found in the category cache</returns>
    ''' <remarks></remarks>
    Public Function GetCategoryDescription(ByVal categoryId As Integer, ByRef parentId As Integer) As String

        Dim objCategoryInfo As GHOCategoryInfo = cachedCategoryInfo(categoryId)
        If Not objCategoryInfo Is Nothing Then
            ' Category is in cache
            parentId = objCategoryInfo.parent
            Return objCategoryInfo.description
        Else
            ' Category not found in cache
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Reads the series attribute information from the JSON reply.
    ''' </summary>
    ''' <param name="content">JSON content for the series</param>
    ''' <param name="attr">The object with series attributes</param>
    ''' <param name="attrsInfo">HashTable of attributes for a series</param>
    ''' <returns>True for success</returns>
    ''' <remarks></remarks>
    Public Function ReadAttributesReply(ByVal content As Byte(), ByRef attr As Object, ByRef attrsInfo As Hashtable) As Boolean

        'parse content json into jobject and read category data
        Dim contentString = Encoding.ASCII.GetString(content)
        ' Only JsonReaderException is turned into False. A reply lacking fact or dimension
        ' raises NullReferenceException to the caller.
        Try
            ' Content was decoded as ASCII, so any byte above 127 arrives here as a question
            ' mark.
            Dim contentObject As JObject = JObject.Parse(contentString)
            Dim contentTemp As New List(Of String)
            Dim temp As JToken = contentObject("fact")

            ' With facts present, years come from each fact's YEAR dimension. With no facts,
            ' they come from the code labels of the YEAR entry under dimension.
            If temp.Count > 0 Then
                If temp.Type = JTokenType.Array Then 'usually check if array first
                    For Each item In temp
                        Dim Dimensions As JToken = item.Item("Dim")
                        Dim tempstring As String = ""
                        If Dimensions.Type = JTokenType.Array Then 'usually check if array first
                            For Each child In Dimensions
                                If child.Item("category").ToString.Equals("YEAR") Then
                                    tempstring = child.Item("code").ToString
                                    contentTemp.Add(tempstring)
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If
            Else
                Dim dimensions As JToken = contentObject("dimension")
                If dimensions IsNot Nothing Then
                    If dimensions.Type = JTokenType.Array Then
                        For Each child In dimensions
                            If child.Item("label").ToString.Equals("YEAR") Then
                                Dim timeDimensions As JArray = child.Item("code")
                                If timeDimensions.Type = JTokenType.Array Then
                                    For Each year As JToken In timeDimensions
                                        Dim tempString As String = year.Item("label").ToString
                                        contentTemp.Add(tempString)
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            Dim Dimensionstemp As JToken = contentObject("dimension")
            For Each d As JToken In Dimensionstemp
                Dim codeArray As JArray = d.Item("code")
                For Each temp2 As JToken In codeArray
                    Dim attributes As JToken = temp2.Item("attr")
                    If attributes.Type = JTokenType.Array Then 'usually check if array first
                        If attributes.Type = JTokenType.Array Then
                            For Each subchild In attributes
                                Dim attributeTitle As String = subchild.Item("category").ToString
                                Dim attributeValue As String = subchild.Item("value").ToString
                                ' The first value seen for an attribute category wins, and
                                ' later codes with the same category are ignored.
                                If Not attrsInfo.ContainsKey(attributeTitle) Then
                                    attrsInfo.Add(attributeTitle, attributeValue)
                                End If
                            Next
                        End If
                    End If
                Next
            Next
            'attributes have been collected, collect start and end time

            If contentTemp.Count > 0 Then
                ' Start and end are the first and last years in reply order, not the minimum
                ' and maximum: facts for 2010, 2005 and 2012 give start 2010 and end 2012.
                ' Keys already in attrsInfo are kept, so a caller can preset them.
                If Not attrsInfo.ContainsKey("start") Then
                    attrsInfo.Add("start", contentTemp.Item(0))
                End If
                If Not attrsInfo.ContainsKey("end") Then
                    attrsInfo.Add("end", contentTemp.Item(contentTemp.Count - 1))
                End If
            End If
            If Not attrsInfo.ContainsKey("freq") Then
                ' Every series read here is treated as annual.
                attrsInfo.Add("freq", "A")
            End If

            'all attributes parsed into attrsInfo Hashtable, return False if there is no start
            If Not attrsInfo.ContainsKey("start") AndAlso Not attrsInfo.ContainsKey("start") Then
                ' Without any year there is no start, so attr is left as passed in.
                Return False
            Else
                'attr returned as ref
                ConvertHT_2_ObjectArray(attr, attrsInfo)
                Return True
            End If

        Catch ex As JsonReaderException
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the series observations from the JSON reply.
    ''' </summary>
    ''' <param name="content">JSON String (data) for the series</param>
    ''' <param name="vals">The object array with series values</param>
    ''' <returns>True for success</returns>
    ''' <remarks>Properly formats the array for the return value</remarks>
    Public Function ReadDataReply(ByVal content As Byte(), ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) As Boolean

        ' vals is array of values, ids is array of dates

        ' Must return the requested series attributes (frequency, start date, end date...)
        '   REQUEST must be for only a single series

        Dim attrsInfo As Hashtable = New Hashtable

        ' read attributes
        ReadAttributesReply(content, attr, attrsInfo)

        'parse content json into jobject and read category data
        Dim contentString = Encoding.ASCII.GetString(content)
        ' This second parse is outside any Try, so malformed JSON reaches the caller as
        ' JsonReaderException even though the attribute read returned False.
        Dim contentObject As JObject = JObject.Parse(contentString)
        Dim valuesList As New List(Of KeyValuePair(Of String, String))
        Dim vFreq As String = "A"
        Dim values As JToken = contentObject("fact")
        ' An empty fact array goes on to the all-missing series built from start and end below;
        ' without any year there is no such series, and False is returned.
        If values.Count = 0 AndAlso Not attrsInfo.ContainsKey("start") Then
            Return False
        End If
        'for annual data, pull values by year and display
        If values.Type = JTokenType.Array Then
            For Each value In values
                Dim Dimensions As JToken = value.Item("Dim")
                Dim time As String = ""
                If Dimensions.Type = JTokenType.Array Then
                    For Each t In Dimensions
                        If t.Item("category").ToString.Equals("YEAR") Then
                            time = t.Item("code").ToString
                            Exit For
                        End If
                    Next
                End If
                Dim observation As JToken = value.Item("value")
                Dim observationString As String = ""
                If observation.Type = JTokenType.Object Then
                    ' A value object without numeric becomes NA, which ConvertHT_2_ObjectArray
                    ' turns into NaN.
                    observationString = observation("numeric")
                    If observationString Is Nothing Then
                        observationString = "NA"

                    End If

                End If
                valuesList.Add(New KeyValuePair(Of String, String)(time, observationString.ToString))

            Next
            ' AddMissingData takes the first and last keys as its range, so the list must be
            ' in year order. Four-digit year strings sort as text in chronological order.
            valuesList.Sort(Function(kv1, kv2) kv1.Key.CompareTo(kv2.Key))


        End If
        If valuesList.Count > 0 Then
            'if at least one value is returned, check/build series based on first, and add missing data values
            Dim wholeSeries As Dictionary(Of String, String) = AddMissingData(vFreq, valuesList)
            ConvertHT_2_ObjectArray(wholeSeries, vals, ids)
        Else
            'no values available, build series based on start and end date, and add missing values
            Dim firstDate As String = CStr(attrsInfo("start"))
            Dim lastDate As String = CStr(attrsInfo("end"))

            Dim wholeSeries As Dictionary(Of String, String) = AddAllNAs(vFreq, firstDate, lastDate)
            ConvertHT_2_ObjectArray(wholeSeries, vals, ids)
        End If
        Return True

    End Function

    ''' <summary>
    ''' Builds an annual frequency series containing only missing values. No checking is performed for valid combinations of frequencies 
    ''' and dates. 
    ''' </summary>
    ''' <param name="vFreq">Frequency enumeration as string.</param>
    ''' <param name="start">First year of the series.</param>
    ''' <param name="ends">Last year of the series.</param>
    ''' <returns>A dictionary with missing values for every date.</returns>
    ''' <remarks></remarks>
    Public Function AddAllNAs(ByVal vFreq As String, ByVal start As String, ByVal ends As String) As Dictionary(Of String, String)
        Dim firstDate As Date
        Dim lastDate As Date
        ' ParseExact with yyyy gives 1 January of that year. Start 2005 and end 2008 give four
        ' NA entries, and a start after the end gives only the start entry.
        firstDate = CDate(Date.ParseExact(start, "yyyy", DateTimeFormatInfo.InvariantInfo))
        lastDate = CDate(Date.ParseExact(ends, "yyyy", DateTimeFormatInfo.InvariantInfo))

        ' add the first one from before the loop
        Dim wholeSeries As Dictionary(Of String, String)
        wholeSeries = New Dictionary(Of String, String)
        ' Keys are four-digit years, as AddMissingData gives, in the calendar they were read in.
        wholeSeries.Add(firstDate.ToString("yyyy", DateTimeFormatInfo.InvariantInfo), "NA")
        While firstDate < lastDate
            ' Only frequency A advances the date, compared without case under Option Compare
            ' Text. ReadDataReply always passes A.
            If (vFreq = "A") Then
                Dim newDate As Date = firstDate.AddYears(1)
                wholeSeries.Add(newDate.ToString("yyyy", DateTimeFormatInfo.InvariantInfo), "NA")
                firstDate = newDate
            End If
        End While
        AddAllNAs = wholeSeries
    End Function


    ''' <summary>
    ''' Adds missing data entries for annual frequency series. No checking is performed for valid combinations of frequencies 
    ''' and dates. 
    ''' </summary>
    ''' <param name="vFreq">Frequency enumeration as string.</param>
    ''' <param name="vData">Existing data with possible breaks.</param>
    ''' <returns>A dictionary with no missing values.</returns>
    ''' <remarks></remarks>
    Public Function AddMissingData(ByVal vFreq As String, ByVal vData As List(Of KeyValuePair(Of String, String))) As Dictionary(Of String, String)
        Dim firstDate As Date
        Dim lastDate As Date
        Dim i As Integer

        ' vData must be non-empty and sorted by year. Example: keys 2003, 2005 and 2006 give
        ' 2003, 2004, 2005 and 2006, with 2004 left as NA.
        i = vData.Count - 1
        ' Calculate the elapsed time and add any missing observations.
        firstDate = CDate(Date.ParseExact(vData(0).Key.ToString, "yyyy", Nothing))
        lastDate = CDate(Date.ParseExact(vData(i).Key.ToString, "yyyy", Nothing))

        Dim wholeSeries As Dictionary(Of String, String) = New Dictionary(Of String, String)
        wholeSeries.Add(vData(0).Key.ToString, "NA")
        While firstDate < lastDate
            If (vFreq = "A") Then
                Dim newDate As Date = firstDate.AddYears(1)
                Dim newDateString As String = newDate.ToString("yyyy")
                wholeSeries.Add(newDateString, "NA")
                firstDate = newDate
            End If
        End While

        For Each kv As KeyValuePair(Of String, String) In vData
            If wholeSeries.ContainsKey(kv.Key.ToString) Then
                Dim item As String = kv.Key
                ' A year that occurs more than once keeps the value of the last fact for it.
                wholeSeries.Item(item) = kv.Value
            End If
        Next
        AddMissingData = wholeSeries
    End Function

    ''' <summary>
    ''' Convert a hash table to an object array of strings
    ''' </summary>
    ''' <param name="attr"></param>
    ''' <param name="seriesAttributeInfo"></param>
    ''' <remarks></remarks>
    Public Shared Sub ConvertHT_2_ObjectArray(ByRef attr As Object, ByVal seriesAttributeInfo As Hashtable)

        Dim dimCount As Integer = seriesAttributeInfo.Count
        Dim i As Integer = 0
        ' A count of 0 gives an empty 0-by-2 array.
        attr = New Object(dimCount - 1, 1) {}
        For Each kv As DictionaryEntry In seriesAttributeInfo
            attr(i, 0) = kv.Key
            attr(i, 1) = kv.Value
            i = i + 1
        Next
    End Sub

    Public Shared Sub ConvertHT_2_ObjectArray(ByRef seriesObservationInfo As Dictionary(Of String, String), ByRef vals As Object, ByRef ids As Object)
        Dim i As Integer = 0
        Dim dimCount As Integer = seriesObservationInfo.Count
        ' ids and vals are filled in the same enumeration pass, so each year stays beside its
        ' value. A value that is neither numeric nor NA leaves its slot at 0, the default for
        ' Double. Values come as the service writes them, with a decimal point in any locale.
        ids = New String(dimCount - 1) {}
        vals = New Double(dimCount - 1) {}
        For Each kv As KeyValuePair(Of String, String) In seriesObservationInfo
            'add dates, values
            ids(i) = kv.Key
            If IsNumeric(kv.Value) Then
                vals(i) = Double.Parse(kv.Value, CultureInfo.InvariantCulture)
            ElseIf kv.Value.Equals("NA") Then
                vals(i) = Double.NaN
            End If
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Adds a category to the category cache
    ''' </summary>
    ''' <param name="categoryId">Category id</param>
    ''' <param name="description">Category description</param>
    ''' <param name="parentId">Category id of the parent. Default -1 for no parent</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddCategory(ByVal categoryId As Integer,
                                ByVal description As String,
                                Optional ByVal parentId As Integer = -1) As Boolean

        ' Check the category cache and return false if the category already exists.
        Dim objCategoryInfo As GHOCategoryInfo = cachedCategoryInfo(categoryId)
        If objCategoryInfo Is Nothing Then

            ' Add the category information to the category cache
            objCategoryInfo = New GHOCategoryInfo
            ' Location -1 makes GetCategoryState report 0 until SetCategoryState marks the
            ' children as read.
            objCategoryInfo.location = -1
            objCategoryInfo.parent = parentId
            objCategoryInfo.description = description
            cachedCategoryInfo.Add(categoryId, objCategoryInfo)
            Return True
        Else
            ' An existing id is left unchanged.
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the category and series information from the category cache.
    ''' </summary>
    ''' <param name="categoryid">Category id to evaluate</param>
    ''' <param name="parentId">Parent category containing the requested category</param>
    ''' <param name="Description">Category description</param>
    ''' <param name="categoryPath">Category path</param>
    ''' <param name="childIds">Array of sub-category ids or Nothing when there are no sub-categories</param>
    ''' <param name="childDescriptions">Array of sub-category descriptions or Nothing when there are no sub-categories</param>
    ''' <param name="childSeriesNames">Array of series names in the requested category</param>
    ''' <param name="childSeriesDescriptions">Array of series descriptions in the requested category</param>
    ''' <returns>True if requested category was found</returns>
    ''' <remarks></remarks>
    Public Function GetCategoryInfo(ByVal categoryid As Integer,
                                    ByRef parentId As Integer,
                                    ByRef description As String,
                                    ByRef categoryPath As String,
                                    ByRef childIds() As Integer,
                                    ByRef childDescriptions() As String,
                                    ByRef childSeriesNames() As String,
                                    ByRef childSeriesDescriptions() As String) As Boolean

        ' First display any sub-categories

        ' Locate the category in the cache
        Dim objCategoryInfo As GHOCategoryInfo = cachedCategoryInfo(categoryid)
        If Not objCategoryInfo Is Nothing Then

            ' Return the parent and description of the category
            parentId = objCategoryInfo.parent
            description = objCategoryInfo.description

            ' Check the category cache and save a list of the children of the requested category.
            Dim alChildIds As ArrayList = New ArrayList
            Dim htEnumerator As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator
            ' Children are found by scanning the whole cache for a matching parent, so their
            ' order is the Hashtable's enumeration order.
            While htEnumerator.MoveNext
                objCategoryInfo = CType(htEnumerator.Value, GHOCategoryInfo)
                If objCategoryInfo.parent = categoryid Then
                    alChildIds.Add(htEnumerator.Key)
                End If
            End While

            Dim iChildCount As Integer = alChildIds.Count
            ' With no children, ReDim to -1 gives empty arrays, not Nothing.
            ReDim childIds(iChildCount - 1)
            ReDim childDescriptions(iChildCount - 1)
            Dim childId As Object
            Dim i As Integer = 0
            For Each childId In alChildIds
                childIds(i) = CInt(childId)
                objCategoryInfo = cachedCategoryInfo(childId)
                ' add label (indicator code) to label info, infavour of just returning description.
                If Not objCategoryInfo.label Is Nothing Then
                    ' Example: description Deaths with label D1 is returned as Deaths (D1).
                    childDescriptions(i) = objCategoryInfo.description + " (" + objCategoryInfo.label + ")"
                Else
                    childDescriptions(i) = objCategoryInfo.description
                End If
                i = i + 1
            Next

            ' Save a list of the series that are children of the requested category.
            Dim objSeriesInfo As GHOSeriesInfo = Nothing
            Dim slSeriesInfo As SortedList = New SortedList
            htEnumerator = cachedSeriesInfo.GetEnumerator
            Dim id As Integer = 0
            While htEnumerator.MoveNext
                objSeriesInfo = CType(htEnumerator.Value, GHOSeriesInfo)
                If objSeriesInfo.parent = categoryid Then
                    ' Keyed by a running counter, so the SortedList keeps the order in which
                    ' the Hashtable enumerated the series, not name order.
                    slSeriesInfo.Add(id, htEnumerator.Key)

                    id += 1
                End If
            End While

            ' Return the list of child series in the requested category.
            iChildCount = slSeriesInfo.Count
            ReDim childSeriesNames(iChildCount - 1)
            ReDim childSeriesDescriptions(iChildCount - 1)
            i = 0
            htEnumerator = slSeriesInfo.GetEnumerator
            While htEnumerator.MoveNext
                Dim name As Object = htEnumerator.Current.Value
                childSeriesNames(i) = name
                objSeriesInfo = cachedSeriesInfo(name)
                childSeriesDescriptions(i) = objSeriesInfo.description
                i += 1
            End While

            ' Get the category path to use in the description
            ' Category descriptions do not include the full path (path is separated by delim.)
            categoryPath = GetCategoryPath(categoryid)

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Walks up the parent chain, prefixing each description: C under B under A gives A &gt; B
    ''' &gt; C. The walk ends at the first parent id missing from the cache, and an id not in
    ''' the cache returns Nothing.
    ''' </summary>
    Public Function GetCategoryPath(ByVal categoryId As Integer, Optional ByVal delim As String = " > ") As String

        ' Loop through the category hierarchy and return the category path.
        Dim objCategoryInfo As GHOCategoryInfo = cachedCategoryInfo(categoryId)
        Dim l_sCategoryPath As String = Nothing
        While Not objCategoryInfo Is Nothing
            If l_sCategoryPath Is Nothing Then
                l_sCategoryPath = objCategoryInfo.description
            Else
                l_sCategoryPath = objCategoryInfo.description + delim + l_sCategoryPath
            End If
            ' Contains is an ordinal, case-sensitive test regardless of Option Compare Text.
            ' Once the path holds Search By, the entry cached under 900000000 is put in front
            ' and the walk stops, so that entry must be cached.
            If l_sCategoryPath.Contains("Search By") Then
                objCategoryInfo = cachedCategoryInfo(900000000)
                l_sCategoryPath = objCategoryInfo.description + delim + l_sCategoryPath
                Exit While
            End If
            objCategoryInfo = cachedCategoryInfo(objCategoryInfo.parent)
        End While
        Return l_sCategoryPath
    End Function

    ''' <summary>
    ''' Reads the category information from a "get categories" reply stream.
    ''' </summary>
    ''' <param name="content">The content byte array.</param>
    ''' <param name="parentId">The category id making the call.</param>
    ''' <param name="categoriesInfoHT">Hashtable containing category information (key: category id; value: category label and description).</param>
    ''' <returns>True for success.</returns>
    ''' <remarks></remarks>
    Public Function ReadGetCategoriesReply(ByVal content As Byte(),
                                            ByRef parentId As Integer,
                                            ByRef categoriesInfoHT As Hashtable,
                                            searchText As String,
                                           Optional ByRef sourceIds As ArrayList = Nothing) As Boolean

        'parse content json into jobject and read category data
        Dim contentString = Encoding.ASCII.GetString(content)
        Dim contentObject As JObject = JObject.Parse(contentString)
        Dim categories As JArray = contentObject("dimension")(0).Item("code")
        Dim categoryCount As Integer = 0
        Dim categoryId As Integer = parentId

        If categories.Type = JTokenType.Array Then
            For Each item In categories
                Dim categoryLabel As String = item.Item("label").ToString
                Dim categoryDescription As String = item.Item("display").ToString
                ' If checking search, skip the item when the title doesn't have the
                ' search string
                If parentId = 300000000 AndAlso searchText.Length > 0 AndAlso
                    (categoryDescription.IndexOf(searchText, StringComparison.InvariantCultureIgnoreCase) = -1) Then
                    ' Items are skipped only under parent 300000000 with a non-empty
                    ' searchText that the description lacks, compared without case. searchText
                    ' must not be Nothing; pass an empty string for no search.
                    Continue For
                End If
                ' Ids grow by 1000 plus the running count of accepted items, so for parent P
                ' the k-th accepted item gets P + 1000k + k(k-1)/2: P+1000, P+2001, P+3003,
                ' P+4006. Items skipped by the search filter do not advance the id, so an id
                ' depends on the item's position in this reply and on the search text. An id
                ' that another parent's entry holds is another category, so the next free id
                ' is taken instead, and the ids after it follow on from that one.
                categoryId = categoryId + 1000
                categoryId = FreeCategoryId(categoryId, parentId)
                Dim categoryInfo As GHOCategoryInfo = cachedCategoryInfo(categoryId)
                If categoryInfo Is Nothing Then
                    ' The category information isn't in the cache - create a new category.
                    categoryInfo = New GHOCategoryInfo

                    ' Add the category information to the category cache.
                    If parentId >= 0 Then categoryInfo.parent = parentId
                    categoryInfo.description = categoryDescription
                    categoryInfo.label = categoryLabel
                    ' Flagged entries are the ones ClearSearchResults removes.
                    If searchText.Length > 0 Then categoryInfo.IsSearchInfo = True
                    If Not cachedCategoryInfo.ContainsKey(categoryId) Then
                        cachedCategoryInfo.Add(categoryId, categoryInfo)
                    End If
                Else
                    ' The category information is already in the cache - check the parent id.
                    If (parentId >= 0) AndAlso (categoryInfo.parent <> parentId) Then
                        ' Because categories can have multiple parents, and only one parent id
                        '   is stored, if the category's parent id in the cash is different than
                        '   the parent id passed into this function then set the category
                        '   cache state for the existing parent id to indicate that this category 
                        '   is no longer a child of that parent and update the category cache to 
                        '   indicate that this category is a child of the last parent the category
                        '   was explicitly 'drilled down' to.
                        SetCategoryState(categoryInfo.parent, -1)
                        ' Location -1 makes GetCategoryState report 0 for the old parent, so
                        ' its children are read again on the next visit. The category then
                        ' belongs to this caller only.
                        categoryInfo.parent = parentId
                    End If
                End If

                ' Add the category information to the output hashtable if it isn't already there.
                If Not categoriesInfoHT.ContainsKey(categoryId) Then
                    ' The first label and description pair stored for an id wins.
                    categoriesInfoHT.Add(categoryId, New KeyValuePair(Of String, String)(categoryLabel, categoryDescription))
                End If

                ' sourceIds receives every accepted id in reply order.
                If Not sourceIds Is Nothing Then
                    sourceIds.Add(categoryId)
                End If

                ' Increment the category count.
                categoryCount += 1

                ' Increment the id for the category - guarantee new category ids
                categoryId = categoryId + categoryCount
            Next
        End If
        Return True
    End Function

    Public Sub GetSearchGhoIndicators(content As Byte(), keywordSearch As String)
        Dim parentId As Integer = 300000000
        Dim outHt As New Hashtable
        ' The result table is dropped. The call only fills the category cache under parent
        ' 300000000, flagging the entries for ClearSearchResults when keywordSearch is
        ' non-empty.
        ReadGetCategoriesReply(content, parentId, outHt, keywordSearch)

    End Sub

    ''' <summary>
    ''' Reads the country information from a "get categories" reply stream.
    ''' </summary>
    ''' <param name="content">The content byte array.</param>
    ''' <param name="parentId">The category id (region making the call).</param>
    ''' <returns>True for success.</returns>
    ''' <remarks></remarks>
    Public Function ReadGetCategoriesReply1(ByVal content As Byte(),
                                            ByRef parentId As Integer,
                                            ByRef sourceId As Integer,
                                            searchText As String) As Boolean

        'parse content json into jobject and read category data
        Dim contentString = Encoding.ASCII.GetString(content)
        Dim contentObject As JObject = JObject.Parse(contentString)
        Dim outHt As New Hashtable
        Dim categoryPages As Integer = 2
        Dim items As JToken = contentObject("dimension")
        If items.Type = JTokenType.Array Then
            ' Dimension nodes are numbered parentId + 200,000,000 + 10,000 per kept dimension.
            ' Their values are numbered 100,000,000 above their dimension, plus a running
            ' count. With parentId 5000, the first kept dimension is 200,015,000 and its
            ' values are 300,015,001, 300,015,002 and so on. Integer arithmetic is
            ' overflow-checked, so a parentId within about 300,000,000 of Integer.MaxValue
            ' raises OverflowException.
            Dim categoryId As Integer = parentId + 200000000
            For Each item In items

                Dim categoryType As String = item.Item("label").ToString
                ' These labels are matched with Equals, which stays case-sensitive under
                ' Option Compare Text. They get no node and do not advance the id, so a
                ' dimension's id depends on how many kept dimensions come before it in the
                ' reply.
                If categoryType.Equals("PUBLISHSTATE") Then
                    'ignore this
                ElseIf categoryType.Equals("GHO") Then
                ElseIf categoryType.Equals("YEAR") Then
                ElseIf categoryType.Equals("DATASOURCE") Then
                Else
                    categoryId += 10000
                    ' Sibling indicators' dimension ids can meet: one held under another parent
                    ' is passed over for the next free id.
                    categoryId = FreeCategoryId(categoryId, parentId)
                    Dim categoryLabel As String = item.Item("display").ToString
                    Dim categoryInfo As GHOCategoryInfo = cachedCategoryInfo(categoryId)
                    If categoryInfo Is Nothing Then
                        ' The category information isn't in the cache - create a new category.
                        categoryInfo = New GHOCategoryInfo

                        ' Add the category information to the category cache.
                        If parentId >= 0 Then categoryInfo.parent = parentId
                        ' Example: display WHO region becomes By region, and Country becomes
                        ' By country.
                        If categoryLabel.Equals("WHO region") Then
                            categoryLabel = "Region"
                        End If
                        categoryInfo.description = "By " + categoryLabel.ToLower
                        categoryInfo.label = categoryType
                        If searchText.Length > 0 Then categoryInfo.IsSearchInfo = True
                        If Not cachedCategoryInfo.ContainsKey(categoryId) Then
                            cachedCategoryInfo.Add(categoryId, categoryInfo)
                        End If
                    Else
                        ' The category information is already in the cache - check the parent id.
                        If (parentId >= 0) AndAlso (categoryInfo.parent <> parentId) Then
                            ' Because categories can have multiple parents, and only one parent id
                            '   is stored, if the category's parent id in the cash is different than
                            '   the parent id passed into this function then set the category
                            '   cache state for the existing parent id to indicate that this category 
                            '   is no longer a child of that parent and update the category cache to 
                            '   indicate that this category is a child of the last parent the category
                            '   was explicitly 'drilled down' to.
                            SetCategoryState(categoryInfo.parent, -1)
                            categoryInfo.parent = parentId
                        End If
                    End If

                    'next node down - add countries as categories
                    Dim regionId As Integer = categoryId + 100000000
                    Dim countries As JArray = item.Item("code")
                    If countries.Type = JTokenType.Array Then
                        For Each country In countries
                            regionId += 1
                            regionId = FreeCategoryId(regionId, categoryId)
                            Dim regionType As String = country.Item("label").ToString
                            Dim regionDescription As String = country.Item("display").ToString

                            ' Existing country entries of this dimension are left as they are;
                            ' ids held under another dimension were passed over above.
                            Dim regionInfo As GHOCategoryInfo = cachedCategoryInfo(regionId)
                            If regionInfo Is Nothing Then
                                ' The category information isn't in the cache - create a new category.
                                regionInfo = New GHOCategoryInfo

                                ' Add the category information to the category cache.
                                If categoryId >= 0 Then regionInfo.parent = categoryId
                                regionInfo.description = regionDescription
                                regionInfo.label = regionType
                                If searchText.Length > 0 Then regionInfo.IsSearchInfo = True
                                If Not cachedCategoryInfo.ContainsKey(regionId) Then
                                    cachedCategoryInfo.Add(regionId, regionInfo)
                                End If
                            End If
                        Next
                    End If


                    categoryPages += 1
                End If

            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the available series for a variable
    ''' </summary>
    ''' <param name="parentId">The category id, should have been created from getcategory</param>
    ''' <param name="content">The content byte array.</param>
    ''' <returns>True for success.</returns>
    ''' <remarks></remarks>
    Public Function ReadDataDimensionsReply1(ByRef parentId As Integer,
                                             ByVal vIndicatorId As String,
                                             ByVal content As Byte()) As Boolean
        DimensionArray = New ArrayList
        'parse content json into jobject and read category data
        Dim contentString = Encoding.ASCII.GetString(content)
        Dim contentObject As JObject = JObject.Parse(contentString)
        Dim yearArray As New List(Of String)
        Dim terriotoriesDims As New List(Of List(Of String))
        Dim seriesString As String = ""
        Dim items As JToken = contentObject("dimension")

        If items.Type = JTokenType.Array Then
            Dim indexRegion As Integer = 0
            Dim indexIncrement As Integer = 0


            For Each item In items
                Dim tempList As New List(Of String)
                Dim categoryType As String = item.Item("label").ToString
                If categoryType.Equals("REGION") Then
                    indexRegion = 0
                ElseIf categoryType.Equals("COUNTRY") Then
                    indexRegion = 1
                Else

                    indexRegion = indexIncrement + 1

                End If

                ' The position is stored before the skip checks below, so GHO, YEAR,
                ' PUBLISHSTATE and DATASOURCE still raise the position of the next dimension.
                ' REGION always resets it to 0 and COUNTRY to 1.
                indexIncrement = indexRegion

                'temporary categorization of the dimensions

                If categoryType.Equals("YEAR") Then
                    Dim years As JArray = item.Item("code")
                    If years.Type = JTokenType.Array Then
                        For Each year As JToken In years
                            Dim yearString As String = year.Item("label").ToString
                            yearArray.Add(yearString)
                        Next

                    End If
                    Continue For

                ElseIf categoryType.Equals("PUBLISHSTATE") Then
                    'ignore this.
                    Continue For
                ElseIf categoryType.Equals("GHO") Then
                    'ignore this.
                    Continue For
                ElseIf categoryType.Equals("YEAR") Then
                    'ignore this.
                    Continue For
                ElseIf categoryType.Equals("DATASOURCE") Then
                    'ignore this.
                    Continue For
                Else

                    Dim categoryLabel As String = item.Item("display").ToString
                    Dim elements As JArray = item.Item("code")

                    If elements.Type = JTokenType.Array Then
                        'load the dimension values into a separate list

                        For Each element As JToken In elements

                            Dim categoryType2 As String = element.Item("label").ToString
                            ' Values are stored as label:code pairs, for example REGION:EUR,
                            ' ready to be joined into a series key.
                            tempList.Add(categoryType & ":" & categoryType2)

                        Next

                        Dim dimObject As New DimensionObject
                        dimObject.dimensionName = categoryType
                        dimObject.dimensionValues = tempList
                        dimObject.dimensionIndex = indexIncrement
                        ' Insert shifts entries already at that position, so REGION values end
                        ' up first and COUNTRY values second in every series name. A reply
                        ' without REGION puts COUNTRY (or the next dimension) at the end.
                        terriotoriesDims.Insert(Math.Min(indexIncrement, terriotoriesDims.Count), tempList)
                    End If


                End If
            Next
        End If

        'create dimension combinations
        Dim territoryComb As List(Of List(Of String)) = Nothing
        territoryComb = AppendCombinations(territoryComb, terriotoriesDims)

        Dim UniqueKey As String = ""
        Dim combValues As New List(Of String)
        For Each comb In territoryComb
            ' Values are joined with a double underscore, for example REGION:EUR__COUNTRY:DEU.
            UniqueKey = String.Join("__", comb.ToArray)
            combValues.Add(UniqueKey)
        Next


        'create series names

        For Each o In combValues
            ' Example: indicator AIR_DALY with combination REGION:EUR__COUNTRY:DEU gives the
            ' cache key AIR_DALY__REGION:EUR__COUNTRY:DEU, which has the same form as a data
            ' request path. The description is AIR_DALY___REGION:EUR__COUNTRY:DEU, with three
            ' underscores after the indicator.
            seriesString = vIndicatorId & "___" & o
            Dim tempString As String = vIndicatorId & "__" & o
            'series creation

            'yearArray(0) first year
            'last item of yearArray last year
            Dim objSeriesInfo As GHOSeriesInfo = New GHOSeriesInfo
            objSeriesInfo.description = seriesString
            objSeriesInfo.freq = "A"
            ' Start and end are the first and last YEAR codes in reply order, not the smallest
            ' and largest. A reply with no YEAR codes leaves yearArray empty, and indexing it
            ' throws.
            objSeriesInfo.startText = yearArray(0)
            objSeriesInfo.endText = yearArray(yearArray.Count - 1)

            ' An existing key keeps its first years, and the new object is dropped. Reached through
            ' another value, it moves there, and the value it leaves is read again on its next
            ' visit, as a category with several parents is.
            If cachedSeriesInfo(tempString) Is Nothing Then
                objSeriesInfo.parent = parentId
                cachedSeriesInfo.Add(tempString, objSeriesInfo)
            ElseIf cachedSeriesInfo(tempString).parent <> parentId Then
                SetCategoryState(cachedSeriesInfo(tempString).parent, -1)
                cachedSeriesInfo(tempString).parent = parentId
            End If
        Next
        Return True

    End Function

    Public Class DimensionObject
        Public dimensionIndex As Integer = 0
        Public dimensionName As String = ""
        Public dimensionValues As List(Of String) = Nothing
    End Class

    ''' <summary>
    ''' Builds the cartesian product of Lists in list order. The first call, with Combinations
    ''' Nothing, wraps each value of the first list. Each later call appends every value of the
    ''' next list to every partial combination: [A],[B] with X,Y,Z gives AX, AY, AZ, BX, BY, BZ.
    ''' The result count is the product of the list sizes.
    ''' </summary>
    Private Function AppendCombinations(ByVal Combinations As List(Of List(Of String)), ByVal Lists As List(Of List(Of String))) As List(Of List(Of String))

        If Combinations Is Nothing Then

            'Prepare the result List
            Combinations = New List(Of List(Of String))

            'Add the values of the first List to the result List
            For Each value As String In Lists.First
                Dim temp As New List(Of String)
                temp.Add(value)
                Combinations.Add(temp)
            Next

            'Create a new list of Lists containing all Lists except the first one
            Dim values As New List(Of List(Of String))
            values.AddRange(Lists)
            values.RemoveAt(0)

            'A single list is already complete
            Return If(values.Count > 0, AppendCombinations(Combinations, values), Combinations)

        Else

            'Prepare the result List
            Dim results As New List(Of List(Of String))

            'Combine each element of the result List with each element of the first List
            For Each list As List(Of String) In Combinations
                For Each value As String In Lists.First
                    Dim temp As New List(Of String)
                    temp.AddRange(list)
                    temp.Add(value)
                    results.Add(temp)
                Next
            Next

            'Create a new list of Lists containing all Lists except the first one
            Dim values As New List(Of List(Of String))
            values.AddRange(Lists)
            values.RemoveAt(0)

            'Continue the process if the list is not empty
            If values.Count > 0 Then
                Return AppendCombinations(results, values)
            Else
                Return results
            End If

        End If

    End Function


    ''' <summary>
    ''' Returns an enumerator of all of the requested series in the cache.
    ''' </summary>
    ''' <param name="ids">The series names to get information for (as string array).</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSelectedSeriesEnumerator(ByVal ids As String()) As IDictionaryEnumerator

        If ids Is Nothing Then
            Return Nothing
        Else
            ' Create a new hashtable containing the series information of the selected series ids.
            Dim selectedSeries As Hashtable = New Hashtable
            For Each id As String In ids
                If id IsNot Nothing Then
                    ' A repeated id makes Hashtable.Add throw ArgumentException, and an id
                    ' missing from the cache is added with a Nothing value. Enumeration order
                    ' does not follow the order of ids.
                    selectedSeries.Add(id, cachedSeriesInfo(id))
                End If
            Next

            ' Return an enumerator that loops through the new series ids hash table.
            Return selectedSeries.GetEnumerator
        End If
    End Function

    ''' <summary>
    ''' The first id from categoryId on that no entry of another parent holds.
    ''' </summary>
    Private Function FreeCategoryId(ByVal categoryId As Integer, ByVal parentId As Integer) As Integer
        While cachedCategoryInfo(categoryId) IsNot Nothing AndAlso cachedCategoryInfo(categoryId).parent <> parentId
            categoryId += 1
        End While
        Return categoryId
    End Function

    ''' <summary>
    ''' Sets the state of the category in the category cache to the inputed state.
    ''' </summary>
    ''' <param name="categoryId">Category id, or zero to set the state of the top level tree</param>
    ''' <param name="location">New location value for the children of the category</param>
    ''' <remarks></remarks>
    Public Sub SetCategoryState(ByVal categoryId As Integer, Optional ByVal location As Integer = 0)

        ' Locate the category in the category cache.
        Dim objCategoryInfo As GHOCategoryInfo = cachedCategoryInfo(categoryId)

        ' Find the category in the category cache and set the state information
        If Not objCategoryInfo Is Nothing Then
            ' A missing id is ignored. The default of 0 makes GetCategoryState report 1,
            ' meaning the children have been read.
            objCategoryInfo.location = location
        End If
    End Sub

    ''' <summary>
    ''' Returns the parent id of a category in the category cache.
    ''' </summary>
    ''' <param name="categoryId"></param>
    ''' <returns>Parent id</returns>
    ''' <remarks></remarks>
    Public Function GetCategoryParentId(ByVal categoryId As Integer) As Integer

        ' Locate the category in the category cache.
        Return cachedCategoryInfo(categoryId).parent
    End Function

    ''' <summary>
    ''' Remove the categories that were inserted into the cache by the search function.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearSearchResults()

        ' Removes every entry created while a search text was non-empty, covering both
        ' categories and country entries.
        For i As Integer = cachedCategoryInfo.Count - 1 To 0 Step -1
            Dim categoryId As Integer = CType(cachedCategoryInfo.Keys(i), Integer)
            Dim objCategoryInfo As GHOCategoryInfo = CType(cachedCategoryInfo.Values(i), GHOCategoryInfo)
            If Not objCategoryInfo Is Nothing AndAlso objCategoryInfo.IsSearchInfo Then
                cachedCategoryInfo.Remove(categoryId)

            End If
        Next
        ' Series listed under a removed entry go too, since the next search reuses its id.
        For Each name As Object In New ArrayList(cachedSeriesInfo.Keys)
            If Not cachedCategoryInfo.ContainsKey(cachedSeriesInfo(name).parent) Then cachedSeriesInfo.Remove(name)
        Next
    End Sub


End Class
