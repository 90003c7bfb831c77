' Shared helpers for the add-in: a frequency code table, string and path parsing, a test for
' EViews query tables, and an Excel version check. GetFreqDictionary fills the module-level
' mdFrequencies on its first call, and GetFreqCode and later callers reuse that same instance.
' ExtractFreq and GetFreqCode together turn a raw frequency such as "Q(3-5)" and a combo box label
' into codes that can be compared. Every routine first calls Trace.
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports VB = Microsoft.VisualBasic
Imports SUtil = System.IO

Module modEV_Utils

    ''' <summary>
    ''' The table is built only while mdFrequencies is Nothing, so repeated calls never Add a key
    ''' twice and every caller gets the same dictionary.
    ''' </summary>
    Public Function GetFreqDictionary() As Dictionary(Of String, String)
        Trace("GetFreqDictionary")
        If (mdFrequencies Is Nothing) Then
            mdFrequencies = New Dictionary(Of String, String)

            With mdFrequencies
                .Add("A", "Annual")
                .Add("S", "Semi-Annual")
                .Add("Q", "Quarterly")
                .Add("M", "Monthly")
                .Add("W", "Weekly")
                .Add("D", "Daily - 5 day week")
                .Add("7", "Daily - 7 day week")
            End With
        End If

        Return mdFrequencies
    End Function


    Public Function MyTrim(ByVal vsText As String) As String

        Trace("MyTrim")
        Dim iIndex As Long

        vsText = Trim(vsText)

        ' Each pass replaces the first double space with a single one until none are left: "a
        ' b" becomes "a   b", then "a  b", then "a b".
        iIndex = InStr(1, vsText, "  ")
        Do While iIndex > 0
            vsText = Left(vsText, iIndex - 1) + " " + Mid(vsText, iIndex + 2)

            iIndex = InStr(1, vsText, "  ")
        Loop

        Return (vsText)
    End Function


    ''' <summary>
    ''' The result has no trailing backslash: "C:/x/y.wf1" gives "C:\x". A name with no separator is
    ''' returned whole, not as an empty string.
    ''' </summary>
    Public Function ExtractFilePath(ByVal fn As String) As String

        Trace("ExtractFilePath")
        Dim iIndex As Integer

        If (fn = "") Then
            Return ("")
        End If

        'convert forward slashes into backslashes
        fn = Replace(fn, "/", "\")

        iIndex = InStrRev(fn, "\")
        If (iIndex = 0) Then
            Return (fn)
        End If

        Return (Left(fn, iIndex - 1))

    End Function


    ''' <summary>
    ''' The lookup ignores case, so "monthly" gives "M". Text that matches no name is returned
    ''' unchanged, which is how the "All" filter passes through to EV_LoadMainAsync.
    ''' </summary>
    Public Function GetFreqCode(ByVal vsString As String) As String

        Trace("GetFreqCode")
        Dim dFreqDictionary As Dictionary(Of String, String)

        'slow, but will only be called for active selection in combo box
        dFreqDictionary = GetFreqDictionary()
        For Each key As Object In dFreqDictionary.Keys
            If (LCase(dFreqDictionary.Item(key)) = LCase(vsString)) Then
                Return (key)
            End If
        Next

        Return (vsString)

    End Function


    ''' <summary>
    ''' "Q(3-5)" gives "Q". A string with no "(" is returned as it is.
    ''' </summary>
    Public Function ExtractFreq(ByVal vsFreqString As String) As String

        Trace("ExtractFreq")
        Dim iIndex As Integer

        iIndex = InStr(1, vsFreqString, "(")
        If (iIndex > 0) Then
            'strip parenthetical expression
            vsFreqString = Microsoft.VisualBasic.Left(vsFreqString, iIndex - 1)

            Return (vsFreqString)
        End If

        Return (vsFreqString)

    End Function

    ''' <summary>
    ''' Only the last dot is cut, so "C:\d\a.b.wf1" with bIncludeExt False gives "a.b". A name with
    ''' no dot keeps its full text.
    ''' </summary>
    Public Function ExtractFileName(ByVal fn As String, Optional ByVal bIncludeExt As Boolean = True) As String

        Trace("ExtractFileName")
        Dim iIndex As Integer
        Dim sFileName As String

        'convert forward slashes into backslashes
        fn = Replace(fn, "/", "\")

        iIndex = InStrRev(fn, "\")
        If (iIndex = 0) Then
            sFileName = fn
        Else
            sFileName = Mid(fn, iIndex + 1)
        End If

        If (bIncludeExt) Then
            Return (sFileName)
        Else
            iIndex = InStrRev(sFileName, ".")
            If (iIndex > 0) Then
                sFileName = Left(sFileName, iIndex - 1)
            End If

            Return (sFileName)
        End If

    End Function


    Public Function IsEViewsQT(ByRef rqt As Excel.QueryTable) As Boolean

        Trace("IsEViewsQT")
        On Error GoTo ErrHandler

        ' The provider name is matched without regard to case anywhere in the connection string.
        If (InStr(1, rqt.Connection, "EViewsOleDbProvider", VB.CompareMethod.Text) > 0) Then

            Dim obj As Excel.Range
            ' Reading ResultRange raises an error when the table has none, and the handler then
            ' returns False. A non-matching table falls through to the same False.
            obj = rqt.ResultRange

            Return (True)
        End If

ErrHandler:
        Return (False)
    End Function

    Public Function IsOffice2007OrAbove() As Boolean

        Trace("IsOffice2007OrAbove")
        Dim bIsopme2k7 As Boolean = False
        Dim dVer As Double
        Dim xlApp As Excel.Application = Globals.ThisAddIn.Application


        Try
            ' If direct conversion of the version text fails, the text before the first "." or ","
            ' is used instead. If neither separator is found, dVer stays 0 and the result is
            ' False.
            dVer = xlApp.Version
        Catch ex As Exception

            Dim i As Integer = InStr(xlApp.Version, ".")
            If (i = 0) Then
                i = InStr(xlApp.Version, ",")
            End If

            If (i > 0) Then
                Try
                    dVer = Mid(xlApp.Version, 1, i - 1)
                Catch ex2 As Exception
                    Return (False)
                End Try
            End If
        End Try

        If (dVer >= 12) Then
            bIsopme2k7 = True
        End If

        Return (bIsopme2k7)
    End Function

    Public Function IsInColl(ByVal vobj As String, ByRef rcoll As Collection)

        Trace("IsInColl")
        For Each key As Object In rcoll
            If (vobj = key) Then
                Return (True)
            End If
        Next

        Return (False)

    End Function

    ''' <summary>
    ''' The body is empty, so every Trace call in these modules discards its message.
    ''' </summary>
    Public Sub Trace(ByVal vsMsg As String)

    End Sub


End Module
