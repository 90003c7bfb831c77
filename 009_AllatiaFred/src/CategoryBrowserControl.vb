' A COM-visible WinForms user control for browsing a tree of categories and series that an
' ICategorySource supplies, and for passing the user's selection on to the host. LoadCategory asks
' the source for one category, using the active tag filters, the search text and the sort order,
' and stores the results in the navigation fields. RefreshBrowser then rebuilds two things from
' those fields: MenuStrip1 (an optional "^" back item, one item per path level, then one dropdown
' per filter in activeTags) and ChildListView. The filter dropdowns are always the last items in
' the strip, in the same order as activeTags, and every tag handler finds its menu item by that
' position through lastTagClicked. Actions on a selection (preview, copy, drag) first pass the
' selected series to the source with PrepareBrowserSelection and then raise BrowserEvent to the
' host.
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(EViewsAllatiaNet.IDatabaseBrowserEvents))>
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class CategoryBrowserControl
    Implements EViewsAllatia.IDatabaseBrowser

    ''' <summary>
    ''' One entry of the navigationBreadCrumbs stack: where the browser was before a jump, so that
    ''' "^" can return there with the same search text and selected item.
    ''' </summary>
    Private Class BreadCrumb
        Public categoryId As Integer
        Public searchText As String
        Public selectedItemName As String
    End Class

    ''' <summary>
    ''' One filter shown as a dropdown in MenuStrip1. An empty tagId means the group is shown but
    ''' does not filter, and the menu then reads "&lt;Label&gt;". disabledTagId keeps the tag that
    ''' was active before it was disabled, so it can be offered again.
    ''' </summary>
    Private Class ActiveTagInfo
        Public tagId As String
        Public tagGroupId As String
        Public tagLabel As String
        Public disabledTagId As String
    End Class

    ''' <summary>
    ''' The data provider behind the browser. Every category, series, tag and link comes from these
    ''' calls, and the control keeps only the last result of GetCategoryInfo.
    ''' </summary>
    Public Interface ICategorySource
        ''' <summary>
        ''' Returns the category id actually loaded, which LoadCategory stores as currentId. Its
        ''' ByRef outputs fill parentId, description, path (levels separated by '&gt;') and the four
        ''' parallel child arrays.
        ''' </summary>
        Function GetCategoryInfo(ByVal categoryId As Integer, ByVal filterTags() As String,
                                 searchText As String, ByVal TasortOrder As String, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds() As Integer,
                                 ByRef childDescriptions() As String,
                                 ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Integer
        ''' <summary>
        ''' Called before a reload whenever the filters or the server-side sort order change.
        ''' </summary>
        Sub FlushChildSeries()
        Function GetCategoryDescription(ByVal categoryId As Integer, ByRef parentId As Integer) As String
        Function GetCategoryLink(ByVal categoryId As Integer) As String
        Function GetCategoryUpdateInfo(ByVal categoryId As Integer, ByRef updates() As String) As Boolean
        Function GetCategoryTags(ByVal categoryId As Integer, activeTags As String(), ByRef tagIds As System.Collections.ArrayList) As Boolean
        Function GetSeriesUpdateInfo(ByVal seriesId As String, ByRef updates() As String) As Boolean
        Function GetSeriesCategories(ByVal seriesid As String, ByRef categoryIds As System.Collections.ArrayList) As Boolean
        Function GetSeriesRelease(seriesid As String, ByRef releaseId As Integer) As Boolean
        Function GetSeriesTags(ByVal seriesId As String, ByRef tagIds As System.Collections.ArrayList) As Boolean
        Function GetTagDescription(ByVal tagid As String) As String
        Function GetTagGroupId(ByVal tagid As String) As String
        Function GetTagGroupIds(ByVal forAddFilter As Boolean) As String()
        Function GetTagGroupLabel(ByVal tagGroupId As String) As String
        ''' <summary>
        ''' MakeTagMenu passes MenuItemLimit and adds a "More..." entry when limitExceeded comes
        ''' back True. requiredItem carries the disabled tag so it can still be listed.
        ''' </summary>
        Function GetTagGroupContents(ByVal tagGroupId As String, itemLimit As Integer, ByRef limitExceeded As Boolean, requiredItem As String) As String()
        Function GetTagSiblings(ByVal tagId As String, ByRef tagGroupId As String, itemLimit As Integer, ByRef limitExceeded As Boolean, requiredItem As String) As String()
        Sub SaveStartupCategory(ByVal categoryId As Integer)
        Sub SaveRealtime(realtime As DateTime)
        Sub SaveSearchText(realtime As String)
        Sub PrepareBrowserSelection(selectedSeriesNames As String(), Optional ByVal suffix As String() = Nothing)
        Sub DownloadCategoryContent(categoryId As Integer)
        Sub PrepareJump(categoryId As Integer)
    End Interface

    ''' <summary>
    ''' Orders list rows: ".." first, then numeric-named rows (categories) by text, then series
    ''' either in insertion order or by text.
    ''' </summary>
    Public Class CategoryBrowserItemComparer
        Implements System.Collections.IComparer
        ''' <summary>
        ''' Declared without a type, so it is an Object and Compare converts it with CBool.
        ''' RefreshBrowser sets it True unless the combo reads "Description", so every other choice
        ''' keeps the order the source returned.
        ''' </summary>
        Public preserveSeriesOrder
        Public Sub New(ByVal _preserveSeriesOrder As Boolean)
            preserveSeriesOrder = _preserveSeriesOrder
        End Sub
        Public Function Compare(ByVal x As [Object], ByVal y As [Object]) As Integer Implements System.Collections.IComparer.Compare
            Dim xitem As System.Windows.Forms.ListViewItem = x
            Dim yitem As System.Windows.Forms.ListViewItem = y
            If xitem.Name = ".." Then
                Return -1
            ElseIf yitem.Name = ".." Then
                Return 1
            ElseIf IsNumeric(xitem.Name) And IsNumeric(yitem.Name) Then
                '   Special cases: if we compare two categories or two series in list mode, or if we compare categories with series, sort alphabetically
                Return StrComp(xitem.Text, yitem.Text, CompareMethod.Text)
            ElseIf IsNumeric(xitem.Name) And Not IsNumeric(yitem.Name) Then
                Return -1
            ElseIf IsNumeric(yitem.Name) And Not IsNumeric(xitem.Name) Then
                Return 1
            ElseIf CBool(preserveSeriesOrder) Then
                ' Index is the position at which RefreshBrowser added the row, which follows
                ' childSeriesNames, so the source's own ordering is kept.
                If xitem.Index < yitem.Index Then
                    Return -1
                ElseIf xitem.Index > yitem.Index Then
                    Return 1
                Else
                    Return 0
                End If
            Else
                Return StrComp(xitem.Text, yitem.Text, CompareMethod.Text)
            End If
        End Function

    End Class

    ''' <summary>
    ''' The only channel to the host. A handler may set Result ByRef, and SendMessage hands that
    ''' value back to the caller.
    ''' </summary>
    Public Event BrowserEvent(commandId As EViewsAllatia.MessageId, commandArgs As Object, ByRef Result As Object)

    ''' <summary>
    ''' The most siblings requested for a filter dropdown before "More..." is offered.
    ''' </summary>
    Private Const MenuItemLimit As Integer = 25

    Private source As ICategorySource = Nothing
    ''' <summary>
    ''' Set from the constructor's enableDownloads argument.
    ''' </summary>
    Private sourceSupportsDownloads = False

    'Current navigation location

    Private currentId As Integer = -1
    ''' <summary>
    ''' Filled by GetCategoryInfo. The ".." row loads it, and MenuStrip1_ItemClicked overwrites it
    ''' while it walks up several levels.
    ''' </summary>
    Private parentId As Integer = -1
    Private rootId As Integer = -1
    Private description As String = Nothing
    ''' <summary>
    ''' Path levels separated by '&gt;'. RefreshBrowser splits it into strip items and also uses it
    ''' as the list column header.
    ''' </summary>
    Private path As String = Nothing

    ''' <summary>
    ''' Parallel arrays: index k of the ids matches index k of the descriptions, and the same holds
    ''' for the series names and descriptions.
    ''' </summary>
    Private childCategoryIds() As Integer = Nothing
    Private childCategoryDescriptions() As String = Nothing
    Private childSeriesNames() As String = Nothing
    Private childSeriesDescriptions() As String = Nothing
    ''' <summary>
    ''' The order sent to the source on the last load. "Description" is never stored here, because
    ''' it is replaced by "Most Popular" and the sorting is then done locally.
    ''' </summary>
    Private currentSortOrder As String

    ''' <summary>
    ''' Ordered ActiveTagInfo list. Entry i belongs to strip item MenuStrip1.Items.Count -
    ''' activeTags.Count + i, so every change must add or remove the entry and its menu together.
    ''' </summary>
    Private activeTags As System.Collections.ArrayList
    ''' <summary>
    ''' Index into activeTags, set by MenuStrip1_ItemClicked when a filter menu is clicked. The
    ''' dropdown handlers read it, so that click has to happen before them.
    ''' </summary>
    Private lastTagClicked As Integer = -1
    Private navigationBreadCrumbs As System.Collections.ArrayList = Nothing

    Private lastClickButton As MouseButtons
    Private lastClickLocation As Point
    ''' <summary>
    ''' 2 after a mouse press (a drag is armed), 1 once a drag has started, 0 after the button is
    ''' released.
    ''' </summary>
    Private DragInitialized As Integer = 0

    ''' <summary>
    ''' Pushes the current location before a jump. It records the search text and the name of the
    ''' first selected row so pickupBreadCrumb can select that row again.
    ''' </summary>
    Public Sub dropBreadCrumb()
        Dim b As New BreadCrumb
        b.categoryId = Me.currentId
        b.searchText = Me.TagTextBox.Text
        If Me.ChildListView.SelectedItems.Count > 0 Then
            b.selectedItemName = Me.ChildListView.SelectedItems(0).Name
        End If
        Me.navigationBreadCrumbs.Add(b)
    End Sub
    ''' <summary>
    ''' Pops the newest crumb. The text is restored before LoadCategory because LoadCategory sends
    ''' TagTextBox.Text to the source. Setting the text also fires TagTextBox_TextChanged, which
    ''' arms Timer2.
    ''' </summary>
    Public Sub pickupBreadCrumb()
        If Me.navigationBreadCrumbs.Count > 0 Then
            Dim l = Me.navigationBreadCrumbs.Count - 1
            Dim b As BreadCrumb = Me.navigationBreadCrumbs(l)
            Me.navigationBreadCrumbs.RemoveAt(l)
            Me.TagTextBox.Text = b.searchText
            Me.LoadCategory(b.categoryId, b.selectedItemName)
        End If
    End Sub

    ''' <summary>
    ''' startupCategory becomes currentId, and the Load handler passes it to LoadCategory.
    ''' InitializeComponent must run first, since the date picker is set up here afterwards.
    ''' </summary>
    Public Sub New(ByVal dataSource As ICategorySource, Optional ByVal startupCategory As Integer = -1, Optional ByVal enableDownloads As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.source = dataSource
        Me.currentId = startupCategory
        Me.sourceSupportsDownloads = enableDownloads

        Me.navigationBreadCrumbs = New System.Collections.ArrayList

        ' The cap stops future dates. Leaving Value at today means PrepareCurrentSelection adds no
        ' date suffix.
        RealTimePicker.MaxDate = Today
        RealTimePicker.Value = Today

        Me.activeTags = New ArrayList

    End Sub

    ''' <summary>
    ''' Runs the first load, tells the host to hide its database window, and starts Timer1 to set
    ''' the focus later.
    ''' </summary>
    Private Sub CategoryBrowserControl_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        '   Subprocess: load root category tree

        Me.LoadCategory(currentId)

        Me.SendMessage(EViewsAllatia.MessageId.HideDbWin)

        Me.Timer1.Enabled = True

        RealTimePicker.Format = DateTimePickerFormat.Short

        ' LoadCategory above has already read SortOrderCombo.Text, so this default applies from
        ' the next load on.
        SortOrderCombo.Text = "Most Popular"
    End Sub

    Private Sub CategoryBrowserControl_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged

        ' Saves currentId on every visibility change, whether the control is being shown or
        ' hidden.
        Me.source.SaveStartupCategory(Me.currentId)

    End Sub

    ''' <summary>
    ''' Each word must occur in text, and the character right after its first occurrence must be a
    ''' space or the end of text. Example: text "GROSS DOMESTIC" with words "gross dom": "DOM" is
    ''' found at 6 and followed by 'E', so the result is False. The start of a word is not checked,
    ''' so "ross" would match.
    ''' </summary>
    Private Function MatchesSearchText(text As String, wordList As String) As Boolean

        '   Returns true if every word in wordList appears in text

        If Len(wordList) > 0 Then
            Dim up As String = StrConv(text, vbUpperCase)
            Dim clen As Integer = Len(up)
            For Each word As String In StrConv(wordList, vbUpperCase).Split(" "c)
                Dim p As Integer = up.IndexOf(word)
                If p < 0 Then
                    Return False
                Else
                    Dim wlen As Integer = Len(word)
                    If p + wlen < clen AndAlso up(p + wlen) <> " "c Then
                        Return False
                    End If
                End If
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' Example: "gdp" becomes "#Gdp". The proper-case form is only for display, so handlers
    ''' lower-case tag ids again before storing them.
    ''' </summary>
    Private Function MakeTagMenuText(tagId As String) As String

        Return "#" & StrConv(tagId, vbProperCase)

    End Function

    ''' <summary>
    ''' Drops the first character, either '#' or '&lt;'. For a disabled menu "&lt;Label&gt;" this
    ''' gives "Label&gt;".
    ''' </summary>
    Private Function UnmakeTagMenuText(tagMenuText As String) As String

        Return Mid(tagMenuText, 2)

    End Function

    ''' <summary>
    ''' The leading '&lt;' is how the handlers recognise a disabled filter from its menu text.
    ''' </summary>
    Private Function MakeTagGroupMenuText(tagGroupLabel As String) As String

        Return "<" & StrConv(tagGroupLabel, vbProperCase) & ">"

    End Function

    ''' <summary>
    ''' Builds the strip dropdown for one filter. The title is "#Tag" or "&lt;Group&gt;". The list
    ''' holds the group's other tags, then "More..." if the limit was hit, then a separator, then
    ''' "Disable filter" and "Remove filter", each wired to a handler that uses lastTagClicked.
    ''' </summary>
    Private Function MakeTagMenu(taginfo As ActiveTagInfo, itemLimit As Integer) As System.Windows.Forms.ToolStripMenuItem

        Dim newMenu As New ToolStripMenuItem

        '   Each item in the strip is a dropdown to replace the active tag
        '   It shows all the other tags in the group that are applicable

        If Len(taginfo.tagId) > 0 Then
            newMenu.Text = MakeTagMenuText(taginfo.tagId)
        Else
            newMenu.Text = MakeTagGroupMenuText(taginfo.tagLabel)
        End If

        '   "Everything" group has too many search options, but we add the disabled tag if any

        If taginfo.tagGroupId <> "gen" Then

            Dim limitExceeded As Boolean = False
            Dim sibs As String() = Me.source.GetTagGroupContents(taginfo.tagGroupId, itemLimit, limitExceeded, taginfo.disabledTagId)

            For Each Sibling As String In sibs
                ' The active tag is already the menu title, so it is left out of its own list.
                If Sibling <> taginfo.tagId Then
                    Dim text As String = StrConv(Sibling, vbProperCase)
                    newMenu.DropDownItems.Add(text, Nothing, AddressOf TagMenu_SiblingClicked).ToolTipText = Me.source.GetTagDescription(Sibling)
                End If
            Next

            If limitExceeded Then
                newMenu.DropDownItems.Add("More...", Nothing, AddressOf TagMenu_MoreClicked)
            End If

        ElseIf Len(taginfo.tagId) = 0 And Len(taginfo.disabledTagId) > 0 Then

            Dim text As String = StrConv(taginfo.disabledTagId, vbProperCase)
            newMenu.DropDownItems.Add(text, Nothing, AddressOf TagMenu_SiblingClicked).ToolTipText = Me.source.GetTagDescription(taginfo.disabledTagId)

        End If

        If newMenu.DropDownItems.Count > 0 Then
            newMenu.DropDownItems.Add("-", Nothing, Nothing)
        End If

        newMenu.DropDownItems.Add("Disable filter", Nothing, AddressOf TagMenu_DisableTagClicked)
        newMenu.DropDownItems.Add("Remove filter", Nothing, AddressOf TagMenu_DropTagClicked)

        Return newMenu

    End Function

    ''' <summary>
    ''' Two passes: count the non-empty tagIds, then fill. Disabled filters are skipped. With none
    ''' active, ReDim(-1) yields a zero-length array, not Nothing.
    ''' </summary>
    Public Function GetActiveTagIds() As String()

        Dim activeTagIds() As String
        Dim p As Integer = 0

        For Each taginfo As ActiveTagInfo In Me.activeTags
            If Len(taginfo.tagId) > 0 Then
                p += 1
            End If
        Next
        ReDim activeTagIds(p - 1)

        p = 0
        For Each taginfo As ActiveTagInfo In Me.activeTags
            If Len(taginfo.tagId) > 0 Then
                activeTagIds(p) = taginfo.tagId
                p += 1
            End If
        Next

        Return activeTagIds

    End Function

    ''' <summary>
    ''' Rebuilds the whole view from the fields and does not call GetCategoryInfo. The only source
    ''' calls here come from MakeTagMenu. The strip order ("^", then path levels, then filter menus)
    ''' is what MenuStrip1_ItemClicked and the tag handlers rely on.
    ''' </summary>
    Public Sub RefreshBrowser(Optional ByVal targetItem As String = Nothing, Optional ByVal previousCategoryId As Integer = -1)

        '   We need to redraw the window, selecting targetItem

        Me.MenuStrip1.CanOverflow = True
        Me.MenuStrip1.LayoutStyle = ToolStripLayoutStyle.Flow

        Me.MenuStrip1.Items.Clear()

        ' Example: "All > Money > Rates" gives three levels, shown as "All >", "Money >" and
        ' "Rates".
        Dim treeLevels() As String = Me.path.Split(">"c)

        ' The back item is only added while crumbs exist, and MenuStrip1_ItemClicked treats index
        ' 0 as "back" under the same condition.
        If Me.navigationBreadCrumbs.Count > 0 Then
            Dim hbutton As New ToolStripMenuItem("^")
            Me.MenuStrip1.Items.Add(hbutton)
        End If

        '   Root Category displays its full path up until the current category

        Dim menutext As String = treeLevels(0).Trim
        Dim item As New ToolStripMenuItem
        item.Text = menutext
        If treeLevels.Count > 1 Then
            item.Text += " >"
        End If
        ' One plain text item per level; only the last one has no trailing ">".
        For k As Integer = 0 To treeLevels.Count - 1
            menutext = treeLevels(k).Trim
            If k < treeLevels.Count - 1 Then
                menutext += " >"
            End If
            Me.MenuStrip1.Items.Add(menutext).Overflow = ToolStripItemOverflow.AsNeeded
        Next

        '   Active Tags

        If activeTags.Count > 0 Then
            For Each taginfo As ActiveTagInfo In activeTags
                Dim tagMenu As ToolStripMenuItem = Me.MakeTagMenu(taginfo, MenuItemLimit)
                Me.MenuStrip1.Items.Add(tagMenu)
            Next
        End If

        '   Prepare the list view

        Me.ChildListView.Clear()

        Dim hdr As New ColumnHeader()
        hdr.Name = "name"
        hdr.Text = path

        Me.ChildListView.Columns.Add(hdr)
        Me.ChildListView.View = View.Details
        Me.ChildListView.ShowItemToolTips = True
        Me.ChildListView.Sorting = SortOrder.None

        '   Writing the list of child items is done in three passes: first, push the back button (..) 
        '   to go upwards in the hierarchy; then add subcategories ; then the series

        Dim n = 0

        ' The up row is shown only when the source reported a parent and the view is not the
        ' search view with id 300000000.
        If Me.parentId >= 0 And Me.currentId <> 300000000 Then
            ' Name is the key later read by the click handlers. Image 0 marks the up row and
            ' categories, image 1 marks series.
            Me.ChildListView.Items.Add("..", "..", 0)
            Me.ChildListView.Items(n).ToolTipText = Nothing
            n += 1
        End If

        For k = 0 To childCategoryIds.Count - 1
            ' Category rows are keyed by their numeric id, which is how IsNumeric(Name) elsewhere
            ' tells them apart from series.
            Me.ChildListView.Items.Add(CStr(childCategoryIds(k)), childCategoryDescriptions(k), 0)
            Me.ChildListView.Items(n).ToolTipText = Nothing
            n += 1
        Next

        For k As Integer = 0 To childSeriesNames.Count - 1
            Dim desc As String = Me.childSeriesDescriptions(k)
            Me.ChildListView.Items.Add(Me.childSeriesNames(k), desc, 1)
            ' The row text is the description, so the tooltip shows the series name.
            Me.ChildListView.Items(n).ToolTipText = Me.childSeriesNames(k)
            n += 1
        Next

        '   Sort the list view control

        ChildListView.ListViewItemSorter = New CategoryBrowserItemComparer(SortOrderCombo.Text <> "Description")
        ChildListView.Sorting = SortOrder.Ascending
        ChildListView.Sort()

        ChildListView.Focus()

        '   Show the desired item on screen

        Dim targetDisplayed = False

        ' targetItem is a row Name, such as a category id or a series name, so a return trip
        ' selects the row the user came from.
        If Len(targetItem) > 0 Then
            Dim m() As ListViewItem = Me.ChildListView.Items.Find(targetItem, False)
            If m IsNot Nothing And m.Count > 0 Then
                m(0).Selected = True
                targetDisplayed = True
                Dim mIndex = Me.ChildListView.SelectedIndices(0)
                ' Rows near the top are simply brought into view. Otherwise the list scrolls to
                ' about 8 rows past the target, clamped to the last row. Example: target 30 of 35
                ' rows gives 38, clamped to 34.
                If mIndex < 19 Then
                    Me.ChildListView.EnsureVisible(mIndex)
                Else
                    Dim lowerLimit = mIndex + 8
                    If lowerLimit >= Me.ChildListView.Items.Count Then
                        lowerLimit = Me.ChildListView.Items.Count - 1
                    End If
                    Me.ChildListView.EnsureVisible(lowerLimit)
                End If
            End If
        End If

        '   In the series search view, show the search textbox and set focus to it

        If Me.currentId = 300000000 Then

            Me.FlowLayoutPanel2.Visible = True
            Me.TagTextBox.Visible = True

            If Not targetDisplayed Then
                ' When the search view is entered fresh with an empty box, a selected "*" is
                ' placed there. Timer2 is switched off because setting the text fires TextChanged,
                ' which would otherwise trigger a second reload a second later.
                If Len(Me.TagTextBox.Text) = 0 And currentId <> previousCategoryId Then
                    Me.TagTextBox.Text = "*"
                    Me.TagTextBox.SelectAll()
                    Me.Timer2.Enabled = False
                End If
                Me.TagTextBox.Focus()
            End If

            ChildListView.Refresh()

        Else
            Me.FlowLayoutPanel2.Visible = False
            Me.TagTextBox.Visible = False

        End If

        ' The width is reset to 100 and then fitted to the content, so a wide header from an
        ' earlier path does not linger.
        ChildListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.None)
        ChildListView.Columns.Item(0).Width = 100

        ChildListView.Columns.Item(0).AutoResize(ColumnHeaderAutoResizeStyle.ColumnContent)

        Me.ChildListView.ContextMenuStrip = ContextMenuStrip1

    End Sub
    ''' <summary>
    ''' Loads categoryId with the active tag ids, the search text and the sort order. The id the
    ''' source returns becomes currentId. On a COMException a message is shown and RefreshBrowser is
    ''' skipped. previousId is passed on so RefreshBrowser can tell a fresh entry into the search
    ''' view.
    ''' </summary>
    Public Sub LoadCategory(ByVal categoryId As Integer, Optional ByVal targetItem As String = Nothing)

        Dim previousId As Integer = Me.currentId

        Me.Cursor = Cursors.WaitCursor

        ' "Description" is not an order the source is asked for. It is sent as "Most Popular" and
        ' the comparer sorts the rows locally.
        currentSortOrder = SortOrderCombo.Text
        If currentSortOrder = "Description" Then
            currentSortOrder = "Most Popular"
        End If

        Try
            Me.currentId = Me.source.GetCategoryInfo(categoryId, GetActiveTagIds(), Me.TagTextBox.Text, currentSortOrder, Me.parentId, Me.description, Me.path,
                                                     Me.childCategoryIds,
                                                     Me.childCategoryDescriptions,
                                                     Me.childSeriesNames,
                                                     Me.childSeriesDescriptions)

        Catch ex As System.Runtime.InteropServices.COMException
            Me.Cursor = Cursors.Default
            MsgBox("Error: " & ex.Message, MsgBoxStyle.Exclamation, Nothing)
            Exit Sub
        End Try

        Me.Cursor = Cursors.Default

        Me.RefreshBrowser(targetItem, previousId)

    End Sub

    ''' <summary>
    ''' A single click opens categories and the up row; a click on a series does nothing. A
    ''' right-button press that is still marked in DragInitialized is ignored, so a right drag does
    ''' not navigate.
    ''' </summary>
    Private Sub ChildListView_Click(sender As Object, e As System.EventArgs) Handles ChildListView.Click

        '   DO NOT jump when dragging for selection (Mousedown & Mouseup trigger the event)

        If Me.DragInitialized <> 0 And Me.lastClickButton = MouseButtons.Right Then
            Return
        End If

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim name As String = Me.ChildListView.SelectedItems(0).Name

        If name = ".." Then
            '   Up arrow
            Me.LoadCategory(parentId, Me.currentId)
            Exit Sub
        End If

        If IsNumeric(name) Then
            '   Subcategory
            Me.LoadCategory(CInt(name))
        End If

    End Sub
    Private Sub ChildListView_DoubleClick(sender As Object, e As System.EventArgs) Handles ChildListView.DoubleClick

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim name As String = Me.ChildListView.SelectedItems(0).Name

        If name = ".." Then
            '   Don't do anything on double click
            Exit Sub
        End If

        If IsNumeric(name) Then
            '   Subcategory - don't do anything on double click
        Else
            '   Series - remember to prepare selected (e.g: cocoa is instantiated only after clicking) 

            Dim selected As Boolean = Me.PrepareCurrentSelection()
            If selected Then
                Me.SendMessage(EViewsAllatia.MessageId.PreviewSelected)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Raises BrowserEvent and returns whatever a handler put into Result, or Nothing if no handler
    ''' set it.
    ''' </summary>
    Private Function SendMessage(commandId As EViewsAllatia.MessageId, Optional commandArgs As Object = Nothing) As Object

        Dim result As Object = Nothing

        RaiseEvent BrowserEvent(commandId, commandArgs, result)
        Return result

    End Function

    ''' <summary>
    ''' Part of the browser interface; it returns Nothing for every message id.
    ''' </summary>
    Public Function EViewsEvent(id As EViewsAllatia.MessageId, commandArgs As Object) As Object Implements EViewsAllatia.IDatabaseBrowser.EViewsEvent
        Return Nothing
    End Function

    '   Entries in the top menu

    '   >   Goto indicated level directly from this menu item
    '   <   Goto Indicated level by setting lastTagClicked
    '   #   Goto indicated level's parent by setting lastTagClicked

    Private Sub MenuStrip1_ItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked

        ' The clicked item's index k decides the action: back (index 0 with crumbs), a filter menu
        ' (records its position and lets the dropdown open), or a path level (walks upward).
        Dim item As ToolStripMenuItem = e.ClickedItem

        Dim k As Integer = Me.MenuStrip1.Items.IndexOf(item)

        If Me.navigationBreadCrumbs.Count > 0 And k = 0 Then
            Me.pickupBreadCrumb()
            Exit Sub
        End If

        Dim firstTag As Integer
        Dim lastTag As Integer

        ' Filter menus take the last activeTags.Count places. Example: 5 items and 2 tags, click
        ' k=4 gives firstTag 3 and lastTagClicked 1.
        If k >= Me.MenuStrip1.Items.Count - Me.activeTags.Count Then
            firstTag = Me.MenuStrip1.Items.Count - Me.activeTags.Count
            lastTag = k - firstTag
            lastTagClicked = lastTag
            Exit Sub
        End If

        '   Navigate upwards

        Dim p As Integer = Me.MenuStrip1.Items.Count - 1 - Me.activeTags.Count - k

        If p > 0 Then
            Dim prevId As Integer = Me.currentId
            For n As Integer = 1 To p - 1
                prevId = parentId
                ' parentId is both the input and the ByRef output, so each call replaces it with
                ' its own parent; the description is discarded.
                Me.source.GetCategoryDescription(Me.parentId, Me.parentId)
            Next
            LoadCategory(parentId, prevId)
        End If

    End Sub

    ''' <summary>
    ''' If another filter of the same group (other than "gen") is active, the new tag takes over
    ''' that entry and its menu. Otherwise a new entry and menu are appended at the end, which keeps
    ''' activeTags aligned with the strip.
    ''' </summary>
    Private Function AddActiveTag(tagId As String) As Boolean

        '   Does nothing, and returns false, if tag is already active
        '   Otherwise returns true

        For Each taginfo As ActiveTagInfo In activeTags
            If taginfo.tagId = tagId Then
                Return False
            End If
        Next

        Dim tagGroupId As String = Me.source.GetTagGroupId(tagId)
        Dim tagGroupLabel As String = Me.source.GetTagGroupLabel(tagGroupId)

        '   If another tag of the same group is active, remember the tagMenu position to replace it

        Dim displaced As Boolean = False
        Dim displacedTagPosition As Integer = 0

        If tagGroupId <> "gen" Then

            Dim p As Integer = 0
            ' Finds the first filter of the same group. If none is found, p ends at Count but
            ' displaced stays False.
            While p <= Me.activeTags.Count - 1
                If CType(Me.activeTags(p), ActiveTagInfo).tagGroupId = tagGroupId Then
                    displaced = True
                    Exit While
                End If
                p += 1
            End While

            displacedTagPosition = p

        End If

        If displaced Then

            '   A similar tag is already active => replace it

            Dim replacedMenuItem As ToolStripMenuItem = MenuStrip1.Items(MenuStrip1.Items.Count - activeTags.Count + displacedTagPosition)

            '   If the tag group filter is disabled, enable it

            Dim disabled As Boolean = (Microsoft.VisualBasic.Left(replacedMenuItem.Text, 1) = "<")
            Dim menuText As String = UnmakeTagMenuText(replacedMenuItem.Text)
            replacedMenuItem.Text = MakeTagMenuText(tagId)

            '   Remove sibling from the dropdown menu (if it belongs to the menu)
            '   Skip if we can't find it (it is probably the "More..." item added when the menu limit was exceeded

            If Not disabled Then

                Dim dropItem As ToolStripMenuItem
                Dim s As String

                s = StrConv(tagId, vbProperCase)

                ' Removes the new tag from the sibling list. The scan stops at "More...", after
                ' which only the separator and the action items follow.
                For Each dropItem In replacedMenuItem.DropDownItems
                    If dropItem.Text = s Then
                        replacedMenuItem.DropDownItems.Remove(dropItem)
                        Exit For
                    ElseIf dropItem.Text = "More..." Then
                        Exit For
                    End If
                Next

                '   Add Deposed entry in the replaced tag dropdown menu (at appropriate place)

                Dim v As Integer = 0
                ' Finds the first entry whose text is greater than or equal to the old tag, or
                ' that has empty text, so the old tag goes back in sorted order. Example: siblings
                ' "Annual", "Quarterly" plus old tag "Monthly" gives index 1.
                While v <= replacedMenuItem.DropDownItems.Count - 1
                    Dim t As String = replacedMenuItem.DropDownItems(v).Text
                    If t >= menuText Or Len(t) = 0 Then
                        Exit While
                    End If
                    v += 1
                End While

                Dim ncat As New ToolStripMenuItem(menuText, Nothing, AddressOf TagMenu_SiblingClicked)
                replacedMenuItem.DropDownItems.Insert(v, ncat)

            End If

            Dim replacedInfo As ActiveTagInfo = activeTags(displacedTagPosition)

            ' Tag ids are stored lower-case. Clearing disabledTagId marks the filter as enabled
            ' again.
            replacedInfo.tagId = StrConv(tagId, vbLowerCase)
            replacedInfo.disabledTagId = Nothing

        Else

            '   No existing tag in the group => add a menu item

            Dim taginfo As New ActiveTagInfo

            taginfo.tagId = tagId
            taginfo.tagGroupId = tagGroupId
            taginfo.tagLabel = tagGroupLabel

            activeTags.Add(taginfo)

            Cursor = Cursors.WaitCursor
            Dim tagMenu As ToolStripMenuItem = Me.MakeTagMenu(taginfo, MenuItemLimit)
            Me.MenuStrip1.Items.Add(tagMenu)
            Cursor = Cursors.Default

        End If

        Return True

    End Function


    ''' <summary>
    ''' Adds an empty filter for the chosen group: tagId is Nothing, so it filters nothing yet and
    ''' its menu reads "&lt;Label&gt;". No reload is needed. If a filter with that label already
    ''' exists, nothing happens.
    ''' </summary>
    Private Sub AddFilterMenuItem_Clicked(sender As Object, e As EventArgs)

        Dim addItem As ToolStripMenuItem = sender

        Dim tagLabel As String = addItem.Text

        For Each taginfo As ActiveTagInfo In Me.activeTags
            If taginfo.tagLabel = addItem.Text Then
                Exit Sub
            End If
        Next

        Dim tagGroupIds As String() = Me.source.GetTagGroupIds(True)
        Dim tagGroupId As String = Nothing

        For Each tagGroupId In tagGroupIds
            If Me.source.GetTagGroupLabel(tagGroupId) = addItem.Text Then
                Exit For
            End If
        Next

        Dim newTagInfo As New ActiveTagInfo()
        newTagInfo.tagId = Nothing
        newTagInfo.tagGroupId = tagGroupId
        newTagInfo.tagLabel = addItem.Text

        Me.activeTags.Add(newTagInfo)

        Cursor.Current = Cursors.WaitCursor
        Me.MenuStrip1.Items.Add(Me.MakeTagMenu(newTagInfo, MenuItemLimit))
        Me.UseWaitCursor = False

    End Sub

    ''' <summary>
    ''' The typed tag is trimmed and lower-cased. It is accepted only if the source returns a
    ''' non-empty description for it, and the view reloads only if AddActiveTag added or replaced
    ''' something.
    ''' </summary>
    Private Sub AddFilterMenu_OtherClicked(sender As Object, e As EventArgs)

        '   Displays a dialog to enter a tag code, adds it to the category browser if it exists; otherwise, displays an error

        Dim inputdialog As New InputTagDialog

        If inputdialog.ShowDialog = Windows.Forms.DialogResult.OK And Len(inputdialog.TextBox1.Text) > 0 Then

            Dim tag As String = inputdialog.TextBox1.Text

            tag = StrConv(Trim(tag), vbLowerCase)

            If Len(tag) > 0 Then
                Cursor.Current = Cursors.WaitCursor
                If Len(Me.source.GetTagDescription(tag)) > 0 Then
                    If Me.AddActiveTag(tag) Then
                        Me.RefreshViewForFilterChange()
                    End If
                    Me.UseWaitCursor = False
                Else
                    Me.UseWaitCursor = False
                    MsgBox("Tag Not Found")
                End If
            End If
        End If

    End Sub

    '   Update a tag dropdown to cycle between group substitutes
    Private Sub TagMenu_SiblingClicked(sender As Object, e As System.EventArgs)

        ' Guards against a stale lastTagClicked, for example after filters were removed.
        If lastTagClicked >= Me.activeTags.Count Then
            Exit Sub
        End If

        Dim menuItemTag As ToolStripMenuItem = sender        '   Dropdown menu item clicked
        ' The filter's own strip item, found by the position rule from activeTags.
        Dim menuItemParent As ToolStripMenuItem = Me.MenuStrip1.Items(Me.MenuStrip1.Items.Count - Me.activeTags.Count + Me.lastTagClicked) '   Parent menu item containing dropdownmenuitems

        Dim menuItemText As String = menuItemTag.Text

        '   Update parent toolstripmenu text with the sibling tag (set current menu entry, add former menu entry)

        Dim disabled As Boolean = (Microsoft.VisualBasic.Left(menuItemParent.Text, 1) = "<")
        Dim oldMenuText As String = UnmakeTagMenuText(menuItemParent.Text)
        ' The sibling's text is in proper case; the lower-case form is stored further down.
        menuItemParent.Text = MakeTagMenuText(menuItemText)

        ' When the filter was disabled, the old title is a group label, so nothing is moved back
        ' into the list.
        If Not disabled Then

            '   Remove selected sibling from the parent tag menu item (no longer useful as a sibling)

            menuItemParent.DropDownItems.Remove(menuItemTag)

            '   Add displaced entry in the replaced tag dropdown menu (at appropriate (sorted) place)

            Dim v As Integer = 0
            While v <= menuItemParent.DropDownItems.Count - 1
                Dim t As String = menuItemParent.DropDownItems(v).Text
                If t >= oldMenuText Or Len(t) = 0 Then
                    Exit While
                End If
                v += 1
            End While

            Dim ncat As New ToolStripMenuItem(oldMenuText, Nothing, AddressOf TagMenu_SiblingClicked)
            menuItemParent.DropDownItems.Insert(v, ncat)

        End If

        '   Update data structure

        Dim taginfoX As ActiveTagInfo = Me.activeTags(lastTagClicked)
        taginfoX.tagId = StrConv(menuItemText, vbLowerCase)
        taginfoX.disabledTagId = Nothing

        ' Filters changed, so the series list is flushed and the category reloaded.
        Me.RefreshViewForFilterChange()

    End Sub

    '   Add a sibling tag to the drop-down after selection from a list of options

    Private Sub TagMenu_MoreClicked(sender As Object, e As System.EventArgs)

        If lastTagClicked >= Me.activeTags.Count Then
            Exit Sub
        End If

        Dim tagInfo As ActiveTagInfo = Me.activeTags(Me.lastTagClicked)

        Dim limitExceeded As Boolean
        Dim tags As String() = Me.source.GetTagGroupContents(tagInfo.tagGroupId, 10000, limitExceeded, Nothing)

        Dim menuTitle = Me.source.GetTagGroupLabel(tagInfo.tagGroupId) & " Tags"

        Dim dialog As New ListSelectionDialog(Me, tags, menuTitle)

        If dialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then

            If dialog.selectedItem IsNot Nothing Then
                If Me.AddActiveTag(dialog.selectedItem) Then
                    Me.RefreshViewForFilterChange()
                End If
            End If

        End If

    End Sub

    '   Disable (and invert) a tag in a multisuggestion tag menu

    Private Sub TagMenu_DisableTagClicked(sender As Object, e As EventArgs)

        If lastTagClicked >= Me.activeTags.Count Then
            Exit Sub
        End If

        Dim menuitem As ToolStripMenuItem = Me.MenuStrip1.Items(Me.MenuStrip1.Items.Count - Me.activeTags.Count + Me.lastTagClicked) '   Parent menu item containing dropdownmenuitems
        Dim disabled As Boolean = (Microsoft.VisualBasic.Left(menuitem.Text, 1) = "<")
        Dim oldMenuText As String = UnmakeTagMenuText(menuitem.Text)

        If Not disabled Then

            Dim v As Integer = 0
            While v <= menuitem.DropDownItems.Count - 1
                Dim t As String = menuitem.DropDownItems(v).Text
                If t >= oldMenuText Or Len(t) = 0 Then
                    Exit While
                End If
                v += 1
            End While

            Dim ncat As New ToolStripMenuItem(oldMenuText, Nothing, AddressOf TagMenu_SiblingClicked)
            menuitem.DropDownItems.Insert(v, ncat)

            Dim taginfo As ActiveTagInfo = Me.activeTags(lastTagClicked)
            menuitem.Text = MakeTagGroupMenuText(taginfo.tagLabel)

            taginfo.disabledTagId = taginfo.tagId
            taginfo.tagId = Nothing

            Me.RefreshViewForFilterChange()

        End If

        '   If disabled, the menu item and tag info will stay the same in the tag list and series list

    End Sub

    '   The tag menu may not match the order in which tags were selected / removed
    '   Therefore, activeTags must be swept to delete a given tag

    Private Sub RemoveActiveTag(tagId As String)

        '   Remove the parent menu item from the menustrip
        '   The parent must exist if something is attempted to be removed after pressing a delete tag button, but we don't assume it

        Dim itemToRemove As ToolStripItem = Nothing
        Dim found As Boolean = False

        For Each itemToRemove In Me.MenuStrip1.Items
            If itemToRemove.Text = MakeTagMenuText(tagId) Then
                found = True
                Exit For
            End If
        Next

        If found Then

            '   Found in the menustrip - drop the parent menu
            Me.MenuStrip1.Items.Remove(itemToRemove)

            '   Sweep active tags and remove our instance
            For K As Integer = 0 To activeTags.Count - 1
                If CType(activeTags(K), ActiveTagInfo).tagId = tagId Then
                    activeTags.RemoveAt(K)
                    Exit For
                End If
            Next

        End If
    End Sub

    '   From MenuStrip1: Remove tag from view (can be done by clicking on menu item, or dropping the last menu item)
    Private Sub TagMenu_DropTagClicked(sender As Object, e As System.EventArgs)

        If lastTagClicked >= Me.activeTags.Count Then
            Exit Sub
        End If

        Dim menuitem As ToolStripMenuItem = Me.MenuStrip1.Items(Me.MenuStrip1.Items.Count - Me.activeTags.Count + Me.lastTagClicked) '   Parent menu item containing dropdownmenuitems
        Dim disabled As Boolean = (Microsoft.VisualBasic.Left(menuitem.Text, 1) = "<")

        '   Remove the parent menu item from the menustrip

        Me.MenuStrip1.Items.RemoveAt(Me.MenuStrip1.Items.Count - Me.activeTags.Count + Me.lastTagClicked)

        '   Sweep active tags and remove our instance

        Me.activeTags.RemoveAt(lastTagClicked)

        If Not disabled Then
            RefreshViewForFilterChange()
        End If

    End Sub

    ''' <summary>
    ''' Each of these handlers loads a fixed top-level id. 300000000 is the id RefreshBrowser treats
    ''' as the search view.
    ''' </summary>
    Private Sub CategoriesMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Me.LoadCategory(0)
    End Sub

    Private Sub SourcesMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Me.LoadCategory(100000000)
    End Sub

    Private Sub ReleasesMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Me.LoadCategory(200000000)
    End Sub

    Private Sub SeriesMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Me.LoadCategory(300000000)
    End Sub

    Private Sub CalendarMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Me.LoadCategory(400000000)
    End Sub


    ''' <summary>
    ''' Records the button and position and arms a drag for the next mouse move.
    ''' </summary>
    Private Sub ChildListView_MouseDown(sender As System.Object, e As MouseEventArgs) Handles ChildListView.MouseDown
        Me.lastClickButton = e.Button
        Me.lastClickLocation = e.Location
        Me.DragInitialized = 2
    End Sub

    Private Sub ChildListView_MouseUp(sender As System.Object, e As MouseEventArgs) Handles ChildListView.MouseUp
        Me.DragInitialized = 0
    End Sub

    ''' <summary>
    ''' A drag starts on the first move of at least 2 pixels on either axis while armed and while a
    ''' left or right button is down. Setting DragInitialized to 1 allows only one drag per press.
    ''' The left button sends DragSelected and the right button sends DragSelectedAsLink.
    ''' </summary>
    Private Sub ChildListView_MouseMove(sender As System.Object, e As MouseEventArgs) Handles ChildListView.MouseMove

        '   Prepare items for dragging upon first significant mouse movement after mousedown (if mouse button for dragging)

        Dim dragRadius As Integer = 2

        If (e.Button = System.Windows.Forms.MouseButtons.Left Or e.Button = MouseButtons.Right) And
            (Math.Abs(e.Location.X - Me.lastClickLocation.X) >= dragRadius Or
             Math.Abs(e.Location.Y - Me.lastClickLocation.Y) >= dragRadius) AndAlso
            Me.DragInitialized = 2 Then

            '   Have the window component transfer the dragged files to the next application

            Me.DragInitialized = 1

            If Me.ChildListView.SelectedItems.Count > 0 Then

                If Me.PrepareCurrentSelection() Then

                    Dim cId As EViewsAllatia.MessageId

                    If e.Button = System.Windows.Forms.MouseButtons.Left Then
                        cId = EViewsAllatia.MessageId.DragSelected
                    Else
                        cId = EViewsAllatia.MessageId.DragSelectedAsLink
                    End If

                    Dim o As [Object] = SendMessage(cId)

                    ' The host must return a Byte array; Nothing means no drag. The bytes are
                    ' offered under the "EViewsAllatiaBrowserSelection" format as a MemoryStream.
                    If o IsNot Nothing Then
                        Dim bytes As Byte() = CType(o, Byte())
                        Dim dataObject As New DataObject()
                        dataObject.SetData("EViewsAllatiaBrowserSelection", New System.IO.MemoryStream(bytes))

                        ' DoDragDrop does not return until the drop ends, and only copying is
                        ' offered.
                        ChildListView.DoDragDrop(dataObject, DragDropEffects.Copy)
                    End If

                End If

            End If

        End If

    End Sub

    '   Make an array of selected child series ids (exclude back button and subcategories)

    Private Function GetSelectedSeriesIds() As String()

        Dim seriesids() As String
        Dim p As Integer = 0
        Dim name As String

        For Each item As ListViewItem In Me.ChildListView.SelectedItems
            name = item.Name
            If Not IsNumeric(name) And name <> ".." Then
                p += 1
            End If
        Next

        ReDim seriesids(p - 1)
        p = 0

        For Each item As ListViewItem In Me.ChildListView.SelectedItems
            Dim itemName As String = item.Name
            If Not IsNumeric(itemName) And itemName <> ".." Then
                seriesids(p) = itemName
                p += 1
            End If
        Next

        Return seriesids

    End Function

    '   Prepares the series names for interface usage in EViews, and suffix them with the @date child if necessary
    '   Returns true if there is at least one selected series

    Private Function PrepareCurrentSelection(Optional suffixes As String() = Nothing) As Boolean

        Dim seriesids As String() = Me.GetSelectedSeriesIds()

        If suffixes Is Nothing Then
            If RealTimePicker.Value <> Date.Today Then
                Dim realtime As String = Me.RealTimePicker.Value.ToString("yyyyMMdd")
                Dim a0 As String = "@" & realtime
                ReDim suffixes(0)
                suffixes(0) = a0
            End If
        End If

        Me.source.PrepareBrowserSelection(seriesids, suffixes)

        Return seriesids IsNot Nothing AndAlso seriesids.Count > 0

    End Function


    ''' <summary>
    ''' Enter acts like the context menu's Open item.
    ''' </summary>
    Private Sub ChildListView_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles ChildListView.KeyUp

        If e.KeyCode = Keys.Enter Then
            Me.OpenToolStripMenuItem_Click(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Opens categories and the up row like a click does, and previews selected series.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles OpenToolStripMenuItem.Click

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim name As String = Me.ChildListView.SelectedItems(0).Name

        If name = ".." Then
            '   Up arrow
            LoadCategory(parentId, Me.currentId)
            Exit Sub
        End If

        If IsNumeric(name) Then
            '   Subcategory
            LoadCategory(CInt(name))
            Exit Sub
        End If

        Dim selected As Boolean = PrepareCurrentSelection()
        If selected Then
            Me.SendMessage(EViewsAllatia.MessageId.PreviewSelected)
        End If

    End Sub

    Public Sub PrepareSuffixes(ByRef suffixes As String())
        For p As Integer = 0 To suffixes.Count - 1
            Dim realdate As Date = suffixes(p)
            suffixes(p) = "@" & realdate.ToString("yyyyMMdd")
        Next
    End Sub

    ''' <summary>
    ''' Suffixes passed in take priority over the picker date. Nothing happens when no row is
    ''' selected.
    ''' </summary>
    Public Sub CopySelected(Optional suffixes As String() = Nothing)

        '	Prepare the selected objects for copy. Otherwise nothing is written in the copy buffer,
        '   but a delayed operation is prepared for when contents will ultimately be drawn

        If Me.ChildListView.SelectedItems.Count > 0 Then

            Dim selected As Boolean = PrepareCurrentSelection(suffixes)
            If selected Then
                Me.SendMessage(EViewsAllatia.MessageId.CopySelected)
            End If

        End If

    End Sub
    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        Me.CopySelected()
    End Sub

    ''' <summary>
    ''' A one-shot timer: it switches itself off (0 converts to False) and then sets the focus.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick

        '   Delays set focus until Windows application is done drawing on the control (can't draw inside this sub: no OnPaint)

        Me.Timer1.Enabled = 0
        Me.ChildListView.Focus()

    End Sub

    '   Save the real time browser setting when the date value is changed

    Private Sub RealTimePicker_ValueChanged(sender As System.Object, e As System.EventArgs) Handles RealTimePicker.ValueChanged

        ' Ignores changes made before the constructor has assigned source.
        If Me.source IsNot Nothing Then
            Me.source.SaveRealtime(RealTimePicker.Value)
        End If

    End Sub

    ''' <summary>
    ''' Gets the tags of the selected category or series, shows them in a multi-select dialog with
    ''' the active tags passed in, and then applies the differences. Numeric ids below 100000000 are
    ''' labelled "Category Tags" and all other numeric ids "Release Tags".
    ''' </summary>
    Private Sub ShowTagsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ShowTagsToolStripMenuItem.Click

        Dim success As Boolean = False

        Dim tagstrings As ArrayList
        Dim tagitems As String()
        Dim activetagitems As String()

        Dim seriesName As String = Nothing
        Dim itemLimit As Integer = -1

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim itemname As String = Me.ChildListView.SelectedItems(0).Name
        tagstrings = New ArrayList

        If IsNumeric(itemname) Then

            '   get category tags
            '   Run through the tags and pick the active ones

            activetagitems = GetActiveTagIds()
            Me.Cursor = Cursors.WaitCursor
            success = Me.source.GetCategoryTags(CInt(itemname), activetagitems, tagstrings)
            Me.Cursor = Cursors.Default
            If CInt(itemname) < 100000000 Then
                seriesName = "Category Tags"
            Else
                seriesName = "Release Tags"
            End If

        Else

            '   get series tags

            Me.Cursor = Cursors.WaitCursor
            success = Me.source.GetSeriesTags(itemname, tagstrings)
            Me.Cursor = Cursors.Default
            seriesName = "Series Tags"

        End If

        ' Copies the ArrayList into a String array, which the dialog and the Contains checks below
        ' need.
        ReDim tagitems(tagstrings.Count - 1)

        For p As Integer = 0 To tagstrings.Count - 1
            tagitems(p) = tagstrings(p)
        Next

        activetagitems = Me.GetActiveTagIds()

        If success Then

            '   Run a dialog with selectable items

            Dim dialog As New ListSelectionDialog(Me, tagitems, seriesName, "Apply Filter Changes", -1, itemLimit, activetagitems)
            If dialog.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            Dim ticks As String() = dialog.selectedItems

            Dim changesMade As Boolean = False
            Dim isActive As Boolean

            ' Reconciles the dialog with the active set. Active tags offered and left unticked are
            ' removed (related tags leave the active ones out, so those stay); ticked tags not yet
            ' active are added; the view reloads once at the end.
            For Each oldTag As String In activetagitems
                If tagitems.Contains(oldTag) AndAlso (ticks Is Nothing OrElse Not ticks.Contains(oldTag)) Then
                    Me.RemoveActiveTag(oldTag)
                    changesMade = True
                End If
            Next

            If ticks IsNot Nothing Then
                Cursor.Current = Cursors.WaitCursor
                For Each newTag As String In ticks
                    isActive = activetagitems.Contains(newTag)
                    If Not isActive Then
                        ' AddActiveTag may replace a filter of the same group instead of appending
                        ' one.
                        Me.AddActiveTag(newTag)
                        changesMade = True
                    End If
                Next
                Me.UseWaitCursor = False
            End If

            If changesMade Then
                Me.RefreshViewForFilterChange()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Lists the release dates for the selected item, reformatted by CDate as long dates, with the
    ''' preselection described below. A chosen date is written to the picker, whose ValueChanged
    ''' handler saves it to the source.
    ''' </summary>
    Private Sub ShowUpdatesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ShowUpdatesToolStripMenuItem.Click

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim success As Boolean = False
        Dim itemname As String = Me.ChildListView.SelectedItems(0).Name

        Dim updates As String() = Nothing
        Dim seriesName As String = Nothing
        Dim itemLimit As Integer = 0

        If IsNumeric(itemname) Then
            Me.Cursor = Cursors.WaitCursor
            success = Me.source.GetCategoryUpdateInfo(CInt(itemname), updates)
            Me.Cursor = Cursors.Default
            seriesName = "Release Dates"
        Else
            Me.Cursor = Cursors.WaitCursor
            success = Me.source.GetSeriesUpdateInfo(itemname, updates)
            Me.Cursor = Cursors.Default
            seriesName = "Available Releases"
        End If

        If success Then

            '   Convert to dates then dates back to strings
            '   Most important: search the last available date

            Dim selectedIndex = -1

            For k As Integer = 0 To updates.Count - 1
                Dim d As Date = CDate(updates(k))
                If selectedIndex < 0 And d <= RealTimePicker.Value Then
                    selectedIndex = k
                End If
                updates(k) = d.ToString("D")
            Next

            '   Point the dialog to the first entry on or before the displayed date

            Dim dialog As New ListSelectionDialog(Me, updates, seriesName,, selectedIndex, itemLimit)

            If dialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then

                ' The maximum Date value is not applied to the picker.
                If CDate(dialog.selectedItem) < #12/31/9999# Then
                    RealTimePicker.Value = CDate(dialog.selectedItem)
                End If

            End If

        End If

    End Sub

    Private Sub CopyReleasesToolStripMenu_Click(sender As System.Object, e As System.EventArgs) Handles CopyReleasesToolStripMenu.Click

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        '   Initialize parameters

        Dim success As Boolean = False
        Dim itemname As String = Me.ChildListView.SelectedItems(0).Name

        Dim updates As String() = Nothing
        Dim seriesName As String = Nothing
        Dim itemLimit As Integer = 0

        '   Be careful to define which button one can press to reveal this feature

        If Not IsNumeric(itemname) Then

            Me.Cursor = Cursors.WaitCursor
            success = Me.source.GetSeriesUpdateInfo(itemname, updates)
            Me.Cursor = Cursors.Default
            seriesName = "Available Releases"
            itemLimit = 1

        End If

        If success Then

            '   Convert to dates then dates back to strings
            '   Most important: search the last available date

            Dim selectedIndex = -1

            For k As Integer = 0 To updates.Count - 1
                Dim d As Date = CDate(updates(k))
                If selectedIndex < 0 And d <= RealTimePicker.Value Then
                    selectedIndex = k
                End If
                updates(k) = d.ToString("D")
            Next

            Dim dialog As New ListSelectionDialog(Me, updates, seriesName, "Copy Selected Releases", selectedIndex, itemLimit)
            dialog.ShowDialog()

            If dialog.selectedItems IsNot Nothing AndAlso dialog.selectedItems.Count > 0 Then
                Dim ids As String() = dialog.selectedItems
                For k As Integer = 0 To ids.Count - 1
                    Dim d As Date = CDate(ids(k))
                    ids(k) = "@" & d.ToString("yyyyMMdd")
                Next
                Me.CopySelected(ids)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Debounce: every change restarts a 1000 ms timer, so Timer2_Tick runs one second after the
    ''' last keystroke.
    ''' </summary>
    Private Sub TagTextBox_TextChanged(sender As System.Object, e As System.EventArgs) Handles TagTextBox.TextChanged

        '   If characters are still being typed, delay

        Me.Timer2.Stop()
        Me.Timer2.Interval = 1000
        Me.Timer2.Enabled = True
        Me.Timer2.Start()

    End Sub

    Private Sub TagTextBox_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TagTextBox.KeyPress

        ' Enter applies the search at once, and Handled stops the key from reaching the box. If
        ' the box still holds the preselected "*", the selection is collapsed so that "*" stays as
        ' the search text.
        If e.KeyChar = ChrW(Keys.Enter) Then

            e.Handled = True

            If Me.TagTextBox.Text = "*" And Me.TagTextBox.SelectedText = "*" Then
                Me.TagTextBox.Select(1, 0)
            End If

            Me.Timer2_Tick(sender, e)

        End If

    End Sub

    ''' <summary>
    ''' Also called directly on Enter. Switching the timer off first prevents a second run, then the
    ''' text is saved and the current category reloaded.
    ''' </summary>
    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick

        '   1 second delay was reached, applying change to central browser observer

        Me.Timer2.Enabled = False

        Me.source.SaveSearchText(Me.TagTextBox.Text)

        Me.RefreshView()

    End Sub

    ''' <summary>
    ''' Flushes the source's series list before reloading, so filter changes take effect.
    ''' </summary>
    Private Sub RefreshViewForFilterChange()

        '   Used after filters have changed - remove the series list from the search
        '   If the database provider was in charge of filtering the series list, it can decide otherwise.

        Me.source.FlushChildSeries()
        Me.RefreshView()

    End Sub

    ''' <summary>
    ''' Reloads the current id without flushing, using the current filters, text and sort order.
    ''' </summary>
    Private Sub RefreshView()

        '   Used when no longer in charge of the series list inside the database provider

        Me.LoadCategory(Me.currentId)

    End Sub

    Private Sub SortOrderCombo_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles SortOrderCombo.SelectedIndexChanged

        ' A local re-sort is enough when the choice is "Description" or matches the order already
        ' loaded. Example: after "Most Popular" was loaded, picking "Description" and then "Most
        ' Popular" again only re-sorts, since currentSortOrder never changed.
        If SortOrderCombo.Text = "Description" Or SortOrderCombo.Text = currentSortOrder Then

            RefreshBrowser(Nothing, -1)   '   for sort order by name or frequent type, refresh the view without reloading the data

        Else

            Cursor.Current = Cursors.WaitCursor
            Me.source.FlushChildSeries()
            Me.RefreshView()
            Me.UseWaitCursor = False

        End If
    End Sub

    ''' <summary>
    ''' For a series, asks the source which categories hold it. With one category it jumps directly;
    ''' with several it offers their descriptions. The chosen description is mapped back to cats by
    ''' its position, so the first match wins if two are equal. A crumb is pushed first so "^" can
    ''' return.
    ''' </summary>
    Private Sub JumpToCategoryToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenCategoryToolStripMenuItem.Click

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim ctl = Me.ChildListView.SelectedItems(0)

        Dim name As String = ctl.Name

        Dim cats As System.Collections.ArrayList = Nothing
        Dim success As Boolean = False

        If Not IsNumeric(name) Then
            Me.Cursor = Cursors.WaitCursor
            success = Me.source.GetSeriesCategories(name, cats)
            Me.Cursor = Cursors.Default
        End If

        If Not success Or cats Is Nothing OrElse cats.Count = 0 Then
            Exit Sub
        End If

        If cats.Count = 1 Then
            Me.dropBreadCrumb()
            Me.LoadCategory(cats(0), ctl.Name)
            Exit Sub
        End If

        '   Otherwise open a list of categories to select from

        Dim selector(cats.Count - 1) As String
        Dim p As Integer = 0

        For Each categoryid As Object In cats
            selector(p) = Me.source.GetCategoryDescription(categoryid, Nothing)
            p += 1
        Next

        Dim dialog As New ListSelectionDialog(Me, selector, "Categories")

        If dialog.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then

            If dialog.selectedItem IsNot Nothing Then

                p = 0

                For Each s As String In selector
                    If s = dialog.selectedItem Then
                        Exit For
                    Else
                        p += 1
                    End If
                Next

                Me.dropBreadCrumb()
                Me.LoadCategory(cats(p), ctl.Name)
            End If

        End If

    End Sub

    ''' <summary>
    ''' For a series, gets its release id, pushes a crumb, lets the source prepare the jump, and
    ''' then loads the release with the series selected.
    ''' </summary>
    Private Sub JumpToReleaseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenReleaseToolStripMenuItem.Click

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim ctl = Me.ChildListView.SelectedItems(0)
        Dim name As String = ctl.Name
        Dim releaseId As Integer

        Dim success As Boolean = False

        If Not IsNumeric(name) Then

            Me.Cursor = Cursors.WaitCursor
            success = Me.source.GetSeriesRelease(name, releaseId)
            Me.Cursor = Cursors.Default

        End If

        If success Then
            Me.dropBreadCrumb()
            Me.source.PrepareJump(releaseId)
            Me.LoadCategory(releaseId, CStr(ctl.Name))
        End If

    End Sub

    ''' <summary>
    ''' A series is mapped to its release id and a category uses its own id. The source's link is
    ''' opened with Process.Start, so the shell picks the default handler.
    ''' </summary>
    Private Sub OpenLinkToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenLinkToolStripMenuItem.Click

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim name As String = Me.ChildListView.SelectedItems(0).Name
        Dim releaseId As Integer

        If Not IsNumeric(name) Then
            Me.Cursor = Cursors.WaitCursor
            If Me.source.GetSeriesRelease(name, releaseId) Then
                name = CStr(releaseId)
            End If
            Me.Cursor = Cursors.Default
        End If

        If IsNumeric(name) Then

            Me.Cursor = Cursors.WaitCursor
            Dim link As String = Me.source.GetCategoryLink(CInt(name))
            Me.Cursor = Cursors.Default

            If link IsNot Nothing Then
                System.Diagnostics.Process.Start(link)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Enables every entry and then greys some out by row kind. The indexes are fixed positions in
    ''' ContextMenuStrip1. With nothing selected, the menu keeps its previous states.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

        If Me.ChildListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim name As String = Me.ChildListView.SelectedItems(0).Name

        For Each cntext In Me.ContextMenuStrip1.Items
            cntext.enabled = True
        Next

        If IsNumeric(name) Then

            '   Grayout context menu items depending on what we right-click

            '   No category or release jumps for categories

            ContextMenuStrip1.Items(1).Enabled = False
            ContextMenuStrip1.Items(2).Enabled = False

            '   Tag filters

            If name = 0 Or name >= 100000000 And name <= 200000000 Or name >= 300000000 Then
                ContextMenuStrip1.Items(3).Enabled = False
            End If

            If name <= 200000000 Or name >= 300000000 Then
                ContextMenuStrip1.Items(4).Enabled = False
            End If

            '   Copy
            ContextMenuStrip1.Items(6).Enabled = False
            '   Copy Releases
            ContextMenuStrip1.Items(7).Enabled = False

            If name <= 100000000 Or name = 200000000 Or name >= 300000000 Then
                ContextMenuStrip1.Items(9).Enabled = False
            End If

        Else

            ' For a series, the disabled entries depend on which range currentId falls in.
            If Me.currentId < 100000000 Then
                ContextMenuStrip1.Items(1).Enabled = False
            End If
            If Me.currentId >= 100000000 And Me.currentId < 300000000 Then
                ContextMenuStrip1.Items(2).Enabled = False
            End If

        End If

    End Sub

    '   Add a new tag group on click


    Private Function MakeAddFilterMenu() As ContextMenuStrip

        Dim searchMenu As New ContextMenuStrip

        Dim addBox As ToolStripMenuItem   '   Group label

        Dim gt As String()
        Dim gl As String

        gt = Me.source.GetTagGroupIds(True)

        For Each gid In gt
            gl = Me.source.GetTagGroupLabel(gid)
            searchMenu.Items.Add(gl, Nothing, AddressOf AddFilterMenuItem_Clicked)
        Next

        addBox = searchMenu.Items.Add("Other...", Nothing, AddressOf AddFilterMenu_OtherClicked)

        Return searchMenu

    End Function

    Private Sub AddFilterButton_Click(sender As System.Object, e As System.EventArgs) Handles AddFilterButton.Click

        Dim searchMenu As ContextMenuStrip = MakeAddFilterMenu()
        ' The button's location is relative to FlowLayoutPanel1, so it is converted through that
        ' panel and moved down by the button's height to show the menu just below it.
        Dim point As Point = AddFilterButton.Location

        point.Y += AddFilterButton.Height

        searchMenu.Show(FlowLayoutPanel1.PointToScreen(point))

    End Sub

    ''' <summary>
    ''' Only a right click to the right of the last strip item's edge opens the add-filter menu;
    ''' right clicks on the items themselves are ignored here.
    ''' </summary>
    Private Sub MenuStrip1_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles MenuStrip1.MouseClick

        '   Add filter on right click after the last element of the menu strip

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim cnt = Me.MenuStrip1.Items.Count

            If cnt > 0 Then
                Dim stripitem As ToolStripItem = Me.MenuStrip1.Items(cnt - 1)

                Dim stripend As Integer = stripitem.Bounds.Location.X + stripitem.Bounds.Size.Width
                If e.Location.X > stripend Then
                    Dim searchMenu As ContextMenuStrip = MakeAddFilterMenu()
                    searchMenu.Show(Me.MenuStrip1.PointToScreen(e.Location))
                End If

            End If

        End If
    End Sub

End Class
