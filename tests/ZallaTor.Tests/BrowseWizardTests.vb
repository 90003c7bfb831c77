Imports System.Globalization
Imports System.Threading
Imports ZallaTor

''' <summary>
''' Runs the browse wizard under Xvfb as a user would: pick the dataset and the location category,
''' filter the locations and tick one, tick every data type, keep the ticked station rows, accept
''' the date window. The selection then comes back to the host through SearchNext.
''' </summary>
Public Class BrowseWizardTests
    ''' <summary>
    ''' Drives the browse wizard without a person at the keyboard. A WinForms timer ticks every 150
    ''' ms while SearchByBrowser blocks, and each tick calls Act, which looks at the open forms and
    ''' does one step on whatever page is showing. Clicks are posted through Click, and the pending
    ''' flag stops Act until the posted click has run. Each finished page adds a label to steps, so
    ''' the test can check the order of pages. Afterwards SearchNext lists the chosen ids, and one
    ''' of them is read back.
    ''' </summary>
    Private Shared ReadOnly Server As String = DataServices.Server.Start() & "noaa"
    Private ReadOnly steps As New List(Of String)
    ''' <summary>
    ''' filtered makes the "york" filter run only once, so the two-item list is not filtered again.
    ''' pending is True from the moment a click is posted until it runs.
    ''' </summary>
    Private filtered, pending As Boolean

    Public Sub New()
        ' Sets both the default for new threads and the running thread, so dates are handled the
        ' same way everywhere.
        CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        ' Searches all descendants, not only direct children. It returns Nothing when no control
        ' has that name.
        Return CType(parent.Controls.Find(name, True).FirstOrDefault(), T)
    End Function

    ' Clicked after the tick returns: a dialog opened inside a tick would stop the timer.
    Private Sub Click(button As Button)
        ' Set before posting so the next tick acts no more. It is cleared inside the posted action
        ' before PerformClick, which may not return until a dialog opened by the button closes.
        pending = True
        button.BeginInvoke(New Action(Sub()
                                          pending = False
                                          button.PerformClick()
                                      End Sub))
    End Sub

    ' One user action per tick, on whatever the wizard shows now.
    Private Sub Act()
        ' The date dialog is checked first because it opens as its own form on top of the main
        ' form.
        If pending Then Return
        Dim forms = Application.OpenForms.Cast(Of Form)().ToList()
        Dim dates = forms.OfType(Of frmSelectDateRange)().FirstOrDefault()
        If dates IsNot Nothing Then
            steps.Add("dates")
            Click(Find(Of Button)(dates, "OKButton"))
            Return
        End If
        ' A progress or wait form means the wizard is busy loading, so this tick does nothing.
        If forms.Any(Function(f) TypeOf f Is FrmJobProgress OrElse TypeOf f Is CysaTix.frmWait) Then Return
        Dim main = forms.OfType(Of frmMain)().FirstOrDefault()
        ' The main form must be the last open form; any later form is a dialog this code does not
        ' handle.
        If main Is Nothing OrElse forms.Last() IsNot main Then Return
        Dim page = main.Controls.OfType(Of UserControl)().FirstOrDefault(Function(c) c.Visible)
        ' Chooses the branch by the type of the visible page. A page of another type, or no
        ' visible page, does nothing. Each branch changes at most one control per tick, and the
        ' next tick checks again after the UI has reacted.
        Select Case True
            Case TypeOf page Is uoPickDataset
                Dim datasets = Find(Of ComboBox)(page, "DataSetsCB")
                Dim categories = Find(Of ComboBox)(page, "LocationCategoriesCB")
                ' Waits until the dataset list has been filled.
                If datasets.Items.Count = 0 Then Return
                If Not CStr(datasets.SelectedItem).EndsWith("- GHCND") Then
                    datasets.SelectedIndex = datasets.FindStringExact("Daily Summaries - GHCND")
                ElseIf CStr(categories.SelectedItem) <> "State" Then
                    categories.SelectedIndex = categories.FindStringExact("State")
                ElseIf Not Find(Of RadioButton)(page, "SelectLocCategoryRB").Checked Then
                    Find(Of RadioButton)(page, "SelectLocCategoryRB").PerformClick()
                Else
                    steps.Add("dataset")
                    Click(Find(Of Button)(page, "NextBtn"))
                End If
            Case TypeOf page Is uoPickLocations
                Dim list = Find(Of CheckedListBox)(page, "LocationsListBox")
                ' Two items means the list has not been filtered yet. After "york" is applied one
                ' item is left, it is ticked, and the next tick records the item names, for
                ' example "locations:New York".
                If Not filtered AndAlso list.Items.Count = 2 Then
                    filtered = True
                    Find(Of TextBox)(page, "FilterTB").Text = "york"
                    Click(Find(Of Button)(page, "ApplyFilter"))
                ElseIf filtered AndAlso list.Items.Count = 1 AndAlso list.CheckedItems.Count = 0 Then
                    list.SetItemChecked(0, True)
                ElseIf list.CheckedItems.Count = 1 Then
                    steps.Add("locations:" & String.Join(",", list.Items.Cast(Of String)()))
                    Click(Find(Of Button)(page, "btnNext"))
                End If
            Case TypeOf page Is uoPickDataTypes
                Dim grid = Find(Of DataGridView)(page, "DataGridViewCommon")
                Dim all = Find(Of CheckBox)(page, "SharedlstCB")
                If grid.Rows.Count = 0 Then Return
                ' Ticking the shared box selects every data type. The next tick records the row
                ' count, which the test expects to be 4.
                If Not all.Checked Then
                    all.Checked = True
                Else
                    steps.Add("datatypes:" & grid.Rows.Count)
                    Click(Find(Of Button)(page, "btnNext"))
                End If
            Case TypeOf page Is uoPickStationDataTypes
                Dim grid = Find(Of DataGridView)(page, "StationsDataGridView")
                ' Every station row is kept; only the count is recorded before btnSelect is
                ' clicked.
                If grid.Rows.Count = 0 Then Return
                steps.Add("stations:" & grid.Rows.Count)
                Click(Find(Of Button)(page, "btnSelect"))
        End Select
    End Sub

    <Fact>
    Public Sub WizardHandsTheTickedStationsAndDataTypesToTheHost()
        Dim mgr As New NOAADatabaseMgr()
        mgr.SetPreferences("ApiKey:k")
        Dim db = mgr.OpenDb("NOAA", OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Server, "", "")
        ' A WinForms timer ticks only while a message loop runs on this thread, and the wizard's
        ' forms run that loop during SearchByBrowser.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 150}
        Dim started = Now
        AddHandler timer.Tick, Sub()
                                   ' After 60 seconds every form is closed, newest first, so
                                   ' SearchByBrowser returns and the assertions fail instead of
                                   ' the test hanging.
                                   If (Now - started).TotalSeconds > 60 Then
                                       For Each f In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                                           f.Close()
                                       Next
                                   Else
                                       Act()
                                   End If
                               End Sub
        timer.Start()
        Dim attrNames As String = Nothing
        Try
            db.SearchByBrowser(Nothing, attrNames)
        Finally
            ' Stops the timer even when SearchByBrowser throws.
            timer.Stop()
        End Try

        Dim ids As New List(Of String)
        Dim id As String = Nothing, attr As Object = Nothing
        While db.SearchNext(id, attr)
            ids.Add(id)
        End While
        ' Sorting makes the assertions independent of the order in which SearchNext returns ids.
        ids.Sort()
        Assert.Equal({"dataset", "locations:New York", "datatypes:4", "stations:4", "dates"}, steps)
        Assert.Equal(4, ids.Count)
        Assert.Contains("GHCND:USW00094728.WT01.GHCND.FIPS:36.20200131", ids)
        Dim vals As Object = Nothing, dates As Object = Nothing
        ' Reads the first sorted id to show that the selection returned by the wizard can be read.
        db.ReadObject(ids(0), "", attr, vals, dates)
        Assert.NotEmpty(vals)
    End Sub
End Class
