' Wraps a DBnomics-style web API whose base URL is given to the constructor, turning its JSON
' replies into Hashtables and arrays for the rest of the program. Each Get method builds a URL and
' fetches it through DownloadData, which first checks clsDownloadCache and otherwise runs a
' frmWait dialog to do the download. On a cancel or an error, a Get method returns Nothing, and
' most Get methods also show a message box. The matching Parse method takes the returned text and
' builds the result. ReadSeries chains ParseObjectId, GetSeriesData,
' ParseSeriesObservationsResponse and ConvertHT_2_ObjectArray to turn one series id into its
' attributes and observations. The only state is the base URL and the cache, which is shared
' across calls and keyed by the full request URL.
Imports EViews.UserInterface
Imports EViews.DatabaseServer
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Threading
Imports System.Windows.Forms

Public Class jsonResponseReader

    ''' <summary>
    ''' Base address for every request; each path appended to it begins with "/", such as
    ''' "/providers" or "/series/...". It is set only in the constructor.
    ''' </summary>
    Private mServerURL As String

    Public Sub New(serverUrl As String)
        Me.mServerURL = serverUrl
    End Sub

    ''' <summary>
    ''' Holds one entry of a series listing. series_dimensions maps each dimension code to this
    ''' series' value code for it, and ParseSeriesResponse fills it with a new case-insensitive
    ''' table per series.
    ''' </summary>
    Public Class series_object
        Public series_code As String
        Public series_name As String
        Public series_dimensions As New Hashtable
    End Class

    ''' <summary>
    ''' Holds one dataset dimension: its code (dimension_name) and display label. Both start as
    ''' empty strings and never as Nothing.
    ''' </summary>
    Public Class dimension_Object
        Public dimension_name As String = ""
        Public dimension_label As String = ""
    End Class

    ''' <summary>
    ''' searchText and vOffset go into the query string exactly as given. Results come in pages of
    ''' 10, so an offset of 20 asks for the third page. Returns the raw JSON text, or Nothing after
    ''' a cancel or an error.
    ''' </summary>
    Public Function SearchDBNomics(searchText As String, vOffset As Integer) As String
        Dim vURL As String = mServerURL & "/search?q=" & searchText & "&limit=10&offset=" & vOffset
        Dim vResponse As String = ""
        Dim vErrorMsg As String = ""
        Dim vContentType As String = ""
        vResponse = Me.DownloadData(Nothing, vURL, vErrorMsg, "Search results", vContentType)

        ' A cancel makes DownloadData return this exact text and also set the error message to it.
        ' It must be tested before the error check, or a cancel would pop up an error box.
        If vResponse.Equals("User cancelled") Then
            Return Nothing
        End If

        ' Any error text from the wait form means failure, even when the dialog itself closed
        ' normally.
        If vErrorMsg.Length > 0 Then
            MsgBox(vErrorMsg, MsgBoxStyle.Critical, "DBnomics Database Error")
            Return Nothing
        End If

        Return vResponse

    End Function

    ''' <summary>
    ''' Groups the search hits by provider. Each key is a DictionaryEntry holding (provider code,
    ''' provider name), and its value is a List of (dataset code, dataset name) pairs. If parsing
    ''' throws, the method returns whatever it built so far, and rTotalFound is left unchanged if
    ''' the failure happens before it is set.
    ''' </summary>
    Public Function ParseSearchResponse(vResponse As String, ByRef rTotalFound As Integer) As Hashtable
        Dim providerList As New Hashtable
        Dim wString As String
        Dim allCount As Integer = 0

        Try
            Dim wJson As JObject = JObject.Parse(vResponse)
            ' num_found is the total number of hits across all pages, not the number of docs in
            ' this page.
            Dim wCount As Integer = wJson("results")("num_found")
            rTotalFound = wCount

            ' Get the providers from the search results
            Dim providers = From x In wJson("results")("docs")
                            Select New JToken() {x("provider_code"), x("provider_name")}

            ' Removes repeated provider codes from the results; for each code, the first provider
            ' name seen is kept. Hashtable enumeration does not follow insertion order, so the
            ' providers come out in no fixed order.
            Dim htProviders As New Hashtable
            For Each item In providers
                If Not htProviders.Contains(item(0).ToString) Then
                    htProviders.Add(item(0).ToString, item(1).ToString)
                End If
            Next

            ' Enumerate the providers
            ' => For each provider collect the code and name of each of its datasets
            For Each kvp As DictionaryEntry In htProviders

                ' The query runs again over every doc for each provider. For example, 10 docs from
                ' 3 providers means 3 passes, each keeping only the docs whose provider_code
                ' matches exactly.
                Dim datasets = From x In wJson("results")("docs")
                               Where x("provider_code").ToString.Equals(kvp.Key.ToString)
                               Select New JToken() {x("code"), x("name"), x("provider_code"), x("provider_name")}

                Dim seriesList As New List(Of KeyValuePair(Of String, String))

                For Each item In datasets
                    seriesList.Add(New KeyValuePair(Of String, String)(item(0).ToString, item(1).ToString))
                Next

                ' The key is the DictionaryEntry itself, so callers can read both the provider
                ' code and the provider name from the key.
                providerList.Add(kvp, seriesList)
                allCount += seriesList.Count
            Next

        Catch ex As Exception

            wString = ex.Message.ToString

        End Try

        Return providerList

    End Function

    Public Function GetDBNomicsProviders() As String
        Dim vURL As String = mServerURL & "/providers"

        Dim vResponse As String = ""
        Dim vErrorMsg As String = ""
        Dim vContentType As String = ""

        vResponse = Me.DownloadData(Nothing, vURL, vErrorMsg, "Providers", vContentType)

        If vResponse.Equals("User cancelled") Then Return Nothing
        If vErrorMsg.Length > 0 Then
            MsgBox(vErrorMsg, MsgBoxStyle.Critical, "DBnomics Database Error")
            Return Nothing
        End If

        Return vResponse

    End Function

    ''' <summary>
    ''' Maps each provider code to a provider_object, ignoring case. When two codes differ only in
    ''' case, the first one wins. On a failure it shows a message box and returns the entries added
    ''' so far.
    ''' </summary>
    Public Function ParseDataProvidersResponse(vResponse As String) As Hashtable
        Dim provider_hashtable As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        Dim wString As String

        Try
            Dim wJson As JObject = JObject.Parse(vResponse)

            ' Reading providers.num_found first makes a reply without a "providers" node throw
            ' here, before any entry is added.
            Dim wCount As String = wJson("providers")("num_found").ToString

            Dim element = From x In wJson("providers")("docs")
                          Select New JToken() {x("code"), x("name")}

            For Each item In element
                Dim providerObj As New provider_object

                wString = item(0).ToString
                providerObj.provider_code = wString
                providerObj.provider_name = item(1).ToString

                If Not provider_hashtable.ContainsKey(wString) Then
                    provider_hashtable.Add(wString, providerObj)
                End If
            Next
        Catch ex As Exception

            wString = ex.Message.ToString
            MsgBox("ParseDataProvidersResponse: " & wString)

        End Try

        Return provider_hashtable

    End Function

    ''' <summary>
    ''' Gets one page of 10 datasets for a single provider. vOffset chooses the page, as in
    ''' SearchDBNomics.
    ''' </summary>
    Public Function GetDatasets(vProviderCode As String, vOffset As Int32) As String
        Dim vURL As String = mServerURL & "/datasets/" & vProviderCode & "?limit=10&offset=" & vOffset

        Dim vResponse As String = ""
        Dim vErrorMsg As String = ""
        Dim vContentType As String = ""

        vResponse = Me.DownloadData(Nothing, vURL, vErrorMsg, "Datasets", vContentType)

        If vResponse.Equals("User cancelled") Then Return Nothing
        If vErrorMsg.Length > 0 Then
            MsgBox(vErrorMsg, MsgBoxStyle.Critical, "DBnomics Database Error")
            Return Nothing
        End If

        Return vResponse

    End Function

    ''' <summary>
    ''' Maps each dataset code to a dataset_object, ignoring case, and passes the total hit count
    ''' back through rTotalFound. Repeated codes keep only their first entry.
    ''' </summary>
    Public Function ParseDataSetsResponse(vResponse As String, ByRef rTotalFound As Integer) As Hashtable
        Dim datasets_hash As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        Dim wString As String
        Dim wName As String

        Try
            Dim wJson As JObject = JObject.Parse(vResponse)

            Dim wCount As Integer = wJson("datasets")("num_found")
            rTotalFound = wCount

            Dim element = From x In wJson("datasets")("docs")
                          Select New JToken() {x("code"), x("name")}

            For Each item In element

                wString = item(0).ToString()

                ' A doc with no "name" property gives Nothing from the JObject indexer, so the
                ' dataset code is used as its name.
                If Not item(1) Is Nothing Then
                    wName = item(1).ToString()
                Else
                    wName = wString
                End If

                Dim datasetObj As New dataset_object()
                datasetObj.dataset_code = wString
                datasetObj.dataset_name = wName

                If Not datasets_hash.Contains(wString) Then
                    datasets_hash.Add(wString, datasetObj)
                End If

            Next
        Catch ex As Exception

            wString = ex.Message.ToString()

        End Try

        Return datasets_hash

    End Function

    ''' <summary>
    ''' Gets the full metadata of one dataset. ParseDimensions and ParseDimensionsValues both read
    ''' this same reply, and a second request for the same URL is served from the cache.
    ''' </summary>
    Public Function GetDimensions(vProviderCode As String, vDatasetCode As String) As String
        Dim vURL As String = mServerURL & "/datasets/" & vProviderCode & "/" & vDatasetCode

        Dim vResponse As String = ""
        Dim vErrorMsg As String = ""
        Dim vContentType As String = ""

        vResponse = Me.DownloadData(Nothing, vURL, vErrorMsg, "Dimensions", vContentType)

        If vResponse.Equals("User cancelled") Then Return Nothing
        If vErrorMsg.Length > 0 Then
            MsgBox(vErrorMsg, MsgBoxStyle.Critical, "DBnomics Database Error")
            Return Nothing
        End If

        Return vResponse

    End Function

    ''' <summary>
    ''' Topmost call for returning the dimensions for a dataSet
    ''' Output is a hashtable which contains key=(position number) &
    ''' value = new dimension object instance
    ''' </summary>
    Public Function ParseDimensions(vResponse As String, vDataSetCode As String) As Hashtable

        ' Keys are Integer positions, so lookups must use numbers such as 0, not strings. The
        ' string comparer only affects string keys.
        Dim dimensionsHash As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

        Try

            Dim wJson As JObject = JObject.Parse(vResponse)

            '=> Get the dimension names list
            ' which is ordered dimensions_codes_order
            ' docs[]
            '   .dimensions_codes_order[][]
            '       [0]
            '       [1]
            '       [2] etc.
            ' which are the dimension names ordered by position number
            ' Where code = dataSetField (input parameter)
            Dim wDimNames = From x In wJson("datasets")("docs")
                            Where x("code").ToString.Equals(vDataSetCode)
                            Select x("dimensions_codes_order")

            ' => Get the dimensions_labels node
            ' which maps each dimension name to its label
            ' docs[]
            '   .dimensions_labels{}
            '       ["FREQ"]
            '       ["REF_AREA"]
            '       etc.
            Dim wDimLabels = From x In wJson("datasets")("docs")
                             Where x("code").ToString.Equals(vDataSetCode)
                             Select x("dimensions_labels")

            Dim wcnt As Integer = 0
            ' If no doc matched, wDimNames(0) has no value to loop over, and the exception leaves
            ' the table empty.
            For Each item In wDimNames(0)
                Dim dimensionObj As New dimension_Object()

                dimensionObj.dimension_name = item.ToString

                ' When the dataset has no dimensions_labels node, the dimension code is used as
                ' its label. If the node exists but lacks this code, the lookup throws, and the
                ' table keeps only the dimensions added before it.
                If wDimLabels(0) IsNot Nothing Then
                    dimensionObj.dimension_label = wDimLabels(0)(item.ToString).ToString()
                Else
                    dimensionObj.dimension_label = item.ToString()
                End If

                ' Position follows dimensions_codes_order. For example, ["FREQ","REF_AREA"] gives
                ' 0→FREQ and 1→REF_AREA.
                dimensionsHash.Add(wcnt, dimensionObj)
                wcnt += 1
            Next

        Catch ex As Exception
            Dim wString = ex.Message.ToString
        End Try

        Return dimensionsHash

    End Function


    ''' <summary>
    ''' Description: Returns a HashTable containing a set of key/value pair 
    ''' for each dimensionValueCode/Description pair from a specific dataSet dimension. 
    ''' The key is the dimensionCode and the value is the dimensionDescription. This 
    ''' is the final call which collects the information for a dataSet dimension.
    ''' </summary>
    Public Function ParseDimensionsValues(vResponse As String, vDataSetCode As String, vDimCode As String) As Hashtable

        ' Keys are value codes, compared without case, and values are their labels. A repeated key
        ' throws inside Add, and the method returns the pairs collected so far.
        Dim valueDimHash As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

        Try

            Dim wJson As JObject = JObject.Parse(vResponse)

            '==============================
            '
            'docs[]
            '   .dimensions_values_labels[]
            '   .[vDimCode][{"Q":"Q: Quarter"}],
            '   .[vDimCode][{"SA":"SA: Seasonally adjusted"}],
            '==============================
            Dim wJSObj = From x In wJson("datasets")("docs")
                         Where x("code").ToString.Equals(vDataSetCode)
                         Select x("dimensions_values_labels")

            'Here we are only interested in one of the dimensions
            'which has been passed in the call.
            Dim wGeneric = wJSObj(0)(vDimCode)

            'Returns a jsonToken
            Select Case wGeneric.Type

                ' Object form: each property maps a code to its label, as in {"SA":"SA: Seasonally
                ' adjusted"}.
                Case JTokenType.Object
                    Dim wJO As JObject = wJSObj(0)(vDimCode)

                    For Each [Property] In wJO
                        Dim key As String = [Property].Key.ToString
                        Dim value As String = [Property].Value.ToString
                        valueDimHash.Add(key, value)
                    Next

                    Exit Select
                Case JTokenType.Array
                    Dim wJA As JArray = wJSObj(0)(vDimCode)

                    ' Array form: each element is itself a two-item array, with the code at [0]
                    ' and the label at [1].
                    For Each item In wJA
                        'Each item is a JToken
                        Dim key As String = item(0).ToString
                        Dim value As String = item(1).ToString
                        valueDimHash.Add(key, value)
                    Next

                Case Else
                    'We are not developing for other objects
                    Exit Select
            End Select

        Catch ex As Exception
            Dim wString = ex.Message.ToString
        End Try

        Return valueDimHash

    End Function

    ''' <summary>
    ''' Gets series listings in pages of 500 for one dataset, with no filter.
    ''' </summary>
    Public Function GetSeries(vProviderCode As String, vDatasetCode As String, vOffset As Int32) As String
        Dim vURL As String = mServerURL & "/series/" & vProviderCode & "/" & vDatasetCode &
            "?limit=500&offset=" & vOffset

        Dim vResponse As String = ""
        Dim vErrorMsg As String = ""
        Dim vContentType As String = ""

        vResponse = Me.DownloadData(Nothing, vURL, vErrorMsg, "Series", vContentType)

        If vResponse.Equals("User cancelled") Then Return Nothing
        If vErrorMsg.Length > 0 Then
            MsgBox(vErrorMsg, MsgBoxStyle.Critical, "DBnomics Database Error")
            Return Nothing
        End If

        Return vResponse

    End Function

    ''' <summary>
    ''' Pages of 15, optionally filtered. searchText is sent as q only when it is non-empty, and it
    ''' must not be Nothing because its Length is read. The dimensions filter goes into the URL as
    ''' compact JSON; for example, FREQ→{"A","Q"} becomes {"FREQ":["A","Q"]}.
    ''' </summary>
    Public Function GetSeriesByDimensions(vProviderCode As String, vDatasetCode As String,
                                          searchText As String, vdimensions As Dictionary(Of String, String()), vOffset As Int32) As String
        Dim vURL As String = mServerURL & "/series/" & vProviderCode & "/" & vDatasetCode &
            "?limit=15&offset=" & vOffset
        If searchText.Length > 0 Then
            vURL = vURL & "&q=" & searchText
        End If

        Dim serializeJson As String

        If vdimensions.Count > 0 Then
            serializeJson = Newtonsoft.Json.JsonConvert.SerializeObject(vdimensions,
                Newtonsoft.Json.Formatting.None)

            vURL &= "&dimensions="
            vURL &= serializeJson
        End If

        Dim vResponse As String = ""
        Dim vErrorMsg As String = ""
        Dim vContentType As String = ""

        vResponse = Me.DownloadData(Nothing, vURL, vErrorMsg, "Series", vContentType)

        If vResponse.Equals("User cancelled") Then Return Nothing
        If vErrorMsg.Length > 0 Then
            MsgBox(vErrorMsg, MsgBoxStyle.Critical, "DBnomics Database Error")
            Return Nothing
        End If

        Return vResponse

    End Function

    ''' <summary>
    ''' Builds a case-insensitive table that maps series code to series_object. A series code that
    ''' repeats without regard to case makes Add throw, and the entries before it are returned.
    ''' </summary>
    Public Function ParseSeriesResponse(vResponse As String, ByRef rTotalFound As Integer) As Hashtable
        Dim seriesHash As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        Dim wString As String
        Dim wSeriesCode As String
        Dim wSeriesName As String
        Dim seriesObj As series_object
        Dim seriesDimensions As Hashtable

        Try
            Dim wJson As JObject = JObject.Parse(vResponse)

            wString = wJson("series")("num_found").ToString
            ' The num_found text is assigned to the Integer parameter through implicit conversion.
            rTotalFound = wString

            Dim wJSegment = From x In wJson("series")("docs")
                            Select New JToken() {x("series_code"), x("series_name"), x("dimensions")}

            For Each item In wJSegment
                seriesObj = New series_object
                wSeriesCode = item(0).ToString
                seriesObj.series_code = wSeriesCode

                wSeriesName = item(1).ToString
                seriesObj.series_name = wSeriesName

                ' Each series' dimensions object maps dimension codes to value codes, and gets
                ' copied into its own table below.
                Dim dimensions As JObject = item(2)

                seriesDimensions = New Hashtable(StringComparer.InvariantCultureIgnoreCase)

                For Each [Property] In dimensions
                    Dim key As String = [Property].Key.ToString
                    Dim value As String = [Property].Value.ToString
                    seriesDimensions.Add(key, value)
                Next

                seriesObj.series_dimensions = seriesDimensions

                seriesHash.Add(wSeriesCode, seriesObj)
            Next

        Catch ex As Exception

            wString = ex.Message.ToString

        End Try

        Return seriesHash

    End Function

    Public Function GetSeriesData(vProviderCode As String, vDatasetCode As String, vSeriesCode As String) As String
        Dim vURL As String = mServerURL & "/series/" & vProviderCode & "/" & vDatasetCode & "/" & vSeriesCode &
            "?observations=true"

        Dim vResponse As String = ""
        Dim vErrorMsg As String = ""
        Dim vContentType As String = ""

        vResponse = Me.DownloadData(Nothing, vURL, vErrorMsg, "Series", vContentType)

        If vResponse.Equals("User cancelled") Then Return Nothing
        If vErrorMsg.Length > 0 Then
            MsgBox(vErrorMsg, MsgBoxStyle.Critical, "DBnomics Database Error")
            Return Nothing
        End If

        Return vResponse

    End Function

    ''' <summary>
    ''' Reads the first series doc of an observations reply and fills three outputs. rAtributesInfo,
    ''' which the caller must create, gets one entry per dimension plus FREQ, start and end; ids
    ''' gets period strings; vals gets the values. The method returns True whatever happens, so a
    ''' failure only shows as missing entries or unchanged outputs. ReadSeries checks the entry
    ''' count instead.
    ''' </summary>
    Public Function ParseSeriesObservationsResponse(vResponse As String,
                                                    ByRef rAtributesInfo As Hashtable,
                                                    ByRef vals As Object, ByRef ids As Object) As Boolean
        Dim vals_id As New SortedList()
        Dim counter As Integer = 0
        '/ Date /Value/ id attributes /

        Try

            Dim wJson As JObject = JObject.Parse(vResponse)

            ' Get the Period and Value arrays for the series 
            ' docs[]
            '   .period[]: Date array
            '   .value[]:  Series observations array, paired 1:1 with period
            '   dimensions
            '   @frequency:  "monthly"
            Dim wValDateArr = From x In wJson("series")("docs")
                              Select New JToken() {x("period"), x("value"), x("dimensions"), x("@frequency")}

            ' period and value are parallel arrays: period(i) is the date of value(i).
            Dim wDateVals As JArray = wValDateArr(0)(0)

            Dim wObjVals As JArray = wValDateArr(0)(1)

            'Get the map between the dimension value "id" code and the actual "label"
            'Loop through the dimensions hashtable for each dimension value item
            'and return the map
            Dim wDimensions As JObject = wValDateArr(0)(2)
            Dim wFreq As String = wValDateArr(0)(3)

            ' The value-label map comes from the top-level "dataset" node, not the series doc, and
            ' it may be Nothing.
            Dim dimensionsLabelsHT As JObject = wJson("dataset")("dimensions_values_labels")

            ' Each series dimension pairs a code with a value code. With a label map, a value such
            ' as "SA" turns into "SA: Seasonally adjusted"; without one, the raw code is kept.
            For Each dimValueItem As KeyValuePair(Of String, JToken) In wDimensions
                Dim dimension As String = dimValueItem.Key
                Dim dimLabel As String = dimValueItem.Value
                Dim dimLabelActualString = dimLabel
                If dimensionsLabelsHT IsNot Nothing Then

                    ' 1) check that the dimension (key) exists in the JSON dimensionsLabelsHT dictionary:
                    Dim wJToken As JToken = wJson("dataset")("dimensions_values_labels")(dimension)

                    If wJToken IsNot Nothing Then

                        ' 2) if it does, check what kind of JToken value it holds:
                        'Returns a jsonToken
                        Select Case wJToken.Type
                            Case JTokenType.Object
                                dimLabelActualString = wJson("dataset")("dimensions_values_labels")(dimension)(dimLabel)

                                ' If its the FREQ item
                                'M: Monthly
                                'Q: Quarter
                                'A: Annual
                                If dimension.Equals("FREQ") OrElse dimension.Equals("freq") Then
                                    If IsNumeric(dimLabel) Then
                                        dimLabelActualString = GetFreqStr(dimLabelActualString)
                                    Else
                                        dimLabelActualString = dimLabel
                                    End If
                                Else
                                    dimLabelActualString = dimLabel & ": " & dimLabelActualString
                                End If


                            ' Array-form label maps leave the raw value code in place.
                            Case JTokenType.Array
                                'Skip it for the moment
                            Case Else
                                Exit Select
                        End Select
                    End If
                End If

                'Add the entry for return
                rAtributesInfo.Add(dimension, dimLabelActualString)
            Next

            ' Start and end come from the first and last periods; with a single observation, they
            ' are the same. An empty period array throws here, which leaves vals and ids unset.
            Dim wBeg As String = wDateVals(0).ToString
            Dim [wEnd] As String = ""
            If wDateVals.Count > 1 Then
                [wEnd] = wDateVals(wDateVals.Count - 1).ToString
            Else
                [wEnd] = wBeg
            End If

            ' rAtributesInfo is case-sensitive, so both spellings are checked. If the series has
            ' no FREQ dimension, the @frequency word is mapped instead; for example, "monthly"
            ' gives "M".
            If Not rAtributesInfo.ContainsKey("FREQ") AndAlso Not rAtributesInfo.ContainsKey("freq") Then
                wFreq = GetFreqStr(wFreq)
                rAtributesInfo.Add("FREQ", wFreq)

            End If

            ' Monthly periods turn the dash into "M", so "2020-03" becomes "2020M03". Every other
            ' frequency just drops the dashes, so "2020-Q1" becomes "2020Q1".
            If (rAtributesInfo.ContainsKey("FREQ") AndAlso rAtributesInfo("FREQ").Equals("M")) Or
                (rAtributesInfo.ContainsKey("freq") AndAlso rAtributesInfo("freq").Equals("M")) Then
                wBeg = wBeg.Replace("-", "M")
                [wEnd] = [wEnd].Replace("-", "M")
            ElseIf (rAtributesInfo.ContainsKey("FREQ") AndAlso rAtributesInfo("FREQ").Equals("Q")) Or
                (rAtributesInfo.ContainsKey("freq") AndAlso rAtributesInfo("freq").Equals("Q")) Then
                wBeg = wBeg.Replace("-", "")
                [wEnd] = [wEnd].Replace("-", "")
            Else
                wBeg = wBeg.Replace("-", "")
                [wEnd] = [wEnd].Replace("-", "")
            End If

            rAtributesInfo.Add("start", wBeg)
            rAtributesInfo.Add("end", [wEnd])

            'Destination is based 0
            ids = New Object(wObjVals.Count - 1) {}
            vals = New Object(wObjVals.Count - 1) {}

            For Each wObsValue In wObjVals

                Dim wDateValue As String = wDateVals(counter).ToString
                Dim wStringValue As String = wObjVals(counter).ToString

                If (rAtributesInfo.ContainsKey("FREQ") AndAlso rAtributesInfo("FREQ").Equals("M")) Or
                    (rAtributesInfo.ContainsKey("freq") AndAlso rAtributesInfo("freq").Equals("M")) Then
                    wDateValue = wDateValue.Replace("-", "M")
                ElseIf (rAtributesInfo.ContainsKey("FREQ") AndAlso rAtributesInfo("FREQ").Equals("Q")) Or
                    (rAtributesInfo.ContainsKey("freq") AndAlso rAtributesInfo("freq").Equals("Q")) Then
                    wDateValue = wDateValue.Replace("-", "")
                ElseIf (rAtributesInfo.ContainsKey("FREQ") AndAlso rAtributesInfo("FREQ").Equals("D")) Or
                    (rAtributesInfo.ContainsKey("freq") AndAlso rAtributesInfo("freq").Equals("D")) Then
                    wDateValue = wDateValue
                Else
                    wDateValue = wDateValue.Replace("-", "")
                End If


                ids(counter) = wDateValue
                ' A numeric text becomes a Double, "NA" becomes NaN, and any other text is stored
                ' as-is.
                If IsNumeric(wStringValue) Then
                    vals(counter) = CDbl(wStringValue)
                Else
                    If wStringValue.Equals("NA") Then
                        vals(counter) = Double.NaN
                    Else
                        vals(counter) = wStringValue
                    End If
                End If

                counter += 1
            Next

        Catch ex As Exception

        End Try

        Return True

    End Function


    ''' <summary>
    ''' Maps a frequency description to a short code by finding a keyword, ignoring case; text with
    ''' no keyword comes back unchanged. The order matters: "twice monthly" is checked before
    ''' "monthly", "semi-annual" before "annual", and "business" before "daily". So "business daily"
    ''' gives D5, and "daily" alone gives D7.
    ''' </summary>
    Public Function GetFreqStr(freqstr) As String

        If freqstr.ToUpper.Contains("QUARTER") Then
            freqstr = CStr("Q")
        ElseIf freqstr.ToUpper.Contains("TWICE MONTHLY") Then
            freqstr = CStr("BM")
        ElseIf freqstr.ToUpper.Contains("MONTHLY") Then
            freqstr = CStr("M")
        ElseIf freqstr.ToUpper.Contains("SEMI-ANNUAL") Then
            freqstr = CStr("S")
        ElseIf freqstr.ToUpper.Contains("ANNUAL") Then
            freqstr = CStr("A")
        ElseIf freqstr.ToUpper.Contains("BUSINESS") Then
            freqstr = "D5"
        ElseIf freqstr.ToUpper.Contains("DAILY") Then
            freqstr = "D7"
        End If

        Return freqstr

    End Function

    ''' <summary>
    ''' Returns the body for vURL, reading from the cache when it can. Otherwise a modal frmWait
    ''' does the download. Cancel returns the text "User cancelled", No returns the form's error
    ''' text, and in both cases the same text is put into rsErrorMsg. Any other result returns and
    ''' caches the content.
    ''' </summary>
    Public Function DownloadData(ByRef rfrmParent As Form, vURL As String,
                                 ByRef rsErrorMsg As String, Optional vDisplayMessage As String = Nothing,
                                 Optional ByRef rsContentType As String = Nothing) As String

        rsErrorMsg = ""

        Dim wResponseText As String = ""
        Dim wErrorMsg As String = ""
        Dim wContentType As String = ""

        Dim wKey As String = vURL

        ' Check first if we already have the content cached, so 
        ' we don't need to download it again
        If clsDownloadCache.GetContent(wKey, wResponseText) Then

            ' The content type is only written back when the caller passed a string that is not
            ' Nothing. Every Get method here passes "".
            If rsContentType IsNot Nothing Then
                rsContentType = clsDownloadCache.GetContentType(vURL)
            End If

            Return wResponseText

        End If

        ' Create the waiting window and show it
        ' We need to use a new thread to do the actual downloading
        Using wForm As New frmWait(vDisplayMessage, vURL)
        ' Both branches center the dialog, but only the first one gives it an owner form.
        Dim wResult As DialogResult = DialogResult.OK

        If rfrmParent IsNot Nothing Then
            'If modal dialog then showwithparent
            wForm.StartPosition = FormStartPosition.CenterParent
            wResult = wForm.ShowDialog(rfrmParent)
        Else
            wForm.StartPosition = FormStartPosition.CenterParent
            wResult = wForm.ShowDialog()

        End If

        ' The form's error text is copied before the result is checked, so even a normal close
        ' passes the error to the caller.
        Dim errormsg = wForm.GetErrorMsg
        If errormsg.Length > 0 Then
            rsErrorMsg = errormsg
        End If

        ' Check if the user cancelled
        If wResult = DialogResult.Cancel Then

            wErrorMsg = "User cancelled"
            rsErrorMsg = wErrorMsg
            Return wErrorMsg

        ElseIf wResult = DialogResult.No Then
            wErrorMsg = wForm.GetErrorMsg
            rsErrorMsg = wErrorMsg
            Return wErrorMsg

            ' No error means the process was completed correctly
        Else

            wContentType = wForm.GetContentType()

            If rsContentType IsNot Nothing Then
                rsContentType = wContentType
            End If

            wResponseText = wForm.GetContent()
            ' Only downloads that finish normally are cached. After a cancel or a No result, the
            ' same URL is downloaded again on the next request.
            clsDownloadCache.AddFile(wKey, wResponseText, wContentType)

            Return wResponseText

        End If
        End Using

    End Function

    ''' <summary>
    ''' Splits an id of the form "provider__dataset__series" and fetches the series metadata to fill
    ''' in seriesName. It returns Nothing, with errorMsg set, for a wrong number of parts, for a "*"
    ''' anywhere after the first part, or when the metadata download fails.
    ''' </summary>
    Public Function ParseObjectId(vObjectId As String, ByRef errorMsg As String) As DBNomicsObjectId

        Dim dbnomicsSeriesId As New DBNomicsObjectId()

        Dim wStringColl As String() = Split(vObjectId, "__", , CompareMethod.Text)

        ' The loop starts at index 1, so the provider part is not checked. For example, "P__D*__S"
        ' is rejected with a message that names "D*".
        For kcount As Integer = 1 To wStringColl.Count() - 1
            If wStringColl(kcount).Contains("*") Then
                errorMsg = "Wild card * Is Not allowed For: " & wStringColl(kcount)
                Return Nothing
            End If
        Next

        ' Exactly three parts are needed. "P__D" gives 2 parts and "P__D__S__X" gives 4, and both
        ' fail.
        If wStringColl.Count() = 3 Then
            dbnomicsSeriesId.providerCode = wStringColl(0)
            dbnomicsSeriesId.datasetCode = wStringColl(1)
            dbnomicsSeriesId.seriesCode = wStringColl(2)
        Else
            errorMsg = "Invalid series name."
            Return Nothing
        End If

        ' Split never produces Nothing parts, so this test passes whenever the id had three parts.
        If dbnomicsSeriesId.providerCode IsNot Nothing And
            dbnomicsSeriesId.datasetCode IsNot Nothing And
            dbnomicsSeriesId.seriesCode IsNot Nothing Then

            Dim wJSonString As String = Me.GetSeriesMetadata(dbnomicsSeriesId.providerCode,
                                                             dbnomicsSeriesId.datasetCode,
                                                             dbnomicsSeriesId.seriesCode,
                                                             errorMsg)
            ' GetSeriesMetadata returns "" on a cancel or an error, having already put the reason
            ' in errorMsg.
            If wJSonString.Length > 0 Then
                Try
                    '==============================
                    'Get the series_name from the JSON response
                    '   series[]
                    '       docs[]
                    '           0
                    Dim wJson As JToken = JObject.Parse(wJSonString)

                    Dim wJsonPath = From x In wJson("series")("docs")
                                    Select New JToken() {x("series_name")}
                    Dim wSeriesName As String

                    ' The name comes from the first series doc. If this parse throws, seriesName
                    ' keeps its previous value.
                    wSeriesName = wJsonPath(0)(0).ToString()

                    dbnomicsSeriesId.seriesName = wSeriesName

                Catch ex As Exception
                    Dim wString As String = ex.Message.ToString()
                End Try
            Else
                'errorMsg was filled in from the call
                Return Nothing
            End If

        Else
            errorMsg = "Invalid series name."
            Return Nothing
        End If

        Return dbnomicsSeriesId

    End Function

    Public Function GetSeriesMetadata(vProviderCode As String, vDatasetCode As String, vSeriesCode As String,
                                       ByRef rErrorMsg As String) As String
        Dim vURL As String = mServerURL & "/series/" & vProviderCode & "/" & vDatasetCode & "/" & vSeriesCode &
            "?metadata=true"

        Dim vResponse As String = ""
        Dim vContentType As String = ""

        ' No message box here; the error text goes back to the caller through rErrorMsg, with empty
        ' text returned on a cancel or a failure.
        vResponse = Me.DownloadData(Nothing, vURL, rErrorMsg, "Series metadata", vContentType)

        If vResponse.Equals("User cancelled") OrElse rErrorMsg.Length > 0 Then Return ""

        Return vResponse

    End Function

    ''' <summary>
    ''' Runs the full ReadSeries, including the download of observations, and discards vals and ids.
    ''' Any error text stays in a local variable, so rErrorMessage is left unchanged.
    ''' </summary>
    Public Function ReadSeriesAttributes(id As String, ByRef attr As Object, ByRef rErrorMessage As String) As Boolean
        Dim vals = New Object()
        Dim ids = New Object()
        Dim errorMessage As String = ""

        If ReadSeries(id, attr, vals, ids, errorMessage) Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Turns an id into attributes and observations through ParseObjectId, GetSeriesData and
    ''' ParseSeriesObservationsResponse. It returns True only when at least one attribute was read.
    ''' rErrorMessage is set only when the id itself is rejected.
    ''' </summary>
    Public Function ReadSeries(id As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByRef rErrorMessage As String) As Boolean

        Dim attributesInfo As New Hashtable

        Dim errorMessage As String = ""
        'Parse the id to retrieve the DBnomics series codes
        Dim dbnomicsSeries As DBNomicsObjectId = Me.ParseObjectId(id, errorMessage)

        If dbnomicsSeries IsNot Nothing Then

            Dim jsonObservationsString As String = Me.GetSeriesData(dbnomicsSeries.providerCode,
                                                                    dbnomicsSeries.datasetCode,
                                                                    dbnomicsSeries.seriesCode)
            ParseSeriesObservationsResponse(jsonObservationsString, attributesInfo, vals, ids)

            ' A cancelled or failed observations download leaves attributesInfo empty, so this
            ' branch returns False.
            If attributesInfo IsNot Nothing And attributesInfo.Count > 0 Then
                ' The series name that ParseObjectId fetched is the series' description.
                If dbnomicsSeries.seriesName.Length > 0 Then attributesInfo("description") = dbnomicsSeries.seriesName
                ConvertHT_2_ObjectArray(attr, attributesInfo)
                Return True

            Else
                Return False
            End If
        Else
            rErrorMessage = errorMessage
            Return False
        End If

    End Function

    ''' <summary>
    ''' Builds an n×2 array with the key in column 0 and the value in column 1. Rows follow
    ''' Hashtable enumeration order, not insertion order. An empty table gives a zero-row array,
    ''' because the upper bound is -1.
    ''' </summary>
    Public Sub ConvertHT_2_ObjectArray(ByRef attr As Object, seriesAttributeInfo As Hashtable)
        Dim wCount As Integer = seriesAttributeInfo.Count
        Dim w_index As Integer = 0
        attr = New Object(0 To wCount - 1, 0 To 1) {}

        For Each keyValuePair As DictionaryEntry In seriesAttributeInfo
            Dim wKey As String = keyValuePair.Key
            ' Values are converted to String, so a value that is not a string is stored in its
            ' converted form.
            Dim wValue As String = keyValuePair.Value
            attr(w_index, 0) = wKey
            attr(w_index, 1) = wValue
            w_index += 1
        Next

    End Sub

End Class
