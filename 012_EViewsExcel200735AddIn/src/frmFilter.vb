''' <summary>
''' Builds a metadata query string from name and description patterns, leaving %TYPECONDITION% in it
''' as a literal placeholder token. The form hides rather than closes, so callers can read mbOK and
''' mCmdTemp afterwards; Cancel leaves mCmdTemp unchanged.
''' </summary>
Public Class frmFilter
    ''' <summary>
    ''' True only after OK has produced a query; Cancel sets it False.
    ''' </summary>
    Public mbOK As Boolean

    Public mCmdTemp As String
    ''' <summary>
    ''' Set to 6 on the filtered path only; the all-wildcard path leaves it untouched.
    ''' </summary>
    Public mColCount As Integer

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        modEV_Utils.Trace("frmFilter::cmdCancel_Click")
        mbOK = False
        Me.Hide()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        modEV_Utils.Trace("frmFilter::cmdOk_Click")
        ' Blank fields count as the wildcard, so an empty form takes the unfiltered shortcut
        ' below.
        If Trim(txtNameMatches.Text) = "" Then txtNameMatches.Text = "*"
        If Trim(txtDescMatches.Text) = "" Then txtDescMatches.Text = "*"

        If Trim(txtNameMatches.Text) = "*" And Trim(txtDescMatches.Text) = "*" Then
            mCmdTemp = "<meta> select name, type, freq, start, end, description where %TYPECONDITION% order by name"
            mbOK = True
            Me.Hide()
            Exit Sub
        End If

        Dim ColList As String
        ColList = "name"
        mColCount = 1
        mColCount = mColCount + 1
        ColList = ColList & ",type"
        mColCount = mColCount + 1
        ColList = ColList & ",freq"
        mColCount = mColCount + 1
        ColList = ColList & ",start"
        mColCount = mColCount + 1
        ColList = ColList & ",end"
        mColCount = mColCount + 1
        ColList = ColList & ",description"

        Dim WhereStr As String
        WhereStr = ""
        If txtNameMatches.Text <> "*" Then
            If WhereStr > "" Then WhereStr = WhereStr & " and "
            ' Embedded quotes are doubled so the pattern stays one quoted literal, e.g. a"b
            ' becomes "a""b".
            WhereStr = WhereStr & "name matches """ & Replace(txtNameMatches.Text, """", """""") & """"
        End If

        If txtDescMatches.Text <> "*" Then
            If WhereStr > "" Then WhereStr = WhereStr & " and "
            ' The description pattern is uppercased here, while the name pattern is not.
            WhereStr = WhereStr & "description matches """ & Replace(UCase(txtDescMatches.Text), """", """""") & """"
        End If

        If WhereStr > "" Then WhereStr = WhereStr & " and "
        WhereStr = WhereStr & "%TYPECONDITION%"

        If WhereStr > "" Then WhereStr = " where " & WhereStr
        mCmdTemp = "<meta> select " & ColList & WhereStr & " order by name"
        mbOK = True
        Me.Hide()
    End Sub
End Class
