Option Compare Text

Imports System.IO
Imports EViewsAllatia

''' <summary>
''' The "Search By" view: a keyword finds the indicators whose name holds it (category 300000000
''' of the source), and the list then walks into them (dimensions, values, series) like
''' ucCategoryResults, passing the search text on every request. Rows are told apart by Name as
''' there: a numeric id, ".." or a series name.
''' </summary>
Public Class ucSearchResults

    ''' <summary>
    ''' Holds the id the source reports as loaded, which is not always the id that was asked for.
    ''' </summary>
    Private currentId As Integer = -1
    ''' <summary>
    ''' -1 means no parent, and LoadCategory then adds no ".." row.
    ''' </summary>
    Private parentId As Integer = -1
    Private description As String = Nothing
    Private path As String = Nothing
    ''' <summary>
    ''' These are parallel arrays filled by GetCategoryInfo: element j of an id or name array goes
    ''' with element j of its description array.
    ''' </summary>
    Private childCategoryIds() As Integer = Nothing
    Private childCategoryDescriptions() As String = Nothing
    Private childSeriesNames() As String = Nothing
    Private childSeriesDescriptions() As String = Nothing
    ''' <summary>
    ''' Kept between calls so that every later LoadCategory (folder, "..") sends the same search
    ''' text. It stays empty until the first search.
    ''' </summary>
    Private vsearchText As String = ""
    Private mfrmParent As CategoryBrowserControl

    Private lastClickLocation As Point
    ''' <summary>
    ''' 2 after a mouse press, 1 once a drag has started from that press, 0 after release. Only
    ''' state 2 can start a drag, so one press starts at most one drag.
    ''' </summary>
    Private DragInitialized As Integer = 0

    Public Sub New(ByVal frmParent As CategoryBrowserControl)
        InitializeComponent()
        mfrmParent = frmParent
        SearchListView.SmallImageList = frmParent.ImageList1
    End Sub

    Private Sub SearchBtn_Click(sender As Object, e As EventArgs) Handles SearchBtn.Click
        DoSearch()
    End Sub

    Private Sub searchTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles searchTB.KeyPress
        ' ChrW(Keys.Enter) is character 13, the carriage return that the Enter key types into
        ' KeyPress.
        If e.KeyChar = ChrW(Keys.Enter) Then DoSearch()
    End Sub

    Private Sub DoSearch()
        vsearchText = searchTB.Text.Trim
        ' Text that is only whitespace also counts as empty, so nothing is cleared or loaded.
        If vsearchText.Length = 0 Then Exit Sub
        ' Search ids depend on the position in the reply, so the last search's entries must go first.
        mfrmParent.source.ClearSearchResults()
        ' Loads the fixed search category with the vsearchText set above.
        LoadCategory(300000000)
    End Sub

    Public Sub LoadCategory(categoryId As Integer, Optional targetItem As String = Nothing)
        Me.Cursor = Cursors.WaitCursor
        Try
            ' If this throws, the Return in the Catch skips all the drawing below, so the list and
            ' breadcrumb keep their previous contents.
            currentId = mfrmParent.source.GetCategoryInfo(categoryId, parentId, description, path,
                                                       childCategoryIds, childCategoryDescriptions, childSeriesNames, childSeriesDescriptions, vsearchText)
            ' The browser control keeps its own copy of this state. Its breadcrumb climbs from the
            ' stored current and parent ids.
            mfrmParent.SetVariables(parentId, description, path,
                                    childCategoryIds, childCategoryDescriptions, childSeriesNames, childSeriesDescriptions, currentId)
        Catch ex As System.Runtime.InteropServices.COMException
            ' The cursor is reset in the Catch too, because the Return there skips the reset after
            ' the Try.
            Me.Cursor = Cursors.Default
            MsgBox("Error: " & ex.Message, MsgBoxStyle.Exclamation)
            Return
        End Try
        Me.Cursor = Cursors.Default

        mfrmParent.PopulateMenuStrip(path)
        SearchListView.Clear()
        ' Clear above also removed the old columns, so one column headed by the path is added each
        ' time.
        SearchListView.Columns.Add(path)
        ' The key (Name) is what the click and selection handlers test; the text is only for
        ' display.
        If parentId >= 0 Then SearchListView.Items.Add("..", "..", 0)
        For j = 0 To childCategoryIds.Count - 1
            ' A category id becomes the Name as text, so IsNumeric in the handlers tells folders
            ' from series names.
            SearchListView.Items.Add(CStr(childCategoryIds(j)), childCategoryDescriptions(j), 0)
        Next
        For j = 0 To childSeriesNames.Count - 1
            ' Series rows use image 1 and show their name as a tooltip, because the row text is
            ' the description.
            SearchListView.Items.Add(childSeriesNames(j), childSeriesDescriptions(j), 1).ToolTipText = childSeriesNames(j)
        Next
        SearchListView.ShowItemToolTips = True
        ' The comparer puts ".." first, then folders, then series, each group ordered by displayed
        ' text.
        SearchListView.ListViewItemSorter = New CategoryBrowserControl.CategoryBrowserItemComparer
        SearchListView.Sort()
        SearchListView.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

        ' Len returns 0 for Nothing, so callers can leave out targetItem.
        If Len(targetItem) > 0 Then
            ' Find matches the item key (Name), not the text. False keeps it from searching
            ' subitems.
            Dim itms = SearchListView.Items.Find(targetItem, False)
            If itms.Count > 0 Then
                itms(0).Selected = True
                itms(0).EnsureVisible()
            End If
        End If
    End Sub

    Private Sub SearchListView_Click(sender As Object, e As EventArgs) Handles SearchListView.Click
        If SearchListView.SelectedItems.Count > 0 Then
            Dim id As String = SearchListView.SelectedItems(0).Name
            ' Series rows are neither ".." nor numeric, so a single click on one does nothing
            ' here.
            If id = ".." Then
                LoadCategory(parentId)
            ElseIf IsNumeric(id) Then
                LoadCategory(CInt(id))
            End If
        End If
    End Sub

    Private Sub SearchListView_KeyUp(sender As Object, e As KeyEventArgs) Handles SearchListView.KeyUp
        ' Enter acts like a click, and only the first selected item counts.
        If e.KeyCode = Keys.Enter Then SearchListView_Click(sender, Nothing)
    End Sub

    Private Sub SearchListView_DoubleClick(sender As Object, e As EventArgs) Handles SearchListView.DoubleClick, OpenToolStripMenuItem.Click
        ' A series selection is previewed. Otherwise only the Open menu item falls back to
        ' navigating into a folder; a double-click on a folder relies on its first click having
        ' loaded it.
        If PrepareCurrentSelection() Then
            mfrmParent.SendMessage(MessageId.PreviewSelected)
        ElseIf sender Is OpenToolStripMenuItem Then
            SearchListView_Click(sender, e)
        End If
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        If PrepareCurrentSelection() Then mfrmParent.SendMessage(MessageId.CopySelected)
    End Sub

    Private Sub SearchListView_MouseDown(sender As Object, e As MouseEventArgs) Handles SearchListView.MouseDown
        lastClickLocation = e.Location
        DragInitialized = 2
    End Sub

    Private Sub SearchListView_MouseUp(sender As Object, e As MouseEventArgs) Handles SearchListView.MouseUp
        DragInitialized = 0
    End Sub

    Private Sub SearchListView_MouseMove(sender As Object, e As MouseEventArgs) Handles SearchListView.MouseMove
        ' Needs the left or right button held, a recorded press, and a move of at least 2 pixels
        ' on either axis, so a plain click never starts a drag.
        If (e.Button = MouseButtons.Left Or e.Button = MouseButtons.Right) AndAlso DragInitialized = 2 AndAlso
            (Math.Abs(e.X - lastClickLocation.X) >= 2 Or Math.Abs(e.Y - lastClickLocation.Y) >= 2) Then
            ' Set before the selection is checked, so a press over folders also gives up dragging
            ' until the next press.
            DragInitialized = 1
            If PrepareCurrentSelection() Then
                ' The host builds the drag payload: a left drag asks for a copy, a right drag for
                ' a link. Nothing means there is no payload and no drag.
                Dim data As Object = mfrmParent.SendMessage(If(e.Button = MouseButtons.Left, MessageId.DragSelected, MessageId.DragSelectedAsLink))
                If data IsNot Nothing Then
                    Dim dobj As New DataObject()
                    dobj.SetData("EViewsAllatiaBrowserSelection", New MemoryStream(CType(data, Byte())))
                    SearchListView.DoDragDrop(dobj, DragDropEffects.Copy)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hands the selected series rows (not folders or "..") to the source; False when there are none.
    ''' </summary>
    Private Function PrepareCurrentSelection() As Boolean
        Dim sids As New List(Of String)
        For Each item As ListViewItem In SearchListView.SelectedItems
            ' And evaluates both sides. A row counts as a series only when its name is neither
            ' numeric nor "..".
            If Not IsNumeric(item.Name) And item.Name <> ".." Then sids.Add(item.Name)
        Next
        ' With no series selected, the source is not called at all.
        If sids.Count = 0 Then Return False
        mfrmParent.source.PrepareBrowserSelection(sids.ToArray)
        Return True
    End Function
End Class
