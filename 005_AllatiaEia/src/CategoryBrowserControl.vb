Option Compare Text

Imports EViewsAllatia
Imports EViewsAllatiaNet

''' <summary>
''' The browser the databases hand to the host: a breadcrumb strip over a panel that holds the
''' category view (ucCategoryResults) or the search view (ucSearchResults). The views reach their
''' database through source and the host through SendMessage.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(IDatabaseBrowserEvents))>
Public Class CategoryBrowserControl
    Inherits UserControl
    Implements IDatabaseBrowser

    ''' <summary>
    ''' Result is ByRef, so whatever a handler assigns flows back through SendMessage to the view
    ''' that asked.
    ''' </summary>
    Public Event BrowserEvent(ByVal commandId As MessageId, ByVal commandArgs As Object, ByRef Result As Object)

    ''' <summary>
    ''' Created in Load, not in the constructor. The breadcrumb handler and SizeChanged reach it
    ''' only after the control has loaded.
    ''' </summary>
    Private categoryUserControl As ucCategoryResults

    ''' <summary>
    ''' Public so the views can call the database directly for categories, selections and search
    ''' cleanup.
    ''' </summary>
    Public source As ICategorySource = Nothing
    ''' <summary>The root's "Download Bulk File..." menu is offered only when this is True.</summary>
    Public sourceSupportsDownloads As Boolean = False

    ' populated by SetVariables from the category view
    Private currentId As Integer = -1
    ''' <summary>
    ''' Set by SetVariables. The breadcrumb handler also overwrites it with each ancestor's parent
    ''' while it climbs.
    ''' </summary>
    Private parentId As Integer = -1
    Private description As String = Nothing
    Private path As String = Nothing
    Private childCategoryIds As Integer() = Nothing
    Private childCategoryDescriptions As String() = Nothing
    Private childSeriesNames As String() = Nothing
    Private childSeriesDescriptions As String() = Nothing

    ''' <summary>
    ''' Recorded on the first SizeChanged and reported to the host in Load as "WxH".
    ''' </summary>
    Private mInitialWidth As Integer = 0
    Private mInitialHeight As Integer = 0

    Public Sub New(ByVal dataSource As ICategorySource, Optional ByVal startupCategory As Integer = -1, Optional ByVal enableDownloads As Boolean = False)
        InitializeComponent()
        source = dataSource
        sourceSupportsDownloads = enableDownloads
        ' Starts as the startup category. SaveStartupCategory stores this value if visibility
        ' changes before any category is loaded.
        currentId = startupCategory
    End Sub

    Private Sub CategoryBrowserControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        categoryUserControl = New ucCategoryResults(Me)
        Me.ucPanel.Controls.Add(categoryUserControl)
        categoryUserControl.Size = Me.ucPanel.Size
        ' Sends the first size seen, for example "400x300". If no SizeChanged came before Load,
        ' this sends "0x0".
        Me.SendMessage(MessageId.UserControlSize, mInitialWidth.ToString & "x" & mInitialHeight.ToString)
        Me.SendMessage(MessageId.HideDbWin)
    End Sub

    ''' <summary>
    ''' The ByRef parameters are only read. The arrays are stored as references, not copied.
    ''' </summary>
    Public Sub SetVariables(ByRef rparentId As Integer, ByRef rdescription As String, ByRef rcategoryPath As String, ByRef rchildIds() As Integer, ByRef rchildDescriptions() As String, ByRef rchildSeriesNames() As String, ByRef rchildSeriesDescriptions() As String, ByRef rcurrentId As Integer)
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
        ' Runs on every show and hide, saving the last category loaded. source must already be
        ' set, since it is called without a check.
        source.SaveStartupCategory(currentId)
    End Sub

    Public Sub PopulateMenuStrip(ByVal menustrippath As String)
        MenuStrip1.CanOverflow = True
        MenuStrip1.LayoutStyle = ToolStripLayoutStyle.Flow
        MenuStrip1.Items.Clear()

        ' A path "Root > Energy > Prices" gives three items, each trimmed. All but the last get "
        ' >" appended.
        Dim menuItems As String() = menustrippath.Split(CChar(">"))
        For i As Integer = 0 To menuItems.Count - 1
            Dim menuName As String = menuItems(i).Trim
            If i < menuItems.Count - 1 Then
                menuName &= " >"
            End If
            MenuStrip1.Items.Add(menuName).Overflow = ToolStripItemOverflow.AsNeeded
        Next
        ' The last item's tooltip shows currentId as SetVariables last stored it.
        MenuStrip1.Items(menuItems.Count - 1).ToolTipText = "Category Id: " & currentId
    End Sub

    Public Function SendMessage(ByVal commandId As MessageId, Optional ByVal commandArgs As Object = Nothing) As Object
        Dim result As Object = Nothing
        ' With no handler attached, result stays Nothing, which the views treat as no reply.
        RaiseEvent BrowserEvent(commandId, commandArgs, result)
        Return result
    End Function

    Public Function EViewsEvent(ByVal id As MessageId, ByVal commandArgs As Object) As Object Implements IDatabaseBrowser.EViewsEvent
        ' The views drive everything; events from the host are ignored.
        Return Nothing
    End Function

    ''' <summary>A breadcrumb item climbs that many levels; the first one also leaves the search view.</summary>
    Private Sub MenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip1.ItemClicked
        Dim CurrentItemListPosition As Integer = MenuStrip1.Items.IndexOf(e.ClickedItem)
        ' Counts the items to the right of the clicked one. With four items and a click on index
        ' 1: 4 - 1 - 1 = 2 levels. A click on the last item gives 0 and returns.
        Dim levelsBack As Integer = MenuStrip1.Items.Count - 1 - CurrentItemListPosition
        If levelsBack <= 0 Then Exit Sub

        Dim categId As Integer = currentId
        ' Each step takes the stored parentId as the next category and asks the source only for
        ' its parent, passing Nothing for the rest. A negative parent stops the climb early,
        ' leaving categId negative, which loads the root.
        For i As Integer = 1 To levelsBack
            categId = parentId
            If categId < 0 Then Exit For
            source.GetCategoryInfo(categId, parentId, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Next

        ' Index 0 is the root. If the search view is present it is removed and the category view
        ' is shown again.
        If CurrentItemListPosition = 0 Then
            For Each ctrl As Control In ucPanel.Controls
                If TypeOf ctrl Is ucSearchResults Then
                    ucPanel.Controls.Remove(ctrl)
                    Exit For
                End If
            Next
            categoryUserControl.Show()
        End If
        categoryUserControl.LoadCategory(categId)
    End Sub

    Public Class CategoryBrowserItemComparer
        Implements IComparer
        ' ".." and "Search By" first, then categories (numeric names), then series, each by text
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim itemx As ListViewItem = CType(x, ListViewItem)
            Dim itemy As ListViewItem = CType(y, ListViewItem)
            ' The ".." and "Search By" checks come before the numeric test, so those rows stay on
            ' top whatever their text.
            If itemx.Name = ".." Then Return -1
            If itemy.Name = ".." Then Return 1
            If itemx.Name = "Search By" Then Return -1
            If itemy.Name = "Search By" Then Return 1
            ' And evaluates both IsNumeric calls. Only a folder paired with a non-folder is
            ' decided here.
            If IsNumeric(itemx.Name) And Not IsNumeric(itemy.Name) Then
                Return -1
            ElseIf IsNumeric(itemy.Name) And Not IsNumeric(itemx.Name) Then
                Return 1
            End If
            ' Rows in the same group are ordered by their shown text, not by Name.
            Return StrComp(itemx.Text, itemy.Text)
        End Function
    End Class

    Private Sub CategoryBrowserControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Only the first size is kept. Later resizes just refit the views to the panel.
        If (mInitialWidth = 0) Then
            mInitialWidth = Me.Width
            mInitialHeight = Me.Height
        End If
        For Each ctrl As Control In Me.ucPanel.Controls
            ' Only the two view types are resized to the panel; any other control in it keeps its
            ' size.
            If TypeOf ctrl Is ucCategoryResults Or TypeOf ctrl Is ucSearchResults Then ctrl.Size = Me.ucPanel.Size
        Next ctrl
    End Sub

    ''' <summary>The list icons, in the order the views index them: folder, series, search.</summary>
    Friend Shared Function ListIcons() As Image()
        ' Dim icons(2) gives three elements, indices 0 to 2.
        Dim icons(2) As Image
        For k = 0 To 2
            Dim b As New Bitmap(16, 16)
            ' The Graphics, pen and brush are disposed after each icon; the bitmap itself is
            ' returned undisposed. The series icon uses a steel blue pen, the others dim gray.
            Using g = Graphics.FromImage(b), pen As New Pen(If(k = 1, Color.SteelBlue, Color.DimGray), 2), brush As New SolidBrush(Color.Goldenrod)
                Select Case k
                    Case 0
                        ' A 14x9 body with a 6x3 tab above its left end forms the folder.
                        g.FillRectangle(brush, 1, 5, 14, 9)
                        g.FillRectangle(brush, 1, 3, 6, 3)
                    Case 1
                        ' A rising polyline forms the series icon.
                        g.DrawLines(pen, {New Point(1, 13), New Point(5, 8), New Point(9, 10), New Point(14, 3)})
                    Case 2
                        ' A circle with a handle toward the lower right forms the search icon.
                        g.DrawEllipse(pen, 2, 2, 8, 8)
                        g.DrawLine(pen, 9, 9, 14, 14)
                End Select
            End Using
            icons(k) = b
        Next
        Return icons
    End Function

    Interface ICategorySource
        ''' <summary>
        ''' Loads a category (a negative id asks for the root) and returns the id that was loaded.
        ''' </summary>
        Function GetCategoryInfo(ByVal categoryId As Integer, ByRef parentId As Integer, ByRef description As String, ByRef categoryPath As String, ByRef childIds() As Integer, ByRef childDescriptions() As String, ByRef childSeriesNames() As String, ByRef childSeriesDescriptions() As String) As Integer
        ''' <summary>
        ''' Called by the browser control on every visibility change with its current id.
        ''' </summary>
        Sub SaveStartupCategory(ByVal categoryId As Integer)
        ''' <summary>
        ''' Called by the views with the selected series names before each preview, copy or drag
        ''' message.
        ''' </summary>
        Sub PrepareBrowserSelection(ByVal selectedIds() As String)
        Sub DownloadCategoryContent(ByVal categoryId As Integer)
        Sub SearchBy(ByVal vSearchTerm As String, ByVal vKeywords As String, ByVal pageNumber As Integer, ByRef pageCount As Integer, ByRef seriesObjects As Hashtable, ByRef totalResults As Integer)
        Function GetApiKeyFromSourceDb() As String
    End Interface
End Class
