' Wraps a JSON web service for economic indicators and market data. Each Get or Search method
' builds a URL from serverUrl and fetches it through DownloadData. It returns Nothing on
' cancellation or on any error, and passes the error text out through its ByRef message.
' DownloadData first looks the URL up in clsDownloadCache; on a miss it shows a modal frmWait that
' downloads with the registration key, and it caches only successful content. The Parse methods
' use Newtonsoft.Json.Linq to turn replies into hashtables, lists, or parallel ids/vals arrays
' plus an attribute table handed to clsUtil.ConvertHT_2_ObjectArray. Series ids take the form
' symbol, "_", then the frequency, with an "F" in front of the frequency for forecast series; the
' parse methods split them back on "_" and refetch metadata, so the cache spares them a second
' dialog.
Imports System.IO
Imports Newtonsoft.Json.Linq

Public Class jsonResponseReader

    ''' <summary>
    ''' serverUrl is the prefix for every endpoint path below. registrationKey is handed to frmWait
    ''' on each download that misses the cache.
    ''' </summary>
    Dim serverUrl, registrationKey As String
    ''' <summary>
    ''' Replaces the outgoing error message whenever a reply contains the text "Free accounts have
    ''' access". Several methods still return the reply's data alongside this message.
    ''' </summary>
    Dim mErrorMessage As String = "No access as free user. For more information, contact support@tradingeconomics.com."

    ''' <summary>
    ''' The values are stored without checks. Endpoint paths are appended starting with "/", so a
    ''' base URL that ends in "/" produces a doubled slash.
    ''' </summary>
    Public Sub New(ByVal webServiceURL As String, ByVal regKey As String)
        serverUrl = webServiceURL
        registrationKey = regKey
    End Sub

    ''' <summary>
    ''' Affects only later downloads. The cache is keyed by URL alone, so replies already fetched
    ''' with the old key keep being returned from it.
    ''' </summary>
    Public Sub SetNewRegistrationKey(newKey As String)
        registrationKey = newKey
    End Sub

    ''' <summary>
    ''' searchText is inserted into the path unencoded, and the category is fixed to economic. When
    ''' a reply contains the free-account text, the data is returned and sErrorMsg is also set, so
    ''' callers must check sErrorMsg even when the result is not Nothing.
    ''' </summary>
    Public Function Search(ByVal searchText As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim searchURL As String = serverUrl + "/search/" & searchText & "?category=economic"
        Dim tc As String = ""
        ' DownloadData clears sErrorMsg before doing anything else, so a message left over from an
        ' earlier call never reaches the test below.
        resultData = DownloadData(Nothing, searchURL, sErrorMsg, "Search", tc)

        If resultData.Equals("User cancelled") Then
            sErrorMsg = resultData
        End If
        ' Cancellation and download errors both leave sErrorMsg non-empty at this point, so either
        ' one makes Search return Nothing.
        If sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            If (resultData.Contains("Free accounts have access")) Then
                sErrorMsg = mErrorMessage
            End If
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Returns the raw country JSON for ParseCountriesResponse. Unlike Search, it does not scan the
    ''' reply for the free-account text.
    ''' </summary>
    Public Function GetCountries(ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorsURL As String = serverUrl + "/country"
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorsURL, sErrorMsg, "Countries", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Returns the raw indicator-list JSON, which ParseIndicatorsResponse and
    ''' ParseIndicatorsCategoryResponse read. Failures give Nothing, with the reason left in
    ''' sErrorMsg.
    ''' </summary>
    Public Function GetIndicators(ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorsURL As String = serverUrl + "/indicators"
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorsURL, sErrorMsg, "Indicators", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' indicatorName is appended to the path unencoded, and the reply covers every country.
    ''' </summary>
    Public Function GetIndicatorAllCountries(ByVal indicatorName As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorURL As String = serverUrl + "/country/all/" + indicatorName
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorURL, sErrorMsg, "Indicator", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' countryName is appended to the path unencoded; the reply lists the indicators of that one
    ''' country.
    ''' </summary>
    Public Function GetIndicatorsByCountry(ByVal countryName As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim countryURL As String = serverUrl + "/country/" + countryName
        Dim tc As String = ""
        resultData = DownloadData(Nothing, countryURL, sErrorMsg, "Indicators", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Every series-parsing method calls this to fetch an indicator's attribute row. Repeated calls
    ''' for the same symbol hit the cache, so the wait dialog appears only once per symbol.
    ''' </summary>
    Public Function GetIndicatorByTickerSymbol(ByVal symbolName As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorSymbolsURL As String = serverUrl + "/country/ticker/" + symbolName
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorSymbolsURL, sErrorMsg, "Indicators", tc)
        If resultData.Equals("User cancelled") Then
            sErrorMsg = resultData
        End If
        If sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            If (resultData.Contains("Free accounts have access")) Then
                sErrorMsg = mErrorMessage
            End If
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Downloads historical observations for a ticker. The free-account test runs only after the
    ''' error test, so such a reply comes back as data with sErrorMsg set.
    ''' </summary>
    Public Function GetData(ByVal dataSymbol As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim dataURL As String = serverUrl + "/historical/ticker/" + dataSymbol
        Dim tc As String = ""
        resultData = DownloadData(Nothing, dataURL, sErrorMsg, "Data", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            If (resultData.Contains("Free accounts have access")) Then
                sErrorMsg = mErrorMessage
            End If

            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Downloads forecast rows for a ticker; ParseForecastSeriesObservationsResponse reads them,
    ''' matching rows on HistoricalDataSymbol.
    ''' </summary>
    Public Function GetForecastData(ByVal dataSymbol As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim forecastURL As String = serverUrl + "/forecast/ticker/" + dataSymbol
        Dim tc As String = ""
        resultData = DownloadData(Nothing, forecastURL, sErrorMsg, "Forecast Data", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            If (resultData.Contains("Free accounts have access")) Then
                sErrorMsg = mErrorMessage
            End If
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Downloads market metadata, which ParseMarketsAttributes turns into the attribute table of a
    ''' market series.
    ''' </summary>
    Public Function GetMarketsSymbolMeta(ByVal dataSymbol As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim marketsURL As String = serverUrl + "/markets/symbol/" + dataSymbol
        Dim tc As String = ""
        resultData = DownloadData(Nothing, marketsURL, sErrorMsg, "Markets Metadata", tc)
        If resultData.Equals("User cancelled") Then
            sErrorMsg = resultData
        End If
        If sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            If (resultData.Contains("Free accounts have access")) Then
                sErrorMsg = mErrorMessage
            End If
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Copies every property of the first object in the reply into a hashtable. "frequency" is
    ''' renamed "freq" and takes its value from the id's frequency rather than from the reply, and
    ''' "Type" is renamed "mktType". Nothing or an empty string yields an empty table.
    ''' </summary>
    Public Function ParseMarketsAttributes(ByVal metaResponse As String, ByVal freq As String) As Hashtable
        Dim results As New Hashtable()
        ' Length is used as a Boolean here, so any non-zero length counts as true.
        If Not metaResponse Is Nothing AndAlso metaResponse.Length Then
            Dim oArray As JArray = JArray.Parse(metaResponse)
            Dim obj As JObject = CType(oArray.Item(0), JObject)

            For Each attr As JProperty In obj.Properties()
                Dim attrname As String = attr.Name
                Dim attrvalue As String = ""

                ' Strips the forecast marker from the frequency, e.g. "FQuarterly" becomes
                ' "Quarterly". The test runs once per property, but once the marker is gone,
                ' frequencies that do not start with "F" no longer match.
                If CStr(freq.First).Equals("F") Then
                    freq = freq.Substring(1)
                End If

                If attrname.Equals("frequency") Then
                    attrname = "freq"
                    ' Only an exact upper-case "INTRADAY" maps to "min"; any other text, including
                    ' "Intraday", is stored as given.
                    If freq.Equals("INTRADAY") Then
                        attrvalue = "min"
                    Else
                        attrvalue = freq
                    End If

                ElseIf attrname.Equals("Type") Then
                    attrname = "mktType"
                    attrvalue = attr.Value
                Else
                    attrvalue = CType(attr.Value, String)
                End If
                ' Hashtable.Add throws if the key already exists, for example if a reply carried
                ' both "frequency" and a property named "freq".
                results.Add(attrname, attrvalue)
            Next
        End If
        Return results
    End Function

    ''' <summary>
    ''' The free-account test runs before the error test here, so such a reply returns Nothing,
    ''' whereas GetData returns the data.
    ''' </summary>
    Public Function GetMarketsData(ByVal dataSymbol As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim dataURL As String = serverUrl + "/markets/historical/" + dataSymbol
        Dim tc As String = ""
        resultData = DownloadData(Nothing, dataURL, sErrorMsg, "Markets Data", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        Else
            If (resultData.Contains("Free accounts have access")) Then
                sErrorMsg = mErrorMessage
            End If
            If sErrorMsg.Length > 0 Then
                Return Nothing
            Else
                Return resultData
            End If
        End If
    End Function

    ''' <summary>
    ''' Downloads market forecasts for one symbol. ReadMarketSeriesAttributes and
    ''' ParseMarketsObservationsResponse use it for any frequency other than daily or intraday.
    ''' </summary>
    Public Function GetMarketsForecastData(ByVal dataSymbol As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim fcURL As String = serverUrl + "/markets/forecasts/symbol/" + dataSymbol
        Dim tc As String = ""
        resultData = DownloadData(Nothing, fcURL, sErrorMsg, "Markets Forecast Data", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Downloads intraday prices. Their dates carry a time of day, which callers parse with the
    ''' double-space pattern.
    ''' </summary>
    Public Function GetMarketsIntradayData(ByVal dataSymbol As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim intradayURL As String = serverUrl + "/markets/intraday/" + dataSymbol
        Dim tc As String = ""
        resultData = DownloadData(Nothing, intradayURL, sErrorMsg, "Markets Intraday Data", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Expands each search hit into one indicatorInfo per data type and frequency, fetching the
    ''' full indicator row by its Symbol. For example, Symbol "ABC" with frequency "Monthly" yields
    ''' the keys "ABC_Monthly", "ABC_FYearly" and "ABC_FQuarterly".
    ''' </summary>
    Public Function ParseSearchResponse(ByVal searchJsonResponse As String, ByRef sErrorMsg As String) As Hashtable
        Dim results As New Hashtable()
        If Not searchJsonResponse Is Nothing Then
            Dim oArray As JArray = JArray.Parse(searchJsonResponse)
            For Each emp As JObject In oArray
                ' GetValue returns a JToken that is converted to String; a missing property gives
                ' Nothing.
                Dim respSymbol As String = emp.GetValue("Symbol", StringComparison.OrdinalIgnoreCase)

                ' A free-account marker stops the loop, and whatever entries were built for
                ' earlier hits are returned.
                If Not respSymbol Is Nothing AndAlso respSymbol.Contains("Free accounts have access") Then
                    sErrorMsg = mErrorMessage
                    Return results
                End If

                Dim resHDSymbol As String = emp.GetValue("HistoricalDataSymbol", StringComparison.OrdinalIgnoreCase)

                Dim plRes As String = ""
                If Not respSymbol Is Nothing Then
                    ' One extra download per hit. Each call resets sErrorMsg, so on return it
                    ' holds the outcome of the last lookup.
                    plRes = GetIndicatorByTickerSymbol(respSymbol, sErrorMsg)
                Else
                    ' A hit without a Symbol is parsed as an indicator row itself.
                    plRes = emp.ToString
                End If
                If Not plRes Is Nothing AndAlso plRes.Length > 0 Then
                    ' An empty reply of "[]" adds nothing for this hit.
                    If Not plRes.Equals("[]") Then
                        Dim inds As indicatorInfo = ParseSearchIndicator(plRes, sErrorMsg)
                        ' GetNames returns the enum names in declaration order, so historical
                        ' entries are built before forecast ones.
                        Dim enumNames As Array = System.Enum.GetNames(GetType(ObsDataType))
                        For Each data As String In enumNames
                            Dim strFreq As String = ""
                            Dim dataObs As String = ""
                            ' Resetting the symbol each pass keeps the "_" and "_F" suffixes from
                            ' piling up across passes.
                            If Not respSymbol Is Nothing Then
                                resHDSymbol = respSymbol
                            End If

                            Dim obtype As String = ""
                            If data.Equals("Historical") Then
                                strFreq = inds.Frequency
                                resHDSymbol = resHDSymbol + "_"
                                obtype = "Historical"
                            ElseIf data.Equals("Forecast") Then
                                strFreq = "Yearly, Quarterly"
                                resHDSymbol = resHDSymbol + "_F"
                                obtype = "Forecast"
                            End If

                            ' Split keeps the space after each comma, and TrimStart below removes
                            ' it. An empty or missing frequency yields one empty element, so the
                            ' key is the symbol plus "_" and nothing more.
                            Dim allFreq() As String = Split(strFreq, ",")

                            For Each obsFreq As String In allFreq
                                Dim ind As New indicatorInfo
                                obsFreq = obsFreq.TrimStart(" ")
                                Dim show As String = resHDSymbol + obsFreq

                                ind.ObsDataType = obtype
                                ind.HistoricalDataSymbol = show
                                ind.Category = inds.Category
                                ind.Title = inds.Title
                                ind.Source = inds.Source
                                ind.Frequency = obsFreq
                                ind.Country = inds.Country

                                ' Add throws on a duplicate key, for instance when two hits share
                                ' a Symbol; ParseIndicatorsResponse checks ContainsKey first
                                ' instead.
                                results.Add(show, ind)
                            Next
                        Next
                    End If
                End If
            Next
        End If
        Return results
    End Function
    ''' <summary>
    ''' Accepts either a JSON array, of which only the first element is read, or a single object,
    ''' and copies its fields into one indicatorInfo. An empty array or Nothing returns a blank
    ''' indicatorInfo.
    ''' </summary>
    Public Function ParseSearchIndicator(ByVal searchJsonResponse As String, ByRef sErrorMsg As String) As indicatorInfo
        Dim ids As New List(Of String)
        Dim attribs As New Hashtable()

        Dim inds As New indicatorInfo
        If Not searchJsonResponse Is Nothing Then
            Dim oArray As JToken = JToken.Parse(searchJsonResponse)

            If (oArray.Type = JTokenType.Array) Then
                ' For an empty array this block is skipped and the blank indicatorInfo is
                ' returned.
                If oArray.Count > 0 Then

                    Dim obj As JObject = CType(oArray(0), JObject)
                    Dim respSymbol As String = obj.GetValue("Symbol", StringComparison.OrdinalIgnoreCase)

                    If Not respSymbol Is Nothing AndAlso respSymbol.Contains("Free accounts have access") Then
                        sErrorMsg = mErrorMessage
                        Return inds
                    End If

                    Dim resHDSymbol As String = obj.GetValue("HistoricalDataSymbol", StringComparison.OrdinalIgnoreCase)
                    Dim strFreq As String = obj.GetValue("frequency", StringComparison.OrdinalIgnoreCase)
                    Dim strCat As String = obj.GetValue("category", StringComparison.OrdinalIgnoreCase)
                    Dim strSrc As String = obj.GetValue("source", StringComparison.OrdinalIgnoreCase)
                    Dim strCountry As String = obj.GetValue("country", StringComparison.OrdinalIgnoreCase)

                    ' The free-account text can appear in the country field as well as in the
                    ' symbol.
                    If Not strCountry Is Nothing AndAlso strCountry.Contains("Free accounts have access") Then
                        sErrorMsg = mErrorMessage
                        Return inds
                    End If

                    Dim strTitle As String = obj.GetValue("title", StringComparison.OrdinalIgnoreCase)

                    ' Without a HistoricalDataSymbol, the upper-cased Symbol is used instead, so
                    ' at least one of the two must be present or ToUpper throws.
                    If resHDSymbol Is Nothing Then
                        resHDSymbol = respSymbol.ToUpper()
                        inds.HistoricalDataSymbol = respSymbol.ToUpper
                    Else
                        inds.HistoricalDataSymbol = resHDSymbol
                    End If
                    inds.Category = strCat
                    inds.Title = strTitle
                    inds.Source = strSrc
                    inds.Frequency = strFreq
                    inds.Country = strCountry
                    attribs.Add(resHDSymbol, inds)
                End If
            ElseIf (oArray.Type = JTokenType.Object) Then
                ' A single-object reply goes through the same steps as the array branch.
                Dim obj As JObject = oArray
                Dim respSymbol As String = obj.GetValue("Symbol", StringComparison.OrdinalIgnoreCase)

                If Not respSymbol Is Nothing AndAlso respSymbol.Contains("Free accounts have access") Then
                    sErrorMsg = mErrorMessage
                    Return inds
                End If

                Dim resHDSymbol As String = obj.GetValue("HistoricalDataSymbol", StringComparison.OrdinalIgnoreCase)
                Dim strFreq As String = obj.GetValue("frequency", StringComparison.OrdinalIgnoreCase)
                Dim strCat As String = obj.GetValue("category", StringComparison.OrdinalIgnoreCase)
                Dim strSrc As String = obj.GetValue("source", StringComparison.OrdinalIgnoreCase)
                Dim strCountry As String = obj.GetValue("country", StringComparison.OrdinalIgnoreCase)

                If Not strCountry Is Nothing AndAlso strCountry.Contains("Free accounts have access") Then
                    sErrorMsg = mErrorMessage
                    Return inds
                End If

                Dim strTitle As String = obj.GetValue("title", StringComparison.OrdinalIgnoreCase)

                If resHDSymbol Is Nothing Then
                    resHDSymbol = respSymbol.ToUpper()
                    inds.HistoricalDataSymbol = respSymbol.ToUpper
                Else
                    inds.HistoricalDataSymbol = resHDSymbol
                End If
                inds.Category = strCat
                inds.Title = strTitle
                inds.Source = strSrc
                inds.Frequency = strFreq
                inds.Country = strCountry
                attribs.Add(resHDSymbol, inds)

            End If
        End If
        Return inds
    End Function

    ''' <summary>
    ''' Builds one indicatorInfo per array element, keyed by HistoricalDataSymbol or, failing that,
    ''' by the upper-cased Symbol, and takes the title from "name". Unlike ParseSearchResponse, it
    ''' adds no per-frequency expansion.
    ''' </summary>
    Public Function ParseSearchResponse1(ByVal searchJsonResponse As String, ByVal bForecast As Boolean) As Hashtable
        Dim ids As New List(Of String)
        Dim attribs As New Hashtable()

        If Not searchJsonResponse Is Nothing Then
            Dim oArray As JArray = JArray.Parse(searchJsonResponse)
            For Each emp As JObject In oArray

                Dim symbol As String = emp.GetValue("Symbol", StringComparison.OrdinalIgnoreCase)
                Dim resHDSymbol As String = emp.GetValue("HistoricalDataSymbol", StringComparison.OrdinalIgnoreCase)
                Dim strFreq As String = emp.GetValue("frequency", StringComparison.OrdinalIgnoreCase)
                Dim strCat As String = emp.GetValue("category", StringComparison.OrdinalIgnoreCase)
                Dim strSrc As String = emp.GetValue("source", StringComparison.OrdinalIgnoreCase)
                Dim strCountry As String = emp.GetValue("country", StringComparison.OrdinalIgnoreCase)
                Dim strFullName As String = emp.GetValue("fullName", StringComparison.OrdinalIgnoreCase)
                Dim strTitle As String = emp.GetValue("name", StringComparison.OrdinalIgnoreCase)

                Dim inds As New indicatorInfo
                If resHDSymbol Is Nothing Then
                    resHDSymbol = symbol.ToUpper()
                    inds.HistoricalDataSymbol = symbol.ToUpper
                Else
                    inds.HistoricalDataSymbol = resHDSymbol
                End If
                inds.Category = strCat
                inds.Title = strTitle
                inds.Source = strSrc
                inds.Frequency = strFreq
                inds.Country = strCountry
                ' Add throws if two elements resolve to the same key.
                attribs.Add(resHDSymbol, inds)
            Next
        End If
        Return attribs
    End Function

    ''' <summary>
    ''' Returns each element's "Country" text in reply order, keeping duplicates. Every element must
    ''' have a "Country" property, or ToString throws on Nothing.
    ''' </summary>
    Public Function ParseCountriesResponse(ByVal countriesJsonResponse As String) As List(Of String)
        Dim countries As New List(Of String)

        If Not countriesJsonResponse Is Nothing AndAlso countriesJsonResponse.Length Then
            Dim oArray As JArray = JArray.Parse(countriesJsonResponse)
            For Each emp As JObject In oArray
                Dim countryId As String = emp.Item("Country").ToString
                countries.Add(countryId)
            Next
        End If
        Return countries
    End Function

    ''' <summary>
    ''' Pairs each Category with its CategoryGroup in reply order, keeping duplicates. Both
    ''' properties are required in each element.
    ''' </summary>
    Public Function ParseIndicatorsCategoryResponse(ByVal indicatorsJsonResponse As String) As List(Of KeyValuePair(Of String, String))
        Dim indicatorCats As New List(Of KeyValuePair(Of String, String))

        If Not indicatorsJsonResponse Is Nothing AndAlso indicatorsJsonResponse.Length Then
            Dim oArray As JArray = JArray.Parse(indicatorsJsonResponse)
            For Each emp As JObject In oArray
                Dim indicatorCat As String = emp.Item("Category").ToString
                Dim indicatorGroup As String = emp.Item("CategoryGroup").ToString
                indicatorCats.Add(New KeyValuePair(Of String, String)(indicatorCat, indicatorGroup))
            Next
        End If
        Return indicatorCats
    End Function

    ''' <summary>
    ''' Reads the first indicator row into a hashtable for the series methods. It renames CreateDate
    ''' to start, LatestValueDate to end and Frequency to freq; those methods then add to or
    ''' overwrite these keys. Nothing, an empty string or "[]" yields an empty table.
    ''' </summary>
    Public Function ParseIndicatorAttributes(ByVal indicatorsJsonResponse As String) As Hashtable
        Dim results As New Hashtable()

        If Not indicatorsJsonResponse Is Nothing AndAlso indicatorsJsonResponse.Length AndAlso Not indicatorsJsonResponse.Equals("[]") Then
            Dim oArray As JArray = JArray.Parse(indicatorsJsonResponse)

            If Not oArray Is Nothing Then
                Dim obj As JObject = CType(oArray.Item(0), JObject)

                For Each attr As JProperty In obj.Properties()
                    Dim attrname As String = attr.Name

                    If attrname.Equals("CreateDate") Then
                        attrname = "start"
                    End If

                    If attrname.Equals("LatestValueDate") Then
                        attrname = "end"
                    End If

                    If attrname.Equals("Frequency") Then
                        attrname = "freq"
                    End If

                    ' The JToken-to-String conversion turns dates and numbers into their string
                    ' forms for the attribute table.
                    Dim attrvalue As String = attr.Value

                    results.Add(attrname, attrvalue)
                Next
            End If
        End If

        Return results
    End Function

    ''' <summary>
    ''' Keys are compared ignoring case, and a duplicate symbol-and-frequency key keeps the first
    ''' entry. For example, HistoricalDataSymbol "ABC" with frequency "Quarterly" yields
    ''' "ABC_Quarterly", "ABC_FYearly" and "ABC_FQuarterly".
    ''' </summary>
    Public Function ParseIndicatorsResponse(ByVal indicatorsJsonResponse As String) As Hashtable
        Dim results As New Hashtable(StringComparer.InvariantCultureIgnoreCase)
        If Not indicatorsJsonResponse Is Nothing AndAlso indicatorsJsonResponse.Length AndAlso Not indicatorsJsonResponse.Equals("[]") Then
            Dim oArray As JArray = JArray.Parse(indicatorsJsonResponse)
            For Each emp As JObject In oArray
                Dim enumNames As Array = System.Enum.GetNames(GetType(ObsDataType))
                For Each data As String In enumNames
                    Dim strFreq As String = ""
                    ' These GetValue calls are case-sensitive. Each named property,
                    ' HistoricalDataSymbol, Country, Category and the rest, must exist, or
                    ' ToString throws.
                    Dim resHDSymbol As String = emp.GetValue("HistoricalDataSymbol").ToString()
                    Dim dataObs As String = ""

                    Dim obtype As String = ""
                    If data.Equals("Historical") Then
                        strFreq = emp.GetValue("frequency", StringComparison.OrdinalIgnoreCase)
                        resHDSymbol = resHDSymbol + "_"
                        obtype = "Historical"
                    ElseIf data.Equals("Forecast") Then
                        strFreq = "Yearly, Quarterly"
                        resHDSymbol = resHDSymbol + "_F"
                        obtype = "Forecast"
                    End If

                    Dim allFreq() As String = Split(strFreq, ",")

                    For Each obsFreq As String In allFreq
                        obsFreq = obsFreq.TrimStart(" ")
                        Dim ind As New indicatorInfo
                        ind.Frequency = obsFreq
                        ind.Country = emp.GetValue("Country").ToString()
                        ind.Category = emp.GetValue("Category").ToString()
                        ind.Title = emp.GetValue("Title").ToString()
                        ind.LatestValueDate = emp.GetValue("LatestValueDate").ToString()
                        ind.Source = emp.GetValue("Source").ToString()
                        ind.CategoryGroup = emp.GetValue("CategoryGroup").ToString()
                        ind.Adjustment = emp.GetValue("Adjustment").ToString()
                        ind.ObsDataType = obtype
                        ind.HistoricalDataSymbol = resHDSymbol + obsFreq
                        ind.CreateDate = emp.GetValue("CreateDate").ToString()
                        If Not results.ContainsKey(ind.HistoricalDataSymbol) Then
                            results.Add(ind.HistoricalDataSymbol, ind)
                        End If
                    Next
                Next
            Next
        End If
        Return results
    End Function

    ''' <summary>
    ''' The parsing loops iterate over these names. A new member would fall through both branches,
    ''' leaving an empty frequency and type and producing a key of the bare symbol.
    ''' </summary>
    Public Enum ObsDataType
        Historical
        Forecast
    End Enum

    ''' <summary>
    ''' Handles forecast ids such as "ABC_FQuarterly". It takes attributes from the ticker's
    ''' indicator row and reads the vResponse row whose HistoricalDataSymbol matches the ticker,
    ''' ignoring case. Quarterly ids give four dated values and yearly ids three, and both overwrite
    ''' start and end with the forecast range. Parse errors are swallowed, and it returns True on
    ''' every path.
    ''' </summary>
    Public Function ParseForecastSeriesObservationsResponse(ByVal id As String, ByVal vResponse As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByRef rErrorMessage As String) As Boolean
        Dim result As New SortedList()
        Dim del() As Char = {"_"}
        ' The id must contain an "_", or words(1) throws.
        Dim words As String() = id.Split(del, StringSplitOptions.RemoveEmptyEntries)
        Dim singleInd As String = GetIndicatorByTickerSymbol(words(0), rErrorMessage)

        Dim attributes As Hashtable = ParseIndicatorAttributes(singleInd)
        ' Substring(1) drops the "F" forecast marker, leaving e.g. "Quarterly" or "Yearly".
        Dim selectedFreq = words(1).Substring(1)

        If selectedFreq.Equals("quarterly", StringComparison.InvariantCultureIgnoreCase) Then
            Try
                If Not vResponse Is Nothing AndAlso vResponse.Length Then
                    Dim oArray As JArray = JArray.Parse(vResponse)
                    ' The arrays are allocated before matching, so if no row matches, their
                    ' elements stay Nothing.
                    ids = New Object(3) {}
                    vals = New Object(3) {}
                    For Each emp As JObject In oArray
                        ' If several rows match the ticker, the last one wins.
                        If CType(emp.GetValue("HistoricalDataSymbol", StringComparison.OrdinalIgnoreCase), String).Equals(words(0), StringComparison.InvariantCultureIgnoreCase) Then
                            Dim q1_date As DateTime = emp.Item("q1_date")
                            ' In the format, "/" is the current culture's date separator, so the
                            ' text depends on the machine's culture; it is converted back with the
                            ' same culture further down.
                            ids(0) = q1_date.ToString(("MM/dd/yyyy"))
                            Dim q2_date As DateTime = emp.Item("q2_date")
                            ids(1) = q2_date.ToString(("MM/dd/yyyy"))
                            Dim q3_date As DateTime = emp.Item("q3_date")
                            ids(2) = q3_date.ToString(("MM/dd/yyyy"))
                            Dim q4_date As DateTime = emp.Item("q4_date")
                            ids(3) = q4_date.ToString(("MM/dd/yyyy"))

                            vals(0) = CType(emp.Item("q1"), Double)
                            vals(1) = CType(emp.Item("q2"), Double)
                            vals(2) = CType(emp.Item("q3"), Double)
                            vals(3) = CType(emp.Item("q4"), Double)
                        End If
                    Next
                    If attributes.ContainsKey("freq") Then
                        attributes("freq") = "q"
                    End If

                    ' The two ends are compared so that start and end come out in order whichever
                    ' way the quarters run. For example, 03/31/2024 then 12/31/2024 sets start to
                    ' ids(0) and end to ids(3).
                    Dim firstDate As Date = ids(0)
                    Dim lastDate As Date = ids(ids.length - 1)
                    If firstDate > lastDate Then
                        If attributes.ContainsKey("end") Then
                            attributes("end") = ids(0)
                        End If
                        If attributes.ContainsKey("start") Then
                            attributes("start") = ids(ids.length - 1)
                        End If
                    Else
                        If attributes.ContainsKey("start") Then
                            attributes("start") = ids(0)
                        End If
                        If attributes.ContainsKey("end") Then
                            attributes("end") = ids(ids.length - 1)
                        End If
                    End If
                End If

            Catch ex As Exception

            End Try

        ElseIf selectedFreq.Equals("yearly", StringComparison.InvariantCultureIgnoreCase) Then
            Try
                If Not vResponse Is Nothing AndAlso vResponse.Length Then
                    Dim oArray As JArray = JArray.Parse(vResponse)
                    ids = New Object(2) {}
                    vals = New Object(2) {}
                    For Each emp As JObject In oArray
                        If CType(emp.GetValue("HistoricalDataSymbol", StringComparison.OrdinalIgnoreCase), String).Equals(words(0), StringComparison.InvariantCultureIgnoreCase) Then
                            ' The three forecast years run from the year of LatestValueDate. For
                            ' example, a date in 2023 gives ids "2023", "2024" and "2025".
                            Dim pubDate As DateTime = emp.Item("LatestValueDate")
                            Dim d1 As DateTime = pubDate
                            Dim d2 As DateTime = pubDate.AddYears(1)
                            Dim d3 As DateTime = d2.AddYears(1)

                            ids(0) = d1.ToString("yyyy")
                            ids(1) = d2.ToString("yyyy")
                            ids(2) = d3.ToString("yyyy")
                            vals(0) = CType(emp.Item("YearEnd"), Double)
                            vals(1) = CType(emp.Item("YearEnd2"), Double)
                            vals(2) = CType(emp.Item("YearEnd3"), Double)
                        End If
                    Next
                    If attributes.ContainsKey("freq") Then
                        attributes("freq") = "a"
                    End If

                    ' The year strings convert to integers, so this comparison is numeric, e.g.
                    ' 2023 against 2025.
                    Dim firstDate As Integer = ids(0)
                    Dim lastDate As Integer = ids(ids.length - 1)
                    If firstDate > lastDate Then
                        If attributes.ContainsKey("end") Then
                            attributes("end") = ids(0)
                        End If
                        If attributes.ContainsKey("start") Then
                            attributes("start") = ids(ids.length - 1)
                        End If
                    Else
                        If attributes.ContainsKey("start") Then
                            attributes("start") = ids(0)
                        End If
                        If attributes.ContainsKey("end") Then
                            attributes("end") = ids(ids.length - 1)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        ' And evaluates both sides; the table always exists here, and an empty one leaves attr as
        ' the caller passed it.
        If Not attributes Is Nothing And attributes.Count > 0 Then clsUtil.ConvertHT_2_ObjectArray(attr, attributes)

        Return True
    End Function

    ''' <summary>
    ''' Handles historical ids such as "ABC_Monthly". It fills ids with each row's DateTime and vals
    ''' with its Value, then fills start, end and freq only when the indicator row did not supply
    ''' them. The forecast variant overwrites these keys instead.
    ''' </summary>
    Public Function ParseSeriesObservationsResponse(ByVal objectId As String, ByVal vResponse As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByRef rErrorMessage As String) As Boolean

        ' kount is the write position into ids and vals; it advances once per array element.
        Dim kount As Object = 0
        Dim sErrorMsg As String = ""

        Dim del() As Char = {"_"}
        Dim words As String() = objectId.Split(del, StringSplitOptions.RemoveEmptyEntries)

        ' Errors from this metadata lookup stay in the local sErrorMsg; this method never writes
        ' rErrorMessage.
        Dim singleInd As String = GetIndicatorByTickerSymbol(words(0), sErrorMsg)
        Dim attributes As Hashtable = ParseIndicatorAttributes(singleInd)

        Try

            ' Empty, Nothing or "[]" replies leave ids and vals as the caller passed them.
            If Not vResponse Is Nothing AndAlso vResponse.Length AndAlso Not vResponse.Equals("[]") Then
                Dim oArray As JArray = JArray.Parse(vResponse)
                ids = New Object(oArray.Count - 1) {}
                vals = New Object(oArray.Count - 1) {}
                For Each emp As JObject In oArray
                    ids(kount) = emp.Item("DateTime").ToString()
                    ' Numeric values become Double, the text "NA" becomes NaN, and anything else
                    ' is stored as the token itself.
                    If IsNumeric(emp.Item("Value")) Then
                        vals(kount) = CType(emp.GetValue("Value"), Double)
                    ElseIf (CStr(emp.Item("Value")).Equals("NA")) Then
                        vals(kount) = CType(Double.NaN, Double)
                    Else
                        vals(kount) = emp.Item("Value")
                    End If
                    kount += 1
                Next
            End If

        Catch ex As Exception

        End Try

        ' Without observations the caller's error check reports the service's message.
        If ids Is Nothing Then Return True

        ' The DateTime strings are converted with the current culture, so they must parse as dates
        ' for this comparison.
        Dim firstDate As Date = ids(0)
        Dim lastDate As Date = ids(ids.length - 1)

        If firstDate > lastDate Then
            If Not attributes.ContainsKey("end") Then
                attributes("end") = ids(0)
            End If
            If Not attributes.ContainsKey("start") Then
                attributes("start") = ids(ids.length - 1)
            End If
        Else
            If Not attributes.ContainsKey("start") Then
                attributes("start") = ids(0)
            End If
            If Not attributes.ContainsKey("end") Then
                attributes("end") = ids(ids.length - 1)
            End If
        End If

        If Not attributes.ContainsKey("freq") Then
            ' Falls back to the id's suffix, e.g. "Monthly" for "ABC_Monthly".
            attributes("freq") = words(1)
        End If

        If Not attributes Is Nothing And attributes.Count > 0 Then clsUtil.ConvertHT_2_ObjectArray(attr, attributes)

        Return True
    End Function

    ''' <summary>
    ''' Unlike the other readers, this one takes the bare ticker with no "_" suffix. It returns True
    ''' only when the indicator row produced at least one attribute.
    ''' </summary>
    Public Function ReadSeriesAttributes(ByVal id As String, ByRef attr As Object, ByRef rErrorMessage As String) As Boolean
        Dim displayData As New Object()
        Dim displayVals As New Object()
        Dim jsonObs As String

        Dim attributes As Hashtable = Nothing

        Dim singleInd As String = GetIndicatorByTickerSymbol(id, rErrorMessage)
        attributes = ParseIndicatorAttributes(singleInd)

        ' And evaluates both sides, so Count is read even when the first test fails.
        If Not attributes Is Nothing And attributes.Count > 0 Then
            clsUtil.ConvertHT_2_ObjectArray(attr, attributes)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Handles market ids such as "XYZ_Daily". It builds attributes from the symbol's metadata,
    ''' downloads the observations for the id's frequency and places the first and last dates in the
    ''' two end slots of displayData. It then fills start, end and description if missing. It
    ''' returns False when there are no observations or no attributes.
    ''' </summary>
    Public Function ReadMarketSeriesAttributes(ByVal id As String, ByRef attr As Object, ByRef rErrorMessage As String) As Boolean
        Dim displayData As New Object()
        Dim displayVals As New Object()
        Dim jsonObs As String = ""

        Dim attributes As Hashtable = Nothing

        Dim del() As Char = {"_"}
        Dim words As String() = id.Split(del, StringSplitOptions.RemoveEmptyEntries)


        Dim singleInd As String = GetMarketsSymbolMeta(words(0), rErrorMessage)

        attributes = ParseMarketsAttributes(singleInd, words(1))
        ' The id carries the frequency as the service spells it ("Daily"); the tests below are upper-case.
        words(1) = words(1).ToUpperInvariant()

        ' Daily ids read the historical endpoint and intraday ids the intraday endpoint; every
        ' other frequency reads the forecasts endpoint.
        If words(1).Equals("DAILY") Then
            jsonObs = GetMarketsData(words(0), rErrorMessage)
        ElseIf words(1).Equals("INTRADAY") Then
            jsonObs = GetMarketsIntradayData(words(0), rErrorMessage)
        Else
            jsonObs = GetMarketsForecastData(words(0), rErrorMessage)
        End If

        Try
            If Not jsonObs Is Nothing AndAlso jsonObs.Length AndAlso Not jsonObs.Equals("[]") Then
                Dim oArray As JArray = JArray.Parse(jsonObs)
                displayData = New Object(oArray.Count - 1) {}
                displayVals = New Object(oArray.Count - 1) {}
                Dim startDate As String = ""
                Dim endDate As String = ""
                ' If the last row's Symbol differs from the first row's, the last row is not
                ' counted as part of the series and the second-to-last row supplies the end date.
                ' For example, with 10 rows and a different symbol in row 10, row 9 gives the end
                ' date.
                Dim d1 As String = oArray.Item(0).Item("Date").ToString
                Dim z As String = oArray.Item(0).Item("Symbol").ToString
                Dim d2 As String = oArray.Item(oArray.Count - 1).Item("Symbol").ToString
                Dim d3 As String
                If Not z.Equals(d2) Then
                    d3 = oArray.Item(oArray.Count - 2).Item("Date").ToString
                Else
                    d3 = oArray.Item(oArray.Count - 1).Item("Date").ToString
                End If
                Try
                    If words(1).Equals("INTRADAY") Then
                        ' ParseExact needs the exact pattern, with two spaces between date and
                        ' time; a mismatch falls into the FormatException handler below.
                        startDate = DateTime.ParseExact(d1, "dd/MM/yyyy  hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                        endDate = DateTime.ParseExact(d3, "dd/MM/yyyy  hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                    ElseIf words(1).Equals("DAILY") Then
                        startDate = DateTime.ParseExact(d1, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        endDate = DateTime.ParseExact(d3, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                    Else
                        ' A forecast reply's row carries the date of the last close.
                        startDate = CType(d1, Date).ToString("MM/dd/yyyy")
                        endDate = CType(d3, Date).ToString("MM/dd/yyyy")
                    End If
                Catch ex As FormatException
                    ' The fallback converts with the current culture and always adds a time of
                    ' day.
                    startDate = CType(d1, Date).ToString("MM/dd/yyyy hh:mm:ss tt")
                    endDate = CType(d3, Date).ToString("MM/dd/yyyy hh:mm:ss tt")
                End Try
                displayData(0) = startDate
                ' Only the two end slots are filled and the others stay Nothing. With a single row
                ' both indexes are 0, so endDate overwrites startDate.
                displayData(oArray.Count - 1) = endDate
            End If
        Catch ex As Exception

        End Try

        ' Without observations there are no dates to order; the caller reports the service's message.
        If Not TypeOf displayData Is Array Then Return False

        ' The stored date strings are converted back with the current culture for the ordering
        ' test.
        Dim firstDate As Date = displayData(0)
        Dim lastDate As Date = displayData(displayData.length - 1)

        If firstDate > lastDate Then
            If Not attributes.ContainsKey("end") Then
                attributes("end") = displayData(0)
            End If
            If Not attributes.ContainsKey("start") Then
                attributes("start") = displayData(displayData.length - 1)
            End If
        Else
            If Not attributes.ContainsKey("start") Then
                attributes("start") = displayData(0)
            End If
            If Not attributes.ContainsKey("end") Then
                attributes("end") = displayData(displayData.length - 1)
            End If
        End If

        If Not attributes.ContainsKey("description") Then
            ' If the metadata has no "Symbol" either, the Hashtable indexer returns Nothing and
            ' description is stored as Nothing.
            attributes("description") = attributes("Symbol")
        End If

        If Not attributes Is Nothing And attributes.Count > 0 Then
            clsUtil.ConvertHT_2_ObjectArray(attr, attributes)
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Fills attr through ReadMarketSeriesAttributes. That call downloads the same series URL
    ''' first, so the second download below is served from the cache. The result is False only when
    ''' the series has no observations.
    ''' </summary>
    Public Function ParseMarketsObservationsResponse(ByVal id As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByRef rErrorMessage As String) As Boolean

        Dim del() As Char = {"_"}
        Dim words As String() = id.Split(del, StringSplitOptions.RemoveEmptyEntries)

        Dim jsonObs As String = ""

        ' A False result here means no observations or no attributes; in that case ids and vals
        ' are not touched.
        If Not ReadMarketSeriesAttributes(id, attr, rErrorMessage) Then Return False
        words(1) = words(1).ToUpperInvariant()

        If words(1).Equals("DAILY") Then
            jsonObs = GetMarketsData(words(0), rErrorMessage)
        ElseIf words(1).Equals("INTRADAY") Then
            jsonObs = GetMarketsIntradayData(words(0), rErrorMessage)
        Else
            jsonObs = GetMarketsForecastData(words(0), rErrorMessage)
        End If

        Try
            ' There is no "[]" test here: an empty array throws on Item(0) inside the Try, and ids
            ' and vals stay as passed in.
            If Not jsonObs Is Nothing AndAlso jsonObs.Length Then
                Dim oArray As JArray = JArray.Parse(jsonObs)
                Dim s1 As String = oArray.Item(0).Item("Symbol").ToString
                Dim s2 As String = oArray.Item(oArray.Count - 1).Item("Symbol").ToString
                Dim count As Integer = oArray.Count - 1
                ' count is the upper bound of the arrays. It drops a trailing row whose Symbol
                ' differs, matching the end date chosen in ReadMarketSeriesAttributes; for
                ' example, 5 rows with a different last symbol give 4 slots.
                If Not s1.Equals(s2) Then
                    count = oArray.Count - 2
                End If
                ids = New Object(count) {}
                vals = New Object(count) {}
                For i As Integer = 0 To count
                    Dim emp As Object = oArray(i)
                    Dim strDate As String = ""
                    Dim obsDate As String = emp.Item("Date").ToString
                    Try
                        ' Only intraday and daily dates are reformatted; for other frequencies,
                        ' strDate stays an empty string.
                        If words(1).Equals("INTRADAY") Then
                            strDate = DateTime.ParseExact(obsDate, "dd/MM/yyyy  hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                        ElseIf words(1).Equals("DAILY") Then
                            strDate = DateTime.ParseExact(obsDate, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    Catch ex As FormatException
                        strDate = CType(obsDate, Date).ToString("MM/dd/yyyy hh:mm:ss tt")
                    End Try
                    ids(i) = strDate
                    ' Values come from "Close": numbers become Double, "NA" becomes NaN, and
                    ' anything else is stored as the token.
                    If IsNumeric(emp.Item("Close")) Then
                        vals(i) = CType(emp.Item("Close"), Double)
                    ElseIf (CStr(emp.Item("Close")).Equals("NA")) Then
                        vals(i) = CType(Double.NaN, Double)
                    Else
                        vals(i) = emp.Item("Close")
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Builds four quarterly forecast points from the first row of vResponse. The dates fall 3, 6,
    ''' 9 and 12 months after its Date, and the values come from Forecast1 to Forecast4. Attributes
    ''' come from the symbol's metadata, with freq forced to "q" and start and end filled if
    ''' missing. It returns True on every path.
    ''' </summary>
    Public Function ParseMarketsForecastObservationsResponse(ByVal id As String, ByVal vResponse As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByRef rErrorMessage As String) As Boolean
        Dim result As New SortedList()
        Dim del() As Char = {"_"}
        Dim words As String() = id.Split(del, StringSplitOptions.RemoveEmptyEntries)

        Try
            If Not vResponse Is Nothing AndAlso vResponse.Length AndAlso Not vResponse.Equals("[]") Then
                Dim oArray As JArray = JArray.Parse(vResponse)
                ids = New Object(3) {}
                vals = New Object(3) {}
                Dim pubDate As DateTime = oArray.Item(0).Item("Date")
                ' For example, a Date of 01/15/2024 gives 04/15/2024, 07/15/2024, 10/15/2024 and
                ' 01/15/2025.
                Dim d1 As DateTime = pubDate.AddMonths(3)
                Dim d2 As DateTime = d1.AddMonths(3)
                Dim d3 As DateTime = d2.AddMonths(3)
                Dim d4 As DateTime = d3.AddMonths(3)

                ids(0) = d1.ToString("MM/dd/yyyy")
                ids(1) = d2.ToString("MM/dd/yyyy")
                ids(2) = d3.ToString("MM/dd/yyyy")
                ids(3) = d4.ToString("MM/dd/yyyy")
                vals(0) = CType(oArray.Item(0).Item("Forecast1"), Double)
                vals(1) = CType(oArray.Item(0).Item("Forecast2"), Double)
                vals(2) = CType(oArray.Item(0).Item("Forecast3"), Double)
                vals(3) = CType(oArray.Item(0).Item("Forecast4"), Double)
                ' The metadata is fetched only after the values parse, so an empty reply leaves
                ' attr untouched.
                Dim singleInd As String = GetMarketsSymbolMeta(words(0), rErrorMessage)
                Dim attributes As Hashtable = ParseMarketsAttributes(singleInd, words(1))

                If attributes.ContainsKey("freq") Then
                    attributes("freq") = "q"
                End If
                If Not attributes.ContainsKey("end") Then
                    attributes("end") = ids(3)
                End If
                If Not attributes.ContainsKey("start") Then
                    attributes("start") = ids(0)
                End If

                If Not attributes Is Nothing And attributes.Count > 0 Then
                    clsUtil.ConvertHT_2_ObjectArray(attr, attributes)
                    Return True
                End If
            End If
        Catch ex As Exception

        End Try

        Return True
    End Function
    ''' <summary>
    ''' Returns the cached text for a URL that has been fetched before. Otherwise it shows frmWait
    ''' modally to download it. Cancel returns "User cancelled", and No returns the dialog's error
    ''' text; in both cases the same text goes to rsErrorMsg. Any other result returns the content
    ''' and caches it with its content type.
    ''' </summary>
    Public Function DownloadData(ByRef rfrmParent As Form, ByVal vURL As String, ByRef rsErrorMsg As String, Optional vDisplayMessage As String = Nothing, Optional ByRef rsContentType As String = Nothing) As String

        'Is this URL in the cache ?
        Dim vDataString As String = ""
        Dim vContentType As String = ""
        Dim serverURL As String = vURL

        ' Clearing the message first means callers see only this call's outcome.
        rsErrorMsg = ""
        If clsDownloadCache.GetContent(serverURL, vDataString) = True Then
            ' vContentType was just set to "", so this test always passes and the cached content
            ' type is copied out.
            If Not vContentType Is Nothing Then
                rsContentType = clsDownloadCache.GetContentType(vURL)
            End If

            Return vDataString
        End If

        ' Using disposes the dialog on every Return path inside the block.
        Using frmDownloading As frmWait = New frmWait(vDisplayMessage, vURL, registrationKey)
        ' The service takes the stored "client KEY" text as its Authorization header.
        frmDownloading.KeyHeader = "Authorization"
        Dim rlt As DialogResult = DialogResult.OK
        If Not rfrmParent Is Nothing Then
            frmDownloading.StartPosition = FormStartPosition.CenterParent
            rlt = frmDownloading.ShowDialog(rfrmParent)
        Else
            frmDownloading.StartPosition = FormStartPosition.CenterParent
            rlt = frmDownloading.ShowDialog()
        End If

        ' The dialog's error text is copied even when the result is OK. The Get wrappers then see
        ' a non-empty message and return Nothing despite the content.
        Dim err As String = frmDownloading.GetErrorMsg()
        If err.Length > 0 Then
            rsErrorMsg = err
        End If

        If rlt = DialogResult.Cancel Then
            vDataString = "User cancelled"
            rsErrorMsg = vDataString
            Return vDataString
        ElseIf rlt = DialogResult.No Then
            ' Returning the error text as the data means it never equals "User cancelled", so the
            ' wrappers' error test handles it.
            vDataString = frmDownloading.GetErrorMsg()
            rsErrorMsg = vDataString
            Return vDataString
        Else
            vContentType = frmDownloading.GetContentType()
            rsContentType = vContentType

            vDataString = frmDownloading.GetContent()
            ' Only OK results are cached, so a cancelled or failed URL is downloaded again on the
            ' next call.
            clsDownloadCache.AddFile(serverURL, vDataString, vContentType)

            Return vDataString
        End If
        End Using

    End Function

    ''' <summary>
    ''' Like the other Get wrappers, but an error other than cancellation also shows a critical
    ''' message box. A cancellation returns Nothing silently.
    ''' </summary>
    Public Function GetCurrencies(ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorsURL As String = serverUrl + "/markets/currency"
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorsURL, sErrorMsg, "Currencies", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            MsgBox(sErrorMsg, MsgBoxStyle.Critical, "Trading Economics Database Error")
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Downloads the stock index list; its JSON is meant for ParseMarketsResponse. Errors also show
    ''' a message box.
    ''' </summary>
    Public Function GetStocks(ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorsURL As String = serverUrl + "/markets/index"
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorsURL, sErrorMsg, "Stocks", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            MsgBox(sErrorMsg, MsgBoxStyle.Critical, "Trading Economics Database Error")
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Downloads the commodities list for ParseMarketsResponse; errors other than cancellation show
    ''' a message box.
    ''' </summary>
    Public Function GetCommodities(ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorsURL As String = serverUrl + "/markets/commodities"
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorsURL, sErrorMsg, "Commodities", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            MsgBox(sErrorMsg, MsgBoxStyle.Critical, "Trading Economics Database Error")
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Downloads the bond list for ParseMarketsResponse; errors other than cancellation show a
    ''' message box.
    ''' </summary>
    Public Function GetBonds(ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorsURL As String = serverUrl + "/markets/bond"
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorsURL, sErrorMsg, "Bonds", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            MsgBox(sErrorMsg, MsgBoxStyle.Critical, "Trading Economics Database Error")
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' The category query is added only when mktCategory is non-empty; mktCategory must not be
    ''' Nothing, since its Length is read. searchText is inserted unencoded.
    ''' </summary>
    Public Function marketsSearch(ByVal searchText As String, ByVal mktCategory As String, ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim searchURL As String = serverUrl + "/markets/search/" & searchText
        If mktCategory.Length > 0 Then
            searchURL = serverUrl + "/markets/search/" & searchText & "?category=" + mktCategory
        End If
        Dim tc As String = ""
        resultData = DownloadData(Nothing, searchURL, sErrorMsg, "Search", tc)

        If resultData.Equals("User cancelled") Then
            sErrorMsg = resultData
        End If
        If sErrorMsg.Length > 0 Then
            Return Nothing
        Else
            If (resultData.Contains("Free accounts have access")) Then
                sErrorMsg = mErrorMessage
            End If
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Expands each market row with a Symbol into marketInfo entries per data type and frequency,
    ''' skipping any frequency that contains "Stream" or equals "Live" or "Delayed". For example,
    ''' Symbol "XYZ" with "Daily, Live" yields "XYZ_Daily", "XYZ_FYearly" and "XYZ_FQuarterly".
    ''' </summary>
    Public Function ParseMarketsResponse(ByVal marketJsonResponse As String, ByVal marketType As String) As Hashtable
        Dim results As New Hashtable
        If Not marketJsonResponse Is Nothing AndAlso marketJsonResponse.Length Then
            Dim oArray As JArray = JArray.Parse(marketJsonResponse)
            For Each emp As JObject In oArray
                ' Every row must have a "Symbol" property, or ToString throws; rows whose Symbol
                ' is empty are skipped.
                If Not emp.GetValue("Symbol").ToString.Equals("") Then
                    Dim enumNames As Array = System.Enum.GetNames(GetType(ObsDataType))
                    For Each data As String In enumNames
                        Dim strFreq As String = ""
                        Dim resHDSymbol As String = emp.GetValue("Symbol").ToString()
                        Dim dataObs As String = ""

                        Dim obtype As String = ""
                        If data.Equals("Historical") Then
                            strFreq = emp.GetValue("frequency", StringComparison.OrdinalIgnoreCase)
                            resHDSymbol = resHDSymbol + "_"
                            obtype = "Historical"
                        ElseIf data.Equals("Forecast") Then
                            strFreq = "Yearly, Quarterly"
                            resHDSymbol = resHDSymbol + "_F"
                            obtype = "Forecast"
                        End If

                        Dim allFreq() As String = Split(strFreq, ",")

                        For Each obsFreq As String In allFreq
                            obsFreq = obsFreq.TrimStart(" ")
                            If (obsFreq.Contains("Stream")) Then
                                Continue For
                            End If

                            Dim mkt As New marketInfo
                            If obsFreq.Equals("Live", StringComparison.InvariantCultureIgnoreCase) Then
                                Continue For
                            ElseIf obsFreq.Equals("Delayed", StringComparison.InvariantCultureIgnoreCase) Then
                                Continue For
                            Else
                                mkt.mktFrequency = obsFreq
                                mkt.mktType = marketType
                                mkt.mktSymbol = resHDSymbol + obsFreq
                                mkt.mktTicker = emp.Item("Ticker").ToString()
                                mkt.mktData = obtype
                                mkt.mktCountry = emp.Item("Country").ToString()
                                ' Group and unit are optional, but Ticker, Country and Name must
                                ' exist in each row.
                                If Not emp.Item("Group") Is Nothing Then
                                    mkt.mktGroup = emp.Item("Group").ToString()
                                End If
                                mkt.mktName = emp.Item("Name").ToString()
                                If Not emp.Item("unit") Is Nothing Then
                                    mkt.mktUnit = emp.Item("unit")
                                End If

                                ' The table is case-sensitive, and a repeated symbol-and-frequency
                                ' key keeps the first entry.
                                If Not results.ContainsKey(mkt.mktSymbol) Then
                                    results.Add(mkt.mktSymbol, mkt)
                                End If
                            End If
                        Next
                    Next
                End If
            Next
        End If
        Return results
    End Function

    ''' <summary>
    ''' Downloads the list of search categories; errors other than cancellation also show a critical
    ''' message box.
    ''' </summary>
    Public Function GetSearchCategories(ByRef sErrorMsg As String) As String
        Dim urlContent As String = ""
        Dim resultData As String = ""
        Dim indicatorsURL As String = serverUrl + "/search/categories"
        Dim tc As String = ""
        resultData = DownloadData(Nothing, indicatorsURL, sErrorMsg, "Search Categories", tc)
        If resultData.Equals("User cancelled") Then
            Return Nothing
        ElseIf sErrorMsg.Length > 0 Then
            MsgBox(sErrorMsg, MsgBoxStyle.Critical, "Trading Economics Database Error")
            Return Nothing
        Else
            Return resultData
        End If
    End Function

    ''' <summary>
    ''' Returns each element's "Categories" text in reply order. The property must exist in every
    ''' element.
    ''' </summary>
    Public Function ParseSearchCategoriesResponse(ByVal categoriesJsonResponse As String) As List(Of String)
        Dim cats As New List(Of String)

        If Not categoriesJsonResponse Is Nothing AndAlso categoriesJsonResponse.Length Then
            Dim oArray As JArray = JArray.Parse(categoriesJsonResponse)
            For Each emp As JObject In oArray
                Dim provider As String = emp.Item("Categories").ToString
                cats.Add(provider)
            Next
        End If
        Return cats
    End Function

End Class
