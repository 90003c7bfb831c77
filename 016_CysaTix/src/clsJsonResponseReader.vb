' Reads JSON responses from the BEA web API, whose root object is "BEAAPI", and turns them into
' dataset lists, parameter tables, parameter values, dimension strings, series attributes and
' dated observations. Every request here goes through DownloadData, which looks the URL up in
' clsDownloadCache, otherwise fetches through frmWait, and caches the result. A series is
' addressed by an id of the form dataset__KEY=val.KEY=val: BuildDataQueryForObject turns it into
' query text, then ReadSeriesAttributes and ReadSeries download the same GetData URL. The parse
' methods then keep only rows that match any id dimensions the dataset's parameter list does not
' name. Most parse methods run ParseAPIError first and catch their own exceptions, reporting a
' fixed message through a by-reference error string or APIErrorInfo instead of throwing.
Imports Newtonsoft.Json.Linq
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters


Public Class clsJsonResponseReader
    ''' <summary>
    ''' Supplies ServerURL and APIKey for every request URL built here, and the key handed to
    ''' frmWait.
    ''' </summary>
    Private mPrefs As BEADatabaseMgr.BEAPrefs

    Public Sub New(ByRef rPrefs As BEADatabaseMgr.BEAPrefs)
        mPrefs = rPrefs
    End Sub

    Public Function GetRegistrationKey() As String
        Return Me.mPrefs.APIKey
    End Function

    ''' <summary>
    ''' Returns the response body for vURL. On cancel or failure it returns the same text it puts in
    ''' rsErrorMsg, so callers compare the return against "User cancelled" and check rsErrorMsg's
    ''' length.
    ''' </summary>
    Public Function DownloadData( _
                 ByRef rfrmParent As Form, _
                 ByVal vURL As String, ByRef rsErrorMsg As String, _
                 Optional vDisplayMessage As String = Nothing, _
                 Optional ByRef rsContentType As String = Nothing _
                 ) As String
        rsErrorMsg = ""
        Dim sContent As String = ""
        Dim errStr As String = ""
        Dim contType As String = ""

        ' The full URL, including the key and every query parameter, is the cache key, so two
        ' requests share an entry only when their URLs match character for character.
        Dim sCacheKey As String = vURL
        'Check vcache first
        If clsDownloadCache.GetContent(sCacheKey, sContent) Then
            If Not contType Is Nothing Then rsContentType = clsDownloadCache.GetContentType(vURL)
            Return sContent
        End If

        ' The wait form is created on both paths: it is shown as a dialog when the main form is
        ' displayed, and otherwise only used to run the download on this thread. Using disposes it
        ' before the result is cached.
        Using frmWaitR As New frmWait(vDisplayMessage, vURL, Me.mPrefs.APIKey)
        Dim rBtn As DialogResult = DialogResult.OK
        If frmMain.sbDisplayed Then
            ' show the dialog with no model
            If Not rfrmParent Is Nothing Then
                frmWaitR.StartPosition = FormStartPosition.CenterParent
                rBtn = frmWaitR.ShowDialog(DirectCast(rfrmParent, IWin32Window))
            Else
                frmWaitR.StartPosition = FormStartPosition.CenterScreen
                rBtn = frmWaitR.ShowDialog()
            End If

            errStr = frmWaitR.GetErrorMsg
            ' Cancel makes "User cancelled" both the return value and the error message and
            ' returns before the cache is filled, so a later request for the same URL downloads
            ' again.
            If rBtn = DialogResult.Cancel Then
                errStr = "User cancelled"
                rsErrorMsg = errStr
                Return errStr
            End If

            ' DialogResult.No signals a failed download; the form's error text is returned both
            ' ways and nothing is cached.
            If rBtn = DialogResult.No Then
                errStr = frmWaitR.GetErrorMsg
                rsErrorMsg = errStr
                Return errStr
            End If

            contType = frmWaitR.GetContentType()
            If Not contType Is Nothing Then rsContentType = contType
            sContent = frmWaitR.GetContent
        Else
            ' Download synchronous
            Dim inputParams As New DownloadInputData
            inputParams.surl = vURL
            inputParams.vRegKey = Me.mPrefs.APIKey

            frmWaitR.DownloadTask1(inputParams)
            sContent = frmWaitR.GetContent
            contType = frmWaitR.GetContentType
            rsContentType = contType
        End If
        End Using

        'Add the downloaded file to the vcache
        clsDownloadCache.AddFile(sCacheKey, sContent, contType)

        Return sContent
    End Function


    ''' <summary>
    ''' Maps each dataset name to a Hashtable holding its DatasetName and DatasetDescription, taken
    ''' from BEAAPI.Results.Dataset when that is an array, and leaves out datasets whose description
    ''' contains "dataset is obsolete". With no Dataset node, the API's APIErrorDescription goes to
    ''' errorMesg; malformed JSON sets a fixed message. The table built so far is returned either
    ''' way, so callers must test errorMesg rather than the result.
    ''' </summary>
    Public Function ParseDataSetsResponse(vResponse As String, ByRef errorMesg As String) As Hashtable
        Dim htDatasets As New Hashtable
        Dim dataset As JToken
        Dim resp As JToken
        Dim errors As JToken
        Dim datasetArr As JArray
        Try
            Dim jsonRoot As JObject = JObject.Parse(vResponse)
            dataset = jsonRoot("BEAAPI")("Results")("Dataset")
            errors = jsonRoot("BEAAPI")("Results")("Error")
            'Need to explicitly check null rather than depend on
            'Boolean conversion as a null-filled object (nothing)
            'always evaluates true and an EMPTY JObject always
            'evaluates as False! Go figure...
            If Not (dataset Is Nothing) Then
                If dataset.Type = JTokenType.Array Then
                    If TypeOf (dataset) Is JArray Then
                        datasetArr = CType(dataset, JArray)
                        ' Each array element must be a JSON object; any other element fails the
                        ' cast and ends in the catch with the fixed message.
                        For Each obj As JObject In datasetArr
                            Dim htProps As New Hashtable
                            Dim nameToken As JToken = obj("DatasetName")
                            htProps.Add("DatasetName", nameToken.ToString)
                            Dim descToken As JToken = obj("DatasetDescription")
                            htProps.Add("DatasetDescription", descToken.ToString)
                            If Not htDatasets(nameToken.ToString) AndAlso Not descToken.ToString.Contains("dataset is obsolete") Then
                                htDatasets.Add(nameToken.ToString, htProps)
                            End If
                        Next
                    End If
                End If
            ElseIf Not (errors Is Nothing) Then
                Dim descToken As JToken = errors("APIErrorDescription")
                errorMesg = descToken.ToString
            End If
        Catch ex As Exception
            errorMesg = "Error encountered reading BEA content."
        End Try
        Return htDatasets
    End Function

    ''' <summary>
    ''' Looks up the value the server echoed for a request parameter under
    ''' BEAAPI.Request.RequestParam. The match is case-sensitive against paramName upper-cased, so
    ''' the echoed ParameterName must itself be upper case to be found. An empty string comes back
    ''' when nothing matches or RequestParam is not an array.
    ''' </summary>
    Public Function ParseRequestParam(jsonResponse As JToken, paramName As String) As String
        Dim retVal As String = ""
        Dim params As JToken = jsonResponse("BEAAPI")("Request")("RequestParam")
        If params.Type = JTokenType.Array Then
            If Not params Is Nothing Then
                If TypeOf (params) Is JArray Then
                    Dim paramsArray As JArray = CType(params, JArray)
                    For Each obj As JObject In paramsArray
                        If obj("ParameterName").ToString.Equals(paramName.ToUpper) Then
                            ' The JToken is converted implicitly to String; when several entries
                            ' share the name, the first one wins because of Exit For.
                            retVal = obj("ParameterValue")
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Builds a SortedList of DatasetParameter keyed by the upper-cased ParameterName from
    ''' BEAAPI.Results.Parameter. The upper-case keys are what ReadSeries and ReadSeriesAttributes
    ''' compare against the names from GetDataDimensions. A missing node, malformed JSON or a
    ''' repeated name ends in the catch with a fixed message in rErrorMsg, and the entries added
    ''' before that are returned.
    ''' </summary>
    Public Function ParseDataSetParameters(vResponse As String, ByRef rErrorMsg As String) As SortedList
        Dim htParams As New SortedList
        Dim params As JToken

        Try
            Dim jsonRoot As JObject = JObject.Parse(vResponse)
            params = jsonRoot("BEAAPI")("Results")("Parameter")
            If params.Type = JTokenType.Array Then
                If Not params Is Nothing Then
                    If TypeOf (params) Is JArray Then
                        Dim aParam As JArray = CType(params, JArray)
                        For Each obj As JObject In aParam
                            Dim nameToken As JToken = obj("ParameterName")
                            Dim datatypeToken As JToken = obj("ParameterDataType")
                            Dim descToken As JToken = obj("ParameterDescription")
                            Dim requiredFlagToken As JToken = obj("ParameterIsRequiredFlag")
                            Dim defaultValToken As JToken = obj("ParameterDefaultValue")
                            Dim multiAcceptFlagToken As JToken = obj("MultipleAcceptedFlag")
                            Dim allValToken As JToken = obj("AllValue")
                            ' Year and GetFootnotes are never offered as dimensions; both
                            ' comparisons are exact and case-sensitive.
                            If Not nameToken.ToString.Equals("Year") And Not nameToken.ToString.Equals("GetFootnotes") Then
                                Dim ds As New DatasetParameter
                                ds.parameterName = nameToken.ToString
                                ds.parameterDataType = datatypeToken.ToString
                                ds.parameterDescription = descToken.ToString
                                ds.parameterIsRequiredFlag = requiredFlagToken.ToString
                                ' AllValue and ParameterDefaultValue may be absent and then keep
                                ' the DatasetParameter defaults; the other four fields are read
                                ' unconditionally, so a missing one throws into the catch.
                                If Not allValToken Is Nothing Then ds.paramAllVal = allValToken.ToString
                                If Not defaultValToken Is Nothing Then ds.parameterDefaultValue = defaultValToken.ToString
                                ds.multipleAcceptedFlag = multiAcceptFlagToken.ToString
                                htParams.Add(ds.parameterName.ToUpper, ds)

                            End If
                        Next
                    End If
                End If

            End If
        Catch ex As Exception
            rErrorMsg = "Error encountered reading BEA content."
        End Try
        Return htParams
    End Function


    ''' <summary>
    ''' Turns BEAAPI.Results.ParamValue into pairs of (first field, second field), using the field
    ''' order of the first element. Returns Nothing when ParseAPIError finds an API error or when
    ''' parsing throws. Elements are used only if the first element has exactly two fields;
    ''' otherwise the list comes back empty.
    ''' </summary>
    Public Function ParseParameterValues(vResponse As String, ByRef errorInfo As APIErrorInfo, Optional bAllowAll As Boolean = True) As List(Of KeyValuePair(Of String, String))
        Dim vals As New List(Of KeyValuePair(Of String, String))
        Dim prms As JToken
        Try
            Dim sRtnVal As String = ""
            Dim bWasAlreadyParsed As Boolean = False
            Dim jsonRoot As JToken = JObject.Parse(vResponse)
            Dim keysList As New List(Of String)

            errorInfo = Me.ParseAPIError(vResponse)
            'Need to explicitly check null rather than depend on
            'Boolean conversion as a null-filled object (nothing)
            'always evaluates true and an EMPTY JObject always
            'evaluates as False! Go figure...
            If Not errorInfo Is Nothing Then
                Return Nothing
            End If

            prms = jsonRoot("BEAAPI")("Results")("ParamValue")
            If prms.Type = JTokenType.Array Then
                If Not prms Is Nothing Then
                    Dim paramsArray As JArray = CType(prms, JArray)
                    Dim iLen As Integer = paramsArray.Count
                    ' An empty ParamValue array throws here and is reported through the catch.
                    ' Field names come from element 0 only, and later elements are looked up by
                    ' those names.
                    Dim firstParamObject As JObject = paramsArray(0)
                    For Each value As KeyValuePair(Of String, JToken) In firstParamObject
                        Dim sKey As String = value.Key.ToString
                        keysList.Add(sKey)
                    Next
                    Dim sName As String = ""
                    Dim sVal As String = ""
                    For Each paramNV As JObject In paramsArray
                        If keysList.Count = 2 Then
                            ' oVal holds the first field and becomes the pair's Key; oKey holds
                            ' the second and becomes its Value. For example, an element
                            ' {"A":"x","B":"y"} yields the pair ("x","y").
                            Dim oKey As JToken = paramNV.Item(keysList(1))
                            Dim oVal As JToken = paramNV.Item(keysList(0))
                            ' An element with "ALL" in either field, compared without regard to
                            ' case, is added only when bAllowAll is False; every other element is
                            ' added.
                            If oVal.ToString.ToUpper.Equals("ALL") Or oKey.ToString.ToUpper.Equals("ALL") Then
                                If Not bAllowAll Then
                                    vals.Add(New KeyValuePair(Of String, String)(oVal.ToString, oKey.ToString))
                                End If
                            Else
                                vals.Add(New KeyValuePair(Of String, String)(oVal.ToString, oKey.ToString))
                            End If

                        End If
                    Next
                End If

            ElseIf jsonRoot.Type = JTokenType.Object Then
                ' A single ParamValue object instead of an array is read the same way, but its
                ' pair is added whatever bAllowAll is.
                Dim firstParamObject As JObject = prms
                For Each value As KeyValuePair(Of String, JToken) In firstParamObject
                    Dim sKey As String = value.Key.ToString
                    keysList.Add(sKey)
                Next
                If keysList.Count = 2 Then
                    Dim oKey As JToken = prms.Item(keysList(1))
                    Dim oVal As JToken = prms.Item(keysList(0))
                    If oVal.ToString.ToUpper.Equals("ALL") Then
                        If Not bAllowAll Then
                            vals.Add(New KeyValuePair(Of String, String)(oVal.ToString, oKey.ToString))
                        End If
                    End If
                    vals.Add(New KeyValuePair(Of String, String)(oVal.ToString, oKey.ToString))
                End If
            End If
        Catch ex As Exception
            If errorInfo Is Nothing Then
                errorInfo = New APIErrorInfo
            End If
            errorInfo.errorDescription = "Error encountered reading BEA content."
            Return Nothing
        End Try
        Return vals
    End Function


    ''' <summary>
    ''' Builds one identifier string per distinct series, of the form "DIM=value.DIM=value", from
    ''' the rows of BEAAPI.Results.Data or BEAAPI.Data. dimens is reset and filled with the first
    ''' row's field names minus date, value, note, description and layout fields, followed by every
    ''' allparams name not already present. Returns Nothing on an API error or when no Data node
    ''' exists; on an exception errorInfo gets the fixed message and the strings built so far are
    ''' returned.
    ''' </summary>
    Public Function ParseDataForParams(vResponse As String, ByRef dimens As List(Of String), ByRef dimensWithAllValue As List(Of String), ByRef allparams As List(Of String), ByRef errorInfo As APIErrorInfo) As List(Of String)
        Dim paramList As New List(Of String)
        dimens = New List(Of String)
        Dim resp As JToken
        Dim data As JToken
        Try
            Dim sRtnVal As String = ""
            Dim retObject As JObject
            Dim bWasAlreadyParsed As Boolean = False
            Dim jsonRoot As JToken = JObject.Parse(vResponse)
            Dim valsAndParams As New List(Of String())
            Dim dimenwVals As New Hashtable

            errorInfo = Me.ParseAPIError(vResponse)
            'Need to explicitly check null rather than depend on
            'Boolean conversion as a null-filled object (nothing)
            'always evaluates true and an EMPTY JObject always
            'evaluates as False! Go figure...
            If Not errorInfo Is Nothing Then
                Return Nothing
            End If

            '"Data": [
            ' {
            'Year" : "2018",
            'Quarter" : "III",
            'Frequency" : "Q",
            'Value": "18,552.0",
            'NoteRef" : "2,2BD"
            '}

            data = jsonRoot("BEAAPI")("Results")("Data")
            ' Data may sit directly under BEAAPI instead of under Results, so both places are
            ' tried.
            If data Is Nothing Then
                data = jsonRoot("BEAAPI")("Data")
            End If
            If data Is Nothing Then
                Return Nothing
            End If

            If data.Type = JTokenType.Array Then
                If Not data Is Nothing Then
                    Dim dataArray As JArray = CType(data, JArray)
                    Dim firstObject As JObject = dataArray(0)
                    For Each pair As KeyValuePair(Of String, JToken) In firstObject
                        Dim key As String = pair.Key.ToString
                        ' Exact names are excluded case-sensitively, while any key containing
                        ' Descr, descr, Row or Column is excluded by substring. GetDataDimensions
                        ' applies the same list to the Dimensions metadata, so a change here
                        ' usually belongs there too.
                        If Not key.Equals("TimePeriod") And
                            Not key.Equals("CL_UNIT") And
                            Not key.Equals("UNIT_MULT") And
                            Not key.Equals("METRIC_NAME") And
                            Not key.Equals("DataValue") And
                            Not key.Equals("Year") And
                            Not key.Equals("Quarter") And
                            Not key.Equals("GeoName") And
                            Not key.Equals("NoteRef") And
                            Not (key.Contains("Descr") Or key.Contains("descr")) And
                            Not key.Equals("SeriesName") And
                            Not key.Contains("Row") And
                            Not key.Contains("Column") And
                            Not key.Equals("TableScale") And
                            Not key.Equals("DataValueUnformatted") And
                            Not key.Equals("TableRowDisplayOrder") Then dimens.Add((key))
                    Next
                    ' Add dimens from allparams even if not in dimens (example, GeoFips which is not returned in metadata response)
                    For Each rm As String In allparams
                        If Not dimens.Contains(rm) Then
                            dimens.Add((rm))
                        End If
                    Next

                    Dim valsList As New List(Of String)
                    Dim paramValsList As New Hashtable
                    For Each obj As JObject In dataArray
                        Dim bAddVal As Boolean = True
                        Dim newVal As String = ""
                        For Each dim1 As String In dimens
                            ' Row fields are matched without regard to case, so an allparams entry
                            ' such as "GEOFIPS" still finds a GeoFips field.
                            Dim prmVal As JToken = obj.GetValue(dim1, StringComparison.InvariantCultureIgnoreCase)
                            If prmVal Is Nothing Then
                                ' A dimension missing from the row falls back to the value echoed
                                ' in the request. A single value is appended like a row field. A
                                ' comma-separated list is deduplicated and stored in
                                ' paramValsList, keeping only the first list seen per name, and
                                ' expanded once all rows are read.
                                Dim prmValStr As String = ParseRequestParam(jsonRoot, dim1)
                                Dim prmRetStr() As String = prmValStr.Split(",")
                                If prmRetStr.Count = 1 Then
                                    If Not bAddVal Then
                                        newVal = newVal & "."
                                    End If
                                    newVal = newVal & dim1 & "=" & prmRetStr(0)
                                    bAddVal = False
                                Else
                                    Dim prmValHst As New List(Of String)
                                    For Each str As String In prmRetStr
                                        If Not prmValHst.Contains(str) Then
                                            prmValHst.Add(str)
                                        End If
                                    Next
                                    If paramValsList(dim1) Is Nothing Then
                                        paramValsList.Add(dim1, prmValHst)
                                    End If
                                End If
                            End If
                            If Not prmVal Is Nothing Then
                                ' bAddVal is True only before the first pair, so "." separates
                                ' pairs with no leading dot. For example, fields Frequency=Q and
                                ' TableName=T10101 in that dimens order give
                                ' "Frequency=Q.TableName=T10101".
                                If Not bAddVal Then
                                    newVal = newVal & "."
                                End If
                                Dim val As String = prmVal.ToString
                                newVal = newVal & dim1 & "=" & val
                                bAddVal = False
                            End If
                        Next
                        ' Rows that differ only in period or value produce the same string and
                        ' collapse into one entry, so the list holds one entry per distinct
                        ' series.
                        If Not paramList.Contains(newVal) Then
                            paramList.Add(newVal)
                        End If
                    Next
                    ' Each stored value is appended as ".KEY=value" to every string built from the
                    ' rows. A request listing GeoFips=A,B turns "Frequency=Q" into
                    ' "Frequency=Q.GeoFips=A" and "Frequency=Q.GeoFips=B". Every stored parameter
                    ' extends the row strings on its own rather than combining with the other
                    ' stored parameters.
                    If paramValsList.Count > 0 Then
                        Dim newList As New List(Of String)
                        Dim paramEnumerator As IDictionaryEnumerator = paramValsList.GetEnumerator
                        While paramEnumerator.MoveNext
                            Dim entry As DictionaryEntry = paramEnumerator.Current
                            Dim key As String = entry.Key
                            Dim valList As List(Of String) = entry.Value
                            For Each valstr As String In valList
                                For i As Integer = 0 To paramList.Count - 1
                                    Dim newStr As String = paramList(i) + "." + key + "=" + valstr
                                    If Not newList.Contains(newStr) Then
                                        newList.Add(newStr)
                                    Else
                                        newList(i) = newStr
                                    End If
                                Next

                            Next
                        End While
                        If newList.Count > 0 Then
                            paramList = newList
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            If errorInfo Is Nothing Then
                errorInfo = New APIErrorInfo
            End If
            errorInfo.errorDescription = "Error encountered reading BEA content."
        End Try
        Return paramList
    End Function

    ''' <summary>
    ''' Produces the series attribute table: every descriptive field plus start, end and freq. With
    ''' an empty rNoParameterList, the first and last rows of the whole Data array are used.
    ''' Otherwise only rows matching every "KEY=value" filter count, and their first and last
    ''' matches are used. Returns Nothing on an API error or an exception.
    ''' </summary>
    Public Function ParseDataAttributes(vResponse As String, ByRef errorInfo As APIErrorInfo, ByRef rNoParameterList As List(Of String)) As Hashtable
        Dim attrHt As Hashtable = Nothing
        Dim resp As JToken
        Dim data As JToken
        Try
            Dim sRtnVal As String = ""
            Dim retObject As JObject
            Dim bWasAlreadyParsed As Boolean = False
            Dim jsonRoot As JToken = JObject.Parse(vResponse)

            errorInfo = Me.ParseAPIError(vResponse)
            'Need to explicitly check null rather than depend on
            'Boolean conversion as a null-filled object (nothing)
            'always evaluates true and an EMPTY JObject always
            'evaluates as False! Go figure...
            If Not errorInfo Is Nothing Then
                Return Nothing
            End If
            Dim valsAndParams As New List(Of String())
            Dim attrList As New SortedList(Of String, String)

            data = jsonRoot("BEAAPI")("Results")("Data")
            If data Is Nothing Then
                data = jsonRoot("BEAAPI")("Data")
            End If

            If data.Type = JTokenType.Array Then
                Dim paramsList As New List(Of JObject)
                If Not data Is Nothing Then
                    Dim dataArray As JArray = CType(data, JArray)
                    Dim bGotIt As Boolean = False
                    ' Start and end come from the first and last elements as they stand, so the
                    ' order of rows in the response decides the span.
                    If rNoParameterList.Count = 0 Then
                        Dim firstObject As JObject = dataArray(0)
                        Dim lastObject As JObject = dataArray(dataArray.Count - 1)
                        Dim attrHt2 As Hashtable = Me.GetAttributesFromDataObjects(firstObject, lastObject)
                        dataArray.Item(dataArray.Count - 1) = lastObject
                        dataArray.Item(0) = firstObject
                        attrHt = attrHt2
                    Else
                        For Each obj As JObject In dataArray
                            For Each rParamStr As String In rNoParameterList
                                ' Each filter is split on "=" and compared with the row's field
                                ' without regard to case; the first mismatch stops the inner loop
                                ' with bGotIt False, so a row must match every filter.
                                Dim rParam As String() = rParamStr.Split(New Char() {"="})
                                Dim key As String = rParam(0)
                                Dim searchVal As String = rParam(1)
                                Dim val As JToken = obj.GetValue(key, StringComparison.InvariantCultureIgnoreCase)
                                If String.Compare(searchVal, val.ToString, True) = 0 Then
                                    bGotIt = True
                                Else
                                    bGotIt = False
                                    Exit For
                                End If
                            Next
                            If bGotIt Then
                                paramsList.Add(obj)
                            End If
                        Next
                    End If
                    ' When filters matched no row, attrHt stays Nothing and the method returns
                    ' Nothing without setting errorInfo.
                    If paramsList.Count > 0 Then
                        Dim firstObject As JObject = paramsList(0)
                        Dim lastObject As JObject = paramsList(paramsList.Count - 1)
                        Dim attrHt2 As Hashtable = Me.GetAttributesFromDataObjects(firstObject, lastObject)
                        paramsList.Item(paramsList.Count - 1) = lastObject
                        paramsList.Item(0) = firstObject
                        attrHt = attrHt2
                    End If
                End If
            End If
        Catch ex As Exception
            If errorInfo Is Nothing Then
                errorInfo = New APIErrorInfo
            End If
            errorInfo.errorDescription = "Error encountered reading BEA content."
            Return Nothing

        End Try

        Return attrHt
    End Function

    ''' <summary>
    ''' Copies every field of firstObject except Year, DataValue, Quarter, TimePeriod and NoteRef as
    ''' attributes, so the descriptive values reflect the first row only. It then adds start and end
    ''' from the TimePeriod, or else Year, of firstObject and lastObject, and a frequency code.
    ''' </summary>
    Public Function GetAttributesFromDataObjects(ByRef firstObject As JObject, ByRef lastObject As JObject) As Hashtable
        Dim atribHt As New Hashtable
        For Each pair As KeyValuePair(Of String, JToken) In firstObject
            Dim key As String = pair.Key.ToString
            Dim val As String = pair.Value.ToString
            If Not key.Equals("Year") And
                                Not key.Equals("DataValue") And
                                Not key.Equals("Quarter") And
                                Not key.Equals("TimePeriod") And
                                Not key.Equals("NoteRef") Then
                If atribHt(key) Is Nothing Then atribHt.Add(key, val)
            End If
        Next
        Dim firstYear As JToken = firstObject("Year")
        Dim servFirstDate As String = ""
        Dim firstTimePeriod As JToken = firstObject("TimePeriod")
        If Not firstTimePeriod Is Nothing Then
            servFirstDate = firstTimePeriod.ToString
        Else
            servFirstDate = firstYear.ToString
        End If
        atribHt.Add("start", servFirstDate)
        Dim lastYear As JToken = lastObject("Year")
        Dim servLastDate As String = ""
        Dim lastTimePeriod As JToken = lastObject("TimePeriod")
        If Not lastTimePeriod Is Nothing Then
            servLastDate = lastTimePeriod.ToString
        Else
            servLastDate = lastYear.ToString
        End If
        atribHt.Add("end", servLastDate)
        ' A Frequency field in the row wins, with QNSA and QSA both reduced to Q. Without it the
        ' code is inferred from the start string: "2018M03" gives M, "2018Q1" gives Q, and a bare
        ' year such as "2018" gives A.
        Dim dbFreq As JToken = firstObject("Frequency")
        Dim freq As String = ""
        If Not dbFreq Is Nothing Then freq = firstObject("Frequency")
        If Not freq.Equals("") Then
            If freq.Equals("QNSA") Or freq.Equals("QSA") Then
                freq = "Q"
            End If
        Else
            If servFirstDate.Contains("M") Then
                freq = "M"
            ElseIf servFirstDate.Contains("Q") Then
                freq = "Q"
            Else
                freq = "A"
            End If
        End If
        atribHt.Add("freq", freq)
        Return atribHt
    End Function

    ''' <summary>
    ''' Reads the names listed under BEAAPI.Results.Dimensions and drops the same date, value and
    ''' layout fields as ParseDataForParams. The rest are returned upper-cased, matching the keys of
    ''' ParseDataSetParameters and BuildDataQueryForObject. A Dimensions node that is not an array
    ''' yields an empty list; an exception sets the fixed message and returns Nothing.
    ''' </summary>
    Public Function GetDataDimensions(vResponse As String, ByRef errorInfo As APIErrorInfo) As List(Of String)
        Dim dimens As New List(Of String)
        Try
            Dim jsonRoot As JToken = JObject.Parse(vResponse)
            Dim dimsFromSeriesRequest As JToken = jsonRoot("BEAAPI")("Results")("Dimensions")
            If dimsFromSeriesRequest.Type = JTokenType.Array Then
                Dim dimArr As JArray = CType(dimsFromSeriesRequest, JArray)
                For Each dimobj As JObject In dimArr
                    Dim name As String = dimobj("Name").ToString
                    If Not name.Equals("TimePeriod") And
                                Not name.Equals("CL_UNIT") And
                                Not name.Equals("UNIT_MULT") And
                                Not name.Equals("METRIC_NAME") And
                                Not name.Equals("DataValue") And
                                Not name.Equals("Year") And
                                Not name.Equals("Quarter") And
                                Not name.Equals("GeoName") And
                                Not name.Equals("NoteRef") And
                                Not (name.Contains("Descr") Or name.Contains("descr")) And
                                Not name.Equals("SeriesName") And
                                Not name.Contains("Row") And
                                Not name.Contains("Column") And
                                Not name.Equals("TableScale") And
                                Not name.Equals("DataValueUnformatted") And
                                Not name.Equals("TableRowDisplayOrder") Then dimens.Add(name.ToUpper)
                Next
            End If

        Catch ex As Exception
            If errorInfo Is Nothing Then
                errorInfo = New APIErrorInfo
            End If
            errorInfo.errorDescription = "Error encountered reading BEA content."
            Return Nothing
        End Try
        Return dimens
    End Function


    ''' <summary>
    ''' Downloads the parameter list of one dataset and parses it with ParseDataSetParameters. A
    ''' cancelled download returns Nothing. Download and parse errors are shown in a message box and
    ''' also return Nothing, so callers receive either the parsed table or Nothing.
    ''' </summary>
    Public Function GetDataSetParameters(dsetName As String) As SortedList
        Dim paramList As SortedList = Nothing
        ' Only the dataset name is percent-escaped; the server URL and key are inserted as stored.
        Dim url As String = Me.mPrefs.ServerURL & "?UserID=" & Me.mPrefs.APIKey &
                "&method=getparameterlist&datasetname=" & Uri.EscapeDataString(dsetName) & "&resultformat=json"
        Dim sResp As String = ""
        Dim sErr As String = ""
        Dim contType As String = "" ' No content type expected
        Dim sParamResponse As String = Me.DownloadData(Nothing, url, sErr, "Parameters", contType)
        If sParamResponse.Equals("User cancelled") Then
            Return Nothing
        End If
        If sErr.Length > 0 Then
            MsgBox(sErr, MsgBoxStyle.Critical, "BEA Database Error")
            Return Nothing
        Else
            paramList = Me.ParseDataSetParameters(sParamResponse, sErr)
            If sErr.Length > 0 Then
                MsgBox(sErr, MsgBoxStyle.Critical, "BEA Database Error")
                Return Nothing
            End If
        End If
        Return paramList
    End Function

    ''' <summary>
    ''' Collects one series' observations from the Data array into a dictionary of period key to
    ''' value text, sorted by key. With filters, only rows matching every "KEY=value" entry of
    ''' rNoParameterList contribute, which picks one series out of a response holding several.
    ''' Returns Nothing on an API error. On an exception errorInfo gets the fixed message, and the
    ''' entries gathered so far are returned unsorted.
    ''' </summary>
    Public Function ParseData(vResponse As String, ByRef errorInfo As APIErrorInfo, ByRef rNoParameterList As List(Of String)) As Dictionary(Of String, String)
        Dim seriesObservationVals As New Dictionary(Of String, String)
        Dim resp As JToken
        Dim data As JToken
        Dim keysList As New Hashtable
        Try
            Dim sRtnVal As String = ""
            Dim retObject As JObject
            Dim bWasAlreadyParsed As Boolean = False
            Dim jsonRoot As JToken = JObject.Parse(vResponse)

            errorInfo = Me.ParseAPIError(vResponse)
            'Need to explicitly check null rather than depend on
            'Boolean conversion as a null-filled object (nothing)
            'always evaluates true and an EMPTY JObject always
            'evaluates as False! Go figure...
            If Not errorInfo Is Nothing Then
                Return Nothing
            End If
            Dim valsAndParams As New List(Of String())

            data = jsonRoot("BEAAPI")("Results")("Data")
            If data Is Nothing Then
                data = jsonRoot("BEAAPI")("Data")
            End If

            If data.Type = JTokenType.Array Then
                If Not data Is Nothing Then
                    Dim dataArray As JArray = CType(data, JArray)
                    For Each obj As JObject In dataArray
                        Dim bGotIt As Boolean = False
                        If rNoParameterList.Count = 0 Then
                            ' ParseForDateAndValues throws on a repeated period key, so the
                            ' selected rows must carry at most one value per period.
                            ParseForDateAndValues(obj, seriesObservationVals)
                        Else
                            For Each rParamStr As String In rNoParameterList
                                Dim rParam As String() = rParamStr.Split(New Char() {"="})
                                Dim key As String = rParam(0)
                                Dim searchVal As String = rParam(1)
                                Dim val As JToken = obj.GetValue(key, StringComparison.InvariantCultureIgnoreCase)
                                If String.Compare(searchVal, val.ToString, True) = 0 Then
                                    bGotIt = True
                                Else
                                    bGotIt = False
                                    Exit For
                                End If
                            Next
                            If bGotIt Then
                                ParseForDateAndValues(obj, seriesObservationVals)
                            End If
                        End If
                    Next
                End If
            End If

            'Sort by key
            seriesObservationVals = seriesObservationVals.OrderBy(Function(entry) entry.Key) _
                 .ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value)
        Catch ex As Exception
            If errorInfo Is Nothing Then
                errorInfo = New APIErrorInfo
            End If
            errorInfo.errorDescription = "Error encountered reading BEA content."
        End Try
        Return seriesObservationVals
    End Function

    ''' <summary>
    ''' Fills gaps between the first and last keys of vData with "NA" entries, stepping one year,
    ''' month or quarter at a time from the first key. Keys take the shapes ParseForDateAndValues
    ''' produces: "2018" for A, "2018M03" for M and "2018Q3" for Q. vData must be non-empty and
    ''' sorted so its first and last keys bound the series; any other vFreq leaves it untouched.
    ''' </summary>
    Public Sub AddMissingData(vFreq As String, ByRef vData As Dictionary(Of String, String))
        Dim lastKeyIdx As Integer = vData.Count - 1
        Dim firstKey As String = vData.Keys(0).ToString
        Dim lastKey As String = vData.Keys(lastKeyIdx).ToString
        Dim startDate As Date
        Dim endDate As Date
        Dim qStartDate As Date
        Dim qEndDate As Date
        Dim q As Integer = 1
        Dim naStr As String = "NA"
        Dim strKeyDate As String = ""
        Select Case vFreq
            Case "A"
                startDate = New Date(CInt(firstKey), 1, 1)
                endDate = New Date(CInt(lastKey), 1, 1)
                strKeyDate = startDate.Year
            Case "M"
                ' The month is read from the two characters after the "M", so "2018M03" gives 1
                ' March 2018.
                startDate = New Date(CInt(firstKey.Substring(0, 4)), CInt(firstKey.Substring(5, 2)), 1)
                endDate = New Date(CInt(lastKey.Substring(0, 4)), CInt(lastKey.Substring(5, 2)), 1)
                strKeyDate = startDate.Year & "M" & startDate.Month.ToString.PadLeft(2, "0")
            Case "Q"
                qStartDate = Me.GetQuarterStartDate(firstKey)
                ' The loop stops at the start of the last quarter, so it adds nothing after it.
                qEndDate = Me.GetQuarterStartDate(lastKey)
                strKeyDate = qStartDate.Year & "Q" & ((qStartDate.Month - 1) \ 3 + 1)
                startDate = qStartDate
                endDate = qEndDate
            Case Else
                Exit Sub
        End Select
        ' The first period is checked as well, although it normally exists already as the first
        ' key.
        If Not vData.ContainsKey(strKeyDate) Then
            vData.Add(strKeyDate, naStr)
        End If

        Do While startDate < endDate
            Select Case vFreq
                Case "A"
                    ' For keys "2010" and "2013", the loop visits 2011, 2012 and 2013; the first
                    ' two are added as NA and 2013 already exists.
                    Dim nd As Date = startDate.AddYears(1)
                    Dim strkey As String = nd.Year
                    If Not vData.ContainsKey(strkey) Then
                        vData.Add(strkey, naStr)
                    End If
                    startDate = nd
                Case "M"
                    Dim nd As Date = startDate.AddMonths(1)
                    Dim strkey As String = nd.Year & "M" & nd.Month.ToString.PadLeft(2, "0")
                    If Not vData.ContainsKey(strkey) Then
                        vData.Add(strkey, naStr)
                    End If
                    startDate = nd
                Case "Q"
                    ' Quarters advance three months from the quarter's first day, and the quarter
                    ' number is recomputed from the month: 1 July 2018 moves to 1 October 2018,
                    ' giving key "2018Q4".
                    Dim nd As Date = startDate.AddMonths(3)
                    Dim fullYear As Integer = nd.Year
                    Dim quarter As Integer = (nd.Month - 1) \ 3 + 1
                    Dim qStr As String = quarter.ToString
                    Dim strkey As String = fullYear & "Q" & qStr
                    If Not vData.ContainsKey(strkey) Then
                        vData.Add(strkey, naStr)
                    End If
                    startDate = nd
                    If fullYear = endDate.Year AndAlso q = quarter Then
                        Exit Do
                    End If
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Counts whole periods between the first and last keys with DateDiff, one fewer than the
    ''' periods in a complete series. Annual "2010" to "2019" gives 9. Monthly "2018M01" to
    ''' "2018M12" gives 11. Quarterly "2018Q1" to "2019Q4" gives 7, measured from 1 January 2018 to
    ''' 31 December 2019.
    ''' </summary>
    Private Function GetNumberOfObservations(freq As String, startStr As String, endStr As String) As Long
        Dim nObs As Long = 0
        Dim startDate As New Date
        Dim endDate As New Date
        Select Case freq
            Case "A"
                ' An annual key longer than four characters is read with a month at characters
                ' 5-6; a plain year starts on 1 January.
                If startStr.Length > 4 Then
                    startDate = New Date(CInt(startStr.Substring(0, 4)), CInt(startStr.Substring(5, 2)), 1)
                    endDate = New Date(CInt(endStr.Substring(0, 4)), CInt(endStr.Substring(5, 2)), 1)
                Else
                    startDate = New Date(CInt(startStr), 1, 1)
                    endDate = New Date(CInt(endStr), 1, 1)
                End If

                nObs = DateDiff(DateInterval.Year, startDate, endDate,
                        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            Case "M"
                If startStr.Length > 4 Then
                    startDate = New Date(CInt(startStr.Substring(0, 4)), CInt(startStr.Substring(5, 2)), 1)
                    endDate = New Date(CInt(endStr.Substring(0, 4)), CInt(endStr.Substring(5, 2)), 1)
                Else
                    startDate = New Date(CInt(startStr), 1, 1)
                    endDate = New Date(CInt(endStr), 1, 1)
                End If
                nObs = DateDiff(DateInterval.Month, startDate, endDate,
                        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

            Case "Q"
                startDate = Me.GetQuarterStartDate(startStr)
                endDate = Me.GetQuarterEndDate(endStr)
                nObs = DateDiff(DateInterval.Quarter, startDate, endDate,
                        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            ' Any other frequency is counted in years from plain year keys.
            Case Else
                startDate = New Date(CInt(startStr), 1, 1)
                endDate = New Date(CInt(endStr), 1, 1)
                nObs = DateDiff(DateInterval.Year, startDate, endDate,
                        FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        End Select
        Return nObs
    End Function


    ''' <summary>
    ''' Maps a key such as "2018Q3" to the first day of its quarter, 1 July 2018, reading the
    ''' quarter digit at index 5. A key of four characters or fewer, or a digit outside 1-4, returns
    ''' the default Date of 1 January, year 1.
    ''' </summary>
    Public Function GetQuarterStartDate(startStr As String) As Date
        Dim d As New Date
        If startStr.Length > 4 Then
            Dim q As Integer = CInt(startStr.Substring(5, 1))
            If q = 1 Then
                d = New Date(CInt(startStr.Substring(0, 4)), 1, 1)
            ElseIf q = 2 Then
                d = New Date(CInt(startStr.Substring(0, 4)), 4, 1)
            ElseIf q = 3 Then
                d = New Date(CInt(startStr.Substring(0, 4)), 7, 1)
            ElseIf q = 4 Then
                d = New Date(CInt(startStr.Substring(0, 4)), 10, 1)
            End If
        End If
        Return d
    End Function

    ''' <summary>
    ''' Reads the key the same way as GetQuarterStartDate but returns the quarter's last day, so
    ''' "2018Q3" gives 30 September 2018.
    ''' </summary>
    Public Function GetQuarterEndDate(endStr As String) As Date
        Dim d As New Date
        If endStr.Length > 4 Then
            Dim q As Integer = CInt(endStr.Substring(5, 1))
            If q = 1 Then
                d = New Date(CInt(endStr.Substring(0, 4)), 3, 31)
            ElseIf q = 2 Then
                d = New Date(CInt(endStr.Substring(0, 4)), 6, 30)
            ElseIf q = 3 Then
                d = New Date(CInt(endStr.Substring(0, 4)), 9, 30)
            ElseIf q = 4 Then
                d = New Date(CInt(endStr.Substring(0, 4)), 12, 31)
            End If
        End If
        Return d
    End Function

    ''' <summary>
    ''' Adds one observation from a data row. The key is TimePeriod when present, otherwise Year,
    ''' extended for quarterly rows by the Roman Quarter mapped to Q1-Q4: Year "2018", Frequency
    ''' "Q", Quarter "III" gives "2018Q3". A missing DataValue is stored as "NA". Dictionary.Add
    ''' throws when the key is already present.
    ''' </summary>
    Public Sub ParseForDateAndValues(obj As JToken, seriesObservationInfo As Dictionary(Of String, String))
        Dim key As String = ""
        Dim v As String = ""
        Dim timeperiod As JToken
        Dim val As JToken
        timeperiod = obj("TimePeriod")
        If Not timeperiod Is Nothing Then
            key = timeperiod.ToString
        Else
            Dim vYear As JToken = obj("Year")
            If vYear Is Nothing Then
                Throw New Exception("BEA data missing TimePeriod and Year.")
            End If
            key = vYear.ToString
            Dim qtr As String = ""
            Dim vfreq As JToken = obj("Frequency")
            If Not vfreq Is Nothing Then
                If vfreq.ToString.Equals("Q") Then
                    Dim q As JToken = obj("Quarter")
                    If Not q Is Nothing Then
                        qtr = q.ToString
                        If qtr = "I" Then
                            qtr = "Q1"
                        ElseIf qtr = "II" Then
                            qtr = "Q2"
                        ElseIf qtr = "III" Then
                            qtr = "Q3"
                        ElseIf qtr = "IV" Then
                            qtr = "Q4"
                        End If
                        key = key + qtr
                    End If

                End If
            End If
        End If
        val = obj("DataValue")
        If val Is Nothing Then
            val = "NA"
        End If
        seriesObservationInfo.Add(key, val.ToString)
    End Sub

#Region "Error Handling"
    ''' <summary>
    ''' Returns Nothing when no error object exists. Otherwise it returns an APIErrorInfo built from
    ''' whichever of APIErrorDescription, APIErrorCode, AdditionalDetail and ErrorDetail.Description
    ''' are present. Callers treat any non-Nothing result as failure and stop before reading data.
    ''' Invalid JSON throws from JObject.Parse, so callers run this inside their own Try.
    ''' </summary>
    Public Function ParseAPIError(vResponse) As APIErrorInfo
        Dim retErrInfo As APIErrorInfo = Nothing
        Dim jsonRoot As JToken = JObject.Parse(vResponse)
        '     "BEAAPI": {
        '    "Error": {
        '      "APIErrorDescription": 'invalid METHOD parameter value.', 'No DataSetName', 'No ColumnName',                                       
        '      "APIErrorCode": '1',  102 - response outside of stats range; 404 (info not available)   ',
        '      "ErrorDetail": {
        '        "Description": 'No ColumnName specified.'    -500 - no or invalid UserID, 101 - no method, 201-209 no dataset name parameter
        '      }
        '    }

        Dim errData As JToken = jsonRoot("BEAAPI")("Error")
        ' The error object is looked for directly under BEAAPI first, then under BEAAPI.Results.
        If errData Is Nothing Then
            errData = jsonRoot("BEAAPI")("Results")("Error")
        End If

        If Not errData Is Nothing Then
            Dim descToken As JToken = errData("APIErrorDescription")
            Dim codeToken As JToken = errData("APIErrorCode")
            Dim detailToken As JToken = errData("ErrorDetail")
            Dim detailStrToken As JToken = errData("AdditionalDetail")
            If Not descToken Is Nothing Then
                If retErrInfo Is Nothing Then retErrInfo = New APIErrorInfo
                retErrInfo.errorDescription = descToken.ToString
            End If
            If Not codeToken Is Nothing Then
                If retErrInfo Is Nothing Then retErrInfo = New APIErrorInfo
                retErrInfo.errorCode = codeToken.ToString
            End If
            If Not detailStrToken Is Nothing Then
                If retErrInfo Is Nothing Then retErrInfo = New APIErrorInfo
                retErrInfo.errorAdditionalDetail = detailStrToken.ToString
                ' AdditionalDetail is appended to the description after ". ", so "Invalid value"
                ' with detail "Year 1800" becomes "Invalid value. Year 1800".
                retErrInfo.errorDescription = descToken.ToString & ". " & retErrInfo.errorAdditionalDetail
            End If

            If Not detailToken Is Nothing Then
                If detailToken.Type = JTokenType.Object Then
                    Dim detStrToken As JToken = detailToken("Description")
                    If Not detStrToken Is Nothing Then
                        If retErrInfo Is Nothing Then retErrInfo = New APIErrorInfo
                        retErrInfo.errorDetailDescr = detStrToken.ToString
                    End If
                End If
            End If
            ' A lower-case "error" field is used as the description only when none of the named
            ' fields produced anything.
            If retErrInfo Is Nothing Then
                descToken = errData("error")
                If Not descToken Is Nothing Then
                    If retErrInfo Is Nothing Then retErrInfo = New APIErrorInfo
                    retErrInfo.errorDescription = descToken.ToString & ". " & retErrInfo.errorAdditionalDetail
                End If
            End If
            ' For codes 204, 205 and 206 the description is replaced by "No data exist for
            ' selected criteria. " followed by the detail text, and the detail is overwritten with
            ' that same string.
            If Not codeToken Is Nothing Then
                If retErrInfo.errorCode.Equals("204") Or
                    retErrInfo.errorCode.Equals("205") Or
                    retErrInfo.errorCode.Equals("206") Then
                    retErrInfo.errorDescription = "No data exist for selected criteria. " & retErrInfo.errorDetailDescr
                    retErrInfo.errorDetailDescr = retErrInfo.errorDescription
                End If
            End If
        End If
        Return retErrInfo

    End Function
#End Region

#Region "Series Reading and dimension building"
    ''' <summary>
    ''' Splits a series id on "__" into a dataset name and dot-separated KEY=value pairs. It returns
    ''' the GetData query text, and through the by-reference arguments the dataset name and the
    ''' pairs with upper-cased keys. "NIPA__TableName=T10101.Frequency=Q" gives "NIPA", pairs
    ''' (TABLENAME,T10101) and (FREQUENCY,Q), and
    ''' "&amp;DATASETNAME=NIPA&amp;TableName=T10101&amp;Frequency=Q". An id without exactly one "__"
    ''' returns an empty string and leaves rQueryparams unchanged.
    ''' </summary>
    Public Function BuildDataQueryForObject(id As String, ByRef rDatasetname As String, ByRef rQueryparams As List(Of KeyValuePair(Of String, String))) As String
        Dim retStr As String = ""
        Dim dimIdStrings() As String
        dimIdStrings = Split(id, "__")
        Dim sNoValue As Boolean = True
        If dimIdStrings.Count = 2 Then
            rDatasetname = dimIdStrings(0)
            Dim dimIDString As String = dimIdStrings(1)
            Dim pairs() As String = dimIDString.Split(".")
            rQueryparams = New List(Of KeyValuePair(Of String, String))
            For Each p As String In pairs
                ' Each dot-separated piece must contain "=", or indexing s(1) throws. Values
                ' cannot contain "." because the id is split on dots first.
                Dim s As String() = p.Split("=")
                Dim sKey As String = s(0)
                Dim sVal As String = s(1)
                rQueryparams.Add(New KeyValuePair(Of String, String)(sKey.ToUpper, sVal))
                If sNoValue = False Then
                    retStr = retStr & "&"
                Else
                    retStr = retStr & "&DATASETNAME=" & rDatasetname & "&"
                End If

                sNoValue = False
                Dim sPairStr As String = sKey & "=" & sVal
                retStr = retStr & sPairStr
            Next
        End If
        Return retStr
    End Function


    ''' <summary>
    ''' Fetches one series for an id. Attributes come first through ReadSeriesAttributes, then the
    ''' GetData response, whose observations are filtered, gap-filled and handed to
    ''' clsUtil.ConvertHT_2_ObjectArray to fill vals and ids. Returns False on cancel, download or
    ''' parse errors, or when no observations are found.
    ''' </summary>
    Public Function ReadSeries(id As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object, ByRef errorInfo As APIErrorInfo) As Boolean
        Dim retakeParams As New List(Of String)
        Dim datasetname As String = ""
        Dim requestParams As List(Of KeyValuePair(Of String, String)) = Nothing

        Dim qStr As String = Me.BuildDataQueryForObject(id, datasetname, requestParams)
        Dim hasYear As Boolean = False
        Dim attrHt As Hashtable

        ' A YEAR pair in the id limits the request; without one, YEAR=ALL asks for every year.
        ' ReadSeriesAttributes applies the same rule, so both methods build the same URL and
        ' therefore the same cache key.
        For Each rp As KeyValuePair(Of String, String) In requestParams
            If rp.Key.Equals("YEAR") Then
                hasYear = True
                Exit For
            End If
        Next
        If hasYear = False Then
            qStr = qStr & "&YEAR=ALL"
        End If
        Dim url As String = Me.mPrefs.ServerURL & "?UserID=" & Me.mPrefs.APIKey & "&method=GetData" & qStr & "&resultformat=json"
        Dim sDataResponse As String = ""
        Dim sErr As String = ""
        Dim contType As String = "" ' No content type expected
        attrHt = New Hashtable()
        ' Get attribute info. This is a free call and will be cached.
        Me.ReadSeriesAttributes(id, attr, errorInfo, attrHt)
        If Not errorInfo Is Nothing Then
            Return False
        End If
        sDataResponse = Me.DownloadData(Nothing, url, sErr, "Data", contType)
        If sDataResponse.Equals("User cancelled") Then
            errorInfo = New APIErrorInfo
            errorInfo.errorDescription = "User cancelled"
            Return False
        ElseIf sErr.Length > 0 Then
            errorInfo = New APIErrorInfo
            errorInfo.errorDescription = sErr
            Return False
        End If

        ' Dimension names from the response metadata come back upper-cased so they can be compared
        ' with the upper-cased parameter keys below.
        Dim paramsList As List(Of String) = Me.GetDataDimensions(sDataResponse, errorInfo)
        If paramsList.Count = 0 AndAlso Not errorInfo Is Nothing Then
            Return False
        End If


        'Pick up any dimensions not returned by the Metadata request
        Dim overrideParams As SortedList = Me.GetDataSetParameters(datasetname)
        ' For each dimension that is not among the dataset's parameter names, the id's value for
        ' it becomes a "KEY=value" row filter for ParseData. An id carrying LINE=1, where LINE is
        ' such a dimension, keeps only rows whose Line field equals 1.
        For Each p As String In paramsList
            If Not overrideParams.Contains(p) Then
                If requestParams.Count > 0 Then
                    ' try to get the Param name
                    For Each pair As KeyValuePair(Of String, String) In requestParams
                        Dim pName As String = pair.Key
                        Dim sVal As String = pair.Value
                        If pName.Equals(p.ToString) Then
                            Dim rParamStr As String = pName & "=" & sVal
                            retakeParams.Add(rParamStr)
                            Exit For
                        End If
                    Next
                End If
            End If
        Next

        Dim valsList As Dictionary(Of String, String) = Me.ParseData(sDataResponse, errorInfo, retakeParams)
        If valsList.Count = 0 Then
            If errorInfo Is Nothing Then errorInfo = New APIErrorInfo
            errorInfo.errorDescription = "No data returned."
            Return False
        ElseIf Not errorInfo Is Nothing Then
            Return False
        End If
        ' The keys are sorted, so the first and last give the span that GetNumberOfObservations
        ' measures, using the freq that ReadSeriesAttributes stored in attrHt.
        Dim firstKey As String = valsList.Keys(0).ToString
        Dim lastKey As String = valsList.Keys(valsList.Count - 1).ToString
        Dim freq As String = attrHt("freq")
        Dim numObs As Integer = GetNumberOfObservations(attrHt("freq"), firstKey, lastKey)


        ' AddMissingData appends its "NA" entries after the existing keys, so the dictionary is
        ' re-sorted to keep the first and last keys chronological. numObs counts the steps between
        ' the ends, so a full series holds numObs + 1 periods.
        If valsList.Count <= numObs Then
            Me.AddMissingData(attrHt("freq"), valsList)
            valsList = valsList.OrderBy(Function(entry) entry.Key) _
                 .ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value)

        End If
        If Not valsList Is Nothing And valsList.Count > 0 Then
            clsUtil.ConvertHT_2_ObjectArray(valsList, vals, ids)
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Downloads the GetData response for an id and extracts its attribute table with
    ''' ParseDataAttributes, using the same row-filter rule as ReadSeries. The table is returned
    ''' through seriesAttributeInfo, where ReadSeries reads "freq", and copied into attr by
    ''' clsUtil.ConvertHT_2_ObjectArray. Returns True only when a non-empty table was produced.
    ''' </summary>
    Public Function ReadSeriesAttributes(id As String, ByRef attr As Object, ByRef errorInfo As APIErrorInfo, Optional ByRef seriesAttributeInfo As Hashtable = Nothing) As Boolean
        Dim retakeParams As New List(Of String)
        Dim datasetname As String = ""
        Dim requestParams As List(Of KeyValuePair(Of String, String)) = Nothing

        Dim qStr As String = Me.BuildDataQueryForObject(id, datasetname, requestParams)
        Dim hasYear As Boolean = False

        For Each rp As KeyValuePair(Of String, String) In requestParams
            If rp.Key.Equals("YEAR") Then
                hasYear = True
                Exit For
            End If
        Next
        If hasYear = False Then
            qStr = qStr & "&YEAR=ALL"
        End If
        Dim url As String = Me.mPrefs.ServerURL & "?UserID=" & Me.mPrefs.APIKey & "&method=GetData" & qStr & "&resultformat=json"
        Dim sDataResponse As String = ""
        Dim sErr As String = ""
        Dim contType As String = "" ' No content type expected
        ' seriesAttributeInfo is replaced with a fresh table at once, so a caller's table is
        ' discarded even when this method returns False.
        seriesAttributeInfo = New Hashtable()

        sDataResponse = Me.DownloadData(Nothing, url, sErr, "Data Attributes", contType)
        If sDataResponse.Equals("User cancelled") Then
            Return False
        ElseIf sErr.Length > 0 Then
            errorInfo.errorDescription = sErr
            Return False
        End If

        Dim paramsList As List(Of String) = Me.GetDataDimensions(sDataResponse, errorInfo)
        If paramsList Is Nothing AndAlso Not errorInfo Is Nothing Then
            Return False
        End If


        'Pick up any dimensions used to request series not returned by the Metadata request
        Dim overrideParams As SortedList = Me.GetDataSetParameters(datasetname)
        For Each p As String In paramsList
            If Not overrideParams.Contains(p) Then
                If requestParams.Count > 0 Then
                    ' try to get the Param name
                    For Each pair As KeyValuePair(Of String, String) In requestParams
                        Dim pName As String = pair.Key
                        Dim sVal As String = pair.Value
                        If pName.Equals(p.ToString) Then
                            Dim rParamStr As String = pName & "=" & sVal
                            retakeParams.Add(rParamStr)
                            Exit For
                        End If
                    Next
                End If
            End If
        Next

        seriesAttributeInfo = Me.ParseDataAttributes(sDataResponse, errorInfo, retakeParams)
        If Not errorInfo Is Nothing Then
            Return False
        End If
        If Not seriesAttributeInfo Is Nothing AndAlso seriesAttributeInfo.Count > 0 Then
            clsUtil.ConvertHT_2_ObjectArray(attr, seriesAttributeInfo)
            Return True
        End If
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Requests the dataset list using the server URL and key from the preferences, then parses it.
    ''' A cancelled download returns False, and so does a download error after it is shown in a
    ''' message box. An empty body or "{}" is accepted without parsing.
    ''' </summary>
    Public Function IsAPIKeyValid(vAPIKey As String) As Boolean
        Dim url As String = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey & "&method=GETDATASETLIST&resultformat=json"
        Dim sResponse As String = ""
        Dim sErr As String = ""
        Dim contType As String = "" ' No content type expected
        Dim sr = Me.DownloadData(Nothing, url, sErr, "Validate key", contType)
        If sr.Equals("User cancelled") Then
            Return False
        End If
        If sErr.Length > 0 Then
            MsgBox(sErr, MsgBoxStyle.Critical, "BEA Database Error")
            Return False
        End If

        Dim sParseError As String = ""
        Dim htDatasets As Hashtable
        ' ParseDataSetsResponse puts the API's own error description in sParseError when the
        ' dataset list is missing, and that is what reports the user id as invalid here.
        If sr.Length > 0 And Not sr.Equals("{}") Then
            htDatasets = Me.ParseDataSetsResponse(sr, sParseError)
            If sParseError.Length > 0 Then
                MsgBox("Invalid API UserId.")
                Return False
            End If
        End If
        Return True
    End Function

End Class
