Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports System.Data.SqlClient


Imports CysaTix.BEADatabaseMgr
Imports System.Windows.Forms


Imports System.Reflection


Public Module clsUtil

    ''' <summary>
    ''' Nothing, DBNull and any value that cannot convert to String all give "", so callers never
    ''' get an exception.
    ''' </summary>
    Public Function myCStr(ByVal vObj As Object) As String
        If vObj Is Nothing Then
            Return ""
        End If

        If vObj Is DBNull.Value Then
            Return ""
        End If

        Try
            Return CType(vObj, String)
        Catch ex As Exception
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Nothing, DBNull, non-numeric text and out-of-range values give 0; fractions round to even,
    ''' so 2.5 gives 2.
    ''' </summary>
    Public Function myCInt(ByVal vObj As Object) As Integer
        If vObj Is Nothing Then
            Return 0
        End If

        If vObj Is DBNull.Value Then
            Return 0
        End If

        Try
            Return CType(vObj, Integer)
        Catch ex As Exception
            Return 0
        End Try

    End Function
    Public Function myVStr(ByVal rObj As Object) As String
        If rObj Is Nothing Then
            Return ""
        End If

        If rObj Is DBNull.Value Then
            Return ""
        End If

        Try
            Return CType(rObj, String)
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Fills attr with a Count x 2 array: column 0 is the key and column 1 the value. Row order
    ''' follows Hashtable enumeration, not insertion. An empty table gives zero rows.
    ''' </summary>
    Public Sub ConvertHT_2_ObjectArray(ByRef attr As Object, ByVal seriesAttributeInfo As Hashtable)
        Dim ict As Integer = seriesAttributeInfo.Count
        Dim i As Integer = 0
        attr = New Object(ict - 1, 1) {}
        For Each de As DictionaryEntry In seriesAttributeInfo
            attr(i, 0) = de.Key
            attr(i, 1) = de.Value
            i = i + 1
        Next

    End Sub
    ''' <summary>
    ''' ids(i) and vals(i) always come from the same entry. Numeric text becomes a Double, and
    ''' anything else stays a String.
    ''' </summary>
    Public Sub ConvertHT_2_ObjectArray(ByRef seriesObservationInfo As Dictionary(Of String, String), ByRef vals As Object, ByRef ids As Object)
        Dim i As Integer = 0

        Dim ict As Integer = seriesObservationInfo.Count
        ids = New Object(ict - 1) {}
        vals = New Object(ict - 1) {}
        For Each kvp As KeyValuePair(Of String, String) In seriesObservationInfo
            ids(i) = kvp.Key
            If IsNumeric(kvp.Value) Then
                vals(i) = CDbl(kvp.Value)
            Else
                vals(i) = kvp.Value
            End If
            i = i + 1
        Next
    End Sub

    ''' <summary>
    ''' Plural of a location category name for labels: City gives Cities, Zip Code gives Zip Codes,
    ''' and a name that already ends in s (Stations) stays as it is.
    ''' </summary>
    Public Function MakePluralLocationCategoryName(ByVal vName As String) As String
        Dim s As String = myCStr(vName)
        If s.Length = 0 OrElse s.EndsWith("s", StringComparison.OrdinalIgnoreCase) Then
            Return s
        End If
        If s.Length > 1 AndAlso s.EndsWith("y", StringComparison.OrdinalIgnoreCase) AndAlso "aeiou".IndexOf(Char.ToLower(s(s.Length - 2))) < 0 Then
            Return s.Substring(0, s.Length - 1) & "ies"
        End If
        Return s & "s"
    End Function

    ''' <summary>
    ''' Date from a value that has passed IsDate. Text such as "2020-01-31" is read with the
    ''' invariant culture, so the result does not depend on the machine's culture.
    ''' </summary>
    Public Function myCDate(ByVal vObj As Object) As Date
        Dim d As Date
        If TypeOf vObj Is String AndAlso Date.TryParse(vObj, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, d) Then
            Return d
        End If
        Return CDate(vObj)
    End Function

    ''' <summary>
    ''' Wraps a long description at spaces into lines of at most 80 characters for a tooltip.
    ''' Nothing gives "".
    ''' </summary>
    Public Function SplitToolTip(ByVal vsText As String) As String
        Const MaxLineLength As Integer = 80
        Dim sb As New System.Text.StringBuilder
        Dim lineLength As Integer = 0
        For Each word As String In myCStr(vsText).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If lineLength > 0 AndAlso lineLength + 1 + word.Length > MaxLineLength Then
                sb.Append(vbNewLine)
                lineLength = 0
            ElseIf lineLength > 0 Then
                sb.Append(" ")
                lineLength += 1
            End If
            sb.Append(word)
            lineLength += word.Length
        Next
        Return sb.ToString()
    End Function

End Module
