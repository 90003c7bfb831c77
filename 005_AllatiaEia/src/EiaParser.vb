Imports System.Collections
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq
Imports EViewsAllatia

''' <summary>
''' Holds the series and category caches built from the bulk file, web replies and search results,
''' plus buffers for the most recently read series. All methods share the reader position and token
''' fields.
''' </summary>
Public Class EiaParser

    ''' <summary>
    ''' t and val hold the last token read or peeked. Every ReadToken or PeekToken call overwrites
    ''' both, so val has to be used before the next call.
    ''' </summary>
    Dim j As JsonReader
    Dim t As JsonTokenType
    Dim val As Object = Nothing

    Public lastObjectType As String = Nothing      ' Return value in ReadWebObject any time external reply is security, timeseries, or category
    Public lastErrorMessage As String = Nothing    ' Return value in ReadWebObject when external reply is something else (usually an error)

    ' Cache results.  As a rule, we only cache things we've read sequentially.  And doing so involves forward declarations before they are actually declared in structure.
    Dim cachedSeriesId As String = Nothing
    ''' <summary>
    ''' This stays -1 until the first ReadSeries allocates 50 slots.
    ''' </summary>
    Dim seriesAttributeBufferSize As Integer = -1
    Dim seriesAttributeBufferNames() As String
    Dim seriesAttributeBufferVals() As Object
    Dim seriesAttributeBufferCount As Integer = -1

    ''' <summary>
    ''' This stays -1 until the first observation array allocates 1000 slots.
    ''' </summary>
    Dim seriesObsBufferSize As Integer = -1
    Dim seriesObsBufferIds() As String = Nothing
    Dim seriesObsBufferVals() As Double = Nothing
    Dim seriesObsBufferCount As Integer = -1

    Public lastCategoryId As Integer         ' Return value in ReadWebObject any time external reply is category

    Dim cachedSeriesInfo As Collections.Hashtable = Nothing    ' Map from id (as string!) to EiaSeriesInfo.
    Dim cachedCategoryInfo As Collections.Hashtable = Nothing  ' Map from category id (as a string!) to EiaCategoryInfo (which holds id of parent.)

    ''' <summary>
    ''' This is empty, so calls to it have no effect beyond giving a place for a breakpoint.
    ''' </summary>
    Public Sub DebugBreak()
    End Sub

    Sub New(jsonReader As JsonReader)
        j = jsonReader
        cachedSeriesInfo = New Collections.Hashtable
        cachedCategoryInfo = New Collections.Hashtable
    End Sub

    Private Sub ReadToken()
        t = j.ReadToken(val)
        If t = JsonTokenType.JSON_ERROR Then DebugBreak()
    End Sub

    Private Sub PeekToken()
        t = j.PeekToken(val)
        If t = JsonTokenType.JSON_ERROR Then DebugBreak()
    End Sub

    ' Bulk file is created with no newlines, so it's all one line.   But in theory read search result could have newlines.
    '  We really ought to peek object before reading it, since the only reason for a failure here is we don't recognize the
    '  object, so don't read it, but just skip it.   But we abandon the whole scan on any error at this point, so no purpose.
    Function ScanBulkFile(skipSeriesValues As Boolean, ByRef duplicateSeriesCount As Integer,
                          ByRef duplicateCategoryCount As Integer) As Boolean
        ' Both caches are emptied first, so earlier search results and the search category are
        ' dropped too.
        cachedSeriesInfo.Clear()
        cachedCategoryInfo.Clear()
        Dim sid As String
        Dim cid As Integer
        Dim hasNext As Boolean
        Dim seriesCount As Integer = 0
        Dim categoryCount As Integer = 0

        duplicateSeriesCount = 0
        Do
            PeekToken()
            If t = JsonTokenType.JSON_EOF Then Exit Do
            If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
            ' The position is taken after a peek, so it marks the object's opening brace.
            ' CacheSeriesInBulkFile restarts the reader here to parse the series again.
            Dim loc As Long = j.GetPosition()

            Dim sretid As String = Nothing
            Dim sinfo As New EiaSeriesInfo
            sinfo.location = loc
            ' Series objects come first in the bulk file. The first object without series_id (the
            ' first category) makes ReadSeries call RewindValue and return False. That ends this
            ' loop and leaves the object for the category loop below.
            If Not ReadSeries(sretid, skipSeriesValues, sinfo) Then
                ' We tolerate only end of file here.  Any other error we give up.  We might also want to tolerate final garbage, such as a stray "]" on series list,
                ' but we don't do that (though we do in Category case, which has troubles in the Bulk File.
                Exit Do
            End If

            Try
                ' Hashtable.Add throws ArgumentException on an existing key. The first series with
                ' a given id stays cached, and later copies are only counted. seriesCount includes
                ' the duplicates.
                cachedSeriesInfo.Add(sretid, sinfo)
            Catch
                duplicateSeriesCount += 1
            End Try
            seriesCount += 1
        Loop
        If duplicateSeriesCount > 0 Then DebugBreak()

        duplicateCategoryCount = 0
        Dim seenCategories As New Hashtable
        ' When the series loop stopped on EOF there are no categories to read. Otherwise t holds
        ' the last token ReadSeries read, and the category pass runs.
        If t <> JsonTokenType.JSON_EOF And t <> JsonTokenType.JSON_ERROR Then
            Do
                PeekToken()
                If t = JsonTokenType.JSON_EOF Then Exit Do
                If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
                Dim loc As Long = j.GetPosition()

                cid = -1
                ' NOTE: For bulk category file, last Category is followed by final series after the final ",", rather than the final "]".  So this will fail
                If Not ReadCategory(cid) Then
                    ' We tolerate only end of file here.  Any other error we give up.  We might also want to tolerate final garbage, such as a stray "]" on category list.

                    Exit Do
                End If

                If seenCategories.ContainsKey(cid) Then
                    duplicateCategoryCount += 1
                Else
                    seenCategories.Add(cid, Nothing)
                End If

                ' ReadCategory has already added or updated this entry with location 0, so this
                ' overwrites it with the file position.
                cachedCategoryInfo(cid).location = loc
                categoryCount += 1
            Loop
        End If
        If duplicateCategoryCount > 0 Then DebugBreak()

        ' Success requires the reader to stop at end of file. A category that fails to parse
        ' before EOF makes the scan return False, although the caches stay filled.
        If t <> JsonTokenType.JSON_EOF Then
            DebugBreak()
            Return False
        End If

        Return True
    End Function

    ' Fetch a series by Id in Bulk file.  This uses the file location to restore the file to where the series is.
    ' Call before getting the attributes/obs.
    Function CacheSeriesInBulkFile(id As String, skipSeriesdata As Boolean) As Boolean
        ' Don't save last seen series Id here.  Set that in ReadSeries
        Dim seriesInfo As Object = cachedSeriesInfo(id)
        If seriesInfo IsNot Nothing Then
            ' Info is passed as Nothing, so the cached EiaSeriesInfo isn't rewritten. Only the
            ' attribute and observation buffers are refilled.
            j.Restart(seriesInfo.location)
            Dim rid As String = Nothing
            Dim info As EiaSeriesInfo = Nothing
            If Not ReadSeries(rid, skipSeriesdata, info) Then Return False
        Else
            Return False
        End If
        Return True
    End Function

    ' Return attribute names and values.   Should be called after CacheSeries but before get series observations.
    Sub FetchSeriesAttributesFromCache(ByRef attr As Object)
        ' This needs a successful ReadSeries first, so that seriesAttributeBufferCount is 0 or
        ' more. The array has no element type, so it is Object(,), with the name in column 0 and
        ' the value in column 1.
        Dim seriesAttributes(seriesAttributeBufferCount - 1, 1)       ' Unnamed (Object,Variant) of strings and null strings.
        Dim d As Integer
        For d = 0 To seriesAttributeBufferCount - 1
            seriesAttributes(d, 0) = seriesAttributeBufferNames(d)
            seriesAttributes(d, 1) = seriesAttributeBufferVals(d)
        Next
        attr = seriesAttributes
    End Sub

    ' Get series by Id.  This cache a series from bulk file, then get the attributes (does not get series observations).
    Function ReadSeriesAttributesInBulkFile(id As String, ByRef attr As Object) As Boolean
        ' True skips observations, so the observation buffers are not refilled by this call.
        If CacheSeriesInBulkFile(id, True) Then
            FetchSeriesAttributesFromCache(attr)
            Return True
        End If
        Return False
    End Function

    Sub FetchSeriesFromCache(ByRef attr As Object, ByRef vals As Object, ByRef ids As Object)
        FetchSeriesAttributesFromCache(attr)
        ' With zero observations the upper bound is -1, which gives zero-length arrays. Values are
        ' copied into new arrays, so later reads that reuse the buffers don't change what the
        ' caller holds.
        Dim seriesIds(seriesObsBufferCount - 1) As String           ' As unnamed 1D array of strings
        Dim seriesVals(seriesObsBufferCount - 1) As Double
        Dim d As Integer
        For d = 0 To seriesObsBufferCount - 1
            seriesIds(d) = seriesObsBufferIds(d)
            seriesVals(d) = seriesObsBufferVals(d)
        Next
        ids = seriesIds
        vals = seriesVals
    End Sub

    ' Get series by Id.  This both does a cache and then gets the attributes and obs.
    Function ReadSeriesInBulkFile(id As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) As Boolean
        If CacheSeriesInBulkFile(id, False) Then
            FetchSeriesFromCache(attr, vals, ids)
            Return True
        Else
            Return False
        End If
    End Function

    ' Iteration routine to pass series info to outside after we get it from bulk file.  Typically this just gets names and
    '  descriptions by type of series to make entries.
    Function GetCachedSeriesEnumerator() As IDictionaryEnumerator
        ' The enumerator reads the live cache. Changing the cache while enumerating makes the next
        ' MoveNext throw InvalidOperationException.
        Return cachedSeriesInfo.GetEnumerator()
    End Function

    ' Iteration routine to pass series info to outside after we get it from bulk file.  This way the outside can find
    '   only certain series (for example just enabled agencies)
    Function GetSelectedSeriesEnumerator(ids() As String) As IDictionaryEnumerator
        If ids Is Nothing Then Return Nothing
        Dim ht As Hashtable = New Hashtable()
        For Each id As String In ids
            ' An id listed twice makes Hashtable.Add throw ArgumentException. An id not in the
            ' cache is added with a Nothing value.
            ht.Add(id, cachedSeriesInfo(id))
        Next
        Return ht.GetEnumerator()
    End Function

    ' These routines are for reading a web reply object in series, category, or error.
    Function ReadWebReply() As Boolean
        If Not ReadWebObject() Then Return False

        ' Exactly one top-level object is accepted, and anything after it makes the reply fail.
        ReadToken()
        If t <> JsonTokenType.JSON_EOF Then
            Return False
        End If

        Return True
    End Function

    ' Read the web reply or most run results.  It can be (1) an array of series info or (2) a category info
    Function ReadWebObject() As Boolean

        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        Do
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            ' val is an Object holding the field name, so these are late-bound string comparisons.
            If val = "request" Then
                ' Called api request that caused this.  We ignore it.  But might record param for legal conditions checking.
                j.SkipValue()
            ElseIf val = "series" Then
                ' lastObjectType is set before parsing, so it stays set even when the parse below
                ' fails.
                lastObjectType = val
                If Not ReadSeriesArray() Then Return False
            ElseIf val = "category" Then
                lastObjectType = val
                If Not ReadCategory(lastCategoryId) Then Return False

            ElseIf val = "data" Then
                lastObjectType = "error"
                If Not ReadError(lastErrorMessage) Then Return False
                DebugBreak()
            Else
                j.SkipValue()  ' Do not understand.  Just skip to end.
            End If

        Loop

        Return True
    End Function

    ' In Web Reply, read the error result from which the error message was found
    Function ReadError(ByRef errmsg As String) As Boolean

        ReadToken()               ' Read the error object begin
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        Dim haveMessage As Boolean = False
        Do
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            If val = "error" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                haveMessage = True
                errmsg = val
            Else
                j.SkipValue()  ' Do not understand.  Just skip to end.
            End If

        Loop
        If haveMessage = False Then
            ' No recognizable error reply, so rewind and let outer caller try again with whatever main option is tried next
            ' Unless there is a valid reason why this error happens in routines that handle it, might as well have DEBUG here too.
            j.RewindValue()
            ' The rewind lets a caller try another reading of the same value.
            Return False
        End If

        Return True
    End Function

    ' Read a series array just goes around calling read series to read series at end of array.   Note that there is no end of the
    '   web output, it is just end of array.   Note that a general parser would treat top level as a stream, so the scan would fetch objects until
    '   end of reply. But here there is exactly one object, series or category, so our reply is only that one object (though if error it makes no sense for series.)
    Function ReadSeriesArray() As Boolean
        ReadToken()
        If (t <> JsonTokenType.JSON_ARRAY_BEGIN) Then Return False

        Do
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then
                ReadToken()
                Return True

            Else
                Dim id As String = Nothing
                Dim s As Boolean = False
                Dim sinfo As EiaSeriesInfo = Nothing
                ' Nothing is passed for the info, so series read here are not cached. Only the
                ' last series' attributes and observations stay in the buffers.
                If Not ReadSeries(id, s, sinfo) Then Return False
            End If

        Loop
        Return False
    End Function

    ' Read a series object.
    Function ReadSeries(ByRef id As String, Optional skipSeriesData As Boolean = False, Optional ByRef seriesInfo As EiaSeriesInfo = Nothing) As Boolean
        ReadToken()
        If (t <> JsonTokenType.JSON_OBJECT_BEGIN) Then Return False

        If seriesAttributeBufferSize < 0 Then
            seriesAttributeBufferSize = 50
            ReDim seriesAttributeBufferNames(seriesAttributeBufferSize - 1)
            ReDim seriesAttributeBufferVals(seriesAttributeBufferSize - 1)
        End If
        ' -1 marks the buffers as not holding a complete series until the parse reaches the end.
        seriesAttributeBufferCount = -1

        Dim aindex As Integer = 0
        Dim sawId As Boolean = False
        Dim desc As String = Nothing
        Dim freq As String = Nothing
        Dim start As String = Nothing
        Dim ed As String = Nothing
        Dim updated As Date = Nothing
        Dim stype As String = Nothing
        Dim obsRead As Boolean = False

        Do
            ReadToken()
            If (t = JsonTokenType.JSON_OBJECT_END) Then Exit Do
            If (t <> JsonTokenType.JSON_FIELDNAME) Then Return False

            ' This is checked once per field. Growth doubles the size, and ReDim Preserve keeps
            ' one extra slot, so at 50 the size becomes 100 and each array has 101 slots.
            If aindex >= seriesAttributeBufferSize Then
                seriesAttributeBufferSize *= 2
                ReDim Preserve seriesAttributeBufferNames(seriesAttributeBufferSize)
                ReDim Preserve seriesAttributeBufferVals(seriesAttributeBufferSize)
            End If

            If val = "series_id" Then
                sawId = True
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                id = val
            ElseIf val = "description" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
            ElseIf val = "f" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                freq = val
                ' "4" maps to "W". "HL" and "H" both become freq "H", and stype keeps which one it
                ' was, because only "HL" has its hours shifted by the offset below.
                If freq = "4" Then
                    freq = "W"     ' This changed apparently from "W" to "4".
                ElseIf freq = "HL" Then
                    stype = "HL"
                    freq = "H"
                ElseIf freq = "H" Then
                    stype = "H"
                    freq = "H"
                End If
                seriesAttributeBufferNames(aindex) = "freq"
                seriesAttributeBufferVals(aindex) = freq
                aindex += 1
            ElseIf val = "start" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                start = val
            ElseIf val = "end" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                ed = val
            ElseIf val = "update" Or val = "updated" Or val = "last_updated" Then
                ' This depends on message (at least string too long? or invalid character on request)
                ReadToken() : If t <> JsonTokenType.JSON_STRING Then Return False
                Dim format As IFormatProvider = CultureInfo.InvariantCulture
                Dim fa(2) As String
                fa(0) = "dd-MMM-yy hh.mm.ss tt"
                fa(1) = "yyyy-MM-ddThh:mm:sszzz"
                fa(2) = "yyyy-MM-ddTHH:mm:sszzz"
                ' Date.ParseExact throws FormatException when none of the three formats fit, and
                ' it converts a zzz offset to local time. The attribute keeps the raw string, not
                ' the parsed date. The first two formats use 12-hour hh, so a value like 13:00
                ' without AM/PM only matches the third.
                updated = Date.ParseExact(val, fa, format, DateTimeStyles.None)
                seriesAttributeBufferNames(aindex) = "last_update"
                seriesAttributeBufferVals(aindex) = val
                aindex += 1
            ElseIf val = "name" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                desc = val
                seriesAttributeBufferNames(aindex) = "description"
                seriesAttributeBufferVals(aindex) = val
                aindex += 1
            ElseIf val = "data" Then
                If Not skipSeriesData Then
                    If Not ReadSeriesObservations() Then Return False
                    obsRead = True
                Else
                    j.SkipValue()
                End If
            Else
                ' Ignore
                seriesAttributeBufferNames(aindex) = val
                ' The name slot is always written, but aindex moves only for a scalar value. A
                ' field holding an array or object is dropped, and the next field overwrites its
                ' name. PeekToken loads the value into val without consuming it, and SkipValue
                ' then consumes it.
                PeekToken()
                If t = JsonTokenType.JSON_STRING Or t = JsonTokenType.JSON_NUMBER Or t = JsonTokenType.JSON_BOOL Or t = JsonTokenType.JSON_NULL Then
                    seriesAttributeBufferVals(aindex) = val
                    aindex += 1
                End If
                j.SkipValue()
            End If
        Loop

        ' Without series_id the object is rewound and rejected, and ScanBulkFile relies on this to
        ' stop at the first category.
        If Not sawId Then
            j.RewindValue()
            Return False
        End If
        ' Note that series parent may be ambiguous.  The driver wants a number of things such as "2202,2118,2127" (??).
        '  We don't want here to do that.  We don't really want to pass to the driver what we take in.
        ' What is in here is mostly just what the driver wants, though for now for Code 1, we will set the driver field for all frequencies.
        ' But in the browser, that could cause problems where Series Browser tries to build the same series over again.


        If Len(start) > 0 Then
            ' A monthly "201801" becomes "2018M01", and a quarterly "20183" becomes "2018Q3". An
            ' 8-character value such as "20180613" becomes "2018-06-13". Values that already
            ' contain the M or Q letter are left alone.
            If freq = "M" And InStr(start, "M") <= 0 Then
                start = Left(start, 4) & "M" & Mid(start, 5)
            ElseIf freq = "Q" And InStr(start, "Q") <= 0 Then
                start = Left(start, 4) & "Q" & Right(start, 1)
            ElseIf Len(start) = 8 Then
                start = Left(start, 4) & "-" & Mid(start, 5, 2) & "-" & Right(start, 2)
            ElseIf freq = "H" Then
                Dim ns As String = start
                ' Hourly values use fixed positions. "20180613T05-05" gives "2018-06-13 05:00",
                ' and the characters from position 12 on ("-05") are the offset. For "HL" the
                ' offset is negated and added, so this example becomes "2018-06-13 10:00".
                start = Left(start, 4) & "-" & Mid(start, 5, 2) & "-" & Mid(start, 7, 2) & " " & Mid(start, 10, 2) & ":00"
                If stype.Equals("HL") Then
                    Dim dd As Date = Date.Parse(start)
                    Dim hh As Double = Convert.ToDouble(Mid(ns, 12)) * -1
                    Dim adjdt As Date = dd.AddHours(hh)
                    start = adjdt.ToString("yyyy-MM-dd HH:mm")
                End If
            End If

            seriesAttributeBufferNames(aindex) = "start"
            seriesAttributeBufferVals(aindex) = start
            aindex += 1
        End If
        ' These are the same conversions as for start, and both blocks have to stay matching.
        If Len(ed) > 0 Then
            If freq = "M" And InStr(ed, "M") <= 0 Then
                ed = Left(ed, 4) & "M" & Mid(ed, 5)
            ElseIf freq = "Q" And InStr(ed, "Q") <= 0 Then
                ed = Left(ed, 4) & "Q" & Right(ed, 1)
            ElseIf Len(ed) = 8 Then
                ed = Left(ed, 4) & "-" & Mid(ed, 5, 2) & "-" & Right(ed, 2)
            ElseIf freq = "H" Then
                Dim ned As String = ed
                ed = Left(ed, 4) & "-" & Mid(ed, 5, 2) & "-" & Mid(ed, 7, 2) & " " & Mid(ed, 10, 2) & ":00"
                If stype.Equals("HL") Then
                    Dim dd As Date = Date.Parse(ed)
                    Dim hh As Double = Convert.ToDouble(Mid(ned, 12)) * -1
                    Dim adjdt As Date = dd.AddHours(hh)
                    ed = adjdt.ToString("yyyy-MM-dd HH:mm")
                End If

            End If

            seriesAttributeBufferNames(aindex) = "end"
            seriesAttributeBufferVals(aindex) = ed
            aindex += 1
        End If

        ' Observation ids are reformatted after the loop because "f" may come after "data" in the
        ' object. A monthly id such as "201801" becomes "2018M01", and hourly ids get the same
        ' conversion as start.
        If obsRead AndAlso freq = "M" Then
            For i As Integer = 0 To seriesObsBufferCount - 1
                Dim str As String = seriesObsBufferIds(i)
                seriesObsBufferIds(i) = Left(str, 4) & "M" & Mid(str, 5)
            Next
        ElseIf obsRead AndAlso (freq = "H" OrElse freq = "HL") Then
            For i As Integer = 0 To seriesObsBufferCount - 1
                Dim str As String = seriesObsBufferIds(i)
                Dim nstr As String = Left(str, 4) & "-" & Mid(str, 5, 2) & "-" & Mid(str, 7, 2) & " " & Mid(str, 10, 2) & ":00"
                If stype.Equals("HL") Then
                    Dim dd As Date = Date.Parse(nstr)
                    Dim hh As Double = Convert.ToDouble(Mid(str, 12)) * -1
                    Dim adjdt As Date = dd.AddHours(hh)
                    Dim anstr As String = adjdt.ToString("yyyy-MM-dd HH:mm")
                    seriesObsBufferIds(i) = anstr
                Else
                    seriesObsBufferIds(i) = nstr
                End If
            Next
        End If

        ' Transfer to Series info object, if not ignoring it.  Don't bother yet to clear/rewind since caller discards it, but will be an issue once we do
        '  separate filters for categories
        If seriesInfo IsNot Nothing Then
            seriesInfo.description = desc
            seriesInfo.freq = freq
            seriesInfo.startText = start
            seriesInfo.endText = ed
            seriesInfo.lastUpdate = updated
        End If

        ' This is set last, so the count stays -1 whenever a step above returns False.
        seriesAttributeBufferCount = aindex
        Return True
    End Function

    ' This version reads all the data.  (But we don't yet cache the contents, just read it past for Category Scan).
    Function ReadSeriesObservations() As Boolean
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        If seriesObsBufferSize < 0 Then
            seriesObsBufferSize = 1000
            ReDim seriesObsBufferIds(seriesObsBufferSize - 1)
            ReDim seriesObsBufferVals(seriesObsBufferSize - 1)
        End If
        ' -1 marks the observation buffers as incomplete until the closing bracket is reached.
        seriesObsBufferCount = -1

        Dim obsindex As Integer = 0
        Do
            ReadToken()
            If t = JsonTokenType.JSON_ARRAY_END Then Exit Do
            ' Each observation is a two-element array of a period string and a value.
            If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

            If obsindex >= seriesObsBufferSize Then
                seriesObsBufferSize *= 2
                ReDim Preserve seriesObsBufferIds(seriesObsBufferSize)
                ReDim Preserve seriesObsBufferVals(seriesObsBufferSize)
            End If

            ReadToken() : If t <> JsonTokenType.JSON_STRING Then Return False
            seriesObsBufferIds(obsindex) = val

            ReadToken()
            ' Assigning the Object converts it to Double, so a Boolean True becomes -1 and False
            ' becomes 0. String and null values become NaN.
            If t = JsonTokenType.JSON_NUMBER Then
                seriesObsBufferVals(obsindex) = val
            ElseIf t = JsonTokenType.JSON_BOOL Then
                seriesObsBufferVals(obsindex) = val
            ElseIf t = JsonTokenType.JSON_STRING Then
                seriesObsBufferVals(obsindex) = Double.NaN
            ElseIf t = JsonTokenType.JSON_NULL Then
                seriesObsBufferVals(obsindex) = Double.NaN
            Else
                Return False
            End If

            ReadToken() : If t <> JsonTokenType.JSON_ARRAY_END Then Return False
            obsindex += 1
        Loop

        seriesObsBufferCount = obsindex
        Return True
    End Function

    ' Read a category object.   We process one at a time so we can get ids and parents.
    Function ReadCategory(ByRef categoryId As Integer) As Boolean

        ReadToken()                         ' Read the category object begin
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        Dim haveCategoryId As Boolean = False
        Dim parentId As Integer = -1
        Dim desc As String = Nothing
        Dim note As String = Nothing
        Do
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            If val = "category_id" Then
                haveCategoryId = True
                ReadToken()
                If t <> JsonTokenType.JSON_STRING And t <> JsonTokenType.JSON_NUMBER Then Return False
                ' A string id is converted to Integer here, and a non-numeric string throws
                ' InvalidCastException. Child arrays read before this field are linked to whatever
                ' categoryId held on entry, so category_id has to come before childcategories and
                ' childseries.
                categoryId = val
            ElseIf val = "parent_category_id" Then
                ReadToken()
                ' Category 2202 has parent 24.   But 2118 has parent_category_id as ["35","2146"] which goes against spec, so ignore.   Only accept string or number.
                If t = JsonTokenType.JSON_STRING Or t = JsonTokenType.JSON_NUMBER Then
                    parentId = val
                ElseIf t = JsonTokenType.JSON_NULL Then
                    parentId = -1
                Else
                    Return False
                End If
            ElseIf val = "name" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                desc = val
            ElseIf val = "notes" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                note = val
            ElseIf val = "childcategories" Then
                If Not ReadChildCategoriesArray(categoryId) Then Return False
            ElseIf val = "childseries" Then
                If Not ReadChildSeriesArray(categoryId) Then Return False
            Else
                ' Ignore
                j.SkipValue()
            End If
        Loop

        If haveCategoryId Then
            Dim ppinfo As EiaCategoryInfo = cachedCategoryInfo(categoryId)
            ' Keys are boxed Integer values, so a lookup with a String of the same digits finds
            ' nothing. A new entry gets location 0, which GetCategoryState reports as expandable.
            If ppinfo Is Nothing Then
                ppinfo = New EiaCategoryInfo
                ppinfo.location = 0
                ppinfo.parent = parentId
                ppinfo.description = desc
                ppinfo.notes = note
                cachedCategoryInfo.Add(categoryId, ppinfo)
            Else
                ppinfo.notes = note
                If ppinfo.location < 0 Then ppinfo.location = 0
                If parentId <> ppinfo.parent Or desc <> ppinfo.description Then
                    DebugBreak()
                End If
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ' Subroutine of ReadCategory for child categories, not to be confused with child series
    Function ReadChildCategoriesArray(parentId As Integer) As Boolean
        ReadToken()
        If (t <> JsonTokenType.JSON_ARRAY_BEGIN) Then Return False

        Dim catCount As Integer = 0
        Do
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then
                ReadToken()
                Exit Do

            Else
                Dim cid As Integer = -1
                Dim cdesc As String = Nothing
                Dim cinfo As Object = Nothing
                If Not ReadChildCategory(cid, cdesc) Then Return False

                cinfo = cachedCategoryInfo(cid)
                ' Existing entries are left as they are. Location isn't set here; ScanBulkFile
                ' sets it when the child's own object is read.
                If cinfo Is Nothing Then
                    cinfo = New EiaCategoryInfo
                    cinfo.parent = parentId           ' Even though child list should also be specified in the child
                    cinfo.description = cdesc         ' Sometimes children are listed only in parent to be created
                    cachedCategoryInfo.Add(cid, cinfo)      ' Add location later when or if the child is later read as a parent
                End If
                catCount += 1
            End If
        Loop
        Return True
    End Function

    Private Function ReadChildCategory(ByRef childId As Integer, ByRef childDescription As String) As Boolean
        ReadToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        Do
            ReadToken()
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Return False

            If val = "category_id" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING And t <> JsonTokenType.JSON_NUMBER Then Return False
                childId = val
            ElseIf val = "name" Then
                ReadToken()
                If t <> JsonTokenType.JSON_STRING Then Return False
                childDescription = val
            Else
                j.SkipValue()
            End If
        Loop
        Return True
    End Function

    Private Function ReadChildSeriesArray(Optional parentId As Integer = -999) As Boolean
        ReadToken()
        If t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return False

        Dim catCount As Integer = 0
        Do
            PeekToken()
            If t = JsonTokenType.JSON_ARRAY_END Then
                ReadToken()
                Exit Do
            ElseIf t = JsonTokenType.JSON_STRING Then
                ReadToken()
                ' The default -999 and -1 are both negative, so ids are linked only when a real
                ' parent id is given. Ids not yet in the cache are skipped.
                If parentId >= 0 Then
                    Dim sinfo As Object = cachedSeriesInfo(val)
                    If sinfo IsNot Nothing Then
                        sinfo.parent = parentId
                    Else
                        ' In this case we could have the same series twice as children of the same parent, with a possible skipped value.
                        ' Else the parent child lists might be on two different thousand series blocks and we could miss.
                        DebugBreak()
                    End If
                End If
            ElseIf t = JsonTokenType.JSON_OBJECT_BEGIN Then
                Dim sretid As String = Nothing
                Dim sinfo As New EiaSeriesInfo
                If Not ReadSeries(sretid, True, sinfo) Then Return False

                ' The series read here skips observations. An existing cache entry only gets its
                ' parent set, otherwise the new entry is cached; in both cases the parent is set
                ' even when parentId is negative.
                Dim sinfo2 As Object = cachedSeriesInfo(sretid)
                If sinfo2 IsNot Nothing Then
                    sinfo2.parent = parentId
                Else
                    sinfo.parent = parentId
                    cachedSeriesInfo.Add(sretid, sinfo)
                End If
            Else
                Return False
            End If
            catCount += 1
        Loop
        Return True
    End Function

    ' ===================================================================================================================
    ' GET CACHED INFO
    ' ===================================================================================================================

    ' Get/return the root category.  We can also find this in the manifest before we download.
    Function GetRootCategory() As Integer
        Dim i As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator()
        Dim root As Integer = -1
        Dim info As EiaCategoryInfo = Nothing

        ' Each category is walked up until its parent id isn't cached, and the last id reached is
        ' a root. For example, 2202 with parent 24, and 24 with parent -1 not cached, gives 24.
        ' When there are several roots the last one enumerated wins, and an empty cache returns
        ' -1.
        While (i.MoveNext())
            Dim id, cid As Integer
            cid = i.Key
            info = i.Value
            Do
                id = cid
                cid = info.parent
                info = cachedCategoryInfo(cid)
            Loop While info IsNot Nothing
            If root >= 0 And id <> root Then     ' Can happen if two different singleton items just have same parent but both missing
                DebugBreak()
            End If
            root = id
        End While

        Return root
    End Function

    ' For a category, find out whether it is just a string to load or can be expanded.
    ' -1 - Not found, 0 - string to load, 1 - can be expanded
    Function GetCategoryState(categoryid As Integer) As Integer
        Dim catInfo As Object
        catInfo = cachedCategoryInfo(categoryid)
        If catInfo IsNot Nothing Then
            If catInfo.location >= 0 Then
                Return 1
            Else
                Return 0
            End If
        End If
        Return -1
    End Function

    ' Get a category description by id.
    Function GetCategoryDescription(categoryId As Integer) As String
        Dim catInfo As Object
        catInfo = cachedCategoryInfo(categoryId)
        If catInfo IsNot Nothing Then
            Return catInfo.description
        End If
        Return Nothing
    End Function

    ' Return full category info for a category id.  All this information is cached when we scan or load the file.
    ' Note that we are passing back arrays of all the string parameters to the driver category information.  If none exist, we pass back an array of length zero
    Function GetCategoryInfo(categoryid As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String,
                             ByRef childIds() As Integer, ByRef childDescriptions() As String,
                             ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Boolean
        Dim parentInfo As EiaCategoryInfo = cachedCategoryInfo(categoryid)   ' Look at parent information
        If parentInfo IsNot Nothing Then
            parentId = parentInfo.parent
            description = parentInfo.description
            Dim coll As ArrayList = New ArrayList
            Dim ci As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator()  ' Look up, by scanning, any child categories of this category

            ' Children are found by scanning every cached category, so each call is linear in the
            ' cache size. With no children the ReDim bound is -1 and the arrays have zero length.
            While (ci.MoveNext())
                parentInfo = ci.Value    ' We could test these values with and without having an active location, placeholder records can't contain children
                If parentInfo.parent = categoryid Then
                    coll.Add(ci.Key)
                End If
            End While
            Dim nc As Integer = coll.Count           ' Dimension additional variables, and load values into additional optional parameters of the function
            ReDim childIds(nc - 1)
            ReDim childDescriptions(nc - 1)
            nc = 0
            For Each id In coll                      ' Get names of child categories of this category
                childIds(nc) = id
                parentInfo = cachedCategoryInfo(id)
                childDescriptions(nc) = parentInfo.description
                nc += 1
            Next
            Dim si As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()
            Dim sInfo As EiaSeriesInfo = Nothing
            coll = New ArrayList

            ' The same scan is done over series. Series cached without a name give a Nothing
            ' description.
            While (si.MoveNext())
                sInfo = si.Value
                If sInfo.parent = categoryid Then
                    coll.Add(si.Key)
                End If
            End While
            Dim nc2 As Integer = coll.Count           ' Dimension additional variables, and load values into additional optional parameters of the function
            ReDim childSeriesNames(nc2 - 1)
            ReDim childSeriesDescriptions(nc2 - 1)
            nc = 0

            For Each id In coll                      ' Get names of child series of this category
                childSeriesNames(nc) = id
                sInfo = cachedSeriesInfo(id)
                childSeriesDescriptions(nc) = sInfo.description
                nc += 1
            Next
            categoryPath = GetCategoryPath(categoryid)
            Return True
        Else
            Return False
        End If
    End Function

    Function GetCategoryPath(categoryId As Integer, Optional delim As String = " > ") As String
        Dim path As String = Nothing
        Dim catPart As EiaCategoryInfo = cachedCategoryInfo(categoryId)

        ' This walks up to the top ancestor, putting each parent in front, so "A > B > C" ends
        ' with the requested category. An unknown id returns Nothing.
        Do While catPart IsNot Nothing
            If path Is Nothing Then
                path = catPart.description
            Else
                path = catPart.description & delim & path
            End If
            catPart = cachedCategoryInfo(catPart.parent)
        Loop

        Return path
    End Function

    Sub GetCachedObjectCounts(ByRef seriesCount As Integer, ByRef categoryCount As Integer)
        seriesCount = cachedSeriesInfo.Count()
        categoryCount = cachedCategoryInfo.Count()
    End Sub

    ' Read in manifest and extract from the dataset the forms for that category.  Also extract forms for the root category.
    ' Example of manifest:
    '
    '{
    '	"dataset": [
    '	{
    '		"identifier": "2202",
    '		"title": "Crude Oil Production",
    '		"accessURL": "https:\/\/api.eia.gov\/series?series_id=PET.N9070US2.A",
    '		"modified": "2018-06-13T11:12:14-05:00",
    '		"format": "Excel, XML, or JSON",
    '		"PrimaryITISCode": "N/A",
    '		"accessLevel": "public",
    '		"accrualPeriodicity": "R/P1W",

    ' So, search by skipping strings for dataset.  Then when found, object begin, get array of string/object values until object end.  Then for each object begin,
    '  fieldname, if fieldname is category_id, read the string/number and compare it to search parameter and check that it matches.  Else skip value, get next field until object end.
    Function ReadManifest(searchCategoryId As Integer, ByRef searchDatasetUrl As String, ByRef searchDatasetModified As Date) As Boolean

        searchDatasetUrl = Nothing
        PeekToken()
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
        If Not j.SkipToField("dataset") Then Return False

        ReadToken()
        ' Here "dataset" has to be an object keyed by identifier, with each value an object of
        ' fields.
        If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False

        Do
            ' The identifier field is not the category id, or it is, but there is also a category id field of the same name which we want
            ReadToken()                                 ' Read identifier here
            If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
            If t <> JsonTokenType.JSON_FIELDNAME Then Exit Do
            Dim identifier As Object = val
            ReadToken()                                 ' Read identifier begin object
            If t <> JsonTokenType.JSON_OBJECT_BEGIN Then Return False
            Dim catidStr As String = -1
            Dim url As String = Nothing
            Dim modified As Date

            Do
                ReadToken()                             ' Reading fields of category here
                If t = JsonTokenType.JSON_OBJECT_END Then Exit Do
                If t <> JsonTokenType.JSON_FIELDNAME Then Exit Do

                If val = "category_id" Then
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Exit Do
                    catidStr = val

                ElseIf val = "accessURL" Then
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Exit Do
                    url = val

                ElseIf val = "modified" Then
                    ReadToken()
                    If t <> JsonTokenType.JSON_STRING Then Exit Do
                    modified = val
                Else
                    ' Other stuff is covered in read search or calendar
                    j.SkipValue()
                End If
            Loop

            ' catidStr starts as "-1" and is compared late-bound with the Integer search id. When
            ' several entries match, the last one wins.
            If catidStr = searchCategoryId Then
                searchDatasetUrl = url
                searchDatasetModified = modified
            End If
        Loop

        ' This is True only when a matching entry had a non-empty accessURL.
        Return (Len(searchDatasetUrl) > 0)
    End Function

    ' ===================================================================================================================
    ' ADD CATEGORY (SEARCH BY KEYWORD)
    ' ===================================================================================================================

    Function AddSearchCategory() As Boolean
        ' Key -2 is the keyword-search node. Its parent -1 is never cached, so it sits at top
        ' level beside the bulk-file root and can be what GetRootCategory reports. It is added
        ' only once, until ScanBulkFile clears the cache.
        Dim catinfo As EiaCategoryInfo = cachedCategoryInfo(-2)
        If catinfo Is Nothing Then
            catinfo = New EiaCategoryInfo
            catinfo.location = 0
            catinfo.parent = -1
            catinfo.description = "Search By"
            catinfo.notes = ""

            cachedCategoryInfo.Add(-2, catinfo)          ' Insert it or replace with a query, all used items are below
            Dim coll As ArrayList = New ArrayList        ' So here we don't need to insert each child in the reply

            Dim i As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator()
            While (i.MoveNext())
                catinfo = i.Value
                If catinfo.parent = -2 Then
                    coll.Add(i.Key)
                End If
            End While

        End If
        Return True
    End Function

    ' Parse a search reply that follows initial JSON format as of 2018 in the file parser.cl under test.
    ' We mostly just extract the series id and elements of the name field.   No subtitle or truncation notice.
    ' But truncation message can be obtained from the reply size.
    Function ParseSeriesByKeywordSearch(content As Byte(), rowsperpage As Integer, ByRef totalpages As Integer, ByRef totalResults As Integer) As Hashtable
        Dim rv As New Hashtable ' to hold id -> title or truncated version of combine title elements

        ' Any exception ends parsing and returns the entries collected so far. totalpages and
        ' totalResults may keep the values the caller passed.
        Try
            Dim jsonContent As JObject
            ' The reply is decoded as UTF-8.
            jsonContent = Newtonsoft.Json.Linq.JObject.Parse(Encoding.UTF8.GetString(content))
            Dim retrieved As JToken = jsonContent("response")("numFound")
            Dim series As JToken = jsonContent("response")("docs")

            Dim retrievedNum As Integer = Convert.ToInt32(retrieved.ToString())
            totalResults = retrievedNum

            ' Both branches give the number of pages. With 20 rows per page, 45 results make 3
            ' pages, 40 results 2, and zero results 0. A rowsperpage of 0 throws
            ' DivideByZeroException, which is caught below.
            If retrievedNum Mod rowsperpage > 0 Then
                totalpages = (retrievedNum \ rowsperpage) + 1
            Else
                totalpages = retrievedNum / rowsperpage
            End If

            If series.Type = JTokenType.Array Then

                For Each docs As JToken In series
                    Dim seriesID As String = docs("series_id").ToString()
                    Dim tempVal As String = ""
                    Dim nameField As JToken = docs("name")

                    'Get name/description field from json and assign seriesID as hashtable key and desc as value
                    If nameField.Type = JTokenType.Array Then
                        ' Each name part is followed by a space, so the text ends with one. A name
                        ' that isn't an array leaves the text empty.
                        For Each eleDesc As String In nameField
                            tempVal += eleDesc + " "
                        Next
                    End If
                    ' The first occurrence of an id wins, both here and in the cache. A series
                    ' that is already cached is not updated, and search entries get no location or
                    ' parent.
                    If Not rv.ContainsKey(seriesID) Then
                        rv.Add(seriesID, tempVal)
                    End If

                    'Add Series to SeriesInfo
                    Dim seriesData As New EiaSeriesInfo
                    seriesData.description = tempVal
                    If Not cachedSeriesInfo.ContainsKey(seriesID) Then
                        cachedSeriesInfo.Add(seriesID, seriesData)
                    End If

                Next

            End If

        Catch ex As Exception
            ex.Message.ToString()
        End Try

        Return rv
    End Function ' End of parse search reply

End Class
