' Parses JSON replies into per-instance caches of series and categories and into shared tag
' tables, and hands the cached data back as arrays and enumerators. Each reply reader decodes the
' bytes as UTF-8, parses them with Newtonsoft JObject and walks one top-level array such as
' "seriess", "categories" or "tags". Series and category entries each carry a parent category id
' and a location; the state getters report 1 for a location of zero or more and 0 for a negative
' one, and when a cached entry moves to a new parent, the old parent's location is set to -1.
' ReadSeries and ReadSeriesObservationsArray refill reusable attribute and observation buffers
' that ReadSeriesFromCache copies out, so a read must come before each copy. Sources and releases
' share the category table under ids offset by 100000000 and 200000000.
Imports Newtonsoft.Json.Linq
Imports System.Text
Imports System.Collections
Imports System.Text.Encoding
Imports Microsoft.VisualBasic

Public Class FredParser_v2

  Public lastErrorMessage As String = Nothing

  Private cachedSeriesId As String = Nothing

  ''' <summary>
  ''' Parallel name/value arrays that ReadSeries refills for each series. The size stays -1 until
  ''' the first call allocates 50 slots. The count is -1 while a series is being read and becomes
  ''' the number of attributes only when ReadSeries succeeds.
  ''' </summary>
  Private seriesAttributeBufferSize As Integer = -1
  Private seriesAttributeBufferNames() As String
  Private seriesAttributeBufferVals() As Object
  Private seriesAttributeBufferCount As Integer = -1

  ''' <summary>
  ''' Parallel date/value arrays filled by ReadSeriesObservationsArray. They are first allocated
  ''' with 1000 slots and doubled as needed, and the count follows the same -1-while-filling rule as
  ''' the attribute buffer.
  ''' </summary>
  Private seriesObsBufferSize As Integer = -1
  Private seriesObsBufferIds() As String = Nothing
  Private seriesObsBufferVals() As Double = Nothing
  Private seriesObsBufferCount As Integer = -1

  Public lastCategoryId As Integer

  ''' <summary>
  ''' The category table is keyed by Integer id and also holds sources and releases under offset
  ''' ids; the series table is keyed by the series id string. Both are created in the constructor,
  ''' and a lookup of an absent key returns Nothing rather than throwing.
  ''' </summary>
  Private cachedCategoryInfo As Hashtable = Nothing
  Private cachedSeriesInfo As Hashtable = Nothing

  ''' <summary>
  ''' Empty hook that GetRootCategory calls when two categories climb to different roots; calling it
  ''' has no effect.
  ''' </summary>
  Public Sub DebugBreak()
  End Sub

  Public Sub New()
    MyBase.New()
    cachedSeriesInfo = New Hashtable
    cachedCategoryInfo = New Hashtable
  End Sub

  ''' <summary>
  ''' Copies the current attribute buffer into a new count-by-2 array, with names in column 0 and
  ''' values in column 1. It reflects whichever series ReadSeries handled last, so it must follow a
  ''' successful ReadSeries.
  ''' </summary>
  Public Sub ReadSeriesAttributesFromCache(ByRef attr As Object)

    attr = New Object(seriesAttributeBufferCount - 1, 1) {}

    For a As Integer = 0 To seriesAttributeBufferCount - 1
      attr(a, 0) = seriesAttributeBufferNames(a)
      attr(a, 1) = seriesAttributeBufferVals(a)
    Next

  End Sub

  ''' <summary>
  ''' Returns the attributes plus fresh copies of the observation dates and values; ids(a) and
  ''' vals(a) describe the same observation, in reply order.
  ''' </summary>
  Public Sub ReadSeriesFromCache(ByRef attr As Object, ByRef vals As Object, ByRef ids As Object)

    ReadSeriesAttributesFromCache(attr)

    ids = New String(seriesObsBufferCount - 1) {}
    vals = New Double(seriesObsBufferCount - 1) {}

    For a As Integer = 0 To seriesObsBufferCount - 1
      ids(a) = seriesObsBufferIds(a)
      vals(a) = seriesObsBufferVals(a)
    Next

  End Sub

  ''' <summary>
  ''' Enumerates every cached series; namePattern is not consulted.
  ''' </summary>
  Public Function GetCachedSeriesEnumerator(Optional namePattern As String = Nothing) As IDictionaryEnumerator
    Return cachedSeriesInfo.GetEnumerator()
  End Function

  ''' <summary>
  ''' Builds a new Hashtable holding the series whose parent equals category, so the returned
  ''' enumeration is a snapshot of membership that later cache additions do not disturb.
  ''' </summary>
  Public Function GetChildSeriesEnumerator(category As Integer) As IDictionaryEnumerator
    Dim enumerator As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()
    Dim selectedInfo As New Hashtable

    Dim id As String
    Dim sinfo As FredSeriesInfo
    While enumerator.MoveNext()
      sinfo = enumerator.Value
      If sinfo.parent = category Then
        id = CType(enumerator.Key, String)
        selectedInfo.Add(id, sinfo)
      End If
    End While
    Return selectedInfo.GetEnumerator()
  End Function

  ''' <summary>
  ''' Looks up each id in the series cache, and an id that is not cached is added with a Nothing
  ''' value. The ids must be distinct because Hashtable.Add rejects a repeated key. A Nothing array
  ''' gives Nothing, not an empty enumerator.
  ''' </summary>
  Public Function GetSelectedSeriesEnumerator(ids() As String) As IDictionaryEnumerator
    If ids IsNot Nothing Then
      Dim selection As New Hashtable()
      For Each id As String In ids
        selection.Add(id, cachedSeriesInfo(id))
      Next
      Return selection.GetEnumerator()
    Else
      Return Nothing
    End If
  End Function


  ''' <summary>
  ''' Reads error_code and error_message from an error reply. Any parse or conversion failure is
  ''' swallowed, which leaves the ByRef arguments as they were or only partly set, and the result is
  ''' True in every case.
  ''' </summary>
  Public Function ReadErrorReply(content() As Byte, ByRef errorCode As Integer, ByRef errorMessage As String) As Boolean
    Try
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      errorCode = obj.Item("error_code")
      errorMessage = obj.Item("error_message")
    Catch ex As Exception
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Reports -1 for an unknown series, 1 when its location is zero or more, and 0 when it is
  ''' negative. ReadSeries sets location to the series' position in its reply.
  ''' </summary>
  Public Function GetSeriesState(seriesId As String) As Integer
    Dim sinfo As Object = cachedSeriesInfo(seriesId)
    If sinfo IsNot Nothing Then
      If sinfo.location >= 0 Then
        Return 1
      Else
        Return 0
      End If
    Else
      Return -1
    End If
  End Function

  ''' <summary>
  ''' The result is True only when the reply has a "seriess" array, which is then passed to
  ''' ReadSeriesArray; that call's own result is not used. A missing key leaves arr as Nothing, so
  ''' the Type access throws and the result is False.
  ''' </summary>
  Public Function ReadSeriesAttributesReply(content() As Byte) As Boolean

    Dim rc As Boolean = False

    Try
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      Dim arr As JToken = obj.Item("seriess")
      If arr.Type = JTokenType.Array Then
        rc = True
        ReadSeriesArray(arr)
      End If
    Catch ex As Exception
      Return False
    End Try

    Return rc

  End Function

  ''' <summary>
  ''' Parses each series element in order, passing its index as the position. The parsed info
  ''' objects are discarded, so the lasting effect is the attribute buffer, which holds the last
  ''' series read. The first element ReadSeries rejects ends the loop with False.
  ''' </summary>
  Public Function ReadSeriesArray(seriessJArray As JToken) As Boolean

    Try

      Dim pos As Integer = 0

      For Each seriessJToken As JToken In seriessJArray

        Dim id As String = Nothing
        Dim sinfo As New FredSeriesInfo
        If Not ReadSeries(seriessJToken, pos, id, True, sinfo) Then
          Return False
        End If

        pos += 1

      Next

    Catch ex As Exception
      Return False
    End Try

    Return True

  End Function

  ''' <summary>
  ''' Parses each element and merges it into the series cache. A new id is stored with parentId as
  ''' its parent. An existing entry keeps its object but takes the new location, and it is
  ''' reparented only when parentId is non-negative and differs from its current parent.
  ''' </summary>
  Public Function ReadSeriesArray(seriessJArray As JToken, Optional parentId As Integer = -1) As Boolean

    Try

      Dim pos As Integer = 0

      For Each seriessJToken As JToken In seriessJArray

        Dim id As String = Nothing
        Dim sinfo As New FredSeriesInfo
        If Not ReadSeries(seriessJToken, pos, id, True, sinfo) Then
          Return False
        End If

        ' Example: a series already cached under category 7 that arrives with parentId 9 sets
        ' category 7's location to -1 and is reparented to 9. If it arrives with parentId -1
        ' instead, it keeps parent 7 and only its location changes.
        Dim csinfo As Object = cachedSeriesInfo(id)
        If csinfo Is Nothing Then
          sinfo.parent = parentId
          cachedSeriesInfo.Add(id, sinfo)
        Else
          If parentId >= 0 Then
            If csinfo.parent <> parentId Then
              SetCategoryState(csinfo.parent, -1)
              csinfo.parent = parentId
            End If
          End If
          csinfo.location = sinfo.location
        End If

        pos += 1

      Next

    Catch ex As Exception
      Return False
    End Try

    Return True

  End Function

  ''' <summary>
  ''' Turns one series JSON object into the shared attribute buffer and, when seriesInfo is given,
  ''' into that object's fields; pos becomes the series' location. It returns False when the object
  ''' has no id or when reading its observations fails, and the attribute count then stays -1.
  ''' </summary>
  Public Function ReadSeries(seriessJToken As JToken, pos As Integer, ByRef id As String, Optional skipSeriesData As Boolean = False, Optional ByRef seriesInfo As FredSeriesInfo = Nothing) As Boolean

    Dim location As Integer = pos

    If seriesAttributeBufferSize < 0 Then
      seriesAttributeBufferSize = 50
      ReDim seriesAttributeBufferNames(seriesAttributeBufferSize - 1)
      ReDim seriesAttributeBufferVals(seriesAttributeBufferSize - 1)
    End If

    ' Marks the buffer as not yet valid; only the final step publishes acnt.
    seriesAttributeBufferCount = -1

    Dim acnt As Integer = 0

    Dim seriesKeySpecified As Boolean = False

    Dim name As String = Nothing
    Dim freq As String = Nothing
    Dim startText As String = Nothing
    Dim endText As String = Nothing
    Dim lastUpdate As DateTime = Nothing
    Dim freqShort As String = Nothing
    Dim saShort As String = Nothing
    Dim unitsShort As String = Nothing

    If acnt >= seriesAttributeBufferSize Then
      seriesAttributeBufferSize *= 2
      ReDim Preserve seriesAttributeBufferNames(seriesAttributeBufferSize)
      ReDim Preserve seriesAttributeBufferVals(seriesAttributeBufferSize)
    End If

    ' The id is checked only after observations are read, so a series without an id can still
    ' refill the observation buffer before False is returned.
    id = seriessJToken.Item("id")
    If id IsNot Nothing Then seriesKeySpecified = True

    ' The raw frequency text is kept for the "frequency" attribute while freq is normalised below.
    Dim srcFreq As String = seriessJToken.Item("frequency")

    freq = seriessJToken.Item("frequency")
    ' "Bi-Weekly" is 9 characters, so Mid(freq, 10) keeps the rest: "Bi-Weekly, Ending Monday"
    ' becomes "biweekly, Ending Monday" before the suffix handling. Five-year and "Not Applicable"
    ' frequencies leave freq as Nothing, so no "freq" attribute is written.
    If Left(freq, 9) = "Bi-Weekly" Then
      freq = "biweekly" & Mid(freq, 10)
    ElseIf Left(freq, 6) = "5 Year" Then
      freq = Nothing
    ElseIf freq = "Not Applicable" Then
      freq = Nothing
    End If

    If freq IsNot Nothing Then
      Dim markerPos As Integer = freq.IndexOf(", Ending ")
      If markerPos >= 0 Then
        ' ", Ending " is 9 characters and Mid is 1-based, so markerPos + 10 starts just after it.
        ' "Weekly, Ending Friday" gives "Weekly(Friday)".
        freq = Left(freq, markerPos) & "(" & Mid(freq, markerPos + 10) & ")"
      Else
        ' A "-Years" form keeps what precedes the hyphen: "3-Years" gives Left("3-Years", 1) &
        ' "Year" = "3Year".
        markerPos = freq.IndexOf("-Years")
        If markerPos >= 0 Then
          freq = Left(freq, markerPos) & "Year"
        Else
          ' A period-end or period-start suffix is cut off and recorded as a convert_hilo
          ' attribute placed before "frequency". "Monthly, End of Period" gives freq "Monthly" and
          ' convert_hilo "last", while ", Beg. of Period" gives "first". The checks run in order
          ' and stop at the first match.
          Dim hilo As String = Nothing
          Dim detectHilo As Boolean = False
          markerPos = freq.IndexOf(", End of Period")
          If markerPos >= 0 Then hilo = "last" : detectHilo = True
          If Not detectHilo Then markerPos = freq.IndexOf(", End of Month") : If markerPos >= 0 Then hilo = "last" : detectHilo = True
          If Not detectHilo Then markerPos = freq.IndexOf(", Beg. of Period") : If markerPos >= 0 Then hilo = "first" : detectHilo = True
          If Len(hilo) > 0 Then
            seriesAttributeBufferNames(acnt) = "convert_hilo"
            seriesAttributeBufferVals(acnt) = hilo
            acnt += 1
            freq = Left(freq, markerPos)
          Else
            ' Any other suffix is dropped at the first comma, so "Daily, 7-Day" becomes "Daily".
            markerPos = freq.IndexOf(",")
            If markerPos >= 0 Then freq = Left(freq, markerPos)
          End If
        End If
      End If
    End If

    seriesAttributeBufferNames(acnt) = "frequency"
    seriesAttributeBufferVals(acnt) = srcFreq
    acnt += 1

    If Len(freq) > 0 Then
      seriesAttributeBufferNames(acnt) = "freq"
      seriesAttributeBufferVals(acnt) = freq
      acnt += 1
    End If

    freqShort = seriessJToken.Item("frequency_short")
    saShort = seriessJToken.Item("seasonal_adjustment_short")

    startText = seriessJToken.Item("observation_start")
    endText = seriessJToken.Item("observation_end")
    ' last_updated goes through the JToken-to-DateTime conversion and is stored in the buffer as a
    ' DateTime value.
    lastUpdate = seriessJToken.Item("last_updated")

    seriesAttributeBufferNames(acnt) = "last_update"
    seriesAttributeBufferVals(acnt) = lastUpdate
    acnt += 1

    unitsShort = seriessJToken.Item("units_short")
    ' Units text starting with "Index" collapses to "Index". Otherwise " Chn. " is removed and one
    ' space is kept. In "Bil. of Chn. 2012 $" the marker starts at 0-based 7, so Left gives "Bil.
    ' of", Mid from 1-based 13 gives " 2012 $", and the result is "Bil. of 2012 $".
    If Left(unitsShort, 5) = "Index" Then
      unitsShort = "Index"
    Else
      Dim chainedPos As Integer = unitsShort.IndexOf(" Chn. ")
      If chainedPos >= 0 Then
        unitsShort = Left(unitsShort, chainedPos) & Mid(unitsShort, chainedPos + 6)
      End If
    End If

    name = seriessJToken.Item("title")
    seriesAttributeBufferNames(acnt) = "description" : seriesAttributeBufferVals(acnt) = name : acnt += 1

    ' These values are assigned as JToken objects rather than converted strings, because the
    ' buffer is typed Object; a missing key stores Nothing.
    seriesAttributeBufferNames(acnt) = "remarks" : seriesAttributeBufferVals(acnt) = seriessJToken.Item("notes") : acnt += 1
    seriesAttributeBufferNames(acnt) = "remarks2" : seriesAttributeBufferVals(acnt) = seriessJToken.Item("remarks") : acnt += 1
    seriesAttributeBufferNames(acnt) = "Seasonally Adjusted" : seriesAttributeBufferVals(acnt) = seriessJToken.Item("seasonal_adjustment") : acnt += 1
    seriesAttributeBufferNames(acnt) = "Popularity" : seriesAttributeBufferVals(acnt) = seriessJToken.Item("popularity") : acnt += 1
    seriesAttributeBufferNames(acnt) = "Group Popularity" : seriesAttributeBufferVals(acnt) = seriessJToken.Item("group_popularity") : acnt += 1

    ' Observations embedded in the series object fill the observation buffer only when
    ' skipSeriesData is False. Both ReadSeriesArray overloads pass True, so they never do.
    Dim obsArray As JToken = seriessJToken.Item("observations")

    If obsArray IsNot Nothing AndAlso obsArray.Type = JTokenType.Array Then
      If Not skipSeriesData Then
        If Not ReadSeriesObservationsArray(obsArray) Then
          Return False
        End If
      End If
    End If

    If Not seriesKeySpecified Then
      Return False
    End If

    If Len(startText) > 0 Then
      ' Dates are reshaped by the normalised freq, which must be exactly "M" or "Q" for the period
      ' forms: "201501" becomes "2015M01" and "20151" becomes "2015Q1". Other frequencies only
      ' reformat an 8-character "20150131" to "2015-01-31", and longer texts such as "2015-01-31"
      ' pass through unchanged.
      If (freq = "M") And (InStr(startText, "M") <= 0) Then
        startText = Left(startText, 4) & "M" & Mid(startText, 5)
      ElseIf (freq = "Q") And (InStr(startText, "Q") <= 0) Then
        startText = Left(startText, 4) & "Q" & Right(startText, 1)
      Else
        If Len(startText) = 8 Then startText = Left(startText, 4) & "-" & Mid(startText, 5, 2) & "-" & Right(startText, 2)
      End If
      seriesAttributeBufferNames(acnt) = "start" : seriesAttributeBufferVals(acnt) = startText : acnt += 1
    End If

    ' End dates follow the same rules as start dates.
    If Len(endText) > 0 Then
      If (freq = "M") And (InStr(endText, "M") <= 0) Then
        endText = Left(endText, 4) & "M" & Mid(endText, 5)
      ElseIf (freq = "Q") And (InStr(endText, "Q") <= 0) Then
        endText = Left(endText, 4) & "Q" & Right(endText, 1)
      Else
        If Len(endText) = 8 Then endText = Left(endText, 4) & "-" & Mid(endText, 5, 2) & "-" & Right(endText, 2)
      End If
      seriesAttributeBufferNames(acnt) = "end" : seriesAttributeBufferVals(acnt) = endText : acnt += 1
    End If

    If freq = "M" Then
      For a As Integer = 0 To seriesObsBufferCount - 1
      Next
    End If

    ' seriesInfo is optional; callers that only need the attribute buffer leave it as Nothing.
    If seriesInfo IsNot Nothing Then
      seriesInfo.location = location
      seriesInfo.description = name
      seriesInfo.freq = freq
      seriesInfo.startText = startText
      seriesInfo.endText = endText
      seriesInfo.lastUpdate = lastUpdate
      seriesInfo.freqShort = freqShort
      seriesInfo.saShort = saShort
      seriesInfo.unitsShort = unitsShort
    End If

    ' Publishing the count last means ReadSeriesAttributesFromCache never sees a partly read
    ' series as complete.
    seriesAttributeBufferCount = acnt

    Return True

  End Function

  ''' <summary>
  ''' Reads a stand-alone observations reply into the observation buffer, and the result of
  ''' ReadSeriesObservationsArray is not used. True therefore means only that the JSON parsed and
  ''' had an "observations" key; a missing key throws on arr.Type and gives False.
  ''' </summary>
  Public Function ReadSeriesObservationsReply(content() As Byte) As Boolean
    Try
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      Dim arr As JToken = obj.Item("observations")
      If arr.Type = JTokenType.Array Then
        ReadSeriesObservationsArray(arr)
      End If
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Refills the observation buffer from a JSON array of objects with "date" and "value" fields.
  ''' Dates are kept as strings and values become Doubles, and an empty array leaves the count at 0.
  ''' </summary>
  Public Function ReadSeriesObservationsArray(observationsArray As JToken) As Boolean

    If seriesObsBufferSize < 0 Then
      seriesObsBufferSize = 1000
      ReDim seriesObsBufferIds(seriesObsBufferSize - 1)
      ReDim seriesObsBufferVals(seriesObsBufferSize - 1)
    End If

    seriesObsBufferCount = -1

    Dim obsCnt As Integer = 0

    For Each child As JToken In observationsArray

      ' When the buffer is full, its size doubles before the next write, so the 1001st observation
      ' grows it from 1000 to at least 2000 slots.
      If obsCnt >= seriesObsBufferSize Then
        seriesObsBufferSize *= 2
        ReDim Preserve seriesObsBufferIds(seriesObsBufferSize)
        ReDim Preserve seriesObsBufferVals(seriesObsBufferSize)
      End If

      Dim id As String = Nothing
      Dim val As String = Nothing

      id = child.Item("date")
      val = child.Item("value")

      seriesObsBufferIds(obsCnt) = id

      Try
        ' Values arrive with "." as the decimal point, while CDbl follows the current culture, so
        ' the point is first swapped for that culture's separator. In a culture using ",", the
        ' text "1.5" becomes "1,5" and parses as 1.5. Anything CDbl cannot parse is stored as NaN.
        val = Replace(val, ".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        seriesObsBufferVals(obsCnt) = CDbl(val)
      Catch ex As Exception
        seriesObsBufferVals(obsCnt) = Double.NaN
      End Try

      obsCnt += 1

    Next

    seriesObsBufferCount = obsCnt

    Return True

  End Function

  ''' <summary>
  ''' Collects the "vintage_dates" strings into updates, reusing a caller-supplied non-empty array
  ''' or otherwise starting with 5 slots. The array doubles when full and is trimmed at the end to
  ''' the number read. Seven dates grow it from 5 to 10 slots and end at 7; an empty list gives a
  ''' zero-length array.
  ''' </summary>
  Public Function ReadSeriesVintagesReply(content() As Byte, ByRef updates() As String) As Boolean
    Try
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      Dim arr As JToken = obj.Item("vintage_dates")
      If arr.Type = JTokenType.Array Then

        If updates Is Nothing OrElse updates.Count = 0 Then
          ReDim updates(4)
        End If

        Dim i As Integer = 0
        For Each child As JToken In arr
          ' When i reaches the length, ReDim Preserve to i * 2 - 1 doubles it: 5 slots become 10.
          If i = updates.Count Then ReDim Preserve updates(i * 2 - 1)
          updates(i) = child
          i += 1
        Next

        ReDim Preserve updates(i - 1)

      End If
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Uses the same growth and trimming as ReadSeriesVintagesReply, but each element is an object
  ''' and only its "date" field is kept.
  ''' </summary>
  Public Function ReadReleaseDatesReply(content() As Byte, ByRef updates() As String) As Boolean
    Try
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      Dim arr As JToken = obj.Item("release_dates")
      If arr.Type = JTokenType.Array Then

        If updates Is Nothing OrElse updates.Count = 0 Then
          ReDim updates(4)
        End If

        Dim i As Integer = 0
        For Each child As JToken In arr
          If i = updates.Count Then ReDim Preserve updates(i * 2 - 1)
          updates(i) = child("date")
          i += 1
        Next

        ReDim Preserve updates(i - 1)

      End If
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Merges a "categories" array into the category table. The parentId argument is overwritten by
  ''' each element's parent_id, so the value passed in has no effect. A new category takes that
  ''' parent, or -1 when it is negative. An existing one is reparented only for a non-negative
  ''' parent_id, and the old parent's location is set to -1. Exceptions are swallowed, so True means
  ''' the array was found, even if a later element failed.
  ''' </summary>
  Public Function ReadCategoriesReply(content() As Byte, parentId As Integer, Optional ByRef categoryIds As ArrayList = Nothing) As Boolean
    Dim rc As Boolean = False
    Dim c As Integer = 0
    Try
      Dim arr As JToken
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      arr = obj.Item("categories")
      If arr.Type = JTokenType.Array Then
        rc = True
        For Each child As JToken In arr
          Dim id As Integer = -1
          Dim name As String = Nothing
          Dim covering As Integer = -1
          id = child.Item("id")
          name = child.Item("name").ToString()
          parentId = child.Item("parent_id")
          ' cinfo is typed Object, so parent, description and location are reached by late
          ' binding.
          Dim cinfo As Object = cachedCategoryInfo(id)
          If cinfo Is Nothing Then
            cinfo = New FredCategoryInfo
            If parentId >= 0 Then
              cinfo.parent = parentId
            ElseIf covering <> id Then
              cinfo.parent = covering
            Else
              cinfo.parent = -1
            End If
            cinfo.description = name
            cachedCategoryInfo.Add(id, cinfo)
          ElseIf parentId >= 0 Then
            If cinfo.parent <> parentId Then
              SetCategoryState(cinfo.parent, -1)
              cinfo.parent = parentId
            End If
          End If
          If categoryIds IsNot Nothing Then
            categoryIds.Add(id)
          End If
          c += 1
        Next
      End If
    Catch ex As Exception
    End Try
    Return rc
  End Function


  ''' <summary>
  ''' Detaches every cached series whose parent is parentId by setting its parent to -1; those
  ''' series stay in the cache and keep their locations.
  ''' </summary>
  Public Sub ClearChildSeries(parentId As Integer)

    Dim enumerator As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()
    While enumerator.MoveNext()
      Dim sdata As FredSeriesInfo = enumerator.Current.Value
      If sdata.parent = parentId Then sdata.parent = -1
    End While

  End Sub

  ''' <summary>
  ''' Detaches all series from their categories and sets the location of every category to -1.
  ''' Afterwards GetCategoryState reports 0 for each cached category, and GetChildSeriesEnumerator
  ''' finds no children for any category id of 0 or more.
  ''' </summary>
  Public Sub FlushChildSeries()

    Dim sinfo As FredSeriesInfo
    Dim enumerator As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()
    While enumerator.MoveNext()
      sinfo = enumerator.Current.Value
      If sinfo.parent >= 0 Then
        Dim cinfo As FredCategoryInfo = cachedCategoryInfo(sinfo.parent)
        If cinfo IsNot Nothing Then cinfo.location = -1
        sinfo.parent = -1
      End If
    End While

    Dim cf As FredCategoryInfo
    Dim enumerator2 As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator()
    While enumerator2.MoveNext()
      cf = enumerator2.Current.Value
      cf.location = -1
    End While

  End Sub

  ''' <summary>
  ''' Merges a "seriess" reply under parentId through the merging ReadSeriesArray overload. Its
  ''' result is ignored, so True means only that the JSON parsed and the key was present.
  ''' </summary>
  Public Function ReadChildSeriesReply(content() As Byte, parentId As Integer) As Boolean
    Try
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      Dim arr As JToken = obj.Item("seriess")
      If arr.Type = JTokenType.Array Then
        ReadSeriesArray(arr, parentId)
      End If
    Catch ex As Exception
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' Sources go into the category table under id + 100000000, so source 5 is stored as 100000005,
  ''' and sourceIds receives the offset id. A new source gets parentId only when it is non-negative,
  ''' and an existing one is reparented like a category. The function has no declared type and
  ''' returns the Boolean rc as Object.
  ''' </summary>
  Public Function ReadSourcesReply(content() As Byte, parentId As Integer, Optional ByRef sourceIds As ArrayList = Nothing)
    Dim rc As Boolean = False
    Try
      Dim arr As JToken
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      arr = obj.Item("sources")
      If arr.Type = JTokenType.Array Then
        rc = True
        Dim c As Integer = 0
        For Each child As JToken In arr
          Dim id As Integer = -1
          Dim name As String = Nothing
          Dim link As String = Nothing
          id = child.Item("id")
          name = child.Item("name")
          link = child.Item("link")
          id += 100000000
          Dim cinfo As FredCategoryInfo = cachedCategoryInfo(id)
          If cinfo Is Nothing Then
            cinfo = New FredCategoryInfo
            If parentId >= 0 Then
              cinfo.parent = parentId
            End If
            cinfo.description = name
            cinfo.link = link
            cachedCategoryInfo.Add(id, cinfo)
          ElseIf parentId >= 0 Then
            If cinfo.parent <> parentId Then
              SetCategoryState(cinfo.parent, -1)
              cinfo.parent = parentId
            End If
          End If
          If sourceIds IsNot Nothing Then
            sourceIds.Add(id)
          End If
          c += 1
        Next
      End If
    Catch ex As Exception
      Return False
    End Try
    Return rc
  End Function

  ''' <summary>
  ''' Releases use id + 200000000, the same keys that ReadReleasesDatesReply uses, so both replies
  ''' update the same entries. A new release takes parentId even when it is negative, and an
  ''' existing one gains a link only if it had none.
  ''' </summary>
  Public Function ReadReleasesReply(content() As Byte, parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing)
    Dim rc As Boolean = False
    Try
      Dim arr As JToken
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      arr = obj.Item("releases")
      If arr.Type = JTokenType.Array Then
        rc = True
        Dim c As Integer = 0
        For Each child As JToken In arr
          Dim id As Integer = -1
          Dim name As String = Nothing
          Dim link As String = Nothing
          id = child.Item("id")
          name = child.Item("name")
          link = child.Item("link")
          id += 200000000
          Dim cinfo As FredCategoryInfo = cachedCategoryInfo(id)
          If cinfo Is Nothing Then
            cinfo = New FredCategoryInfo
            cinfo.parent = parentId
            cinfo.description = name
            cinfo.link = link
            cachedCategoryInfo.Add(id, cinfo)
          Else
            If parentId >= 0 Then
              If cinfo.parent <> parentId Then
                SetCategoryState(cinfo.parent, -1)
                cinfo.parent = parentId
              End If
            End If
            If Len(cinfo.link) = 0 Then cinfo.link = link
          End If
          If releaseIds IsNot Nothing Then
            releaseIds.Add(id)
          End If
          c += 1
        Next
      End If
    Catch ex As Exception
      Return False
    End Try
    Return rc
  End Function

  ''' <summary>
  ''' Each release-date element names its release by release_id and is stored under release_id +
  ''' 200000000. A release listed on several dates is therefore added or reparented once per
  ''' element, and it appears in releaseIds once per date.
  ''' </summary>
  Public Function ReadReleasesDatesReply(content() As Byte, parentId As Integer, Optional ByRef releaseIds As ArrayList = Nothing)
    Dim rc As Boolean = False
    Try
      Dim arr As JToken
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      arr = obj.Item("release_dates")
      If arr.Type = JTokenType.Array Then
        rc = True
        Dim c As Integer = 0
        For Each child As JToken In arr
          Dim releaseId As Integer = -1
          Dim releaseName As String = Nothing
          Dim releaseDate As DateTime = Nothing
          releaseId = child.Item("release_id")
          releaseName = child.Item("release_name")
          releaseDate = child.Item("date")
          Dim id As Integer = releaseId + 200000000
          Dim cinfo As FredCategoryInfo = cachedCategoryInfo(id)
          If cinfo Is Nothing Then
            cinfo = New FredCategoryInfo
            cinfo.parent = parentId
            cinfo.description = releaseName
            cachedCategoryInfo.Add(id, cinfo)
          Else
            If parentId >= 0 Then
              If cinfo.parent <> parentId Then
                SetCategoryState(cinfo.parent, -1)
                cinfo.parent = parentId
              End If
            End If
          End If
          If releaseIds IsNot Nothing Then
            releaseIds.Add(id)
          End If
          c += 1
        Next
      End If
    Catch ex As Exception
      Return False
    End Try
    Return rc
  End Function


  ''' <summary>
  ''' Adds a category with location -1, so its state is 0 until something sets a location. An
  ''' existing id is left untouched and the result is False.
  ''' </summary>
  Public Function AddCategory(categoryId As Integer, description As String, Optional parentId As Integer = -1) As Boolean
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)
    If cinfo Is Nothing Then
      cinfo = New FredCategoryInfo
      cinfo.location = -1
      cinfo.parent = parentId
      cinfo.description = description
      cachedCategoryInfo.Add(categoryId, cinfo)
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' For each cached category, follows parent links until the next id is not in the table; cnext is
  ''' then the topmost cached ancestor. For example, 5 with parent 1, where 1 has parent 0 and 0 is
  ''' not cached, ends at cnext = 1. The result is the root found from the last enumerated category,
  ''' or -1 for an empty table. Parent links must not form a cycle, or the inner loop never ends.
  ''' </summary>
  Public Function GetRootCategory() As Integer

    Dim enumerator As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator()
    Dim cnext As Integer
    Dim cinfo As FredCategoryInfo = Nothing
    Dim result As Integer = -1

    While enumerator.MoveNext()

      Dim cid As Integer = enumerator.Key

      cinfo = enumerator.Value
      Do
          cnext = cid
          cid = cinfo.parent
          cinfo = cachedCategoryInfo(cid)
      Loop Until cinfo Is Nothing

      If result >= 0 And Not cnext = result Then DebugBreak()

      result = cnext

    End While

    Return result

  End Function

  ''' <summary>
  ''' Returns -1 for an unknown category, 1 for a location of zero or more, and 0 for a negative
  ''' one.
  ''' </summary>
  Public Function GetCategoryState(categoryid As Integer) As Integer
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryid)
    If cinfo IsNot Nothing Then
      If cinfo.location >= 0 Then
        Return 1
      Else
        Return 0
      End If
    Else
      Return -1
    End If
  End Function

  ''' <summary>
  ''' The default location 0 makes the category report state 1, and passing -1 makes it report 0.
  ''' Unknown ids are ignored.
  ''' </summary>
  Public Sub SetCategoryState(categoryId As Integer, Optional location As Integer = 0)
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)
    If cinfo IsNot Nothing Then
      cinfo.location = location
    End If
  End Sub

  Public Function GetCategoryParent(categoryId As Integer) As Integer
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)
    If cinfo IsNot Nothing Then
      Return cinfo.parent
    Else
      Return -1
    End If
  End Function

  ''' <summary>
  ''' Moving a category to a new parent also sets the old parent's location to -1; setting the same
  ''' parent again changes nothing.
  ''' </summary>
  Public Sub SetCategoryParent(categoryId As Integer, parentId As Integer)
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)
    If cinfo IsNot Nothing Then
      If cinfo.parent <> parentId Then
        SetCategoryState(cinfo.parent, -1)
        cinfo.parent = parentId
      End If
    End If
  End Sub

  ''' <summary>
  ''' For an unknown category, Parentid is set to -1 and the result is Nothing.
  ''' </summary>
  Public Function GetCategoryDescription(categoryId As Integer, ByRef Parentid As Integer) As String
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)
    If cinfo IsNot Nothing Then
      Parentid = cinfo.parent
      Return cinfo.description
    Else
      Parentid = -1
      Return Nothing
    End If
  End Function

  Public Function GetCategoryLink(categoryId As Integer) As String
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)
    If cinfo IsNot Nothing Then
      Return cinfo.link
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Fills the outputs for one category: its parent and description, the ids and descriptions of
  ''' its child categories in Hashtable order, and its child series sorted by location. Series
  ''' descriptions are formatted as "title (freqShort,saShort,unitsShort)". For an unknown category
  ''' it returns False and leaves the outputs untouched.
  ''' </summary>
  Public Function GetCategoryInfo(categoryid As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds() As Integer, ByRef childDescriptions() As String, ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Boolean
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryid)
    If cinfo IsNot Nothing Then
      parentId = cinfo.parent
      description = cinfo.description
      Dim childs As New ArrayList
      Dim cenum As IDictionaryEnumerator = cachedCategoryInfo.GetEnumerator()
      While cenum.MoveNext()
        ' cinfo is reused for the scan; parentId and description were already taken from the
        ' requested category.
        cinfo = cenum.Value
        If cinfo.parent = categoryid Then
          childs.Add(cenum.Key)
        End If
      End While
      Dim cchildCount As Integer = childs.Count
      ' With no children, ReDim to -1 yields zero-length arrays rather than Nothing.
      ReDim childIds(cchildCount - 1) : ReDim childDescriptions(cchildCount - 1)
      Dim c As Integer = 0
      For Each childid As Object In childs
        childIds(c) = childid : cinfo = cachedCategoryInfo(childid) : childDescriptions(c) = cinfo.description : c += 1
      Next
      Dim sinfo As FredSeriesInfo = Nothing
      ' SortedList orders the series by location, which is their position in the reply that last
      ' placed them. SortedList.Add rejects duplicate keys, so positions within one category must
      ' be distinct.
      Dim sortedChildren As New SortedList
      Dim senum As IDictionaryEnumerator = cachedSeriesInfo.GetEnumerator()
      While senum.MoveNext()
        sinfo = senum.Value
        If sinfo.parent = categoryid Then
          sortedChildren.Add(sinfo.location, senum.Key)
        End If
      End While
      Dim schildCount As Integer = sortedChildren.Count
      ReDim childSeriesNames(schildCount - 1) : ReDim childSeriesDescriptions(schildCount - 1)
      c = 0
      For Each childid As Object In sortedChildren
        Dim childid2 As Object = childid.Value : childSeriesNames(c) = childid2
        sinfo = cachedSeriesInfo(childid2) : childSeriesDescriptions(c) = sinfo.description & " (" & sinfo.freqShort & "," & sinfo.saShort & "," & sinfo.unitsShort & ")"
        c += 1
      Next
      categoryPath = GetCategoryPath(categoryid, " > ")
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Walks from the category up through its cached parents, prepending each description, so a leaf
  ''' "C" under "B" under "A" gives "A &gt; B &gt; C". An unknown id gives Nothing.
  ''' </summary>
  Public Function GetCategoryPath(categoryId As Integer, Optional delim As String = " > ") As String
    Dim path As String = Nothing
    Dim cinfo As FredCategoryInfo = cachedCategoryInfo(categoryId)
    While Not cinfo Is Nothing
      If path Is Nothing Then
        path = cinfo.description
      Else
        path = cinfo.description & delim & path
      End If
      cinfo = cachedCategoryInfo(cinfo.parent)
    End While
    Return path
  End Function

  Public Sub GetCachedObjectCounts(ByRef seriesCount As Integer, ByRef categoryCount As Integer)
    seriesCount = cachedSeriesInfo.Count
    categoryCount = cachedCategoryInfo.Count
  End Sub

 ''' <summary>
 ''' Orders tag names by a numeric field of their FredTagInfo in the shared TagTable, and both names
 ''' must be present there. descending flips the sign and equal values compare as 0. An unknown sort
 ''' field breaks into the debugger and returns 0.
 ''' </summary>
 Public Class tagComparer
    Implements IComparer
    Private sortField As String
    Private descending As Boolean

    Public Sub New(_sortField As String, _descending As Boolean)
      sortField = _sortField
      descending = _descending
    End Sub

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
      Dim c1 As FredTagInfo = TagTable(x)
      Dim c2 As FredTagInfo = TagTable(y)
      Dim dir As Integer = 1
      If descending Then dir = -1
      If sortField = "seriesCount" Then
        If c1.seriesCount < c2.seriesCount Then
          Return dir * -1
        ElseIf c1.seriesCount > c2.seriesCount Then
          Return dir * 1
        Else
          Return 0
        End If
      ElseIf sortField = "popularity" Then
        If c1.popularity < c2.popularity Then
          Return dir * -1
        ElseIf c1.popularity > c2.popularity Then
          Return dir * 1
        Else
          Return 0
        End If
      Else
        Debugger.Break()
        Return 0
      End If
    End Function
  End Class

  ''' <summary>
  ''' Shared by all instances: the list of tag groups and the table of tag infos keyed by tag name.
  ''' InitializeTagGroupTable creates both together on first use.
  ''' </summary>
  Private Shared TagGroupTable As ArrayList = Nothing
  Private Shared TagTable As Hashtable = Nothing

  ''' <summary>
  ''' Seeds seven groups once and does nothing on later calls; ReadTagsReply may append groups for
  ''' group ids not seen before.
  ''' </summary>
  Public Shared Sub InitializeTagGroupTable()
    If TagGroupTable Is Nothing Then
      TagGroupTable = New ArrayList
      TagGroupTable.Add(New FredTagGroupInfo("freq", "Frequency", Nothing, True))
      TagGroupTable.Add(New FredTagGroupInfo("seas", "Seasonality", Nothing, True))
      TagGroupTable.Add(New FredTagGroupInfo("geot", "Geography Type", Nothing, False))
      TagGroupTable.Add(New FredTagGroupInfo("geo", "Geography", "popularity", True))
      TagGroupTable.Add(New FredTagGroupInfo("src", "Source", "seriesCount", True))
      TagGroupTable.Add(New FredTagGroupInfo("rls", "Release", "seriesCount", True))
      TagGroupTable.Add(New FredTagGroupInfo("gen", "Concept", "popularity", False))
      TagTable = New Hashtable
    End If
  End Sub

  ''' <summary>
  ''' Counts the matching groups first to size the array, then fills it in table order. With
  ''' forAddFilter set, only groups whose includeTagInAddFilter is set are returned.
  ''' </summary>
  Public Shared Function GetTagGroups(Optional forAddFilter As Boolean = False) As String()

    InitializeTagGroupTable()

    Dim c As Integer = 0
    For a As Integer = 0 To TagGroupTable.Count - 1
      Dim group As FredTagGroupInfo = TagGroupTable(a)
      If (Not forAddFilter) OrElse group.includeTagInAddFilter Then c += 1
    Next

    Dim result(c - 1) As String
    c = 0

    For a As Integer = 0 To TagGroupTable.Count - 1
      Dim group As FredTagGroupInfo = TagGroupTable(a)
      If (Not forAddFilter) OrElse group.includeTagInAddFilter Then result(c) = group.tagGroupId : c += 1
    Next

    Return result

  End Function

  ''' <summary>
  ''' Searches the groups linearly by id and returns Nothing when none matches.
  ''' </summary>
  Public Shared Function TagGroupLookup(groupId As String) As FredTagGroupInfo

    InitializeTagGroupTable()

    For Each ginfo As FredTagGroupInfo In TagGroupTable
      If ginfo.tagGroupId = groupId Then Return ginfo
    Next

    Return Nothing

  End Function

  Public Shared Function TagLookup(tagId As String) As FredTagInfo

    InitializeTagGroupTable()

    Return TagTable(tagId)

  End Function

  ''' <summary>
  ''' Lists the tag names whose parent is groupId; up to itemLimit of them come back sorted
  ''' alphabetically. Beyond that limit, limitExceeded is set, the names are ranked by the group's
  ''' sort field in descending order (or left in Hashtable order when the group has none), the list
  ''' is cut to itemLimit, and requiredItem is moved or inserted to the front. For example, limit 3
  ''' keeping a, b, c with required z returns z, a, b, c. TagTable must already exist, because this
  ''' method does not initialise it.
  ''' </summary>
  Public Shared Function TagGroupContents(groupId As String, itemLimit As Integer, ByRef limitExceeded As Boolean, requiredItem As String) As String()

    Dim c As New ArrayList

    Dim enumerator As IDictionaryEnumerator = TagTable.GetEnumerator()
    While enumerator.MoveNext()
      Dim t As Object = enumerator.Current
      If CType(t.Value, FredTagInfo).parent = groupId Then c.Add(t.Key)
    End While

    If c.Count > itemLimit Then

      limitExceeded = True

      Dim tag As FredTagGroupInfo = TagGroupLookup(groupId)
      If Len(tag.tagSortField) > 0 Then c.Sort(New tagComparer(tag.tagSortField, True))

      c.RemoveRange(itemLimit, c.Count - itemLimit)

      If Len(requiredItem) > 0 Then
        Dim pos As Integer = c.IndexOf(requiredItem)
        If pos >= 0 Then c.RemoveAt(pos)
        c.Insert(0, requiredItem)
      End If

    Else

      limitExceeded = False
      c.Sort()

    End If

    Dim result(c.Count - 1) As String
    For a As Integer = 0 To c.Count - 1
      result(a) = c(a)
    Next

    Return result

  End Function

  ''' <summary>
  ''' Merges a "tags" reply into the shared tables. A new tag records its group, notes, popularity
  ''' and series count, and an unknown group id gets a new group entry. A known tag only updates its
  ''' location and series count, where location is the tag's index within this reply.
  ''' </summary>
  Public Function ReadTagsReply(content() As Byte, ByRef tagsRead As Integer, Optional ByRef tagIds As ArrayList = Nothing) As Boolean

    InitializeTagGroupTable()

    tagsRead = 0
    Dim rc As Boolean = False
    Try
      Dim arr As JToken
      Dim json As String = UTF8.GetString(content)
      Dim obj As JObject = JObject.Parse(json)
      arr = obj.Item("tags")
      If arr.Type = JTokenType.Array Then
        rc = True
        For Each child As JToken In arr

          Dim name As String = Nothing
          Dim group As String = Nothing
          Dim notes As String = Nothing
          Dim popularity As Double = 0
          Dim seriesCount As Integer = 0

          name = child.Item("name")
          group = child.Item("group_id")
          notes = child.Item("notes")
          popularity = child.Item("popularity")
          seriesCount = child.Item("series_count")
          ' An empty name ends the read with False, keeping the tags already added from this
          ' reply; a missing name throws and also gives False.
          If name.Length <= 0 Then Return False

          Dim tinfo As FredTagInfo = TagTable(name)
          If tinfo Is Nothing Then
            tinfo = New FredTagInfo
            tinfo.parent = group
            tinfo.description = notes
            tinfo.location = tagsRead
            tinfo.popularity = popularity
            tinfo.seriesCount = seriesCount
            TagTable.Add(name, tinfo)
            Dim g As FredTagGroupInfo = TagGroupLookup(group)
            If g Is Nothing Then
              g = New FredTagGroupInfo(group, Nothing, Nothing, False)
              TagGroupTable.Add(g)
            End If
          Else
            tinfo.location = tagsRead
            tinfo.seriesCount = seriesCount
          End If

          If tagIds IsNot Nothing Then tagIds.Add(name)
          tagsRead += 1

        Next
      End If
    Catch ex As Exception
      Return False
    End Try
    Return rc
  End Function

End Class
