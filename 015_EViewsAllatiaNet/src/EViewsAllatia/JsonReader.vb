Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace EViewsAllatia
Public Enum JsonTokenType
    JSON_ERROR
    JSON_EOF
    JSON_OBJECT_BEGIN
    JSON_OBJECT_END
    JSON_ARRAY_BEGIN
    JSON_ARRAY_END
    JSON_FIELDNAME
    JSON_STRING
    JSON_NUMBER
    JSON_BOOL
    JSON_NULL
End Enum

''' <summary>
''' Streaming JSON tokenizer over a byte buffer or a file that may hold several top-level values
''' one after another (a bulk file holds one object a line). A file is read through a window that
''' moves with the position, so large files are never loaded whole. Positions are byte offsets.
''' Values come back as String (names and strings), Double, Boolean or Nothing (null); a string
''' followed by ":" is a field name. Commas and colons only separate tokens.
''' </summary>
Public Class JsonReader
    Private buffer As Byte()
    Private file As FileStream
    Private windowStart As Long
    Private windowLength As Integer

    Private pos As Long
    Private peeked As Boolean
    Private peekType As JsonTokenType
    Private peekVal As Object
    Private peekStart As Long
    Private peekEnd As Long

    ' Start offsets of the objects and arrays that are open, and of the one whose end was just read.
    Private starts As New Stack(Of Long)
    Private lastClosedStart As Long
    Private lastWasClose As Boolean

    Public Sub AttachToData(data As Byte())
        Detach()
        buffer = data
        windowLength = data.Length
        Restart(SkipBom())
    End Sub

    Public Sub AttachToFile(path As String, opt As String)
        Detach()
        file = New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
        buffer = New Byte(65535) {}
        windowLength = 0
        Restart(SkipBom())
    End Sub

    Public Sub Detach()
        If file IsNot Nothing Then file.Dispose()
        file = Nothing
        buffer = Nothing
        windowStart = 0
        windowLength = 0
    End Sub

    Private Function SkipBom() As Long
        Return If(ByteAt(0) = &HEF AndAlso ByteAt(1) = &HBB AndAlso ByteAt(2) = &HBF, 3, 0)
    End Function

    ''' <summary>Seeks to a position from GetPosition and forgets any open values.</summary>
    Public Sub Restart(position As Long)
        pos = position
        peeked = False
        starts.Clear()
        lastWasClose = False
    End Sub

    ''' <summary>Offset of the next token, or of the peeked one.</summary>
    Public Function GetPosition() As Long
        If peeked Then Return peekStart
        Dim p = pos
        SkipBlanks(p)
        Return p
    End Function

    Public Function ReadToken(ByRef val As Object) As JsonTokenType
        Dim t As JsonTokenType, start As Long
        If peeked Then
            t = peekType : val = peekVal : start = peekStart : pos = peekEnd
            peeked = False
        Else
            t = Lex(pos, val, start)
        End If
        lastWasClose = False
        Select Case t
            Case JsonTokenType.JSON_OBJECT_BEGIN, JsonTokenType.JSON_ARRAY_BEGIN
                starts.Push(start)
            Case JsonTokenType.JSON_OBJECT_END, JsonTokenType.JSON_ARRAY_END
                If starts.Count > 0 Then
                    lastClosedStart = starts.Pop()
                    lastWasClose = True
                End If
        End Select
        Return t
    End Function

    ''' <summary>Returns the next token without consuming it.</summary>
    Public Function PeekToken(ByRef val As Object) As JsonTokenType
        If Not peeked Then
            Dim p = pos
            peekType = Lex(p, peekVal, peekStart)
            peekEnd = p
            peeked = True
        End If
        val = peekVal
        Return peekType
    End Function

    ''' <summary>Skips the next whole value (after a field name, or after peeking the value).</summary>
    Public Sub SkipValue()
        Dim v As Object = Nothing
        Dim t = ReadToken(v)
        If t <> JsonTokenType.JSON_OBJECT_BEGIN AndAlso t <> JsonTokenType.JSON_ARRAY_BEGIN Then Return
        Dim depth = 1
        Do While depth > 0
            Select Case ReadToken(v)
                Case JsonTokenType.JSON_OBJECT_BEGIN, JsonTokenType.JSON_ARRAY_BEGIN
                    depth += 1
                Case JsonTokenType.JSON_OBJECT_END, JsonTokenType.JSON_ARRAY_END
                    depth -= 1
                Case JsonTokenType.JSON_EOF, JsonTokenType.JSON_ERROR
                    Return
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Goes back to the start of the object or array whose end was just read, or else of the one
    ''' being read, so that it can be read again.
    ''' </summary>
    Public Sub RewindValue()
        Dim target As Long
        If lastWasClose Then
            target = lastClosedStart
        ElseIf starts.Count > 0 Then
            target = starts.Pop()
        Else
            Return
        End If
        pos = target
        peeked = False
        lastWasClose = False
    End Sub

    ''' <summary>
    ''' At an object (peeked or not yet read), reads up to the named field of that object, so that
    ''' the next token is its value. False when the object ends without it.
    ''' </summary>
    Public Function SkipToField(name As String) As Boolean
        Dim v As Object = Nothing
        If PeekToken(v) = JsonTokenType.JSON_OBJECT_BEGIN Then ReadToken(v)
        Do
            If ReadToken(v) <> JsonTokenType.JSON_FIELDNAME Then Return False
            If CStr(v) = name Then Return True
            SkipValue()
        Loop
    End Function

    Private Function ByteAt(p As Long) As Integer
        If file Is Nothing Then
            If buffer Is Nothing OrElse p >= windowLength Then Return -1
            Return buffer(CInt(p))
        End If
        If p < windowStart OrElse p >= windowStart + windowLength Then
            file.Seek(p, SeekOrigin.Begin)
            windowStart = p
            windowLength = file.Read(buffer, 0, buffer.Length)
            If windowLength <= 0 Then
                windowLength = 0
                Return -1
            End If
        End If
        Return buffer(CInt(p - windowStart))
    End Function

    Private Sub SkipBlanks(ByRef p As Long)
        Do
            Select Case ByteAt(p)
                Case 32, 9, 10, 13, AscW(","c), AscW(":"c)
                    p += 1
                Case Else
                    Return
            End Select
        Loop
    End Sub

    Private Function Lex(ByRef p As Long, ByRef val As Object, ByRef start As Long) As JsonTokenType
        val = Nothing
        SkipBlanks(p)
        start = p
        Dim c = ByteAt(p)
        Select Case c
            Case -1
                Return JsonTokenType.JSON_EOF
            Case AscW("{"c)
                p += 1 : Return JsonTokenType.JSON_OBJECT_BEGIN
            Case AscW("}"c)
                p += 1 : Return JsonTokenType.JSON_OBJECT_END
            Case AscW("["c)
                p += 1 : Return JsonTokenType.JSON_ARRAY_BEGIN
            Case AscW("]"c)
                p += 1 : Return JsonTokenType.JSON_ARRAY_END
            Case AscW(""""c)
                Dim s As String = LexString(p)
                If s Is Nothing Then Return JsonTokenType.JSON_ERROR
                val = s
                Dim q = p
                Do While ByteAt(q) = 32 OrElse ByteAt(q) = 9 OrElse ByteAt(q) = 10 OrElse ByteAt(q) = 13
                    q += 1
                Loop
                If ByteAt(q) = AscW(":"c) Then
                    p = q + 1
                    Return JsonTokenType.JSON_FIELDNAME
                End If
                Return JsonTokenType.JSON_STRING
            Case AscW("t"c)
                If Not LexWord(p, "true") Then Return JsonTokenType.JSON_ERROR
                val = True : Return JsonTokenType.JSON_BOOL
            Case AscW("f"c)
                If Not LexWord(p, "false") Then Return JsonTokenType.JSON_ERROR
                val = False : Return JsonTokenType.JSON_BOOL
            Case AscW("n"c)
                If Not LexWord(p, "null") Then Return JsonTokenType.JSON_ERROR
                Return JsonTokenType.JSON_NULL
            Case AscW("-"c), AscW("0"c) To AscW("9"c)
                Dim sb As New StringBuilder
                Do While "0123456789+-.eE".IndexOf(ChrW(Math.Max(ByteAt(p), 0))) >= 0 AndAlso ByteAt(p) > 0
                    sb.Append(ChrW(ByteAt(p)))
                    p += 1
                Loop
                Dim d As Double
                If Not Double.TryParse(sb.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return JsonTokenType.JSON_ERROR
                val = d
                Return JsonTokenType.JSON_NUMBER
        End Select
        Return JsonTokenType.JSON_ERROR
    End Function

    Private Function LexWord(ByRef p As Long, word As String) As Boolean
        For k = 0 To word.Length - 1
            If ByteAt(p + k) <> AscW(word(k)) Then Return False
        Next
        p += word.Length
        Return True
    End Function

    ' p is at the opening quote; on return it is past the closing one. Nothing when unterminated.
    Private Function LexString(ByRef p As Long) As String
        Dim sb As New StringBuilder
        Dim raw As New List(Of Byte)
        p += 1
        Do
            Dim c = ByteAt(p)
            If c < 0 Then Return Nothing
            p += 1
            If c = AscW(""""c) Then Exit Do
            If c <> AscW("\"c) Then
                raw.Add(CByte(c))
                Continue Do
            End If
            sb.Append(Encoding.UTF8.GetString(raw.ToArray()))
            raw.Clear()
            Dim e = ByteAt(p)
            p += 1
            Select Case e
                Case AscW("n"c) : sb.Append(vbLf)
                Case AscW("r"c) : sb.Append(vbCr)
                Case AscW("t"c) : sb.Append(vbTab)
                Case AscW("b"c) : sb.Append(ChrW(8))
                Case AscW("f"c) : sb.Append(ChrW(12))
                Case AscW("u"c)
                    Dim hex As New StringBuilder
                    For k = 0 To 3
                        hex.Append(ChrW(Math.Max(ByteAt(p + k), 0)))
                    Next
                    Dim code As Integer
                    If Not Integer.TryParse(hex.ToString(), NumberStyles.HexNumber, CultureInfo.InvariantCulture, code) Then Return Nothing
                    sb.Append(ChrW(code))
                    p += 4
                Case -1 : Return Nothing
                Case Else : sb.Append(ChrW(e))
            End Select
        Loop
        sb.Append(Encoding.UTF8.GetString(raw.ToArray()))
        Return sb.ToString()
    End Function
End Class
End Namespace
