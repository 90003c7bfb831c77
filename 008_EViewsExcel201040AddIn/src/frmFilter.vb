''' <summary>
''' Builds a &lt;meta&gt; select command from a name pattern and a description pattern, for callers
''' that read the public fields after the form hides. OK sets mbOK True and mCmdTemp to the command,
''' while Cancel sets mbOK False and leaves mCmdTemp as it was. The %TYPECONDITION% token is always
''' kept as literal text in the where clause.
''' </summary>
Public Class frmFilter
    Public mbOK As Boolean
    Public mCmdTemp As String ' command string
    ''' <summary>
    ''' Set to 6 only when a pattern narrows the list; the select-all path leaves it unchanged.
    ''' </summary>
    Public mColCount As Integer

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'close the window, do nothing else
        Trace("frmFilter::cmdCancel_Click")
        mbOK = False
        Me.Hide()
    End Sub

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        Trace("frmFilter::cmdOk_Click")

        'update the field
        If Trim$(txtNameMatches.Text) = "" Then
            ' A blank pattern becomes * so it counts as match-all below.
            txtNameMatches.Text = "*"
        End If

        If Trim$(txtDescMatches.Text) = "" Then
            txtDescMatches.Text = "*"
        End If

        'now construct the command we want
        If Trim$(txtNameMatches.Text) = "*" And Trim$(txtDescMatches.Text) = "*" Then
            'select all
            mCmdTemp = "<meta> select name, type, freq, start, end, description where %TYPECONDITION% order by name"
            mbOK = True
            ' Hide rather than Close, so the caller can still read mbOK and mCmdTemp.
            Me.Hide()
            Exit Sub
        End If

        Dim selstring As String
        selstring = "name"
        mColCount = 1

        mColCount = mColCount + 1
        selstring = selstring & ",type"
        mColCount = mColCount + 1
        selstring = selstring & ",freq"
        mColCount = mColCount + 1
        selstring = selstring & ",start"
        mColCount = mColCount + 1
        selstring = selstring & ",end"
        mColCount = mColCount + 1
        selstring = selstring & ",description"

        Dim condstring As String
        condstring = ""
        If txtNameMatches.Text <> "*" Then
            If condstring > "" Then
                condstring = condstring & " and "
            End If

            condstring = condstring & "name matches """ & txtNameMatches.Text & """"
        End If

        If txtDescMatches.Text <> "*" Then
            If condstring > "" Then
                condstring = condstring & " and "
            End If

            ' The description pattern is upper-cased, while the name pattern is used as typed.
            condstring = condstring & "description matches """ & UCase$(txtDescMatches.Text) & """"
        End If

        If condstring > "" Then
            condstring = condstring & " and "
        End If
        ' For example, name ABC* with description * gives name matches "ABC*" and %TYPECONDITION%.
        condstring = condstring & "%TYPECONDITION%"

        'prepend the where
        If condstring > "" Then
            ' The placeholder step above ensures condstring is never empty here, so " where " is
            ' always prepended.
            condstring = " where " & condstring
        End If

        mCmdTemp = "<meta> select " & selstring & condstring & " order by name"

        'everything is ok
        mbOK = True

        'done
        Me.Hide()
    End Sub
End Class
