Imports System.Globalization
Imports System.Threading
Imports AllatiaFred

''' <summary>
''' Runs the category browser under Xvfb as the host shows it, acting as a user would: select a row
''' and pick an item of its context menu, tick entries in the dialogs it opens. The host's part is
''' the BrowserEvent handler, which walks SearchNext on each selection message.
''' </summary>
Public Class BrowserTests
    Implements IDisposable

    Private ReadOnly db As IDatabase
    Private ReadOnly window As New Form With {.Width = 800, .Height = 600}
    Private ReadOnly browser As CategoryBrowserControl
    Private ReadOnly list As ListView
    Private ReadOnly picker As DateTimePicker
    Private ReadOnly selection As New List(Of String)

    Public Sub New()
        ' DefaultThreadCurrentCulture also covers threads started afterwards, not just this one.
        CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        db = FredDatabaseTests.OpenDb(FredDatabaseTests.Key)
        Dim attrNames As String = Nothing
        browser = CType(db.SearchByBrowser(Nothing, attrNames), CategoryBrowserControl)
        AddHandler browser.BrowserEvent, AddressOf OnBrowserEvent
        browser.Dock = DockStyle.Fill
        window.Controls.Add(browser)
        window.Show()
        Application.DoEvents()
        ' The list and date picker are looked up once, after the form is shown, and reused by
        ' every test.
        list = CType(browser.Controls.Find("ChildListView", True)(0), ListView)
        picker = CType(browser.Controls.Find("RealTimePicker", True)(0), DateTimePicker)
    End Sub

    ''' <summary>
    ''' Runs after each test, closing the browser's window.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        window.Close()
        window.Dispose()
    End Sub

    Private Sub OnBrowserEvent(id As MessageId, args As Object, ByRef result As Object)
        ' The host's side of the protocol: on each preview or copy message, drain SearchNext into
        ' selection.
        If id = MessageId.PreviewSelected OrElse id = MessageId.CopySelected Then
            Dim objectId As String = Nothing, attr As Object = Nothing
            While db.SearchNext(objectId, attr)
                selection.Add(objectId)
            End While
        End If
    End Sub

    ''' <summary>Selects the row with that name and picks the context menu item with that text.</summary>
    Private Sub Pick(name As String, menuText As String)
        For Each item As ListViewItem In list.Items
            ' Rows are matched by Name, the id, not by displayed text; every other row is
            ' deselected.
            item.Selected = (item.Name = name)
        Next
        list.ContextMenuStrip.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = menuText).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function Rows() As String()
        ' The ".." row is dropped so listings compare the same at any depth.
        Return list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Name).Where(Function(n) n <> "..").ToArray()
    End Function

    ''' <summary>Acts on the next list dialog once it shows (it runs modally).</summary>
    Private Sub WhenDialogShows(act As Action(Of ListSelectionDialog, ListBox))
        ' Returns at once; the timer only fires during the modal loop opened by the next Pick, so
        ' this must be called before that Pick.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.OfType(Of ListSelectionDialog)().FirstOrDefault()
                                   If dialog Is Nothing OrElse Not dialog.Visible Then Return
                                   timer.Stop()
                                   act(dialog, dialog.Controls.OfType(Of ListBox)().First())
                               End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub BrowsingToASeriesAsOfADateHandsItToTheHost()
        ' Root order is not asserted, so both sides are sorted.
        Assert.Equal({"300000000", "400000000", "0", "200000000", "100000000"}.OrderBy(Function(s) s), Rows().OrderBy(Function(s) s))
        Pick("0", "Open")
        Pick("10", "Open")
        Pick("18", "Open")
        Assert.Equal({"GDP", "GDPC1", "GDPDEF"}, Rows())
        Assert.Equal("Real Gross Domestic Product (Q,SAAR,Bil. of 2017 $)", list.Items("GDPC1").Text)

        ' With the picker set, the opened id carries the date as an "@yyyyMMdd" suffix.
        picker.Value = New Date(2024, 2, 1)
        Pick("GDPC1", "Open")

        Assert.Equal({"GDPC1@20240201"}, selection)
        Dim attr As Object = Nothing, vals As Object = Nothing, ids As Object = Nothing
        db.ReadObject(selection(0), "", attr, vals, ids)
        ' Reading the dated id gives 2023-07-01 as its last observation.
        Assert.Equal("2023-07-01", ids(UBound(ids)))
    End Sub

    <Fact>
    Public Sub FilteringByATagNarrowsTheListingAndDisablingWidensIt()
        Pick("0", "Open")
        Pick("10", "Open")
        Pick("18", "Open")
        Dim offered As String() = Nothing
        WhenDialogShows(Sub(dialog, tags)
                            offered = tags.Items.Cast(Of String)().ToArray()
                            ' Checking "real" and accepting leaves only the series that carry that
                            ' tag.
                            CType(tags, CheckedListBox).SetItemChecked(tags.Items.IndexOf("real"), True)
                            CType(dialog.AcceptButton, Button).PerformClick()
                        End Sub)
        Pick("GDPC1", "Filter by Tags...")
        Assert.Contains("quarterly", offered)
        Assert.Equal({"GDPC1"}, Rows())

        Dim strip = CType(browser.Controls.Find("MenuStrip1", True)(0), MenuStrip)
        ' The active filter appears as the strip's last item.
        Dim tagMenu = CType(strip.Items(strip.Items.Count - 1), ToolStripMenuItem)
        Assert.Equal("#Real", tagMenu.Text)
        ' A mouse click on a strip item raises the strip's ItemClicked, which PerformClick does not.
        GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(strip, {New ToolStripItemClickedEventArgs(tagMenu)})
        tagMenu.DropDownItems.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Disable filter").PerformClick()
        Application.DoEvents()
        Assert.Equal({"GDP", "GDPC1", "GDPDEF"}, Rows())
    End Sub

    <Fact>
    Public Sub ReleaseDatesSetTheAsOfDate()
        Pick("200000000", "Open")
        Dim first As String = Nothing
        WhenDialogShows(Sub(dialog, dates)
                            first = CStr(dates.Items(0))
                            dates.SelectedIndex = 2
                            CType(dialog.AcceptButton, Button).PerformClick()
                        End Sub)
        Pick("200000053", "Show Release Dates...")

        ' Monthly on the 25th: the next date comes first, then the past ones newest first.
        Dim nextDate = CDate(first)
        Assert.Equal(25, nextDate.Day)
        Assert.True(nextDate > Date.Today AndAlso nextDate <= Date.Today.AddMonths(1))
        ' The dates run next first, then past ones newest first, so item 2 is the second past
        ' release: a next date of the 25th yields the 25th two months earlier.
        Assert.Equal(nextDate.AddMonths(-2), picker.Value.Date)
    End Sub

    <Fact>
    Public Sub FilteringAReleaseByASecondTagNarrowsItFurther()
        Pick("200000000", "Open")
        Dim offered As String() = Nothing
        For Each tag In {"monthly", "nsa"}
            WhenDialogShows(Sub(dialog, tags)
                                offered = tags.Items.Cast(Of String)().ToArray()
                                ' The guard leaves the dialog unchanged when a tag is not offered,
                                ' so the accept still runs.
                                If offered.Contains(tag) Then CType(tags, CheckedListBox).SetItemChecked(tags.Items.IndexOf(tag), True)
                                CType(dialog.AcceptButton, Button).PerformClick()
                            End Sub)
            Pick("200000050", "Filter by Tags...")
        Next
        ' With "monthly" active the release offers the tags its monthly series hold, not "daily".
        Assert.DoesNotContain("daily", offered)
        ' Tags are listed in the order they were applied.
        Assert.Equal({"monthly", "nsa"}, browser.GetActiveTagIds())
        Pick("200000050", "Open")
        Assert.Equal({"UNRATENSA"}, Rows())
    End Sub
End Class
