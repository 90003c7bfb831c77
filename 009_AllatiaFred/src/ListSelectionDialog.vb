''' <summary>
''' Lets the user pick from a list. itemLimit sets the mode: -1 a checklist with checkedItems ticked,
''' 0 a single pick, 1 or more a multiple selection. selectedIndex is preselected in the list modes.
''' On OK, selectedItems holds the ticked or selected entries and selectedItem the first of them;
''' on Cancel both stay Nothing.
''' </summary>
Public Class ListSelectionDialog
    Inherits Form

    ''' <summary>
    ''' Both stay Nothing on Cancel. With OK and nothing picked, selectedItems becomes an empty
    ''' array while selectedItem stays Nothing.
    ''' </summary>
    Public selectedItem As String = Nothing
    Public selectedItems As String() = Nothing

    Friend WithEvents ItemList As ListBox
    Friend WithEvents OkButton As New Button With {.DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left}
    Friend WithEvents CancelButton1 As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    Private isChecklist As Boolean

    Public Sub New(ByVal owner As CategoryBrowserControl, ByVal items As String(), ByVal title As String, Optional ByVal okText As String = Nothing, Optional ByVal selectedIndex As Integer = -1, Optional ByVal itemLimit As Integer = 0, Optional ByVal checkedItems As String() = Nothing)
        Text = title
        ShowInTaskbar = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(360, 380)
        If owner IsNot Nothing Then Me.Owner = owner.FindForm()

        isChecklist = (itemLimit < 0)
        If isChecklist Then
            ItemList = New CheckedListBox With {.CheckOnClick = True}
        Else
            ' Only the sign of itemLimit matters in this class. Any positive value gives
            ' MultiExtended selection with no cap on the count.
            ItemList = New ListBox With {.SelectionMode = If(itemLimit > 0, SelectionMode.MultiExtended, SelectionMode.One)}
        End If
        ItemList.Location = New Point(8, 8)
        ItemList.Size = New Size(344, 328)
        ItemList.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ' Lets the list fill its anchored bounds exactly instead of snapping to a whole number of
        ' rows.
        ItemList.IntegralHeight = False
        If items IsNot Nothing Then ItemList.Items.AddRange(items)

        If isChecklist Then
            If checkedItems IsNot Nothing Then
                For k As Integer = 0 To ItemList.Items.Count - 1
                    ' Matches by exact string, so every entry equal to a checked name is ticked,
                    ' duplicates included.
                    If checkedItems.Contains(CStr(ItemList.Items(k))) Then CType(ItemList, CheckedListBox).SetItemChecked(k, True)
                Next
            End If
        ElseIf selectedIndex >= 0 And selectedIndex < ItemList.Items.Count Then
            ItemList.SelectedIndex = selectedIndex
        End If

        ' Len of Nothing is 0, so a missing or empty okText gives "OK".
        OkButton.Text = If(Len(okText) > 0, okText, "OK")
        OkButton.AutoSize = True
        OkButton.Location = New Point(8, 346)
        CancelButton1.Location = New Point(277, 346)
        ' In list modes OK needs a selection. A checklist can always be confirmed, even with
        ' nothing ticked.
        OkButton.Enabled = isChecklist OrElse ItemList.SelectedIndex >= 0

        Controls.AddRange(New Control() {ItemList, OkButton, CancelButton1})
        AcceptButton = OkButton
        CancelButton = CancelButton1
    End Sub

    Private Sub ItemList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ItemList.SelectedIndexChanged
        OkButton.Enabled = isChecklist OrElse ItemList.SelectedIndex >= 0
    End Sub

    Private Sub ItemList_DoubleClick(sender As Object, e As EventArgs) Handles ItemList.DoubleClick
        ' A double-click accepts only in list modes; in a checklist it just toggles the item.
        If Not isChecklist AndAlso ItemList.SelectedIndex >= 0 Then OkButton.PerformClick()
    End Sub

    ''' <summary>
    ''' Runs before the button's DialogResult closes the form, so the fields are filled by the time
    ''' ShowDialog returns. This also holds when the close comes through PerformClick.
    ''' </summary>
    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        Dim picked As IList
        If isChecklist Then
            picked = CType(ItemList, CheckedListBox).CheckedItems
        Else
            picked = ItemList.SelectedItems
        End If
        ' With nothing picked, the bound is -1, which yields an empty array, so selectedItem is
        ' left Nothing.
        ReDim selectedItems(picked.Count - 1)
        For k As Integer = 0 To picked.Count - 1
            selectedItems(k) = CStr(picked(k))
        Next
        If selectedItems.Length > 0 Then selectedItem = selectedItems(0)
    End Sub
End Class
