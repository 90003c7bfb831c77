Imports System.IO
Imports System.Text

Public Class JsonReaderTests
    Public Sub New()
        ' Fixes formatting so that numbers print as "-25" and booleans as "True" in the token
        ' strings.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
    End Sub

    Private Shared Function Reader(json As String) As JsonReader
        Dim j As New JsonReader()
        j.AttachToData(Encoding.UTF8.GetBytes(json))
        Return j
    End Function

    Private Shared Function Token(j As JsonReader) As String
        Dim v As Object = Nothing
        Dim t = j.ReadToken(v)
        ' Substring(5) drops the enum's "JSON_" prefix, so JSON_OBJECT_BEGIN prints as
        ' "OBJECT_BEGIN"; tokens without a value, such as NULL, get no "=".
        Return t.ToString().Substring(5) & If(v Is Nothing, "", "=" & CStr(v))
    End Function

    <Fact>
    Public Sub NestedValuesComeOutAsTokensAndPeekOrSkipTakeWholeValues()
        Dim j = Reader("{""a"": [1, -2.5e1, {""b"": null}], ""s"": ""x\""y\u00e9 ü"", ""t"": true, ""f"": false, ""z"": {""q"": [[]]}, ""w"": 7}")
        Assert.Equal({"OBJECT_BEGIN", "FIELDNAME=a", "ARRAY_BEGIN", "NUMBER=1", "NUMBER=-25", "OBJECT_BEGIN", "FIELDNAME=b", "NULL", "OBJECT_END", "ARRAY_END",
                      "FIELDNAME=s", "STRING=x""yé ü", "FIELDNAME=t", "BOOL=True", "FIELDNAME=f", "BOOL=False", "FIELDNAME=z"},
                     Enumerable.Range(0, 17).Select(Function(i) Token(j)).ToArray())
        Dim v As Object = Nothing
        Assert.Equal(JsonTokenType.JSON_OBJECT_BEGIN, j.PeekToken(v))
        ' A second peek returns the same token, so peeking consumes nothing.
        Assert.Equal(JsonTokenType.JSON_OBJECT_BEGIN, j.PeekToken(v))
        ' The peeked object is skipped whole, including its nested [[]].
        j.SkipValue()
        Assert.Equal("FIELDNAME=w", Token(j))
        j.SkipValue()
        Assert.Equal({"OBJECT_END", "EOF"}, {Token(j), Token(j)})
    End Sub

    <Fact>
    Public Sub SeveralTopLevelValuesCanBeRewoundRestartedAndSearched()
        Dim j = Reader("{""id"": 1, ""v"": [1]}" & vbLf & "{""n"": ""x"", ""id"": 2}" & vbLf & "[3]")
        Dim v As Object = Nothing
        j.PeekToken(v)
        Assert.Equal(0L, j.GetPosition())
        For i = 1 To 8
            Token(j)
        Next
        Dim second = j.GetPosition()
        ' The 8 tokens cover the first line, whose 19 characters plus its line feed put the second
        ' value at offset 20.
        Assert.Equal(20L, second)
        ' After a complete value, rewinding returns to that value's start, so the first object is
        ' read again.
        j.RewindValue()
        Assert.Equal({"OBJECT_BEGIN", "FIELDNAME=id", "NUMBER=1"}, {Token(j), Token(j), Token(j)})
        ' inside an object, rewinding goes back to its start
        j.RewindValue()
        Assert.Equal(0L, j.GetPosition())
        j.Restart(second)
        ' SkipToField passes over "n" to reach "id" in the second object.
        Assert.True(j.SkipToField("id"))
        Assert.Equal({"NUMBER=2", "OBJECT_END", "ARRAY_BEGIN", "NUMBER=3", "ARRAY_END", "EOF"}, Enumerable.Range(0, 6).Select(Function(i) Token(j)).ToArray())
        j.Restart(0)
        Assert.False(j.SkipToField("missing"))
        ' After a failed SkipToField, the next token is still the first object's OBJECT_BEGIN.
        Assert.Equal("OBJECT_BEGIN", Token(j))
    End Sub

    <Fact>
    Public Sub AFileLargerThanTheReadWindowIsReadForwardAndBack()
        Dim path = IO.Path.GetTempFileName()
        Try
            Using w As New StreamWriter(path)
                For i = 0 To 2999
                    w.WriteLine("{""series_id"": ""S" & i & """, ""data"": [[""2017"", " & i & ".5]]}")
                Next
            End Using
            Dim j As New JsonReader()
            j.AttachToFile(path, "")
            Dim starts As New List(Of Long)
            Dim v As Object = Nothing
            ' Peeking before GetPosition records where each line's value starts, so Restart can
            ' return to it.
            While j.PeekToken(v) <> JsonTokenType.JSON_EOF
                starts.Add(j.GetPosition())
                j.SkipValue()
            End While
            Assert.Equal(3000, starts.Count)
            ' Jumping to the end, then near the start, then the middle forces the window to move
            ' both ways.
            For Each i In {2999, 10, 1500}
                j.Restart(starts(i))
                Assert.True(j.SkipToField("series_id"))
                Assert.Equal("STRING=S" & i, Token(j))
                Assert.True(j.SkipToField("data"))
                Assert.Equal({"ARRAY_BEGIN", "ARRAY_BEGIN", "STRING=2017", "NUMBER=" & i & ".5"}, {Token(j), Token(j), Token(j), Token(j)})
            Next
            ' Detach lets go of the file before Finally deletes it.
            j.Detach()
        Finally
            File.Delete(path)
        End Try
    End Sub
End Class
