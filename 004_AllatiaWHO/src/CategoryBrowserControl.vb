Option Compare Text

Imports EViewsAllatia
Imports EViewsAllatiaNet

''' <summary>
''' ClassInterfaceType.None exposes only the implemented interfaces to COM. BrowserEvent must match
''' a member of IDatabaseBrowserEvents to be raised to COM clients.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(IDatabaseBrowserEvents))>
Public Class CategoryBrowserControl
    Inherits UserControl
    Implements IDatabaseBrowser

    'DIVA: on-line categories history
    Private Class BreadCrumb
        ''' <summary>
        ''' A crumb records where browsing was so that Back can return to it.
        ''' </summary>
        Public categoryId As Integer                    'the history is based on categories covered during on-line browsing
        Public searchText As String                     'text searched to produce the search result
        Public selectedItemName As String               'name of the item selected in the result list view
    End Class

    ''' <summary>
    ''' Result is ByRef so a handler can hand a value back through SendMessage.
    ''' </summary>
    Public Event BrowserEvent(ByVal commandId As MessageId, ByVal commandArgs As Object, ByRef Result As Object)

    Private categoryUserControl As ucCategoryResults


    Public source As ICategorySource = Nothing

    ' the following variables are populated during SetVariables and are used to populate the category user control
    Private currentId As Integer = -1
    Private parentId As Integer = -1
    Private description As String = Nothing
    Private path As String = Nothing
    Private childCategoryIds As Integer() = Nothing
    Private childCategoryDescriptions As String() = Nothing
    Private childSeriesNames As String() = Nothing
    Private childSeriesDescriptions As String() = Nothing

    'stores the original diemnsions of the control in Excel - used to resize the inner user controls 
    Private mInitialWidth As Integer = 0
    Private mInitialHeight As Integer = 0

    'DIVA: on-line categories history
    Public navigationBreadCrumbs As ArrayList = Nothing


    ''' <summary>
    ''' Prepare database in DIVA
    ''' </summary>
    ''' <param name="dataSource">database category to be previewed</param>
    Public Sub New(ByVal dataSource As ICategorySource, Optional ByVal startupCategory As Integer = -1)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        source = dataSource
        navigationBreadCrumbs = New ArrayList
        ' -1 means no startup category was given.
        currentId = startupCategory
    End Sub

    Private Sub CategoryBrowserControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        categoryUserControl = New ucCategoryResults(Me)
        Me.ucPanel.Controls.Add(categoryUserControl)

        ' during the load, set the initial size based on the initial size of the user control
        ' it seems that eviews loads then the user control size is 0, and it gets resized
        ' as soon as the user control is initialized. sloppy fix but whatever...
        Me.SendMessage(MessageId.UserControlSize, mInitialWidth.ToString & "x" & mInitialHeight.ToString)

        ' avoid the natural databasebrowser dbwin tab to be shown
        Me.SendMessage(MessageId.HideDbWin)

    End Sub

    Public Sub SetVariables(ByRef rparentId As Integer, ByRef rdescription As String, ByRef rcategoryPath As String, ByRef rchildIds() As Integer, ByRef rchildDescriptions() As String, ByRef rchildSeriesNames() As String, ByRef rchildSeriesDescriptions() As String, ByRef rcurrentId As Integer)

        ' The arrays are reference types, so the fields share the caller's arrays rather than
        ' copies.
        parentId = rparentId
        description = rdescription
        path = rcategoryPath
        childCategoryIds = rchildIds
        childCategoryDescriptions = rchildDescriptions
        childSeriesNames = rchildSeriesNames
        childSeriesDescriptions = rchildSeriesDescriptions
        currentId = rcurrentId

    End Sub

    Private Sub CategoryBrowserControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' The category is saved on every show and hide, so the last one viewed becomes the next
        ' startup category.
        source.SaveStartupCategory(currentId)
    End Sub

    Public Sub PopulateMenuStrip(ByVal menustrippath As String)

        ' clear the menu strip before populating with new entries
        MenuStrip1.CanOverflow = True
        ' Flow layout with overflow lets a long category path wrap instead of being cut off.
        MenuStrip1.LayoutStyle = ToolStripLayoutStyle.Flow
        MenuStrip1.Items.Clear()

        Dim menuItems As String() = menustrippath.Split(CChar(">"))

        For i As Integer = 0 To menuItems.Count - 1
            Dim menuName As String = menuItems(i).Trim
            ' Every item except the last gets the " >" separator, and the "Search By >" check in
            ' MenuStrip1_ItemClicked matches on that text.
            If i < menuItems.Count - 1 Then
                menuName &= " >"
            End If
            MenuStrip1.Items.Add(menuName).Overflow = ToolStripItemOverflow.AsNeeded
        Next

        ' Split always returns at least one element, so the last index is valid, even for an empty
        ' path.
        MenuStrip1.Items(menuItems.Count - 1).ToolTipText = "Category Id: " & currentId
    End Sub

    Public Function SendMessage(ByVal commandId As MessageId, Optional ByVal commandArgs As Object = Nothing) As Object
        Dim result As Object = Nothing
        ' If no handler is attached, result stays Nothing.
        RaiseEvent BrowserEvent(commandId, commandArgs, result)
        Return result
    End Function


    Public Function EViewsEvent(ByVal id As MessageId, ByVal commandArgs As Object) As Object Implements IDatabaseBrowser.EViewsEvent

        'this control does not need to process events from EViews, nor it should output events to EViews.
        'the UI is controlled entirely through the IBrowserControl interface exposed by this control,
        'instead of generating events like a regular UI control
        'events form EViews to this callback are therefore ignored
        Return Nothing
    End Function


    Public Sub dropBreadCrumb()

        Dim crumb As New BreadCrumb
        crumb.categoryId = currentId
        ' Only the first selected item is remembered, so going back can reselect it. searchText is
        ' never set here.
        If Me.categoryUserControl.ChildListView.SelectedItems.Count > 0 Then
            crumb.selectedItemName = Me.categoryUserControl.ChildListView.SelectedItems(0).Name
        End If

        navigationBreadCrumbs.Add(crumb)
    End Sub


    Public Sub pickupBreadCrumb()

        If navigationBreadCrumbs.Count > 0 Then
            Dim crumb As BreadCrumb = CType(navigationBreadCrumbs(navigationBreadCrumbs.Count - 1), BreadCrumb)
            ' The crumb is removed before loading, so each Back press goes one step further into
            ' the history.
            navigationBreadCrumbs.RemoveAt(navigationBreadCrumbs.Count - 1)
            categoryUserControl.LoadCategory(crumb.categoryId, crumb.selectedItemName)
        End If

    End Sub
    Private Sub MenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked

        Dim clickedItem As ToolStripMenuItem = CType(e.ClickedItem, ToolStripMenuItem)
        Dim CurrentItemListPosition As Integer = MenuStrip1.Items.IndexOf(clickedItem)

        ' With history present, the first path item acts as a Back button and restores the last
        ' crumb instead of climbing the tree.
        If navigationBreadCrumbs.Count > 0 And CurrentItemListPosition = 0 Then
            pickupBreadCrumb()
            Exit Sub
        End If

        ' if the selected menu item is not the current one, set the current item to that one
        ' let's find out if we have to cycle back on the current branch
        Dim levelsBack As Integer = MenuStrip1.Items.Count - 1 - CurrentItemListPosition
        If levelsBack > 0 Then
            Dim categId As Integer = currentId
            For i As Integer = 1 To levelsBack
                ' The parentId field is overwritten here. GetCategoryDescription refills it by
                ' reference, so each pass moves one level up, and after the loop it holds the
                ' parent of the target category.
                categId = parentId
                source.GetCategoryDescription(categId, parentId)
            Next

            ' Going back to the root leaves search mode, so the search view is dropped from the
            ' panel and the category view is shown again.
            If CurrentItemListPosition = 0 Then
                For Each ctrl As Control In ucPanel.Controls
                    If TypeOf ctrl Is ucSearchResults Then
                        Dim usr As ucSearchResults = CType(ctrl, ucSearchResults)
                        ucPanel.Controls.Remove(ctrl)
                        usr.Dispose()
                        Exit For
                    End If
                Next
                categoryUserControl.Show()
                categoryUserControl.LoadCategory(categId, categId)
            Else
                Dim usr As ucSearchResults = Nothing
                Dim found As Boolean = False
                ' This relies on PopulateMenuStrip appending " >" to every item except the last.
                ' Equals is an ordinal comparison, so Option Compare Text does not make this match
                ' case-insensitive.
                If MenuStrip1.Items(1).Text.Equals("Search By >") Then
                    For Each ctrl As Control In ucPanel.Controls
                        If TypeOf ctrl Is ucSearchResults Then
                            usr = CType(ctrl, ucSearchResults)
                            found = True
                            Exit For
                        End If
                    Next
                    If found Then usr.LoadCategory(categId, categId)
                End If

                ' When the path does not go through "Search By", or no search view is in the
                ' panel, the category view does the load.
                If found = False Then
                    categoryUserControl.LoadCategory(categId, categId)
                End If
            End If


        End If
    End Sub

    Public Class CategoryBrowserItemComparer
        Implements IComparer
        ' alphabetically compare category names,
        ' except for "Search By" and ".." items that always have top priority
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim itemx As ListViewItem = CType(x, ListViewItem)
            Dim itemy As ListViewItem = CType(y, ListViewItem)

            ' ".." always sorts first and "Search By" second. After them, items with numeric names
            ' come before the rest, and each group is ordered by Text. Under Option Compare Text
            ' the name tests and StrComp ignore case.
            If itemx.Name = ".." Then Return -1
            If itemy.Name = ".." Then Return 1
            If itemx.Name = "Search By" Then Return -1
            If itemy.Name = "Search By" Then Return 1
            If IsNumeric(itemx.Name) And IsNumeric(itemy.Name) Then
                Return StrComp(itemx.Text, itemy.Text)
            ElseIf IsNumeric(itemx.Name) And Not IsNumeric(itemy.Name) Then
                Return -1
            ElseIf IsNumeric(itemy.Name) And Not IsNumeric(itemx.Name) Then
                Return 1
            Else
                Return StrComp(itemx.Text, itemy.Text)
            End If
        End Function
    End Class


    ' to resize the user controls when their size changes
    Private Sub CategoryBrowserControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged

        ' The size is captured only while mInitialWidth is still 0, so a zero-size first event
        ' lets a later resize record the real size. Load reports these values as "WIDTHxHEIGHT",
        ' e.g. "845x576".
        If (mInitialWidth = 0) Then
            mInitialWidth = Me.Width
            mInitialHeight = Me.Height
        End If

        ' set the dimensions of inner user controls based on the current size of this control.
        Dim ctrl As Control
        For Each ctrl In Me.ucPanel.Controls
            ' Only the two result views are stretched to the panel, and the panel is anchored on
            ' all four sides.
            If TypeOf ctrl Is ucCategoryResults Or TypeOf ctrl Is ucSearchResults Then ctrl.Size = Me.ucPanel.Size
        Next ctrl
    End Sub

    ' handle the death of the control
    Private Sub CategoryBrowserControl_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed

    End Sub

    Interface ICategorySource


        ''' <summary>
        ''' loads list of categories and series from specified category id
        ''' </summary>
        ''' <param name="rparentId">parent category id, or -1 if not available or not requested, used to create a series from different categories</param>
        ''' <param name="rdescription">category description (used to determine new browser name)</param>
        ''' <param name="rcategoryPath">category path description to use in conjunction with menu strip</param>
        ''' <param name="rchildIds">category child ids, or null for leaves</param>
        ''' <param name="rchildDescriptions">category child descriptions, or null for leaves</param>
        ''' <param name="rchildSeriesNames">series names attached to this category, or null if there are no series</param>
        ''' <param name="rchildSeriesDescriptions">series descriptions attached to this category, or null if there are no series</param>
        ''' <param name="categoryId">category identifier</param>
        ''' <param name="searchText">data specific that defines the search criteria,
        ''' when searchText is empty, rchildXxx members to return will be filled with child details
        ''' in order to search using a string, the searchstring needs to be passed in searchText
        ''' </param>
        ''' <returns>1 if successfull, 0 if failed</returns>
        ''' <remarks>creates child categories based on searchText content</remarks>

        Function GetCategoryInfo(ByVal categoryId As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds() As Integer, ByRef childDescriptions() As String, ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String, ByVal searchText As String) As Integer

        Sub SaveStartupCategory(ByVal categoryId As Integer)

        Sub PrepareBrowserSelection(ByVal selectedSeriesNames() As String)

        Sub DownloadCategoryContent(ByVal categoryId As Integer)

        Function GetCategoryDescription(ByVal categoryId As Integer, ByRef parentId As Integer) As String

        Function GetCategoryParentId(ByVal categoryId As Integer) As Integer
        Function GetAllGategories() As Hashtable
        Sub ClearSearchResults()

    End Interface

End Class

Public Class GHOSeriesInfo

    ''' <summary>
    ''' location and parent stay -1 until assigned.
    ''' </summary>
    Public location As Long = -1
    Public parent As Integer = -1
    Public description As String
    Public freq As String
    Public startText As String
    Public endText As String
    Public lastUpdate As Date

End Class

Public Class GHOCategoryInfo

    Public location As Long = -1
    Public parent As Integer = -1
    Public description As String
    Public label As String
    Public IsSearchInfo As Boolean = False

End Class

Public Class GHODimensionInfo

    Public dimension_Id As Integer = -1
    Public dimension_parentId As Integer = -1
    Public dimension_description As String = ""
    Public dimension_label As String = ""

End Class
