' Runs paged searches through the parent control's data source, lists the matches in a ListView,
' and lets the user page through them, drag, copy, preview or browse the selected series, or show
' a chart beside the list. The search button, Enter key and paging buttons only set the search
' fields and mPageNumber and then enable Timer2. Timer2_Tick does the actual search, and
' LoadResults rebuilds the list from mSeriesHT. Actions on the selection first pass the selected
' series ids to the source through PrepareCurrentSelection and then send a message to the parent.
' The chart checkbox starts Timer3, which slides the splitter open or closed.
Imports System.IO
Imports EViewsAllatia


Public Class ucSearchResults
    ''' <summary>
    ''' The parent supplies the data source, the panel that holds sibling views such as
    ''' ucCategoryResults, and SendMessage for the drag, copy and preview actions.
    ''' </summary>
    Private mfrmParent As CategoryBrowserControl
    ''' <summary>
    ''' Filled by SearchBy through a by-reference argument; LoadResults shows each Value in the
    ''' Description column and each Key in the SeriesId column.
    ''' </summary>
    Private mSeriesHT As Hashtable
    ''' <summary>
    ''' Set by SearchBy; it bounds NextPage, LastPage and the page typed into TotalPagesTB.
    ''' </summary>
    Private mTotalPages As Integer
    Private vPath As String
    Private vsearchText As String
    Private mPageNumber As Integer  ' This holds the seriesPage number looking at
    Private mTotalResults As Integer  ' This holds the total seriesPage ct
    Private mSearchTerm As String 'This holds the name of what we are searching on

    ''' <summary>
    ''' Turning AutoSize off is what lets the fixed heights below take effect; the chart checkbox
    ''' stays hidden until LoadResults finds rows.
    ''' </summary>
    Public Sub New(ByVal frmParent As CategoryBrowserControl)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        searchTB.AutoSize = False
        searchTB.Height = 28
        TotalPagesTB.AutoSize = False
        TotalPagesTB.Height = 26
        mfrmParent = frmParent
        ShowChartCB.Visible = False
    End Sub

    ''' <summary>
    ''' The paging controls stay disabled until the first search, and a splitter distance equal to
    ''' the full width keeps the chart panel collapsed.
    ''' </summary>
    Private Sub ucSearchResults_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        searchByCB.SelectedIndex = 0 ' Show the first dropdown

        mPageNumber = 1  ' Show the first page
        SplitContainer1.Panel2.Visible = False

        ' Disable the buttons
        FirstPage.Enabled = False
        LastPage.Enabled = False
        PreviousPage.Enabled = False
        NextPage.Enabled = False
        TotalPagesTB.Enabled = False
        BrowseLink.Enabled = False

        SplitContainer1.SplitterDistance = SplitContainer1.Width

    End Sub

    Private Sub SearchBtn_Click(sender As Object, e As EventArgs) Handles SearchBtn.Click

        DoSearch()

    End Sub

    ''' <summary>
    ''' Maps the dropdown text to a field name: "Keyword(s)" and any unknown text give "name",
    ''' "Series ID" gives "series_id", and "Category ID" gives an empty string, which Timer2_Tick
    ''' treats as a category lookup. A new search always restarts at page 1.
    ''' </summary>
    Private Sub DoSearch()
        ' Save the search term
        mSearchTerm = searchByCB.GetItemText(searchByCB.SelectedItem)

        Dim searchBy As String = "name"
        If mSearchTerm.Equals("Keyword(s)") Then
            searchBy = "name"
        ElseIf mSearchTerm.Equals("Series ID") Then
            searchBy = "series_id"
        ElseIf mSearchTerm.Equals("Category ID") Then
            searchBy = ""
        End If

        mSearchTerm = searchBy
        vsearchText = searchTB.Text
        mPageNumber = 1

        ' This will do the search
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Timer2 turns itself off first, so each request runs one search.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        TotalPagesTB.Text = mPageNumber
        ' Empty search text does nothing and leaves the buttons as they were.
        If vsearchText.Length > 0 Then
            If mSearchTerm.Length > 0 Then
                ' SearchBy takes a zero-based page, so the displayed page 3 is sent as 2; the page
                ' count, result table and result total come back through the reference arguments.
                Call mfrmParent.source.SearchBy(mSearchTerm, vsearchText, mPageNumber - 1, mTotalPages, mSeriesHT, mTotalResults)
                LoadResults()
                PageCountLB.Text = "Total pages: " & mTotalPages
            ElseIf IsNumeric(vsearchText) Then
                ' This searches by category.  Find a category search page and show it
                For Each matchedItem As Control In mfrmParent.ucPanel.Controls
                    ' For a numeric category id, only the first ucCategoryResults found in the
                    ' parent's panel is shown and loaded; non-numeric text with "Category ID"
                    ' loads nothing.
                    If TypeOf (matchedItem) Is ucCategoryResults Then
                        Dim categoryView As ucCategoryResults = CType(matchedItem, ucCategoryResults)
                        categoryView.Show()
                        categoryView.LoadCategory(CInt(vsearchText))
                        Exit For
                    End If
                Next
            End If

            ' Enable the buttons
            FirstPage.Enabled = True
            ' The buttons are enabled after any non-empty search, even one that loaded nothing.
            LastPage.Enabled = True
            PreviousPage.Enabled = True
            NextPage.Enabled = True
            TotalPagesTB.Enabled = True
            BrowseLink.Enabled = True
        End If
    End Sub

    Private Sub LoadResults()
        ' No result yet (a first search whose fetch failed) returns early; an empty one clears the
        ' list.
        If mSeriesHT Is Nothing Then
            Exit Sub
        End If
        ' Clear removes the columns as well as the items, so both column headers are added again
        ' on every load.
        SearchListView.Clear()

        Dim col1 As New ColumnHeader
        col1.Name = "descr"
        col1.Text = "Description"
        SearchListView.Columns.Add("Description", 150, HorizontalAlignment.Left)
        SearchListView.View = View.Details

        Dim col2 As New ColumnHeader
        col2.Name = "series_id"
        col2.Text = "SeriesId"
        SearchListView.Columns.Add("SeriesId", 100, HorizontalAlignment.Left)
        SearchListView.View = View.Details

        SearchListView.ShowItemToolTips = True
        SearchListView.Sorting = SortOrder.None

        Dim foundItem As ListViewItem
        Dim a As DictionaryEntry
        Dim ctr As Integer = 0

        ' Sorting stays None while rows are added; the comparer and Ascending order are set
        ' afterwards, so Sort runs once on the full list.
        For Each de As DictionaryEntry In mSeriesHT
            a = de
            Dim items(2) As String
            items(0) = a.Value
            items(1) = a.Key
            foundItem = New ListViewItem(items)
            foundItem.ImageIndex = 1
            SearchListView.Items.Add(foundItem)
            ctr += 1
        Next

        SearchListView.ListViewItemSorter = New CategoryBrowserControl.CategoryBrowserItemComparer()
        SearchListView.Sorting = SortOrder.Ascending
        SearchListView.Sort()
        SearchListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        SearchListView.ContextMenuStrip = ContextMenuStrip1
        ' The chart checkbox is offered only when there are rows, so ShowChartCB_CheckedChanged
        ' can select row 0. An empty result also hides the chart panel.
        If mSeriesHT.Count > 0 Then
            ShowChartCB.Visible = True
        Else
            ShowChartCB.Visible = False
            SplitContainer1.Panel2.Visible = False
        End If
    End Sub

    Private Sub NextPage_Click(sender As Object, e As EventArgs) Handles NextPage.Click
        ' A whole number in TotalPagesTB sets the page; other text keeps the current page.
        Dim typedPage As Integer
        If Integer.TryParse(TotalPagesTB.Text, typedPage) Then mPageNumber = typedPage

        ' For example, with 5 total pages, a box that reads 3 searches page 4, and one that reads
        ' 5 does nothing.
        If mPageNumber < mTotalPages Then
            mPageNumber += 1
            Timer2.Enabled = True
        End If
    End Sub

    Private Sub PreviousPage_Click(sender As Object, e As EventArgs) Handles PreviousPage.Click
        Dim typedPage As Integer
        If Integer.TryParse(TotalPagesTB.Text, typedPage) Then mPageNumber = typedPage
        ' At page 1, or with the box reading 1, no search runs.
        If mPageNumber > 1 Then
            mPageNumber -= 1
            Timer2.Enabled = True
        End If

    End Sub

    Private Sub LastPage_Click(sender As Object, e As EventArgs) Handles LastPage.Click
        ' Uses the page count returned by the last SearchBy call.
        mPageNumber = mTotalPages
        Timer2.Enabled = True
    End Sub

    Private Sub FirstPage_Click(sender As Object, e As EventArgs) Handles FirstPage.Click
        mPageNumber = 1
        Timer2.Enabled = True
    End Sub

    Private Sub TotalPagesTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TotalPagesTB.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then ' Process the key stroke, test on the client aspect...
            Dim enteredPage As Integer
            ' An out-of-range page or non-numeric text resets the box to 1 without searching.
            If Integer.TryParse(TotalPagesTB.Text, enteredPage) AndAlso (enteredPage > 0 And enteredPage <= mTotalPages) Then
                mPageNumber = TotalPagesTB.Text
                Timer2.Enabled = True
            Else
                TotalPagesTB.Text = 1
                mPageNumber = 1
            End If

        End If
    End Sub

    ''' <summary>
    ''' The button and position of the last press in the list, used as the origin of the drag.
    ''' </summary>
    Private lastClickButton As MouseButtons, lastClickLocation As Point
    ''' <summary>
    ''' 0 means no button is held, 2 means a button is pressed and the code waits for movement, and
    ''' 1 means a drag has started, so each press starts at most one drag.
    ''' </summary>
    Private DragInitialized As Integer = 0

    Private Sub SearchListView_MouseDown(sender As Object, e As MouseEventArgs) Handles SearchListView.MouseDown
        lastClickButton = e.Button
        lastClickLocation = e.Location
        DragInitialized = 2 ' wait for movement before dragging begins
    End Sub

    Private Sub SearchListView_MouseUp(sender As Object, e As MouseEventArgs) Handles SearchListView.MouseUp
        DragInitialized = 0 ' initialization ends
    End Sub

    Private Sub SearchListView_MouseMove(sender As Object, e As MouseEventArgs) Handles SearchListView.MouseMove
        Dim mouseMovement As Integer = 2
        ' A drag starts once the left or right button has moved at least 2 pixels on either axis
        ' from the press point, for example from (10,10) to (12,10). A left drag sends
        ' DragSelected and a right drag sends DragSelectedAsLink.
        If (e.Button = MouseButtons.Left Or e.Button = MouseButtons.Right) And (Math.Abs(e.Location.X - lastClickLocation.X) >= mouseMovement Or Math.Abs(e.Location.Y - lastClickLocation.Y) >= mouseMovement) AndAlso DragInitialized = 2 Then
            DragInitialized = 1 ' drag-drop operation has been initiated
            If SearchListView.SelectedItems.Count > 0 AndAlso PrepareCurrentSelection() Then
                Dim msgId As MessageId
                If e.Button = MouseButtons.Left Then
                    msgId = MessageId.DragSelected
                Else
                    msgId = MessageId.DragSelectedAsLink
                End If
                ' The parent returns the selection as bytes, which are wrapped in a MemoryStream
                ' under a custom clipboard format; if nothing comes back, no drag occurs.
                Dim bytes As Object = mfrmParent.SendMessage(msgId, Nothing)
                If bytes IsNot Nothing Then
                    Dim data As Byte() = DirectCast(bytes, Byte())
                    Dim dataObject As New DataObject()
                    dataObject.SetData("EViewsAllatiaBrowserSelection", New MemoryStream(data))
                    SearchListView.DoDragDrop(dataObject, DragDropEffects.Copy)
                End If
            End If
        End If
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        If SearchListView.SelectedItems.Count <= 0 Then
            Exit Sub
        End If
        Dim tViewItem As ListViewItem = SearchListView.SelectedItems(0)
        ' The preview message is sent only when at least one series id was prepared.
        If PrepareCurrentSelection() Then mfrmParent.SendMessage(MessageId.PreviewSelected, Nothing)
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        If SearchListView.SelectedItems.Count > 0 AndAlso PrepareCurrentSelection() Then
            mfrmParent.SendMessage(MessageId.CopySelected, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Always hands the ids to the source, even an empty array, so the parent's next message acts
    ''' on the current selection. Returns whether there was at least one id.
    ''' </summary>
    Private Function PrepareCurrentSelection() As Boolean
        Dim seriesIds As String() = GetSelectedSeriesIds()
        mfrmParent.source.PrepareBrowserSelection(seriesIds)
        Return (seriesIds IsNot Nothing) AndAlso (seriesIds.Count > 0)
    End Function

    ''' <summary>
    ''' Rows whose text is numeric or ".." are left out. The array is sized in a first pass and
    ''' filled in a second pass with the text of the SeriesId column.
    ''' </summary>
    Private Function GetSelectedSeriesIds() As String()
        ' Compute selection size
        Dim selSize As Integer = 0
        For Each tViewItem As ListViewItem In SearchListView.SelectedItems
            Dim tJobName As String = tViewItem.Text
            If Not IsNumeric(tJobName) And tJobName <> ".." Then
                selSize += 1
            End If
        Next

        'Allocate the selection array
        Dim selarray As String() = New String(selSize - 1) {}
        selSize = 0
        For Each tViewItem As ListViewItem In SearchListView.SelectedItems
            Dim tName As String = tViewItem.SubItems(1).Text ' Get fullname here of job/db
            If Not IsNumeric(tName) And tName <> ".." Then
                selarray(selSize) = tName
                selSize += 1
            End If
        Next

        Return selarray
    End Function

    ''' <summary>
    ''' Opens the default browser on a page for only the first selected series id; with nothing
    ''' selected, nothing opens.
    ''' </summary>
    Private Sub BrowseLink_LinkClicked_1(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseLink.LinkClicked
        BrowseLink.LinkVisited = True
        Dim seriesIds As String() = GetSelectedSeriesIds()
        If seriesIds.Count > 0 Then
            Dim url As String = "https://www.eia.gov/opendata/qb.php?sdid=" & seriesIds(0)         ' prepare Browse url
            System.Diagnostics.Process.Start(url)                          ' run browser
        End If
    End Sub

    Private Sub ShowChartCB_CheckedChanged(sender As Object, e As EventArgs) Handles ShowChartCB.CheckedChanged
        ' With nothing selected, selecting row 0 raises SelectedIndexChanged, which loads the
        ' chart; with a selection, the chart is loaded here directly.
        If ShowChartCB.Checked = True Then
            SplitContainer1.Panel2.Visible = True
            If SearchListView.SelectedItems.Count = 0 Then
                SearchListView.Items.Item(0).Selected = True                                '' selected by default
                SearchListView.Select()
            Else
                SearchListView.Items.Item(SearchListView.SelectedItems.Item(0).Index).Selected = True   ' reselected after Refresh
                SearchListView.Select()
                ' The API key is read from the source each time and added to the chart address
                ' along with the SeriesId column text.
                Dim vAPIKey As String = mfrmParent.source.GetApiKeyFromSourceDb()
                Dim url As String = "https://www.eia.gov/opendata/embed/iframe.php?series_id=" & SearchListView.SelectedItems.Item(0).SubItems(1).Text & "&api_key=" & vAPIKey
                WebViewCompatible1.Navigate(url)
            End If
        End If
        ' Timer3 is started whether the box was checked or unchecked; it decides on each tick
        ' whether to open or close the panel.
        Timer3.Enabled = True
    End Sub



    ''' <summary>
    ''' Takes the web view out of the chart panel when the control's handle is destroyed.
    ''' </summary>
    Private Sub ucSearchResults_HandleDestroyed(sender As Object, e As EventArgs) Handles MyBase.HandleDestroyed
        If SplitContainer1.Panel2.Controls.Contains(WebViewCompatible1) Then
            SplitContainer1.Panel2.Controls.Remove(WebViewCompatible1)
        End If
    End Sub

    Private Sub SearchListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SearchListView.SelectedIndexChanged
        If ShowChartCB.Checked = True Then
            ' Only a single selected row loads a chart; a multiple selection leaves the previous
            ' chart in place.
            If SearchListView.SelectedItems.Count = 1 Then
                Dim vAPIKey As String = mfrmParent.source.GetApiKeyFromSourceDb()
                Dim url As String = "https://www.eia.gov/opendata/embed/iframe.php?series_id=" & SearchListView.SelectedItems.Item(0).SubItems(1).Text & "&api_key=" & vAPIKey
                WebViewCompatible1.Navigate(url)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each tick moves the splitter 20 pixels. Opening stops once the splitter distance is at most
    ''' Panel2's width, which is about half the control. For example, with a width of 600 and a
    ''' 4-pixel splitter it stops at 280, where Panel2 is 316 wide. Closing stops at the full width.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        If ShowChartCB.Checked = True AndAlso SearchListView.SelectedItems.Count = 1 Then
            SplitContainer1.Panel2.Visible = True
            If SplitContainer1.Panel2.Visible = True Then
                SplitContainer1.SplitterDistance = SplitContainer1.SplitterDistance - 20
                If SplitContainer1.SplitterDistance <= SplitContainer1.Panel2.Width Then
                    Timer3.Enabled = False
                    Me.Refresh()
                End If
            End If
        Else
            SplitContainer1.Panel2.Visible = False
            SplitContainer1.SplitterDistance = SplitContainer1.SplitterDistance + 20
            If SplitContainer1.SplitterDistance >= SplitContainer1.Width Then
                Timer3.Enabled = False
                Me.Refresh()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Keyboard moves in the list reload the chart the same way a selection change does.
    ''' </summary>
    Private Sub SearchListView_KeyUp(sender As Object, e As KeyEventArgs) Handles SearchListView.KeyUp
        If ShowChartCB.Checked = True Then
            If SearchListView.SelectedItems.Count = 1 Then
                Dim vAPIKey As String = mfrmParent.source.GetApiKeyFromSourceDb()
                Dim url As String = "https://www.eia.gov/opendata/embed/iframe.php?series_id=" & SearchListView.SelectedItems.Item(0).SubItems(1).Text & "&api_key=" & vAPIKey
                WebViewCompatible1.Navigate(url)
            End If
        End If

    End Sub

    Private Sub searchTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles searchTB.KeyPress
        ' Enter in the search box runs the same search as the button.
        If e.KeyChar = ChrW(Keys.Enter) Then ' Process the key stroke, test on the client aspect...
            DoSearch()
        End If
    End Sub
End Class
