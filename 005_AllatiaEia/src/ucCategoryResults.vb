' Shows one category of a data source as a list, fetching its parent, path, child categories and
' series through the parent control's source and passing them back to the parent. Clicking the
' ".." row, a category row with a numeric key or the "Search By" row navigates, either by
' reloading the list or by swapping in a search results control. Series rows can be previewed,
' copied, dragged or charted. Each series action first hands the selected keys to the source
' through PrepareCurrentSelection and only then sends a message to the parent. Timer2 loads a
' chart for a single selected series, and Timer3 slides the chart panel open or shut.
Imports System.Runtime.InteropServices
Imports EViewsAllatia
Public Class ucCategoryResults
    ''' <summary>
    ''' Starts at -1, so the first load passes -1 to GetCategoryInfo; it is then replaced by the id
    ''' the source returns and is used for the browse link when nothing is selected.
    ''' </summary>
    Private currentId As Integer = -1
    ''' <summary>
    ''' A value of 0 or more gives the list a ".." row; a negative value marks the top level, which
    ''' shows "Search By" instead and may get the second context menu.
    ''' </summary>
    Private parentId As Integer = -1
    Private description As String = Nothing
    Private path As String = Nothing
    ''' <summary>
    ''' These four are read as parallel arrays after GetCategoryInfo, where index n of the ids
    ''' matches index n of the descriptions, and likewise for series.
    ''' </summary>
    Private childCategoryIds() As Integer = Nothing
    Private childCategoryDescriptions() As String = Nothing
    Private childSeriesNames() As String = Nothing
    Private childSeriesDescriptions() As String = Nothing
    Private mfrmParent As CategoryBrowserControl
    ''' <summary>
    ''' Together with lastClickLocation this records the latest mouse-down, which serves as the drag
    ''' origin and lets Click ignore a right-button press.
    ''' </summary>
    Private lastClickButton As MouseButtons
    Private lastClickLocation As Point
    ''' <summary>
    ''' Set to 2 on mouse-down (drag armed), 1 once a drag has started and 0 on mouse-up.
    ''' </summary>
    Private DragInitialized As Integer = 0
    Public Sub New(ByVal frmParent As CategoryBrowserControl)
        Me.InitializeComponent()
        mfrmParent = frmParent
        ' The chart checkbox stays hidden until LoadCategory finds series.
        ShowChartCB.Visible = False
    End Sub
    Private Sub ucCategoryResults_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The chart panel is hidden and the splitter pushed to full width so the list fills the
        ' control; Timer3 later slides it open.
        SplitContainer1.Panel2.Visible = False
        SplitContainer1.SplitterDistance = SplitContainer1.Width
        LoadCategory(currentId)
    End Sub
    Public Sub LoadCategory(ByVal categoryId As Integer)
        Me.Cursor = Cursors.WaitCursor
        ' Unchecking raises CheckedChanged, which starts Timer3 so that a chart panel left open
        ' from the previous category closes.
        ShowChartCB.Checked = False
        Try
            currentId = mfrmParent.source.GetCategoryInfo(categoryId, parentId, description, path, childCategoryIds, childCategoryDescriptions, childSeriesNames, childSeriesDescriptions)
            mfrmParent.SetVariables(parentId, description, path, childCategoryIds, childCategoryDescriptions, childSeriesNames, childSeriesDescriptions, currentId)
        Catch ex As COMException
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        Me.Cursor = Cursors.Default
        ChildListView.Clear()
        Dim column As New ColumnHeader
        column.Name = "name"
        column.Text = path
        ChildListView.Columns.Add(column)
        ChildListView.View = View.Details
        ChildListView.ShowItemToolTips = True
        ' Sorting must be off while filling so each Add appends at the end, which keeps counter
        ' equal to the new row's index.
        ChildListView.Sorting = SortOrder.None
        ' Example: with a parent, 2 categories and 3 series, ".." is row 0, the categories are
        ' rows 1 and 2, and the series are rows 3 to 5. Image 0 marks ".." and categories, 1 marks
        ' series and 2 marks "Search By".
        Dim counter As Integer = 0
        If parentId >= 0 Then
            ChildListView.Items.Add("..", "..", 0)
            ChildListView.Items(counter).ToolTipText = Nothing
            counter += 1
        Else
            ChildListView.Items.Insert(0, "Search By", "Search By", 2)
            ChildListView.Items(0).ToolTipText = Nothing
            counter += 1
        End If
        For n As Integer = 0 To childCategoryIds.Count - 1
            ' Category rows use the id as text for their key, and the handlers use IsNumeric(key)
            ' on that key to tell categories from series.
            ChildListView.Items.Add(CStr(childCategoryIds(n)), childCategoryDescriptions(n), 0)
            ChildListView.Items(counter).ToolTipText = "Category Id: " & childCategoryIds(n)
            counter += 1
        Next
        For n As Integer = 0 To childSeriesNames.Count - 1
            ChildListView.Items.Add(childSeriesNames(n), childSeriesDescriptions(n), 1)
            ChildListView.Items(counter).ToolTipText = childSeriesNames(n)
            counter += 1
        Next
        ' Sorting happens only after all rows and tooltips are set, because the tooltips were
        ' assigned by position.
        ChildListView.ListViewItemSorter = New CategoryBrowserControl.CategoryBrowserItemComparer
        ChildListView.Sorting = SortOrder.Ascending
        ChildListView.Sort()
        ChildListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        ' Widens the single column to at least the list width minus 10; for example, a list 300
        ' wide with content 120 wide gives a column of 290.
        If ChildListView.Columns(0).Width < ChildListView.Width - 10 Then ChildListView.Columns(0).Width = ChildListView.Width - 10
        mfrmParent.PopulateMenuStrip(path)
        ' Only the top level of a source that supports downloads gets ContextMenuStrip2; every
        ' other list gets ContextMenuStrip1.
        If parentId >= 0 Or Not mfrmParent.sourceSupportsDownloads Then
            ChildListView.ContextMenuStrip = ContextMenuStrip1
        Else
            ChildListView.ContextMenuStrip = ContextMenuStrip2
        End If
        If childSeriesNames.Count > 0 Then
            ShowChartCB.Visible = True
        Else
            ShowChartCB.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' This control is hidden, not removed, and a search results control of the same size is added
    ''' to the parent's panel.
    ''' </summary>
    Public Sub LoadSearch()
        Me.Hide()
        Dim SearchResults As New ucSearchResults(mfrmParent)
        mfrmParent.ucPanel.Controls.Add(SearchResults)
        SearchResults.Size = Me.Size
    End Sub
    Private Sub ChildListView_Click(sender As Object, e As EventArgs) Handles ChildListView.Click
        ' Skipped only when the last press was the right button and the drag state is not yet back
        ' to 0. KeyUp calls this with Nothing, which is never read.
        If DragInitialized = 0 Or lastClickButton <> MouseButtons.Right Then
            If ChildListView.SelectedItems.Count > 0 Then
                Dim key As String = ChildListView.SelectedItems(0).Name
                Select Case key
                    Case ".."
                        LoadCategory(parentId)
                        Exit Sub
                    Case "Search By"
                        mfrmParent.PopulateMenuStrip("EIA Data Sets > Search By")
                        LoadSearch()
                        Exit Sub
                    Case Else
                        If IsNumeric(key) Then
                            LoadCategory(CInt(key))
                            Exit Sub
                        Else
                            ' A series row shows the chart checkbox and starts Timer2, which
                            ' charts it only if the box is checked.
                            ShowChartCB.Visible = True
                            Timer2.Enabled = True
                        End If
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only series rows react here; ".." and category rows were already handled by the Click that
    ''' comes before a double-click.
    ''' </summary>
    Private Sub ChildListView_DoubleClick(sender As Object, e As EventArgs) Handles ChildListView.DoubleClick
        If ChildListView.SelectedItems.Count > 0 Then
            Dim key As String = ChildListView.SelectedItems(0).Name
            Select Case key
                Case ".."
                Case Else
                    If Not IsNumeric(key) Then
                        If PrepareCurrentSelection() Then mfrmParent.SendMessage(MessageId.PreviewSelected, Nothing)
                    End If
            End Select
        End If
    End Sub
    Private Sub ChildListView_MouseDown(sender As Object, e As MouseEventArgs) Handles ChildListView.MouseDown
        lastClickButton = e.Button
        lastClickLocation = e.Location
        DragInitialized = 2
    End Sub
    Private Sub ChildListView_MouseUp(sender As Object, e As MouseEventArgs) Handles ChildListView.MouseUp
        DragInitialized = 0
    End Sub
    Private Sub ChildListView_MouseMove(sender As Object, e As MouseEventArgs) Handles ChildListView.MouseMove
        Dim minDistance As Integer = 2
        ' Example: a press at (10,10) followed by a move to (11,12) changes Y by 2, so the drag
        ' starts. Setting the state to 1 lets the drag start only once per press.
        If ((e.Button = MouseButtons.Left Or e.Button = MouseButtons.Right) And _
            (Math.Abs(e.Location.X - lastClickLocation.X) >= minDistance Or _
             Math.Abs(e.Location.Y - lastClickLocation.Y) >= minDistance) _
                 And DragInitialized = 2) Then
            DragInitialized = 1
            If ChildListView.SelectedItems.Count > 0 Then
                If PrepareCurrentSelection() Then
                    Dim msgId As MessageId
                    If e.Button = MouseButtons.Left Then
                        msgId = MessageId.DragSelected
                    Else
                        msgId = MessageId.DragSelectedAsLink
                    End If
                    Dim b As Object = mfrmParent.SendMessage(msgId, Nothing)
                    ' If the parent replies with Nothing, no drag begins.
                    If b IsNot Nothing Then
                        Dim data As Byte() = b
                        Dim obj As New DataObject()
                        ' The byte array from the parent is passed in a MemoryStream under the
                        ' format name "EViewsAllatiaBrowserSelection". The left button requests
                        ' DragSelected and the right button requests DragSelectedAsLink.
                        obj.SetData("EViewsAllatiaBrowserSelection", New IO.MemoryStream(data))
                        ChildListView.DoDragDrop(obj, DragDropEffects.Copy)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The first pass counts series rows, meaning keys that are not numeric, "..", or "Search By".
    ''' The second pass fills an array of exactly that size. With no matches, Dim(-1) gives an empty
    ''' array, so callers can read Count. Example: selecting "..", one category and two series
    ''' returns the two series keys in selection order.
    ''' </summary>
    Private Function GetSelectedSeriesIds() As String()
        Dim count As Integer = 0
        For Each x As ListViewItem In ChildListView.SelectedItems
            Dim key As String = x.Name
            If Not IsNumeric(key) And key <> ".." And key <> "Search By" Then count += 1
        Next
        Dim selectedSeriesIds(count - 1) As String
        count = 0
        For Each x As ListViewItem In ChildListView.SelectedItems
            Dim key As String = x.Name
            If Not IsNumeric(key) And key <> ".." And key <> "Search By" Then
                selectedSeriesIds(count) = key
                count += 1
            End If
        Next
        Return selectedSeriesIds
    End Function
    ''' <summary>
    ''' The source is told about the selection even when it is empty. The result is True only if at
    ''' least one series is selected, and this gates every SendMessage.
    ''' </summary>
    Private Function PrepareCurrentSelection() As Boolean
        Dim selectedSeriesIds() As String = GetSelectedSeriesIds()
        mfrmParent.source.PrepareBrowserSelection(selectedSeriesIds)
        Return (selectedSeriesIds IsNot Nothing) AndAlso (selectedSeriesIds.Count > 0)
    End Function

    Private Sub ChildListView_KeyUp(sender As Object, e As KeyEventArgs) Handles ChildListView.KeyUp
        ' Any key release restarts Timer2, so moving with the arrow keys refreshes the chart.
        Timer2.Enabled = True
        If e.KeyCode = Keys.Enter Then
            ChildListView_Click(sender, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Works like a click except for "Search By": it falls into Case Else as a non-numeric key,
    ''' gets filtered out by GetSelectedSeriesIds, and so nothing is sent.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click, OpenToolStripMenuItem2.Click
        If ChildListView.SelectedItems.Count > 0 Then
            Dim key As String = ChildListView.SelectedItems(0).Name
            Select Case key
                Case ".."
                    LoadCategory(parentId)
                    Exit Sub
                Case Else
                    If IsNumeric(key) Then
                        LoadCategory(CInt(key))
                        Exit Sub
                    Else
                        If PrepareCurrentSelection() Then mfrmParent.SendMessage(MessageId.PreviewSelected, Nothing)
                    End If
            End Select
        End If
    End Sub
    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        If ChildListView.SelectedItems.Count > 0 Then
            If PrepareCurrentSelection() Then mfrmParent.SendMessage(MessageId.CopySelected, Nothing)
        End If
    End Sub
    Private Sub DownloadBulkFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DownloadBulkFileToolStripMenuItem.Click
        ' Only the first selected row is used, and only when it is a category row.
        If ChildListView.SelectedItems.Count > 0 Then
            Dim key As String = ChildListView.SelectedItems(0).Name
            If IsNumeric(key) Then
                Me.Cursor = Cursors.WaitCursor
                mfrmParent.source.DownloadCategoryContent(CInt(key))
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' A one-shot timer that turns itself off and then focuses the list.
        Timer1.Enabled = False
        ChildListView.Focus()

    End Sub
    Private Sub BrowseLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseLink.LinkClicked
        BrowseLink.LinkVisited = True
        Dim url As String
        ' With nothing selected, the current category's page is opened; otherwise the first
        ' selected series is used, and nothing opens if only categories or special rows are
        ' selected.
        If (ChildListView.SelectedItems.Count = 0) Then
            url = "https://www.eia.gov/opendata/qb.php?category=" & currentId
            System.Diagnostics.Process.Start(url)
        Else
            Dim selectedSeriesIds() As String = GetSelectedSeriesIds()
            If (selectedSeriesIds.Count > 0) Then
                url = "https://www.eia.gov/opendata/qb.php?sdid=" & selectedSeriesIds(0)
                System.Diagnostics.Process.Start(url)
            End If
        End If
    End Sub
    Private Sub ShowChartCB_CheckedChanged(sender As Object, e As EventArgs) Handles ShowChartCB.CheckedChanged
        ' Checking the box opens the panel and, if a series is selected, refocuses the list and
        ' starts Timer2. Timer3 runs on every change and decides itself whether to open or close.
        If ShowChartCB.Checked Then
            Dim selectedSeriesIds() As String = GetSelectedSeriesIds()
            SplitContainer1.Panel2.Visible = True
            If (selectedSeriesIds.Count > 0) Then
                ChildListView.Items.Item(ChildListView.SelectedItems(0).Index).Selected = True
                ChildListView.Select()
                Timer2.Enabled = True
            End If
        End If
        Timer3.Enabled = True
    End Sub
    Private Sub ucCategoryResults_HandleDestroyed(sender As Object, e As EventArgs) Handles MyBase.HandleDestroyed
        ' The web view is taken out of the panel when the handle goes away.
        If SplitContainer1.Panel2.Controls.Contains(WebViewCompatible1) Then SplitContainer1.Panel2.Controls.Remove(WebViewCompatible1)
    End Sub
    ''' <summary>
    ''' Many selection or key events within one interval end in a single navigation. A chart loads
    ''' only when the box is checked and exactly one series is selected, so a multiple selection
    ''' keeps the previous chart.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        Dim selectedSeriesIds() As String = GetSelectedSeriesIds()
        If ShowChartCB.Checked And selectedSeriesIds.Count = 1 Then
            Dim apiKey As String = mfrmParent.source.GetApiKeyFromSourceDb
            Dim url As String = "https://www.eia.gov/opendata/embed/iframe.php?series_id=" & selectedSeriesIds(0) & "&api_key=" & apiKey
            WebViewCompatible1.Navigate(url)
        End If
    End Sub
    Private Sub ChildListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ChildListView.SelectedIndexChanged
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Each tick moves the splitter 20 pixels. When opening, it stops once the splitter distance is
    ''' no larger than Panel2's width; for example, a width of 600 with a 4-pixel splitter stops at
    ''' 280, where Panel2 is 316. When closing, it stops once the distance reaches the full width.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        If ShowChartCB.Checked AndAlso ChildListView.SelectedItems.Count = 1 Then
            SplitContainer1.Panel2.Visible = True
            If SplitContainer1.Panel2.Visible Then
                SplitContainer1.SplitterDistance -= 20
                If SplitContainer1.SplitterDistance <= SplitContainer1.Panel2.Width Then
                    Timer3.Enabled = False
                    Me.Refresh()
                End If
            End If
        Else
            SplitContainer1.Panel2.Visible = False
            SplitContainer1.SplitterDistance += 20
            If SplitContainer1.SplitterDistance >= SplitContainer1.Width Then
                Timer3.Enabled = False
                Me.Refresh()
            End If
        End If
    End Sub
End Class
