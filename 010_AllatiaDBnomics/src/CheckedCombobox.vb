''' <summary>
''' A drop-down list whose items carry check boxes: the dimension filter of ucDimension. Picking an
''' item toggles its check, and each change of the checks raises TextChanged, the signal that
''' ucDimension listens to. The edit box shows the checked items.
''' </summary>
Public Class CheckedCombobox
    Inherits ComboBox

    Private mChecked As New HashSet(Of String)

    ''' <summary>The items of the list (the combo's own Items).</summary>
    Public ReadOnly Property CheckedComboboxItems As ComboBox.ObjectCollection
        Get
            Return Items
        End Get
    End Property

    ''' <summary>The checked items, in list order.</summary>
    Public ReadOnly Property checkedItems As List(Of String)
        Get
            Return Items.Cast(Of Object).Select(Function(o) o.ToString).Where(Function(s) mChecked.Contains(s)).ToList
        End Get
    End Property

    Protected Overrides Sub OnSelectionChangeCommitted(e As EventArgs)
        MyBase.OnSelectionChangeCommitted(e)
        If SelectedIndex < 0 Then Return
        Dim item As String = Items(SelectedIndex).ToString
        If Not mChecked.Remove(item) Then mChecked.Add(item)
        Invalidate()
        OnTextChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnMeasureItem(e As MeasureItemEventArgs)
        MyBase.OnMeasureItem(e)
        e.ItemHeight = Font.Height + 4
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index >= 0 Then
            Dim text As String
            Dim left As Integer = e.Bounds.Left + 2
            If (e.State And DrawItemState.ComboBoxEdit) = DrawItemState.ComboBoxEdit Then
                ' The edit box lists the checked items, or says that none is.
                Dim checkedList = checkedItems
                text = If(checkedList.Count = 0, "(none checked)", String.Join("; ", checkedList))
            Else
                text = Items(e.Index).ToString
                Dim size As Integer = e.Bounds.Height - 4
                ControlPaint.DrawCheckBox(e.Graphics, New Rectangle(left, e.Bounds.Top + 2, size, size),
                                          If(mChecked.Contains(text), ButtonState.Checked, ButtonState.Normal))
                left += size + 4
            End If
            TextRenderer.DrawText(e.Graphics, text, e.Font, New Point(left, e.Bounds.Top + 1), e.ForeColor)
        End If
        e.DrawFocusRectangle()
    End Sub

End Class
