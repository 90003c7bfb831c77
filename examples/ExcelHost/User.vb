''' <summary>
''' Plays the user's part in the add-in's dialogs: waits for a window to open (the dialogs are modal, so this runs
''' inside their message loop), then types and clicks in it as a person would.
''' </summary>
Public Module User
    Private ReadOnly pending As New List(Of Timer)

    ''' <summary>When a window whose caption starts with caption becomes visible, runs act on it once.</summary>
    Public Sub WhenShown(caption As String, act As Action(Of Form))
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim f = Windows.Forms.Application.OpenForms.Cast(Of Form).FirstOrDefault(
                                   Function(x) x.Visible AndAlso x.Text.StartsWith(caption))
                               If f Is Nothing Then Return
                               t.Stop()
                               pending.Remove(t)
                               Try
                                   act(f)
                               Catch ex As Exception
                                   ' A step that does not fit the window closes it rather than leaving it waiting.
                                   Console.WriteLine("(" & f.Text & ": " & ex.Message & ")")
                                   f.Close()
                               End Try
                           End Sub
        pending.Add(t)
        t.Start()
    End Sub

    ''' <summary>Stops waiting for windows that did not open.</summary>
    Public Sub ForgetPending()
        For Each t In pending
            t.Stop()
        Next
        pending.Clear()
    End Sub

    Public Function Find(Of T As Control)(parent As Control, Optional match As Func(Of T, Boolean) = Nothing) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso (match Is Nothing OrElse match(CType(c, T))) Then Return CType(c, T)
            Dim inner = Find(Of T)(c, match)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Clicks the button whose caption, without its access-key mark, is text.</summary>
    Public Sub Click(f As Form, text As String)
        Dim b = Find(Of Button)(f, Function(x) x.Text.Replace("&", "") = text)
        If b Is Nothing Then Throw New ArgumentException("No button " & text & " in " & f.Text)
        b.PerformClick()
    End Sub

    ''' <summary>Types the file name into the open-file dialog and presses its Open button.</summary>
    Public Sub PickFile(f As Form, file As String)
        Find(Of ComboBox)(f, Function(x) x.DropDownStyle = ComboBoxStyle.DropDown).Text = file
        Click(f, "Open")
    End Sub

    ''' <summary>Selects the grid row whose first cell is name.</summary>
    Public Sub SelectRow(f As Form, name As String)
        Dim grid = Find(Of DataGridView)(f)
        Dim row = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) String.Equals(CStr(r.Cells(0).Value), name, StringComparison.OrdinalIgnoreCase))
        grid.CurrentCell = row.Cells(0)
    End Sub
End Module
