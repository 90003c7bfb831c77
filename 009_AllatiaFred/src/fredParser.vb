Imports EViewsAllatia

''' <summary>
''' This parser advances a single JsonReader, with the current token held in t and val, so it
''' handles one reply at a time. Series and category caches live as long as the instance. Tag tables
''' are Shared across all instances.
''' </summary>
Public Class FredParser
    Private j As JsonReader
    Private t As JsonTokenType
    ''' <summary>
    ''' val is an Object that the code compares and assigns late-bound, such as val = "id" and
    ''' errorCode = val. The file relies on Option Strict Off.
    ''' </summary>
    Private val As Object = Nothing
    Public lastObjectType As String = Nothing
    Public lastErrorMessage As String = Nothing
    'State for buffering series data. Series attributes are read 
    'and held in an internal table, and then copied to the output table 
    'when a "ReadSeriesFromCache" method is executed. Series observation values 
    'are also held, and then returned when a "ReadSeriesFromCache" method is executed.
    Private cachedSeriesId As String = Nothing

    ''' <summary>
    ''' A size of -1 means the buffer is not allocated yet. A count of -1 means no complete read has
    ''' finished since the last reset.
    ''' </summary>
    Private seriesAttributeBufferSize As Integer = -1
    Private seriesAttributeBufferNames() As String
    Private seriesAttributeBufferVals() As Object
    Private seriesAttributeBufferCount As Integer = -1

    Private seriesObsBufferSize As Integer = -1
    Private seriesObsBufferIds() As String = Nothing
    Private seriesObsBufferVals() As Double = Nothing
    Private seriesObsBufferCount As Integer = -1

    Public lastCategoryId As Integer
    Private cachedCategoryInfo As Hashtable = Nothing
    Private cachedSeriesInfo As Hashtable = Nothing

    ''' <summary>
    ''' This is an empty hook called on JSON null tokens and on conflicting roots. It has no effect
    ''' and only gives a place to set a breakpoint.
    ''' </summary>
    Public Sub DebugBreak()
    End Sub

    Sub New(ByVal jsonReader As JsonReader)
        j = jsonReader
        cachedSeriesInfo = New Hashtable
        cachedCategoryInfo = New Hashtable
    End Sub

    Private Sub ReadToken()
        t = j.ReadToken(val)
        If (t = JsonTokenType.JsonNull) Then DebugBreak()
    End Sub

    ''' <summary>
    ''' This fills t and val without consuming the token, so the element reader called next still
    ''' sees its opening token.
    ''' </summary>
    Private Sub PeekToken()
        t = j.PeekToken(val)
        If (t = JsonTokenType.JsonNull) Then DebugBreak()
    End Sub

    '-----------------------------------------------------------------------------------------------
    'The next section handles reading replies from the server


    ' Get the attributes for the series previously read.
    Public Sub ReadSeriesAttributesFromCache(ByRef attr As Object)
        Dim k As Integer
        ' attr is resized to count rows by 2 columns: column 0 holds the name and column 1 the
        ' value. For example, 6 buffered attributes give attr(5, 1).
        ReDim attr(seriesAttributeBufferCount - 1, 1)
        For k = 0 To seriesAttributeBufferCount - 1 Step 1
            attr(k, 0) = seriesAttributeBufferNames(k)
            attr(k, 1) = seriesAttributeBufferVals(k)
        Next k
    End Sub

    ' Get the attributes and observations for the series previously read.
    Public Sub ReadSeriesFromCache(ByRef attr As Object, ByRef vals As Object, ByRef ids As Object)
        Dim k As Integer
        ReadSeriesAttributesFromCache(attr)
        ' Values are copied out because the buffers are reused and overwritten by the next series
        ' or observations read. Only the most recently read series is available.
        ids = New String(seriesObsBufferCount - 1) {}
        vals = New Double(seriesObsBufferCount - 1) {}
        For k = 0 To seriesObsBufferCount - 1 Step 1
            ids(k) = seriesObsBufferIds(k)
            vals(k) = seriesObsBufferVals(k)
        Next k
    End Sub

    ' Get an enumerator for all series currently cached.
    Public Function GetCachedSeriesEnumerator(Optional namePattern As String = Nothing) As IDictionaryEnumerator
        ' This is a live enumerator over the cache. Adding to cachedSeriesInfo while it is in use
        ' makes MoveNext throw InvalidOperationException.
        Dim res As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()
        Return res
    End Function

    ' Get an enumerator for all series currently cached which are children of the specified category.
    Public Function GetChildSeriesEnumerator(category As Integer) As IDictionaryEnumerator
        ' Create a hash table and copy selected items to it.
        Dim seriesList1 As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()

        ' The returned enumerator walks this new table, so later changes to the cache's membership
        ' do not invalidate it. The FredSeriesInfo objects themselves are shared, not copied.
        Dim seriesList2 As New Hashtable
        While seriesList1.MoveNext()
            Dim si As FredSeriesInfo = seriesList1.Value
            If si.parent = category Then
                Dim id As String = seriesList1.Key
                seriesList2.Add(id, si)
            End If
        End While
        Return seriesList2.GetEnumerator
    End Function

    Public Function GetSelectedSeriesEnumerator(ByVal ids As String()) As IDictionaryEnumerator
        If (ids Is Nothing) Then Return Nothing
        Dim x As String
        Dim seriesList As New Hashtable
        For Each x In ids
            ' Hashtable.Add throws ArgumentException on a duplicate id. An id not in the cache is
            ' stored with a value of Nothing.
            seriesList.Add(x, cachedSeriesInfo(x))
        Next
        Return seriesList.GetEnumerator
    End Function

    'Functions to read data from the JSON input file, already set up for the current thread


    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' object representing an Error Reply.
    ' Return true if we find something, return false if we find a parse error.
    Public Function ReadErrorReply(ByRef errorCode As Integer, ByRef errorMessage As String) As Boolean
        ' This returns True at the closing brace even if neither field was present. In that case
        ' errorCode and errorMessage keep the caller's values. Unlike the other replies, end of
        ' input is not checked.
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            Dim expected As Boolean = False
            ' Allow any of the following components
            ' error_code
            ' error_message
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "error_code") Then
                    ReadToken() ' token for field value
                    If (Not (t = JsonTokenType.IntegerNumber)) Then Return False
                    errorCode = val
                ElseIf (val = "error_message") Then
                    ReadToken() ' token for field value
                    If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                    errorMessage = val
                Else
                    j.SkipValue()
                End If
            Loop
            Return True
        End If
    End Function

    ' Return the series state for the series identified by seriesId, or -1 if the state is unknown.
    Public Function GetSeriesState(ByVal seriesId As String) As Integer
        Dim si As Object = cachedSeriesInfo(seriesId)
        If Not (si Is Nothing) Then
            ' A location of 0 or more is set from the reader position when the series was listed.
            If (si.location >= 0) Then
                Return 1 ' the FredParser code claims the series is in the workspace
            Else
                Return 0 ' the FredParser code claims the series is not in the workspace
            End If
        Else
            Return -1 ' the FredParser code doesn't know anything about the series
        End If
    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an object.
    ' The object is expected to contain an array of series definitions.
    ' Return true if we find something that looks like a series, return false if we find a parse error.
    Public Function ReadSeriesAttributesReply() As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            Dim expected As Boolean = False
            ' Allow any of the following components
            ' seriess
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "seriess") Then
                    expected = True
                    ReadSeriesArray()
                Else
                    j.SkipValue()
                End If
            Loop
            ' Data after the top-level object makes this return False, although the last series is
            ' already in the buffers. The result does not depend on whether "seriess" was present.
            ReadToken() ' token for end of input
            If (Not (t = JsonTokenType.EndOfFile)) Then Return False
            Return True
        End If
    End Function
    Public Function ReadSeriesArray() As Boolean
        ReadToken()
        ' Expect the open-bracket of the array.
        If (Not (t = JsonTokenType.ArrayStart)) Then
            Return False
        Else
            Do
                ' PeekToken leaves the opening brace for ReadSeries to consume. Each series
                ' overwrites the attribute buffer, so only the last one remains.
                PeekToken()  ' token for start of series
                If (t = JsonTokenType.ArrayEnd) Then
                    Exit Do ' normal exit
                Else
                    If (Not Me.ReadSeries(Nothing)) Then Return False
                End If
            Loop
            ReadToken()
            Return True
        End If
    End Function

    '
    ' This version modified to read and store all JSON data from SERIESOBSERVATION call.

    Public Function ReadSeries(ByRef id As String, Optional ByVal skipSeriesData As Boolean = False,
                               Optional ByRef seriesInfo As FredSeriesInfo = Nothing) As Boolean
        Dim cnt As Integer                               'number being stored
        Dim loctn As Long                                'location in disk file
        Dim Description As String                       'contents of Description time
        Dim freq As String                              'contents of frequency time
        Dim StartText As String                         'contents of observation_start time
        Dim EndText As String                           'contents of observation_end time
        Dim xlast_updated As Date                       'contents of last_updated time
        Dim freqShort As String                     'contents of frequency_short field
        Dim saShort As String                       'contents of the SA;__short field
        Dim unitsShort As String                    'contents of the unitsShort field

        Const freqW As String = ", Ending "
        Dim freqTEXT As String = Nothing
        Dim expected As Boolean
        Dim observationsRead As Boolean

        ' Capture the position before the opening brace is consumed. It becomes
        ' seriesInfo.location, which GetSeriesState treats as "present" when it is 0 or more, and
        ' GetCategoryInfo uses it to order child series.
        loctn = j.GetPosition() 'important for reading series observations later
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        End If
        ' Allocate the internal buffer if we haven't already done so
        If (seriesAttributeBufferSize < 0) Then
            seriesAttributeBufferSize = 50
            ReDim seriesAttributeBufferNames(seriesAttributeBufferSize - 1)
            ReDim seriesAttributeBufferVals(seriesAttributeBufferSize - 1)
        End If
        ' The count stays -1 until the closing brace is reached at 496. Every early Return False
        ' leaves it at -1, not at a partial count.
        seriesAttributeBufferCount = -1
        '
        'Initialize the buffer position and the values that are set in
        'the loop.

        cnt = 0                  'buffer position
        expected = False         'set when the series id is read
        observationsRead = False 'set when the observations are read

        Description = Nothing 'actually, use this variable for title
        freq = Nothing 'frequency derived from the derived frequency
        StartText = Nothing
        EndText = Nothing
        xlast_updated = Nothing
        freqShort = Nothing
        saShort = Nothing
        unitsShort = Nothing

        ' Allow any of the following components
        Do
            ReadToken()  ' token for field name
            If (t = JsonTokenType.ObjectEnd) Then
                Exit Do
            ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                Return False
            End If
            ' The check runs once per field name, before any entries are written. Capacity
            ' doubles, so 50 becomes 100, and ReDim Preserve to the new size leaves size + 1
            ' slots.
            If cnt >= Me.seriesAttributeBufferSize Then
                'add more space to buffers
                Me.seriesAttributeBufferSize = Me.seriesAttributeBufferSize * 2
                ReDim Preserve Me.seriesAttributeBufferNames(Me.seriesAttributeBufferSize)
                ReDim Preserve Me.seriesAttributeBufferVals(Me.seriesAttributeBufferSize)
            End If
            If val = "id" Then
                expected = True
                ReadToken()  ' token for series id
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                id = val
            ElseIf val = "frequency" Then
                'this specialized processing based on derived frequency
                ' COMMA appears if we have Extra data we may care about that needs to be separated from the frequency
                ReadToken() ' token for frequency
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                freqTEXT = val
                freq = val

                ' Dealing with an issue with the frequency aggregation method notation
                If Left(freq, 9) = "Bi-Weekly" Then
                    ' "Bi-Weekly" is 9 characters, so Mid(freq, 10) keeps the rest unchanged.
                    ' "Bi-Weekly, Ending Wednesday" becomes "biweekly, Ending Wednesday", and the
                    ' ", Ending " rule below then turns it into "biweekly(Wednesday)".
                    freq = "biweekly" + Mid(freq, 10)
                ElseIf (freq = "Not Applicable") Then
                    freq = Nothing
                End If

                If freq IsNot Nothing Then
                    Dim s As Integer
                    s = freq.IndexOf(freqW)
                    If s >= 0 Then
                        'put the text after "Ending" in parentheses
                        freq = Left(freq, s) + "(" + Mid(freq, s + 10) + ")"
                    Else
                        s = freq.IndexOf("-Years")
                        If s >= 0 Then
                            ' Everything from "-Years" on is replaced by "Year", so "5-Years"
                            ' becomes "5Year".
                            freq = Left(freq, s) + "Year"
                        Else
                            'look for the aggregation method and store it as a separate attribute
                            Dim hiloMethod As String = Nothing
                            Dim hiloFound As Boolean = False
                            Dim hiloPos As Integer
                            ' The three suffixes are tried in order and the first match wins. The
                            ' match decides both the convert_hilo value and where freq is cut. For
                            ' example, "Monthly, End of Period" gives convert_hilo = "last" and
                            ' freq = "Monthly".
                            hiloPos = freq.IndexOf(", End of Period")
                            If hiloPos >= 0 Then
                                hiloMethod = "last"
                                hiloFound = True
                            End If
                            If Not hiloFound Then
                                hiloPos = freq.IndexOf(", End of Month")
                                If hiloPos >= 0 Then
                                    hiloMethod = "last"
                                    hiloFound = True
                                End If
                            End If
                            If Not hiloFound Then
                                hiloPos = freq.IndexOf(", Beg. of Period")
                                If hiloPos >= 0 Then
                                    hiloMethod = "first"
                                    hiloFound = True
                                End If
                            End If
                            ' Len(Nothing) is 0, so this branch runs only when one of the three
                            ' suffixes matched. Otherwise freq keeps only the text before its
                            ' first comma, so "Quarterly, Something" becomes "Quarterly".
                            If Len(hiloMethod) > 0 Then
                                ' The convert_hilo entry goes into the buffer before "frequency"
                                ' and "freq", so one frequency field can add up to three entries.
                                seriesAttributeBufferNames(cnt) = "convert_hilo"
                                seriesAttributeBufferVals(cnt) = hiloMethod
                                cnt = cnt + 1
                                freq = Left(freq, hiloPos)
                            Else
                                'look for comma and keep only text before comma
                                s = freq.IndexOf(",")
                                If s >= 0 Then
                                    freq = Left(freq, s)
                                End If
                            End If
                        End If
                    End If
                End If

                ' The raw frequency text is always stored under "frequency". The derived value
                ' goes under "freq" only when it is not empty. "Not Applicable" leaves freq as
                ' Nothing, so it gets only the "frequency" entry.
                seriesAttributeBufferNames(cnt) = "frequency"
                seriesAttributeBufferVals(cnt) = freqTEXT
                cnt = cnt + 1

                If Len(freq) > 0 Then
                    seriesAttributeBufferNames(cnt) = "freq"
                    seriesAttributeBufferVals(cnt) = freq
                    cnt = cnt + 1
                End If

            ElseIf val = "frequency_short" Then
                ReadToken() ' token for frequencyShort
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                freqShort = val
            ElseIf val = "seasonal_adjustment_short" Then
                ReadToken() ' token for SeasonalAdjustmentShort
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                saShort = val
            ElseIf val = "observation_start" Then
                ReadToken() ' token for start date
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                StartText = val
            ElseIf val = "observation_end" Then
                ReadToken() ' token for end date
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                EndText = val
            ElseIf val = "last_updated" Then
                ReadToken()
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                xlast_updated = val
                seriesAttributeBufferNames(cnt) = "last_update"
                seriesAttributeBufferVals(cnt) = val
                cnt = cnt + 1
            ElseIf val = "units_short" Then
                ReadToken()      'token for units
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                unitsShort = val
                If Left(unitsShort, 5) = "Index" Then
                    unitsShort = "Index"
                Else
                    '  item position in string
                    Dim s As Integer
                    s = unitsShort.IndexOf(" Chn. ")
                    If s >= 0 Then  'decide whether remove needed
                        unitsShort = Left(unitsShort, s) + Mid(unitsShort, s + 6)
                    End If
                End If
            ElseIf val = "title" Then
                ReadToken() ' token for Description
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                Description = val
                seriesAttributeBufferNames(cnt) = "description"
                seriesAttributeBufferVals(cnt) = val
                cnt = cnt + 1
            ElseIf val = "notes" Then
                'not yet in master
                ReadToken() ' token for remarks
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                seriesAttributeBufferNames(cnt) = "remarks"
                seriesAttributeBufferVals(cnt) = val
                cnt = cnt + 1
            ElseIf val = "remarks" Then
                'not yet in master
                ReadToken() ' token for remarks2
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                seriesAttributeBufferNames(cnt) = "remarks2"
                seriesAttributeBufferVals(cnt) = val
                cnt = cnt + 1
                ' skip these fields
            ElseIf val = "realtime_start" Then
                j.SkipValue()
            ElseIf val = "realtime_end" Then
                j.SkipValue()
            ElseIf val = "observations" Then
                observationsRead = True
                ' With skipSeriesData the observations are skipped whole, and the observation
                ' buffers keep whatever the previous read left.
                If (Not skipSeriesData) Then
                    If (Not ReadSeriesObservationsArray()) Then Return False
                Else
                    j.SkipValue()
                End If
            Else
                ' Scalar values are read with PeekToken so that SkipValue below consumes the token
                ' exactly once. For arrays and objects the name is written but cnt does not
                ' advance, so the next entry overwrites it.
                seriesAttributeBufferNames(cnt) = val
                PeekToken()
                If (t = JsonTokenType.DelimitedString) Or (t = JsonTokenType.IntegerNumber) _
                    Or (t = JsonTokenType.RealNumber) Or (t = JsonTokenType.Boolean) Then
                    seriesAttributeBufferVals(cnt) = val
                    cnt = cnt + 1
                End If
                j.SkipValue()
            End If

        Loop

        ' An object with no "id" field is not counted as a series. The reader is rewound with
        ' RewindValue before returning False.
        If (Not expected) Then
            j.RewindValue()
            Return False
        End If
        ' Reformatting applies only when freq is exactly "M" or "Q". "199911" with "M" gives
        ' "1999M11". "19991" with "Q" gives "1999Q1", keeping only the last character. Otherwise
        ' an 8-character text such as "19991101" gives "1999-11-01". Longer text such as
        ' "1999-11-01" is stored unchanged.
        If Len(StartText) > 0 Then
            'change formatting for Monthly
            If (freq = "M" And InStr(StartText, "M") <= 0) Then
                'assumes date format 199911
                StartText = Left(StartText, 4) + "M" + Mid(StartText, 5)
            ElseIf (freq = "Q" And InStr(StartText, "Q") <= 0) Then
                'date format 1999q1
                StartText = Left(StartText, 4) + "Q" + Right(StartText, 1)
            ElseIf Len(StartText) = 8 Then
                StartText = Left(StartText, 4) + "-" + Mid(StartText, 5, 2) + "-" + Right(StartText, 2)
            End If

            seriesAttributeBufferNames(cnt) = "start"
            seriesAttributeBufferVals(cnt) = StartText
            cnt = cnt + 1
        End If

        ' End dates follow the same three rules as the start date above.
        If Len(EndText) > 0 Then
            'change formatting for Monthly
            If (freq = "M" And InStr(EndText, "M") <= 0) Then
                'date format 199911
                EndText = Left(EndText, 4) + "M" + Mid(EndText, 5)
            ElseIf (freq = "Q" And InStr(EndText, "Q") <= 0) Then
                'date format 1999q1
                EndText = Left(EndText, 4) + "Q" + Right(EndText, 1)
            ElseIf Len(EndText) = 8 Then
                EndText = Left(EndText, 4) + "-" + Mid(EndText, 5, 2) + "-" + Right(EndText, 2)
            End If

            seriesAttributeBufferNames(cnt) = "end"
            seriesAttributeBufferVals(cnt) = EndText
            cnt = cnt + 1
        End If


        If freq = "M" Then
            Dim x As Integer
            For x = 0 To seriesObsBufferCount - 1
            Next
        End If

        ' seriesInfo is filled only when the caller passes one. The private ReadSeriesArray always
        ' passes a new FredSeriesInfo.
        If Not seriesInfo Is Nothing Then
            seriesInfo.location = loctn
            seriesInfo.description = Description
            seriesInfo.freq = freq
            seriesInfo.startText = StartText
            seriesInfo.endText = EndText
            seriesInfo.lastUpdate = xlast_updated
            seriesInfo.freqShort = freqShort
            seriesInfo.saShort = saShort
            seriesInfo.unitsShort = unitsShort
        End If
        Me.seriesAttributeBufferCount = cnt
        Return True
    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' object representing a Series Observations Reply.
    ' Return true if we find something that looks like a series, return false if we find a parse error.
    Public Function ReadSeriesObservationsReply()
        ' This returns True even without an "observations" field. The buffers then keep the
        ' previous contents.
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            Dim expected As Boolean = False
            ' Allow any of the following components
            ' observations
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "observations") Then
                    expected = True
                    ReadSeriesObservationsArray()
                Else
                    j.SkipValue()
                End If
            Loop
            ReadToken() ' token for end of input
            If (Not (t = JsonTokenType.EndOfFile)) Then Return False
            Return True
        End If
    End Function

    ' Read an array of observations into the observation buffers.
    Public Function ReadSeriesObservationsArray() As Boolean
        ReadToken() ' token for start of array of observations
        If (Not (t = JsonTokenType.ArrayStart)) Then Return False
        ' Allocate the internal buffer if we haven't already done so
        If (seriesObsBufferSize < 0) Then
            seriesObsBufferSize = 1000
            ReDim seriesObsBufferIds(seriesObsBufferSize - 1)
            ReDim seriesObsBufferVals(seriesObsBufferSize - 1)
        End If
        ' Only a fully closed array publishes its count. A parse failure leaves the count at -1.
        seriesObsBufferCount = -1
        Dim cnt As Integer = 0
        Do
            ReadToken()  ' token for start of observation
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            ElseIf (Not (t = JsonTokenType.ObjectStart)) Then
                Return False
            End If
            If cnt >= seriesObsBufferSize Then
                'add more space to buffers
                seriesObsBufferSize = seriesObsBufferSize * 2
                ' This grows the buffers the same way as the attribute buffers: 1000 becomes 2000,
                ' leaving 2001 slots.
                ReDim Preserve seriesObsBufferIds(seriesObsBufferSize)
                ReDim Preserve seriesObsBufferVals(seriesObsBufferSize)
            End If
            Dim obsDate As String = Nothing
            Dim obsValue As String = Nothing
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "date") Then
                    ReadToken() ' token for date
                    If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                    obsDate = val
                ElseIf (val = "value") Then
                    ReadToken() ' token for value
                    If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                    obsValue = val
                Else
                    j.SkipValue()
                End If
            Loop
            ' A missing "date" field stores Nothing as the id for this observation.
            seriesObsBufferIds(cnt) = obsDate
            ' The value text is parsed with the invariant number format. Any value text it rejects
            ' becomes NaN instead of stopping the read.
            Try
                seriesObsBufferVals(cnt) = Double.Parse(obsValue, Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                ' values that cannot be converted become NaN
                seriesObsBufferVals(cnt) = CDbl("NaN")
            End Try
            cnt = cnt + 1
        Loop
        seriesObsBufferCount = cnt
        Return True
    End Function

    ' Add a category to the table of known categories
    Public Function AddCategory(ByVal categoryId As Integer, ByVal description As String, Optional ByVal parentId As Integer = -1) As Boolean
        Dim c As FredCategoryInfo = cachedCategoryInfo(categoryId)
        If (c Is Nothing) Then
            c = New FredCategoryInfo
            ' A location of -1 marks the category as known but not expanded.
            c.location = -1
            c.parent = parentId
            c.description = description
            cachedCategoryInfo.Add(categoryId, c)
            Return True
        Else
            Return False
        End If
    End Function

    ' Get the category id for the root category
    Public Function GetRootCategory() As Integer
        Dim categoryList As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator()

        Dim rootCategory As FredCategoryInfo = Nothing
        Dim lastId, categoryId As Integer
        Dim rootId As Integer = -1
        ' Each category's parent chain is followed until a parent is not in the cache. lastId is
        ' then the topmost cached ancestor. For example, with 0 (parent -1) and 32991 (parent 0),
        ' starting at 32991 gives 0. Parent chains must not form a cycle, or the inner loop never
        ' ends.
        While categoryList.MoveNext()
            categoryId = categoryList.Key
            rootCategory = categoryList.Value
            Do
                lastId = categoryId
                categoryId = rootCategory.parent
                rootCategory = cachedCategoryInfo(categoryId)
            Loop While (Not rootCategory Is Nothing)
            ' A second, different top ancestor calls the empty DebugBreak hook, which has no
            ' effect. Hashtable order is arbitrary, so with several roots the result is whichever
            ' was enumerated last. An empty cache returns -1.
            If (rootId >= 0) And (Not (lastId = rootId)) Then DebugBreak()
            rootId = lastId
        End While
        Return rootId
    End Function

    ' Get the category state. Return:
    ' -1 if category is not known
    ' 0 if category is known, but not expanded or fully expanded on screen
    ' 1 if category is expanded.
    Public Function GetCategoryState(ByVal categoryid As Integer) As Integer
        ' A location of 0 or more means expanded. SetCategoryState and FlushChildSeries are what
        ' change it.
        Dim c As FredCategoryInfo = cachedCategoryInfo(categoryid)
        If (Not (c Is Nothing)) Then
            ' If the category position has been saved (i.e. is not -1), then the category is
            ' loaded on screen.
            If (c.location >= 0) Then
                Return 1 ' the FredParser code claims the category is expanded
            Else
                Return 0 ' the FredParser code claims the category is not expanded
            End If
        Else
            Return -1 ' the FredParser code doesn't know anything about the category
        End If
    End Function

    ' Set the category state for this category
    Public Sub SetCategoryState(ByVal categoryId As Integer, Optional ByVal location As Integer = 0)
        ' Unknown ids are ignored. The default location of 0 marks the category as expanded.
        Dim c As FredCategoryInfo = cachedCategoryInfo(categoryId)
        If Not (c Is Nothing) Then c.location = location
    End Sub

    ' Get the category parent for this category
    Public Function GetCategoryParent(ByVal categoryId As Integer) As Integer
        Dim c As FredCategoryInfo = cachedCategoryInfo(categoryId)
        If (Not (c Is Nothing)) Then
            Return c.parent
        Else
            Return -1 ' the FredParser code doesn't know anything about the category
        End If
    End Function

    ' Set the category parent for this category
    Public Sub SetCategoryParent(ByVal categoryId As Integer, ByVal parentId As Integer)
        Dim c As FredCategoryInfo = cachedCategoryInfo(categoryId)
        If (Not (c Is Nothing)) Then
            ' The old parent is marked not expanded so that its child list is read again.
            If (Not (c.parent = parentId)) Then
                SetCategoryState(c.parent, -1)
                c.parent = parentId
            End If
        End If
    End Sub

    Public Function GetCategoryDescription(ByVal categoryId As Integer, ByRef Parentid As Integer) As String
        Dim c As FredCategoryInfo = cachedCategoryInfo(categoryId)
        ' An unknown id returns Nothing and sets Parentid to -1.
        GetCategoryDescription = Nothing
        If (Not (c Is Nothing)) Then
            Parentid = c.parent
            Return c.description
        Else
            Parentid = -1
        End If
    End Function

    Public Function GetCategoryLink(ByVal categoryId As Integer) As String
        Dim c As FredCategoryInfo = cachedCategoryInfo(categoryId)
        GetCategoryLink = Nothing
        If (Not (c Is Nothing)) Then
            Return c.link
        End If
    End Function


    Public Function GetCategoryInfo(ByVal categoryid As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String,
                                    ByRef childIds() As Integer, ByRef childDescriptions() As String,
                                    ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Boolean

        ' If a categoryInfo exists for the indicated category, gets the info and returns True.
        ' Else, returns False.

        Dim c As FredCategoryInfo
        Dim categoryList As IDictionaryEnumerator
        Dim i As Integer
        Dim count As Integer

        Dim sl As SortedList
        Dim seriesList As IDictionaryEnumerator
        Dim childSeriesInfo As FredSeriesInfo

        c = cachedCategoryInfo(categoryid)
        If (Not (c Is Nothing)) Then
            parentId = c.parent
            description = c.description

            ' Create an array list of child id's
            Dim al As ArrayList = New ArrayList
            categoryList = cachedCategoryInfo.GetEnumerator()
            While categoryList.MoveNext()
                c = categoryList.Value
                If (c.parent = categoryid) Then al.Add(categoryList.Key)
            End While

            ' Get the number of child id's and initialize the array sizes accordingly
            count = al.Count
            ' With no children, ReDim x(-1) yields a zero-length array, not Nothing. Child
            ' categories keep Hashtable order and are not sorted.
            ReDim childIds(count - 1)
            ReDim childDescriptions(count - 1)
            ' Fill in the id's and descriptions for the child categories
            i = 0
            For Each ci In al
                childIds(i) = ci
                c = cachedCategoryInfo(ci)
                childDescriptions(i) = c.description
                i = i + 1
            Next

            ' Create a sorted list of child series, ordered by location
            childSeriesInfo = Nothing
            sl = New SortedList
            seriesList = cachedSeriesInfo.GetEnumerator()
            While seriesList.MoveNext()
                childSeriesInfo = seriesList.Value
                If (childSeriesInfo.parent = categoryid) Then
                    ' Child series are ordered by location, the reader position where each series
                    ' object started. SortedList.Add throws ArgumentException if two child series
                    ' share a location.
                    sl.Add(childSeriesInfo.location, seriesList.Key)
                End If
            End While
            ' Get the number of child series and initialize the array sizes accordingly
            count = sl.Count
            ReDim childSeriesNames(count - 1)
            ReDim childSeriesDescriptions(count - 1)
            ' Fill in the names and descriptions for the child series
            i = 0
            For Each si In sl
                Dim id As String = si.Value
                childSeriesNames(i) = id
                childSeriesInfo = cachedSeriesInfo(id)
                ' Each description is built as "Title (Q,SA,Index)". String + Nothing adds
                ' nothing, so missing short fields leave empty places between the commas.
                childSeriesDescriptions(i) = childSeriesInfo.description + " (" _
                    + childSeriesInfo.freqShort + "," _
                    + childSeriesInfo.saShort + "," _
                    + childSeriesInfo.unitsShort + ")"
                i = i + 1
            Next
            categoryPath = GetCategoryPath(categoryid)
            Return True

        End If
        Return False
    End Function

    Public Function GetCategoryPath(ByVal categoryId As Integer, Optional ByVal delim As String = " > ") As String
        Dim c As FredCategoryInfo
        Dim path As String = Nothing
        c = cachedCategoryInfo(categoryId)
        ' The path is built from the leaf upward, prepending each name, so the chain C → B → A
        ' gives "A > B > C". An unknown id returns Nothing. Like GetRootCategory, this needs
        ' parent chains without a cycle.
        Do While Not (c Is Nothing)
            If (path Is Nothing) Then
                path = c.description
            Else
                path = c.description + delim + path
            End If
            c = cachedCategoryInfo(c.parent)
        Loop
        Return path
    End Function

    Public Sub GetCachedObjectCounts(ByRef seriesCount As Integer, ByRef categoryCount As Integer)
        seriesCount = cachedSeriesInfo.Count
        categoryCount = cachedCategoryInfo.Count
    End Sub

    Private Shared TagGroupTable As ArrayList = Nothing
    Private Shared TagTable As Hashtable = Nothing

    Public Shared Sub InitializeTagGroupTable()
        ' Created once per process and shared by all parsers. TagTable starts empty and is filled
        ' only by ReadTagsArray.
        If (TagGroupTable Is Nothing) Then
            ' Initialize Tag Group table
            TagGroupTable = New ArrayList
            TagGroupTable.Add(New FredTagGroupInfo("freq", "Frequency", Nothing, True))
            TagGroupTable.Add(New FredTagGroupInfo("seas", "Seasonality", Nothing, True))
            TagGroupTable.Add(New FredTagGroupInfo("geot", "Geography Type", Nothing, False))
            TagGroupTable.Add(New FredTagGroupInfo("geo", "Geography", "popularity", True))
            TagGroupTable.Add(New FredTagGroupInfo("src", "Source", "seriesCount", True))
            TagGroupTable.Add(New FredTagGroupInfo("rls", "Release", "seriesCount", True))
            TagGroupTable.Add(New FredTagGroupInfo("gen", "Concept", "popularity", False))

            ' Initialize Tag table
            TagTable = New Hashtable
        End If
    End Sub

    Public Shared Function GetTagGroups(Optional ByVal forAddFilter As Boolean = False) As String()
        InitializeTagGroupTable()
        Dim i As Integer = 0
        Dim j As Integer = 0
        ' The first pass counts matching groups so the array can be sized exactly. The second pass
        ' fills it in table order. No matches gives a zero-length array.
        For j = 0 To TagGroupTable.Count - 1
            Dim ti As FredTagGroupInfo = TagGroupTable(j)
            If Not (forAddFilter) OrElse (ti.includeTagInAddFilter) Then i = i + 1
        Next
        Dim tagGroups(i - 1) As String
        i = 0
        For j = 0 To TagGroupTable.Count - 1
            Dim ti As FredTagGroupInfo = TagGroupTable(j)
            If Not (forAddFilter) OrElse (ti.includeTagInAddFilter) Then
                tagGroups(i) = ti.tagGroupId
                i = i + 1
            End If
        Next
        Return tagGroups
    End Function

    Public Class tagComparer
        Implements IComparer
        Private sortField As String
        Private descending As Boolean
        Public Sub New(ByVal _sortField As String, ByVal _descending As Boolean)
            sortField = _sortField
            descending = _descending
        End Sub
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim t1 As FredTagInfo = FredParser.TagTable(x)
            Dim t2 As FredTagInfo = FredParser.TagTable(y)
            ' m flips the sign for descending order. Ties return 0, and ArrayList.Sort is not
            ' stable, so tied tags may come out in any order.
            Dim m As Integer = 1
            If descending Then m = -1
            If sortField = "seriesCount" Then
                If t1.seriesCount < t2.seriesCount Then Return (m * -1)
                If t1.seriesCount > t2.seriesCount Then Return (m * 1)
                Return 0
            ElseIf sortField = "popularity" Then
                If t1.popularity < t2.popularity Then Return (m * -1)
                If t1.popularity > t2.popularity Then Return (m * 1)
                Return 0
            End If
            ' Any sort field other than seriesCount or popularity breaks into the debugger and
            ' treats all tags as equal.
            Debugger.Break()
            Return 0
        End Function
    End Class

    Public Shared Function TagGroupLookup(ByVal groupId As String) As FredTagGroupInfo
        InitializeTagGroupTable()
        Dim tgi As FredTagGroupInfo
        For Each tgi In TagGroupTable
            If (tgi.tagGroupId = groupId) Then Return tgi
        Next
        Return Nothing
    End Function

    Public Shared Function TagLookup(ByVal tagId As String) As FredTagInfo
        InitializeTagGroupTable()
        Dim tgi As FredTagInfo = TagTable(tagId)
        Return tgi
    End Function

    Public Shared Function TagGroupContents(ByVal groupId As String, ByVal itemLimit As Integer, ByRef limitExceeded As Boolean, ByVal requiredItem As String) As String()
        Dim al As ArrayList = New ArrayList
        ' This reads TagTable directly and expects it to have been created by
        ' InitializeTagGroupTable.
        For Each Item In TagTable
            Dim ti As FredTagInfo = Item.Value
            If ti.parent = groupId Then
                al.Add(Item.Key)
            End If
        Next
        ' Over the limit, tags are sorted descending by the group's sort field and cut to
        ' itemLimit. requiredItem is then moved or inserted to the front. For example, with
        ' itemLimit 3 and a required tag outside the top 3, the result has 4 items.
        If (al.Count > itemLimit) Then
            limitExceeded = True
            ' sort these items by the series count
            Dim tgi As FredTagGroupInfo = TagGroupLookup(groupId)
            If (Len(tgi.tagSortField) > 0) Then al.Sort(New tagComparer(tgi.tagSortField, True))
            ' Drop unwanted items
            al.RemoveRange(itemLimit, al.Count - itemLimit)
            ' Insure the required item is present
            If (Len(requiredItem) > 0) Then
                Dim k As Integer = al.IndexOf(requiredItem)
                If (k >= 0) Then al.RemoveAt(k)
                al.Insert(0, requiredItem)
            End If
        Else
            limitExceeded = False
            ' Under the limit, tags are sorted by default string comparison, and requiredItem is
            ' not added.
            al.Sort()
        End If
        Dim tagIds(al.Count - 1) As String
        Dim j As Integer
        For j = 0 To al.Count - 1
            tagIds(j) = al(j)
        Next
        Return tagIds
    End Function
    '
    ' Read a tag or tag array
    '
    Public Function ReadTagsReply(ByRef tagsRead As Integer, Optional ByRef tagIds As ArrayList = Nothing) As Boolean

        ' If tagIds is specified, then all of the tagIds for the tags that were read are placed on the list
        InitializeTagGroupTable()
        ReadToken()

        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        End If
        ' tagsRead is reset only after the opening brace is read. This returns True only if a
        ' "tags" field was present.
        tagsRead = 0
        Dim tagsIdentified As Boolean = False
        Do
            ReadToken()     ' token for field name
            If (t = JsonTokenType.ObjectEnd) Then
                Exit Do
            ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                Return False
            End If
            If val = "tags" Then
                tagsIdentified = True
                If (Not ReadTagsArray(tagsRead, tagIds)) Then Return False
            Else
                j.SkipValue()
            End If
        Loop
        ReadToken()
        If (Not (t = JsonTokenType.EndOfFile)) Then Return False
        Return tagsIdentified
    End Function

    Public Function ReadTagsArray(ByRef tagCount As Integer, Optional ByRef tagIds As ArrayList = Nothing) As Boolean
        ReadToken() ' token for start of array of tags
        If (Not (t = JsonTokenType.ArrayStart)) Then Return False
        tagCount = 0
        Do
            PeekToken() ' token for start of tag
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            Else
                Dim tagId As String = Nothing
                Dim tagGroup As String = Nothing
                Dim tagDescription As String = Nothing
                Dim popularity As Double = 0
                Dim seriesCount As Integer = 0
                If (Not Me.ReadTag(tagId, tagGroup, tagDescription, popularity, seriesCount)) Then Return False
                ' A new tag records its position in this reply and all its fields. A known tag
                ' updates only location and seriesCount, keeping its group, description and
                ' popularity.
                Dim ti As FredTagInfo = TagTable(tagId)
                If (ti Is Nothing) Then
                    ti = New FredTagInfo
                    ti.parent = tagGroup
                    ti.description = tagDescription
                    ti.location = tagCount
                    ti.popularity = popularity
                    ti.seriesCount = seriesCount
                    TagTable.Add(tagId, ti)
                    ' An unseen group id is appended to TagGroupTable so that TagGroupLookup finds
                    ' it later.
                    Dim tgi As FredTagGroupInfo = TagGroupLookup(tagGroup)
                    If (tgi Is Nothing) Then
                        tgi = New FredTagGroupInfo(tagGroup, Nothing, Nothing, False)
                        TagGroupTable.Add(tgi)
                    End If
                Else
                    ti.location = tagCount
                    ti.seriesCount = seriesCount
                End If

                If Not (tagIds Is Nothing) Then tagIds.Add(tagId)
                tagCount = tagCount + 1
            End If
        Loop
        ReadToken()
        Return True
    End Function

    Private Function ReadTag(ByRef tagId As String, ByRef tagGroup As String, ByRef tagDescription As String, ByRef Popularity As Double, ByRef seriesCount As Integer) As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        End If
        tagId = Nothing
        Do
            ReadToken()  ' token for field name
            If (t = JsonTokenType.ObjectEnd) Then
                Exit Do
            ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                Return False
            End If
            If val = "name" Then
                ReadToken()     ' token for tagId
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                tagId = val
            ElseIf val = "group_id" Then
                ReadToken()     ' token for tagGroup
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                tagGroup = val
            ElseIf val = "notes" Then
                ReadToken()     ' token for tagDescription
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                tagDescription = val
            ElseIf val = "popularity" Then
                ReadToken()     ' token for popularity
                ' popularity must arrive as an integer token even though it is stored as a Double.
                If (Not (t = JsonTokenType.IntegerNumber)) Then Return False
                Popularity = val
            ElseIf val = "series_count" Then
                ReadToken()     ' token for seriesCount
                If (Not (t = JsonTokenType.IntegerNumber)) Then Return False
                seriesCount = val
            Else
                j.SkipValue()
            End If
        Loop
        ' A tag with a missing or empty "name" is rejected, and that fails the whole array.
        Return (Len(tagId) > 0)

    End Function

    '
    'Read an array of categories
    '
    Public Function ReadCategoriesReply(ByVal parentId As Integer, Optional ByRef categoryIds As ArrayList = Nothing) As Boolean
        ' If categoryIds is specified, then all of the categoryIds for the categories that were read are placed on the list
        ReadToken()

        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        End If
        Dim expected As Boolean = False
        Do
            ReadToken()     ' token for field name
            If (t = JsonTokenType.ObjectEnd) Then
                Exit Do
            ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                Return False
            End If
            If val = "categories" Then
                expected = True
                ReadCategoriesArray(parentId, categoryIds)
            Else
                j.SkipValue()
            End If
        Loop
        ReadToken()
        If (Not (t = JsonTokenType.EndOfFile)) Then Return False
        Return expected
    End Function

    ' Read an array of categories
    Public Function ReadCategoriesArray(ByVal parentId As Integer, Optional ByRef categoryIds As ArrayList = Nothing) As Boolean
        ' If categoryIds is specified, then all of the categoryIds for the categories that were read are placed on the list
        ReadToken() ' token for start of array of categories
        If (Not (t = JsonTokenType.ArrayStart)) Then Return False
        Dim cnt As Integer = 0
        Do
            PeekToken() ' token for start of category
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            Else
                Dim ci As Object
                Dim childId As Integer = -1
                Dim description As String = Nothing
                Dim parentId2 As Integer = -1
                If (Not ReadCategory(childId, description, parentId2)) Then Return False
                ci = cachedCategoryInfo(childId)
                If (ci Is Nothing) Then
                    ci = New FredCategoryInfo
                    ' Parent rules for a new category: an explicit parentId of 0 or more wins.
                    ' Otherwise the reply's parent_id is used, unless it equals the child's own
                    ' id. That case would make the category its own parent and send
                    ' GetRootCategory and GetCategoryPath into an endless loop, so -1 is used
                    ' instead.
                    If (parentId >= 0) Then
                        ci.parent = parentId
                    ElseIf (Not (parentId2 = childId)) Then
                        ci.parent = parentId2
                    Else
                        ci.parent = -1
                    End If
                    ci.description = description
                    cachedCategoryInfo.Add(childId, ci)
                Else
                    ' For a known category, only an explicit parentId moves it; the reply's
                    ' parent_id is ignored. The old parent is marked not expanded because its list
                    ' of children has changed.
                    If (parentId >= 0) Then
                        If (Not (ci.parent = parentId)) Then
                            SetCategoryState(ci.parent, -1)
                            ci.parent = parentId
                        End If
                    End If
                End If
                If (Not (categoryIds Is Nothing)) Then categoryIds.Add(childId)
                cnt = cnt + 1
            End If
        Loop
        ReadToken()
        Return True
    End Function
    '
    ' Read an category
    '
    Private Function ReadCategory(ByRef childId As Integer, ByRef childDescription As String, ByRef parentId As Integer) As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        End If
        ' Fields absent from the object leave the caller's initial values, such as -1 for the ids.
        Do
            ReadToken()     ' token for field name
            If (t = JsonTokenType.ObjectEnd) Then Exit Do
            If (Not (t = JsonTokenType.FieldNameOrString)) Then
                Return False
            End If
            If val = "id" Then
                ReadToken()
                If (Not (t = JsonTokenType.IntegerNumber)) Then Return False
                childId = val
            ElseIf val = "name" Then
                ReadToken()
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                childDescription = val
            ElseIf val = "parent_id" Then
                ReadToken()
                If (Not (t = JsonTokenType.IntegerNumber)) Then Return False
                parentId = val
            Else
                j.SkipValue()
            End If
        Loop
        'always succeed
        Return True
    End Function

    Public Sub ClearChildSeries(ByVal parentId As Integer)
        Dim ie As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()
        Dim p1 As Object
        Dim s1 As FredSeriesInfo
        Do While (ie.MoveNext())
            p1 = ie.Current
            s1 = p1.Value
            ' Only the series' parent is cleared. The category's expanded state is left as it is.
            If (s1.parent = parentId) Then s1.parent = -1
        Loop
    End Sub

    ' Detach all series from their parent categories and mark all categories as not expanded.
    Public Sub FlushChildSeries()
        Dim ie As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()
        Dim p1 As Object
        Dim s1 As FredSeriesInfo
        Dim c As FredCategoryInfo
        Dim p2 As Object
        Do While (ie.MoveNext())
            p1 = ie.Current
            s1 = p1.Value
            ' The parent's location is reset here, and then every category is reset below, so all
            ' categories are read again.
            If (s1.parent >= 0) Then
                c = cachedCategoryInfo(s1.parent)
                If (Not (c Is Nothing)) Then
                    c.location = -1
                End If
                s1.parent = -1
            End If
        Loop
        ie = cachedCategoryInfo.GetEnumerator()
        Do While (ie.MoveNext())
            p2 = ie.Current
            c = p2.Value
            c.location = -1 ' force re-read of category
        Loop
    End Sub

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' object representing a Child Series Reply.
    ' Return true if we find something that looks like a serieslist, return false if we find a parse error.

    Public Function ReadChildSeriesReply(ByVal parentId As Integer) As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            Dim expected As Boolean = False
            ' Allow any of the following components
            ' seriess
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "seriess") Then
                    expected = True
                    ReadSeriesArray(parentId)
                Else
                    j.SkipValue()
                End If
            Loop
            ReadToken() ' token for end of input
            If (Not (t = JsonTokenType.EndOfFile)) Then Return False
            ' Unlike ReadSeriesAttributesReply, this returns False when no "seriess" field was
            ' present.
            Return expected
        End If
    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' array of series.
    ' Return true if we find something that looks like a series, return false if we find a parse error.

    Private Function ReadSeriesArray(Optional ByVal parentId As Integer = -1) As Boolean
        ReadToken() ' token for start of series
        If (Not (t = JsonTokenType.ArrayStart)) Then Return False
        Dim cnt As Integer = 0
        Do
            PeekToken()  ' token for start of series
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            ElseIf (Not (t = JsonTokenType.ObjectStart)) Then
                ' Unlike the public ReadSeriesArray, any element that is not an object fails the
                ' whole array.
                Return False 'unknown - overflow delimiter
            Else
                Dim s2 As Object
                Dim s1 As FredSeriesInfo
                Dim id As String = Nothing
                s1 = New FredSeriesInfo
                ' Observations are skipped, and each series still overwrites the shared attribute
                ' buffer.
                If (Not Me.ReadSeries(id, True, s1)) Then Return False
                s2 = cachedSeriesInfo(id)
                ' New series take parentId, which may be -1. A known series is reparented only by
                ' an explicit parentId, but its location is always refreshed.
                If (s2 Is Nothing) Then
                    s1.parent = parentId
                    cachedSeriesInfo.Add(id, s1)
                Else
                    If (parentId >= 0) Then
                        If Not (s2.parent = parentId) Then
                            SetCategoryState(s2.parent, -1)
                            s2.parent = parentId
                        End If
                    End If
                    'set the series location so we know it exists and can be moved to the workspace
                    s2.location = s1.location
                End If
                cnt = cnt + 1
            End If
        Loop
        ReadToken() 'pull off the end-of-array
        Return True
    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' object representing a Sources Reply.
    ' Return true if we find something that looks like a list of sources, return false if we find a parse error.

    Public Function ReadSourcesReply(ByVal parentId As Integer, Optional ByRef sourceIds As ArrayList = Nothing)
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            Dim expected As Boolean = False
            ' Allow any of the following components
            ' sources
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "sources") Then
                    expected = True
                    ReadSourcesArray(parentId, sourceIds)
                Else
                    j.SkipValue()
                End If
            Loop
            ReadToken() ' token for end of input
            If (Not (t = JsonTokenType.EndOfFile)) Then Return False
            Return expected
        End If
    End Function

    ' Read an array of sources
    Public Function ReadSourcesArray(ByVal parentId As Integer, Optional ByRef sourceIds As ArrayList = Nothing) As Boolean
        ' If sourceIds is specified, then all of the keys for the sources that were read are placed on the list
        ReadToken() ' token for start of array of sources
        If (Not (t = JsonTokenType.ArrayStart)) Then Return False
        Dim cnt As Integer = 0
        Do
            PeekToken() ' token for start of source
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            Else
                Dim c As FredCategoryInfo
                Dim sourceId As Integer = -1
                Dim description As String = Nothing
                Dim link As String = Nothing
                If (Not ReadSource(sourceId, description, link)) Then Return False
                ' Sources share cachedCategoryInfo with categories and releases. The offset keeps
                ' their keys apart: source 1 is stored under 100000001 and release 10 under
                ' 200000010. This holds only while source ids stay below 100000000.
                Dim sourceKey As Integer = sourceId + 100000000
                c = cachedCategoryInfo(sourceKey)
                If (c Is Nothing) Then
                    c = New FredCategoryInfo
                    If (parentId >= 0) Then
                        c.parent = parentId
                    End If
                    c.description = description
                    c.link = link
                    cachedCategoryInfo.Add(sourceKey, c)
                Else
                    If (parentId >= 0) Then
                        If Not (c.parent = parentId) Then
                            SetCategoryState(c.parent, -1)
                            c.parent = parentId
                        End If
                    End If
                End If
                If (Not (sourceIds Is Nothing)) Then sourceIds.Add(sourceKey)
                cnt = cnt + 1
            End If
        Loop
        ReadToken()
        Return True
    End Function
    '
    ' Read a source
    '
    Private Function ReadSource(ByRef sourceId As Integer, ByRef sourceDescription As String, ByRef sourceLink As String) As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        End If
        sourceId = -1
        Do
            ReadToken()     ' token for field name
            If (t = JsonTokenType.ObjectEnd) Then Exit Do
            If (Not (t = JsonTokenType.FieldNameOrString)) Then Return False
            If val = "id" Then
                ReadToken()     ' token for sourceId
                If (Not (t = JsonTokenType.IntegerNumber)) Then Return False
                sourceId = val
            ElseIf val = "name" Then
                ReadToken()     ' token for sourceName
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                sourceDescription = val
            ElseIf val = "link" Then
                ReadToken()     ' token for sourceLink
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                sourceLink = val
            Else
                j.SkipValue()
            End If
        Loop
        ' A source without an id of 0 or more is rejected.
        Return (sourceId >= 0)

    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' object representing a Releases Reply.
    ' Return true if we find something that looks like a list of releases, return false if we find a parse error.

    Public Function ReadReleasesReply(ByVal parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing)
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            Dim expected As Boolean = False
            ' Allow any of the following components
            ' releases
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "releases") Then
                    expected = True
                    ReadReleasesArray(parentId, releaseIds)
                Else
                    j.SkipValue()
                End If
            Loop
            ReadToken() ' token for end of input
            If (Not (t = JsonTokenType.EndOfFile)) Then Return False
            Return expected
        End If
    End Function

    ' Read an array of releases
    Public Function ReadReleasesArray(ByVal parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing) As Boolean
        ' If releaseIds is specified, then all of the keys for the releases that were read are placed on the list
        ReadToken() ' token for start of array of releases
        If (Not (t = JsonTokenType.ArrayStart)) Then Return False
        Dim cnt As Integer = 0
        Do
            PeekToken() ' token for start of release
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            Else
                Dim c As FredCategoryInfo
                Dim releaseId As Integer = -1
                Dim description As String = Nothing
                Dim link As String = Nothing
                If (Not ReadRelease(releaseId, description, link)) Then Return False
                ' Releases are keyed by id + 200000000. ReadReleasesDatesArray uses the same
                ' offset, so a release and its release-date entries share one cache entry.
                Dim releaseKey As Integer = releaseId + 200000000
                c = cachedCategoryInfo(releaseKey)
                If (c Is Nothing) Then
                    c = New FredCategoryInfo
                    ' New releases always take parentId, even when it is -1.
                    c.parent = parentId
                    c.description = description
                    c.link = link
                    cachedCategoryInfo.Add(releaseKey, c)
                Else
                    If (parentId >= 0) Then
                        If Not (c.parent = parentId) Then
                            SetCategoryState(c.parent, -1)
                            c.parent = parentId
                        End If
                    End If
                    ' Release-date replies carry no link. A link is filled in here only when the
                    ' entry has none, so an existing link is never overwritten. Len(Nothing) is 0.
                    If Len(c.link) = 0 Then c.link = link
                End If
                If (Not (releaseIds Is Nothing)) Then releaseIds.Add(releaseKey)
                cnt = cnt + 1
            End If
        Loop
        ReadToken()
        Return True
    End Function
    '
    ' Read a release
    '
    Private Function ReadRelease(ByRef releaseId As Integer, ByRef releaseDescription As String, ByRef releaseLink As String) As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        End If
        releaseId = -1
        Do
            ReadToken()     ' token for field name
            If (t = JsonTokenType.ObjectEnd) Then Exit Do
            If (Not (t = JsonTokenType.FieldNameOrString)) Then Return False
            If val = "id" Then
                ReadToken()     ' token for releaseId
                If (Not (t = JsonTokenType.IntegerNumber)) Then Return False
                releaseId = val
            ElseIf val = "name" Then
                ReadToken()     ' token for releaseName
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                releaseDescription = val
            ElseIf val = "link" Then
                ReadToken()     ' token for releaseLink
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                releaseLink = val
            Else
                j.SkipValue()
            End If
        Loop
        Return (releaseId >= 0)

    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' object representing a releasesDate Reply.
    ' Return true if we find something that looks like a list of release dates, return false if we find a parse error.

    Public Function ReadReleasesDatesReply(ByVal parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing)
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            Dim expected As Boolean = False
            ' Allow any of the following components
            ' release_dates
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "release_dates") Then
                    expected = True
                    ReadReleasesDatesArray(parentId, releaseIds)
                Else
                    j.SkipValue()
                End If
            Loop
            ReadToken() ' token for end of input
            If (Not (t = JsonTokenType.EndOfFile)) Then Return False
            Return expected
        End If
    End Function

    ' Read an array of release dates
    Public Function ReadReleasesDatesArray(ByVal parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing) As Boolean
        ' If releaseIds is specified, then all of the keys for the releases that were read are placed on the list
        ReadToken() ' token for start of array of release dates
        If (Not (t = JsonTokenType.ArrayStart)) Then Return False
        Dim cnt As Integer = 0
        Do
            PeekToken() ' token for start of release date
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            Else
                Dim c As FredCategoryInfo
                Dim releaseId As Integer = -1
                Dim description As String = Nothing
                Dim releaseDate As Date = Nothing
                If (Not ReadReleasesDate(releaseId, description, releaseDate)) Then Return False
                ' This is the same key as ReadReleasesArray, so release dates update the release
                ' entry instead of creating a second one.
                Dim releaseKey As Integer = releaseId + 200000000
                c = cachedCategoryInfo(releaseKey)
                If (c Is Nothing) Then
                    c = New FredCategoryInfo
                    c.parent = parentId
                    c.description = description
                    cachedCategoryInfo.Add(releaseKey, c)
                Else
                    If (parentId >= 0) Then
                        If Not (c.parent = parentId) Then
                            SetCategoryState(c.parent, -1)
                            c.parent = parentId
                        End If
                    End If
                End If
                If (Not (releaseIds Is Nothing)) Then releaseIds.Add(releaseKey)
                cnt = cnt + 1
            End If
        Loop
        ReadToken()
        Return True
    End Function
    '
    ' Read a release date
    '
    Private Function ReadReleasesDate(ByRef releaseId As Integer, ByRef releaseDescription As String, ByRef releaseDate As Date) As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        End If
        releaseId = -1
        Do
            ReadToken()     ' token for field name
            If (t = JsonTokenType.ObjectEnd) Then Exit Do
            If (Not (t = JsonTokenType.FieldNameOrString)) Then Return False
            If val = "release_id" Then
                ReadToken()     ' token for releaseId
                If (Not (t = JsonTokenType.IntegerNumber)) Then Return False
                releaseId = val
            ElseIf val = "release_name" Then
                ReadToken()     ' token for releaseName
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                releaseDescription = val
            ElseIf val = "date" Then
                ReadToken()     ' token for releaseDate
                If (Not (t = JsonTokenType.DelimitedString)) Then Return False
                releaseDate = val
            Else
                j.SkipValue()
            End If
        Loop
        Return (releaseId >= 0)

    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' object representing a VintageDates Reply.
    ' Return true if we find something that looks like a list of dates, return false if we find a parse error.

    Public Function ReadSeriesVintagesReply(ByRef updates() As String) As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            ' Allow any of the following components
            ' vintage_dates
            Dim expected As Boolean = False
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "vintage_dates") Then
                    If (Not ReadVintageDatesArray(updates)) Then Return False
                Else
                    j.SkipValue()
                End If
            Loop
            ReadToken() ' token for end of input
            If (Not (t = JsonTokenType.EndOfFile)) Then Return False
            ' This returns True even with no "vintage_dates" field. updates then stays as the
            ' caller passed it.
            Return True
        End If
    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' array representing Vintage Dates.
    ' Return true if we find something that looks like a list of dates, return false if we find a parse error.

    Public Function ReadVintageDatesArray(ByRef updates() As String) As Boolean
        ' The array starts with 5 slots and doubles when full: 5, 10, 20. A caller-supplied array
        ' is overwritten from index 0.
        If updates Is Nothing OrElse updates.Count = 0 Then ReDim updates(4)
        ReadToken()
        ' Expect the open-bracket of the array.
        If (Not (t = JsonTokenType.ArrayStart)) Then
            Return False
        End If
        Dim cnt As Integer = 0
        Do
            ReadToken()  ' token for date
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            ElseIf (Not (t = JsonTokenType.DelimitedString)) Then
                Return False
            End If
            If cnt = updates.Count Then
                ReDim Preserve updates(cnt * 2 - 1)
            End If
            updates(cnt) = val
            cnt = cnt + 1
        Loop
        ' The array is trimmed to the dates read. Zero dates give a zero-length array.
        ReDim Preserve updates(cnt - 1)
        Return True
    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' object representing a Release Dates Reply.
    ' Return true if we find something that looks like a list of dates, return false if we find a parse error.

    Public Function ReadReleaseDatesReply(ByRef updates() As String) As Boolean
        ReadToken()
        ' Expect a the top level open-brace.
        If (Not (t = JsonTokenType.ObjectStart)) Then
            Return False
        Else
            ' Allow any of the following components
            ' release_dates
            Dim expected As Boolean = False
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "release_dates") Then
                    If (Not ReadReleaseDatesArray(updates)) Then Return False
                Else
                    j.SkipValue()
                End If
            Loop
            ReadToken() ' token for end of input
            If (Not (t = JsonTokenType.EndOfFile)) Then Return False
            Return True
        End If
    End Function

    ' Read and decode the next token in the input file, expecting it to be the start of an
    ' array representing Release Dates.
    ' Return true if we find something that looks like a list of dates, return false if we find a parse error.

    Public Function ReadReleaseDatesArray(ByRef updates() As String) As Boolean
        If updates Is Nothing OrElse updates.Count = 0 Then ReDim updates(4)
        ReadToken()
        ' Expect the open-bracket of the array.
        If (Not (t = JsonTokenType.ArrayStart)) Then
            Return False
        End If
        Dim cnt As Integer = 0
        Do
            ReadToken()  ' token for start of release date
            If (t = JsonTokenType.ArrayEnd) Then
                Exit Do ' normal exit
            ElseIf (Not (t = JsonTokenType.ObjectStart)) Then
                Return False
            End If
            ' A slot is reserved for each object. An object without "date" still takes a slot,
            ' holding Nothing or the caller's old value. A repeated "date" keeps the last one.
            If cnt = updates.Count Then
                ReDim Preserve updates(cnt * 2 - 1)
            End If
            Dim expected As Boolean = False
            Do
                ReadToken()  ' token for field name
                If (t = JsonTokenType.ObjectEnd) Then
                    Exit Do ' normal exit
                ElseIf (Not (t = JsonTokenType.FieldNameOrString)) Then
                    Return False
                ElseIf (val = "date") Then
                    ReadToken()
                    If (Not (t = JsonTokenType.DelimitedString)) Then
                        Return False
                    End If
                    updates(cnt) = val
                Else
                    j.SkipValue()
                End If
            Loop
            cnt = cnt + 1

        Loop
        ReDim Preserve updates(cnt - 1)
        Return True
    End Function


End Class
