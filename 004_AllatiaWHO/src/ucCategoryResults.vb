' Browses a category tree served by the parent control's source and lists each category's
' subcategories and series. LoadCategory asks the source for a category, copies the returned
' parent, description, path and child arrays to the parent control, then calls RefreshBrowser to
' rebuild the breadcrumb menu strip and the list view. Clicks move up, into a subcategory or to
' the search view. Series rows are passed to the source through PrepareCurrentSelection before
' preview, copy or drag messages go to the parent control. Option Compare Text makes the = and <>
' string tests below case-insensitive.
Option Compare Text

Imports System.IO

Public Class ucCategoryResults
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Starts at -1, which the Load handler passes to LoadCategory; after that it holds the id
    ''' returned by GetCategoryInfo.
    ''' </summary>
    Private currentId As Integer = -1
    ''' <summary>
    ''' Set by GetCategoryInfo; RefreshBrowser treats a value of 0 or more as having a parent (adds
    ''' ".." and sorts) and a negative value as the top level (adds "Search By", no sort).
    ''' </summary>
    Private parentId As Integer = -1
    Private description As String = Nothing
    Private path As String = Nothing
    ''' <summary>
    ''' Parallel arrays: RefreshBrowser reads each description array with the index of its id or
    ''' name array, so each pair must have equal lengths.
    ''' </summary>
    Private childCategoryIds() As Integer = Nothing
    Private childCategoryDescriptions() As String = Nothing
    Private childSeriesNames() As String = Nothing
    Private childSeriesDescriptions() As String = Nothing
    Private mfrmParent As CategoryBrowserControl

    Private lastClickButton As MouseButtons
    Private lastClickLocation As Point
    ''' <summary>
    ''' Drag state: 2 after a mouse press, 1 once a drag has started for that press, 0 after
    ''' release.
    ''' </summary>
    Private DragInitialized As Integer = 0

    ' this constructor avoid the designer-generated parameter-less constructor
    ' because the framework calls the parameter-less constructor
    Public Sub New(ByVal frmParent As CategoryBrowserControl)
        InitializeComponent()
        ' Stored before Load runs, because the Load handler's LoadCategory call reads
        ' mfrmParent.source.
        mfrmParent = frmParent
    End Sub

    Private Sub ucCategoryResults_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Hiding Panel2 and moving the splitter to the full width lets Panel1 fill the control.
        SplitContainer1.Panel2.Visible = False
        SplitContainer1.SplitterDistance = SplitContainer1.Width

        LoadCategory(currentId)
    End Sub

    Public Sub LoadCategory(categoryId As Integer, Optional targetItem As String = Nothing)
        ' Captured before currentId is overwritten and passed to RefreshBrowser as
        ' previousCategoryId.
        Dim previousParent As Integer = currentId

        Me.Cursor = Cursors.WaitCursor
        Try
            ' The call's return becomes currentId; the other fields passed here are then forwarded
            ' to the parent and read by RefreshBrowser.
            currentId = mfrmParent.source.GetCategoryInfo(categoryId, parentId, description, path,
                                                       childCategoryIds, childCategoryDescriptions, childSeriesNames, childSeriesDescriptions, "")
            mfrmParent.SetVariables(parentId, description, path,
                                    childCategoryIds, childCategoryDescriptions, childSeriesNames, childSeriesDescriptions, currentId)
        Catch ex As System.Runtime.InteropServices.COMException
            ' On a COM error the method returns before RefreshBrowser, so the list keeps its
            ' previous rows.
            Me.Cursor = Cursors.Default
            MsgBox("Error: " & ex.Message, MsgBoxStyle.Exclamation)
            Return
        End Try
        Me.Cursor = Cursors.Default

        RefreshBrowser(targetItem, previousParent)
    End Sub

    Public Sub RefreshBrowser(Optional targetItem As String = Nothing, Optional previousCategoryId As Integer = -1)
        ' The strip is emptied and rebuilt on each refresh; flow layout lets a long path wrap.
        mfrmParent.MenuStrip1.CanOverflow = True
        mfrmParent.MenuStrip1.LayoutStyle = ToolStripLayoutStyle.Flow
        mfrmParent.MenuStrip1.Items.Clear()

        ' A path such as "A > B > C" splits into three parts, which become the items "A >", "B >"
        ' and "C".
        Dim parts = Me.path.Split(">"c)

        ' The "^" item appears only while the parent holds navigation breadcrumbs.
        If mfrmParent.navigationBreadCrumbs.Count > 0 Then
            Dim parentMenu As New ToolStripMenuItem("^", Nothing)
            mfrmParent.MenuStrip1.Items.Add(parentMenu)
        End If


        Dim part = parts(0).Trim
        Dim dropDownMenu As New ToolStripMenuItem

        dropDownMenu.Text = part

        If parts.Count > 1 Then
            dropDownMenu.Text += " >"
        End If

        For j = 0 To parts.Count - 1
            part = parts(j).Trim
            If j < parts.Count - 1 Then
                part += " >"
            End If
            mfrmParent.MenuStrip1.Items.Add(part).Overflow = ToolStripItemOverflow.AsNeeded
        Next


        ' Clear removes columns as well as items, so the single column is added again with the
        ' path as its header.
        ChildListView.Clear()
        Dim columnHeader As System.Windows.Forms.ColumnHeader = New _
           System.Windows.Forms.ColumnHeader()
        columnHeader.Name = "name"
        columnHeader.Text = path
        ChildListView.Columns.Add(columnHeader)
        ChildListView.View = View.Details
        ChildListView.ShowItemToolTips = True
        ChildListView.Sorting = SortOrder.None
        ' Tracks the index of the next row so its tooltip can be set right after it is inserted.
        Dim i As Integer = 0

        ' Each row's Name is its key; ".." uses image 0, "Search By" uses image 2.
        If parentId >= 0 Then
            ChildListView.Items.Add("..", "..", 0)
            ChildListView.Items(i).ToolTipText = Nothing
            i += 1
        Else
            ChildListView.Items.Insert(0, "Search By", "Search By", 2)
            ChildListView.Items(0).ToolTipText = Nothing
            i += 1
        End If

        ' Category rows are named by their numeric id, which lets the click handlers tell them
        ' from series rows with IsNumeric.
        For j = 0 To childCategoryIds.Count - 1
            ChildListView.Items.Insert(i, CStr(childCategoryIds(j)), childCategoryDescriptions(j), 0)

            ChildListView.Items(i).ToolTipText = Nothing

            i += 1
        Next
        ' The list is never empty at this point, and i equals Items.Count, so Items(i) is the
        ' series row just added.
        For j = 0 To childSeriesNames.Count - 1
            Dim txt = childSeriesDescriptions(j)
            ChildListView.Items.Add(childSeriesNames(j), txt, 1)

            ChildListView.Items(i).ToolTipText = childSeriesNames(j)

            i += 1
        Next

        ' Only lists below the top level are sorted; the top level keeps the source's order.
        If Me.parentId >= 0 Then
            ChildListView.ListViewItemSorter = New CategoryBrowserControl.CategoryBrowserItemComparer
            ChildListView.Sorting = SortOrder.Ascending
            ChildListView.Sort()
        End If


        ChildListView.Focus()

        ' Len of Nothing is 0, so a missing target skips selection; Find matches rows by Name.
        If Len(targetItem) > 0 Then
            Dim itms = ChildListView.Items.Find(targetItem, False)
            If itms IsNot Nothing And itms.Count > 0 Then
                itms(0).Selected = True
                Dim index = ChildListView.SelectedIndices(0)
                ' Near the top the row is scrolled to directly; further down the list scrolls to 8
                ' rows past it, clamped to the last row. Example: index 30 in 35 rows gives 38,
                ' clamped to 34.
                If index < 19 Then
                    ChildListView.EnsureVisible(index)
                Else
                    Dim show = index + 8
                    If show >= ChildListView.Items.Count Then
                        show = ChildListView.Items.Count - 1
                    End If
                    ChildListView.EnsureVisible(show)
                End If
            End If
        End If

        ' Width is reset to 100, then fitted to the content.
        ChildListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.None)
        ChildListView.Columns(0).Width = 100
        ChildListView.Columns(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

        ChildListView.ContextMenuStrip = Me.ContextMenuStrip1
    End Sub

    ''' <summary>
    ''' This control is hidden, not removed, and a search-results control of the same size is added
    ''' to the parent's panel.
    ''' </summary>
    Public Sub LoadSearch()
        Me.Hide()

        Dim newres As New ucSearchResults(mfrmParent)

        ' Add the new control to the form.
        mfrmParent.ucPanel.Controls.Add(newres)
        newres.Size = Me.Size
    End Sub

    '' Handles clicks or ENTER key depression
    Private Sub ChildListView_Click(sender As Object, e As EventArgs) Handles ChildListView.Click
        ' Skipped only while a right-button press is still active (state 1 or 2).
        If Me.DragInitialized = 0 _
                Or lastClickButton <> MouseButtons.Right Then
            If ChildListView.SelectedItems.Count > 0 Then
                Dim id As String = ChildListView.SelectedItems(0).Name
                If id = ".." Then
                    LoadCategory(parentId)
                ElseIf id = "Search By" Then
                    ' DO NOT add last cateogry to navigation breadcrumbs
                    mfrmParent.PopulateMenuStrip("World Health Organization> Search By")
                    LoadSearch()
                ElseIf IsNumeric(id) Then
                    LoadCategory(CInt(id))
                Else
                    ' A single click on a series row only starts Timer2.
                    Timer2.Enabled = True
                End If

            End If
        End If
    End Sub

    '' Handles clicks or ENTER key depression
    Private Sub ChildListView_DoubleClick(sender As Object, e As EventArgs) Handles ChildListView.DoubleClick
        If ChildListView.SelectedItems.Count > 0 Then
            Dim id As String = ChildListView.SelectedItems(0).Name
            ' "Search By" reaches PrepareCurrentSelection, which returns False for it, so no
            ' message is sent.
            If id <> ".." _
                    AndAlso Not IsNumeric(id) Then
                If PrepareCurrentSelection() Then
                    mfrmParent.SendMessage(EViewsAllatia.MessageId.PreviewSelected)
                End If
            End If
        End If
    End Sub

    Private Sub ChildListView_MouseDown(sender As Object, e As MouseEventArgs) Handles ChildListView.MouseDown
        lastClickButton = e.Button
        lastClickLocation = e.Location
        ' Arms a drag for this press.
        Me.DragInitialized = 2
    End Sub

    Private Sub ChildListView_MouseUp(sender As Object, e As MouseEventArgs) Handles ChildListView.MouseUp
        Me.DragInitialized = 0
    End Sub

    Private Sub ChildListView_MouseMove(sender As Object, e As MouseEventArgs) Handles ChildListView.MouseMove
        ' Movement of 2 pixels or more on either axis counts as a drag.
        Dim dist = 2
        If (e.Button = Windows.Forms.MouseButtons.Left Or e.Button = Windows.Forms.MouseButtons.Right) And
            (Math.Abs(e.Location.X - Me.lastClickLocation.X) >= dist Or Math.Abs(e.Location.Y - Me.lastClickLocation.Y) >= dist) Then
            ' Changing the state from 2 to 1 means only the first qualifying move of a press
            ' starts a drag.
            If Me.DragInitialized = 2 Then
                Me.DragInitialized = 1
                If ChildListView.SelectedItems.Count > 0 Then
                    If PrepareCurrentSelection() Then
                        Dim msg As EViewsAllatia.MessageId
                        ' The left button drags the selection; the right button drags it as a
                        ' link.
                        If e.Button = MouseButtons.Left Then
                            msg = EViewsAllatia.MessageId.DragSelected
                        Else
                            msg = EViewsAllatia.MessageId.DragSelectedAsLink
                        End If
                        ' The parent returns bytes, which are wrapped in a MemoryStream under a
                        ' custom format name for the drop target.
                        Dim data As Object = mfrmParent.SendMessage(msg)
                        If data IsNot Nothing Then
                            Dim bytedata() As Byte = CType(data, Byte())
                            Dim dobj As New DataObject()
                            dobj.SetData("EViewsAllatiaBrowserSelection", New MemoryStream(bytedata))

                            ChildListView.DoDragDrop(dobj, DragDropEffects.Copy)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Two passes: the first counts series rows so the second can fill an array of exact size;
    ''' returns Nothing when no series row is selected. Equals is case-sensitive, unlike = under
    ''' Option Compare Text.
    ''' </summary>
    Private Function GetSelectedSeriesIds() As String()
        Dim selCount As Integer = 0
        For Each item As ListViewItem In ChildListView.SelectedItems
            Dim id As String = item.Name
            If Not IsNumeric(id) And Not id.Equals("..") And Not id.Equals("Search By") Then
                selCount += 1
            End If
        Next
        If selCount > 0 Then
            Dim index As Integer = 0
            Dim series(selCount - 1) As String
            index = 0
            For Each item As ListViewItem In ChildListView.SelectedItems
                Dim id As String = item.Name
                If Not IsNumeric(id) And id <> ".." And Not id.Equals("Search By") Then
                    series(index) = id
                    index += 1
                End If
            Next
            Return series
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The source is called even when sids is Nothing; the result is True only when at least one
    ''' series is selected.
    ''' </summary>
    Private Function PrepareCurrentSelection() As Boolean
        Dim sids As String() = GetSelectedSeriesIds()

        mfrmParent.source.PrepareBrowserSelection(sids)
        Return sids IsNot Nothing AndAlso sids.Count > 0
    End Function

    ''' <summary>
    ''' Each key release starts Timer2; Enter reruns the click handler with Nothing as its event
    ''' arguments, which that handler never reads.
    ''' </summary>
    Private Sub ChildListView_KeyUp(sender As Object, e As KeyEventArgs) Handles ChildListView.KeyUp
        Timer2.Enabled = True
        If e.KeyCode = Keys.Enter Then
            ChildListView_Click(sender, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Shared by both Open menu items; it matches the click handler except for the "Search By"
    ''' branch.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click, OpenToolStripMenuItem2.Click
        If ChildListView.SelectedItems.Count > 0 Then
            Dim id As String = ChildListView.SelectedItems(0).Name
            If id = ".." Then
                LoadCategory(parentId)
            ElseIf IsNumeric(id) Then
                LoadCategory(CInt(id))
            Else
                Dim sendData As Boolean = PrepareCurrentSelection()
                If sendData Then
                    Dim data As Object = mfrmParent.SendMessage(EViewsAllatia.MessageId.PreviewSelected)
                End If
            End If
        End If
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        If ChildListView.SelectedItems.Count > 0 Then
            If PrepareCurrentSelection() Then
                Dim data As Object = mfrmParent.SendMessage(EViewsAllatia.MessageId.CopySelected)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bulk download applies only when the first selected row is a category.
    ''' </summary>
    Private Sub DownloadBulkFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DownloadBulkFileToolStripMenuItem.Click
        If ChildListView.SelectedItems.Count > 0 Then
            Dim id As String = ChildListView.SelectedItems(0).Name
            If IsNumeric(id) Then
                Me.Cursor = Cursors.WaitCursor
                mfrmParent.source.DownloadCategoryContent(CInt(id))
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns itself off after one tick and gives the list focus.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        ChildListView.Focus()
    End Sub

    Private Sub BrowseLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseLink.LinkClicked

        ' Marks the link visited, then opens the address with the system's default handler.
        BrowseLink.LinkVisited = True

        ' Navigate to a URL.
        System.Diagnostics.Process.Start("https://www.who.int/data/gho")
    End Sub

    Private Sub ShowChartCB_CheckedChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub ucCategoryResults_HandleDestroyed(sender As Object, e As EventArgs) Handles MyBase.HandleDestroyed
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' The tick only turns the timer off, so each start gives one tick.
        Timer2.Enabled = False
    End Sub

    Private Sub ChildListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ChildListView.SelectedIndexChanged
        ' Each selection change starts Timer2 again.
        Timer2.Enabled = True
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick

    End Sub
End Class
