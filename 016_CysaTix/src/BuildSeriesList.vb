''' <summary>
''' Builds every combination that takes one string from each input array, in order, as the Cartesian
''' product. Combine starts DoCombine with no partial results. DoCombine then extends each partial
''' combination with each element of the next array and recurses on the rest. For example, {a,b} and
''' {x,y} give {a,x},{a,y},{b,x},{b,y}.
''' </summary>
Public Class BuildSeriesList

    Public Function Combine(ParamArray toPermute As String()()) As String()()
        Return DoCombine(Nothing, toPermute)
    End Function

    Private Function DoCombine(working As String()(), toCombine As String()()) As String()()
        Dim combined As String()()
        If working Is Nothing Then
            combined = toCombine(0).Select(Function(a) New String() {a}).ToArray()
        Else
            combined = working.SelectMany(Function(a) toCombine(0), Function(a, b) a.Concat(New String() {b}).ToArray()).ToArray()
        End If
        If toCombine.Length > 1 Then
            Dim newToCombine = toCombine.Skip(1).ToArray()
            Return DoCombine(combined, newToCombine)
        Else
            Return combined
        End If
    End Function

End Class
