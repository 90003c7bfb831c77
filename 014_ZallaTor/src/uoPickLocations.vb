''' <summary>
''' Shows a paged, filterable checklist of stations or other locations for one dataset, fetched from
''' the NOAA web service through the parser, and passes the chosen ones on to a uoPickDataTypes
''' form. Checked names are kept in selectedLocationsList across pages and filters, and
''' allLocationsHT maps each name that was loaded or matched to its id. Load only enables Timer1, so
''' the first fetch runs after the form is shown. The paging buttons move offset by Limit and call
''' LoadLocations; when the filter box has text they re-run ApplyFilter_Click, which downloads every
''' page through a job dialog into mColl for Timer3_Tick to match locally. ItemCheck records each
''' check change, and Timer2 then refreshes the select-all box and the count once the new state is
''' in place.
''' </summary>
Public Class uoPickLocations
    Dim mPrefs As NOAADatabaseMgr.NOAAPrefs
    Public datasetId As String
    Dim datasetName As String
    Public locationCategoryId As String
    Dim locationCategoryName As String
    Dim parser As clsJsonResponseReader
    ''' <summary>
    ''' Page size sent as limit, and the step between pages: page n starts at offset (n-1)*Limit+1.
    ''' </summary>
    Private Const Limit As Integer = 1000
    Private pageNumber As Integer = 1
    Private totalPages As Integer = 1
    ''' <summary>
    ''' The service offset is 1-based, so page 1 is offset 1 and page 3 is offset 2001.
    ''' </summary>
    Private offset As Integer = 1
    ''' <summary>
    ''' Keyed by display name, with the parsed id as value; when two entries share a name only the
    ''' first id seen is kept.
    ''' </summary>
    Private allLocationsHT As New Hashtable
    ''' <summary>
    ''' Names the user has checked on any page or filter; the list box check marks are rebuilt from
    ''' it on every reload.
    ''' </summary>
    Private selectedLocationsList As New List(Of String)
    Private mfrmParent As Form
    Private mdatasetAttributes As Hashtable
    ''' <summary>
    ''' Filled by jobDownloadLocationData with raw response text per page, then read and cleared by
    ''' Timer3_Tick.
    ''' </summary>
    Private mColl As New Hashtable
    ''' <summary>
    ''' Total count reported by the service; it drives totalPages, the number of filter requests and
    ''' the label's denominator.
    ''' </summary>
    Private miResultCount As Integer = 0
    ''' <summary>
    ''' Set only while RestoreSelectAllCB changes SelectAllCB, so that the change does not re-check
    ''' or uncheck every item.
    ''' </summary>
    Private mbSkipCheckChange As Boolean
    Sub New(frmParent As Form, vparser As clsJsonResponseReader, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs, vDatasetId As String, datasetAttributes As Hashtable, vLocationCategoryId As String, vLocationCategoryName As String)
        InitializeComponent()
        mbSkipCheckChange = False
        parser = vparser
        mPrefs = rPrefs
        datasetId = vDatasetId
        locationCategoryId = vLocationCategoryId
        locationCategoryName = vLocationCategoryName
        pageNumber = 1
        mdatasetAttributes = datasetAttributes
        datasetName = datasetAttributes.Item("name")
        mfrmParent = frmParent

        CrumbLabel.Text = "Select " & clsUtil.MakePluralLocationCategoryName(locationCategoryName) & ":" & vbCrLf & vbCrLf & "Dataset: " & datasetName & " (" & datasetId & ")"
    End Sub

    Private Sub FilterLocationsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Loading is left to the timer so the form can appear before the blocking download starts.
        Timer1.Enabled = True
    End Sub


    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the initial load runs only once.
        Timer1.Enabled = False
        UpdateLabel()
        LoadLocations()
        FilterTB.Focus()

    End Sub


    Private Sub LoadLocations()
        Dim ServerURL As String = mPrefs.ServerURL
        Dim results As String = ""
        Dim errorText As String = ""
        Dim callbackText As String = ""
        Dim namesHT As New Hashtable

        LocationsListBox.Items.Clear()
        ' Stations use the /stations endpoint filtered by dataset alone; every other category goes
        ' to /locations with locationcategoryid as well.
        If locationCategoryId.Equals("stations") Then
            ServerURL &= "/stations?sortfield=name&sortorder=asc&limit=" & Limit.ToString() & "&offset=" & offset & "&datasetid=" & datasetId
        Else
            ServerURL &= "/locations?sortfield=name&sortorder=asc&limit=" & Limit.ToString() & "&offset=" & offset & "&locationcategoryid=" & locationCategoryId & "&datasetid=" & datasetId
        End If

        results = parser.DownloadData(mfrmParent, ServerURL, errorText, locationCategoryName, callbackText)

        ' On cancel the list has already been cleared and stays empty, with labels unchanged.
        If results.Equals("User cancelled") Then
            Return
        End If
        If errorText.Length > 0 Then
            MsgBox(errorText, MsgBoxStyle.Critical, "NOAA Database Error")
        Else
            Label1.Text = "All " & locationCategoryName
            SelectAllCB.Text = clsUtil.MakePluralLocationCategoryName(locationCategoryName)
            ' An empty reply or "{}" counts as no results; the list stays empty but the label is
            ' still refreshed.
            If results.Length > 0 And Not results.Equals("{}") Then
                miResultCount = parser.GetResultSetCount(results)
                ' Ceiling division: 2500 results give spill 500 and 3 pages, 2000 give exactly 2,
                ' and 0 results give 0 pages.
                Dim spill As Integer = miResultCount Mod Limit
                If spill > 0 Then
                    totalPages = miResultCount \ Limit + 1
                Else
                    totalPages = (miResultCount \ Limit)
                End If
                TotalPagesTB.Text = pageNumber & "/" & totalPages

                namesHT = parser.ParseResultsArrayResponse(results, Nothing)
                Dim enumeration As IDictionaryEnumerator = namesHT.GetEnumerator()
                Do While enumeration.MoveNext()
                    Dim var = DirectCast(enumeration.Current, DictionaryEntry)
                    Dim key As String = var.Key
                    Dim value As String = var.Value
                    ' Re-checking an item raises ItemCheck, but since the name is already in
                    ' selectedLocationsList that handler leaves the list unchanged.
                    Dim isChecked As Boolean = selectedLocationsList.Contains(value)
                    LocationsListBox.Items.Add(value)
                    If isChecked Then
                        Dim index As Integer = LocationsListBox.FindString(value)
                        If Not index = ListBox.NoMatches Then
                            LocationsListBox.SetItemChecked(index, True)
                        End If
                    End If
                    If allLocationsHT(value) Is Nothing Then
                        allLocationsHT.Add(value, key)
                    End If
                Loop

                ' The select-all box only reflects whether every item on the current page is
                ' checked.
                RestoreSelectAllCB()

                ' Selects the first checked item so the list scrolls to it.
                If LocationsListBox.CheckedItems.Count > 0 Then
                    For i As Integer = 0 To LocationsListBox.Items.Count - 1
                        If LocationsListBox.GetItemChecked(i) Then
                            LocationsListBox.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            End If
            UpdateLabel()
        End If
    End Sub

    Private Sub UpdateLabel()
        Dim selectedCount As Integer
        Dim itemStr As String

        selectedCount = selectedLocationsList.Count
        ' For example 3 selections out of 2500 results read "3 / 2500 ... selected." with the
        ' plural category name in between.
        itemStr = selectedCount & " / " & miResultCount & " " & clsUtil.MakePluralLocationCategoryName(locationCategoryName) & " selected."
        SelectionsLabel.Text = itemStr
    End Sub

    ''' <summary>
    ''' Runs after ItemCheck has returned; during ItemCheck the list's CheckedItems still show the
    ''' old state, so counting then would be one change behind.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        RestoreSelectAllCB()
        UpdateLabel()
    End Sub

    Private Sub NextPage_Click(sender As Object, e As EventArgs) Handles NextPage.Click
        ' With a filter active, paging re-applies the filter, which shows all matches in one list
        ' instead of pages.
        If FilterTB.TextLength = 0 Then
            If pageNumber < totalPages Then
                offset += Limit
                pageNumber += 1
                LoadLocations()
            End If
        Else
            ApplyFilter_Click(sender, e)
        End If
    End Sub

    Private Sub PreviousPage_Click(sender As Object, e As EventArgs) Handles PreviousPage.Click
        If FilterTB.TextLength = 0 Then
            If pageNumber > 1 Then
                pageNumber -= 1
                ' Offset is reset to exactly 1 on the first page rather than computed by
                ' subtraction.
                If pageNumber = 1 Then
                    offset = 1
                Else
                    offset -= Limit
                End If
                LoadLocations()
            End If
        Else
            ApplyFilter_Click(sender, e)
        End If
    End Sub

    Private Sub TotalPagesTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TotalPagesTB.KeyPress
        'Handles text changes to [tai/total] page number
        TotalPagesTB.Focus()
        ' Enter reads the page number before the slash ("3/7" gives 3) or the whole text, clamps
        ' it to 1..totalPages, and reloads; page 3 gives offset 3*1000-1000+1 = 2001.
        If e.KeyChar = ChrW(13) Then
            e.Handled = True
            Dim foundSlash As Integer
            foundSlash = TotalPagesTB.Text.IndexOf("/")
            ' A slash at position 0, as in "/5", falls to the else branch, where myCInt fails and
            ' returns 0, which then clamps to page 1.
            If foundSlash > 0 Then
                Dim firstPart As String = TotalPagesTB.Text.Substring(0, foundSlash)
                pageNumber = myCInt(firstPart)
            Else
                pageNumber = myCInt(TotalPagesTB.Text)
            End If

            'do some bounds checking
            If pageNumber < 1 Then
                pageNumber = 1
            ElseIf pageNumber > totalPages Then
                pageNumber = totalPages
            End If

            offset = (pageNumber * Limit) - Limit + 1
            LoadLocations()
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for Nothing, DBNull or any value CInt cannot convert, instead of throwing.
    ''' </summary>
    Public Function myCInt(ByRef rObj As Object) As Integer
        Try
            If rObj Is Nothing Then
                Return 0
            End If
            If rObj Is DBNull.Value Then
                Return 0
            End If
            Return CInt(rObj)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Sub LastPage_Click(sender As Object, e As EventArgs) Handles LastPage.Click
        If FilterTB.TextLength = 0 Then
            ' With 3 pages this gives offset 2001, the start of the last page.
            offset = ((totalPages - 1) * Limit) + 1
            pageNumber = totalPages
            LoadLocations()
        Else
            ApplyFilter_Click(sender, e)
        End If
    End Sub

    Private Sub FirstPage_Click(sender As Object, e As EventArgs) Handles FirstPage.Click
        If FilterTB.TextLength = 0 Then
            offset = 1
            pageNumber = 1
            LoadLocations()
        Else
            ApplyFilter_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Turns each selected name into a stationid= or locationid= parameter using the id stored in
    ''' allLocationsHT, keeping the names in selection order in a parallel list.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        Dim stationIdList As New List(Of String)
        Dim locationNameList As New List(Of String)
        Dim selectedCount As Integer = selectedLocationsList.Count

        If selectedCount = 0 Then
            MsgBox("You need to select at least one location.")
            Exit Sub
        End If

        For Each item As String In selectedLocationsList
            Dim key As String = item.ToString
            Dim value As String = allLocationsHT(key)
            If locationCategoryId.Equals("stations") Then
                stationIdList.Add("stationid=" & value)
            Else
                stationIdList.Add("locationid=" & value)
            End If
            locationNameList.Add(key)
        Next

        ' Hidden rather than disposed, so the form stays in the parent's Controls where other
        ' forms can find it.
        Me.Hide()

        Dim remFlag As Boolean = False

        'this assumes that most recent DatatypeForm is same in Controls as we want to reuse for same params
        For Each frm As Control In mfrmParent.Controls
            If TypeOf frm Is uoPickDataTypes Then
                Dim frm2 As uoPickDataTypes = CType(frm, uoPickDataTypes)

                ' A previous data type form is replaced only when category, dataset and the
                ' comma-joined names in the same order all match; only the first such form is
                ' removed.
                If frm2.locationCategoryId.Equals(locationCategoryId) And frm2.datasetId.Equals(datasetId) And String.Join(",", frm2.mlocationNames.ToArray).Equals(String.Join(",", locationNameList.ToArray())) Then
                    mfrmParent.Controls.Remove(frm)
                    frm.Dispose()
                    Exit For
                End If
            End If
        Next
        'create next form and add to Controls
        Dim form As New uoPickDataTypes(mfrmParent, parser, mPrefs, datasetId, mdatasetAttributes, stationIdList, locationNameList, locationCategoryId, locationCategoryName)
        mfrmParent.Controls.Add(form)

    End Sub

    ''' <summary>
    ''' Runs before the check state changes. Indeterminate is the state given to the "No Results
    ''' found" placeholder, so that item never enters the selection.
    ''' </summary>
    Private Sub LocationsListBox_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles LocationsListBox.ItemCheck
        Dim b As Boolean = False
        Dim index As Integer = e.Index
        If e.NewValue = CheckState.Indeterminate Then Return
        Dim state As CheckState = LocationsListBox.GetItemCheckState(index)
        Dim locationName As String = LocationsListBox.Items.Item(e.Index).ToString
        If selectedLocationsList.Count > 0 Then
            b = selectedLocationsList.Contains(locationName)
        End If


        ' The current state is the old one: Checked means the item is being unchecked and its name
        ' is removed; otherwise it is being checked and added.
        If state = CheckState.Checked Then
            If b Then
                selectedLocationsList.Remove(locationName)
            End If
        Else
            If Not b Then
                selectedLocationsList.Add(locationName)
            End If
        End If

        ' Defers the select-all and label refresh until the new check state is in place.
        Timer2.Enabled = True
    End Sub

    Private Sub ApplyFilter_Click(sender As Object, e As EventArgs) Handles ApplyFilter.Click
        LocationsListBox.Items.Clear()
        SelectAllCB.Enabled = True

        Dim filter As String = FilterTB.Text
        Dim ServerURL As String = mPrefs.ServerURL
        Dim results As String = ""
        Dim errorText As String = ""
        Dim callbackText As String = ""
        Dim totalCount As Integer = 0

        ' Filter requests always start from the first page.
        offset = 1
        LocationsListBox.Enabled = True

        ' An empty filter returns to the unfiltered listing at page 1.
        If filter = "" Then
            pageNumber = 1
            LoadLocations()
            FoundLB.Visible = False

        Else
            Dim listOfURLs As New List(Of String)
            ' Builds one request per page of the unfiltered result count, at offsets 1, 1001, 2001
            ' and so on. Matching is then done here on the names, not by the service.
            For i As Integer = 1 To (miResultCount + Limit - 1) \ Limit
                Dim strURL As String = mPrefs.ServerURL
                If locationCategoryId.Equals("stations") Then
                    strURL &= "/stations?sortfield=name&sortorder=asc&limit=" & Limit.ToString() & "&offset=" & offset & "&datasetid=" & datasetId
                Else
                    strURL &= "/locations?sortfield=name&sortorder=asc&limit=" & Limit.ToString() & "&offset=" & offset & "&locationcategoryid=" & locationCategoryId & "&datasetid=" & datasetId
                End If
                listOfURLs.Add(strURL)
                offset += Limit
            Next

            ' Timer3 keeps ticking while the progress dialog runs its message loop, so matches
            ' from pages already placed in mColl appear every 500 ms.
            Timer3.Interval = 500
            Timer3.Enabled = True

            LocationsListBox.Items.Clear()
            ' The job is given mColl to fill, the URL list and its count, the filter text, the
            ' registration key and the parser.
            Dim treejob As IJob = New jobDownloadLocationData(mColl, listOfURLs.Count, "Getting " & clsUtil.MakePluralLocationCategoryName(locationCategoryName) & " results", listOfURLs, locationCategoryId, filter, parser.GetRegistrationKey, parser)
            Dim result = PerformAction(treejob)

            Return
        End If
    End Sub
    ''' <summary>
    ''' Shows the job in a modal progress dialog. Cancel returns False; OK stops Timer3 and runs one
    ''' last Timer3_Tick to take in pages still in mColl, and returns True only when nothing matched
    ''' and the placeholder was added.
    ''' </summary>
    Public Function PerformAction(ByRef rJob As IJob)
        'form1 owns frmJobProgress
        '   frmJobProgress has thread to start on activate
        ' thread runs given job
        '   reports progress to frmJobProgress
        '   reports success (stay as much as possible) or failure (return to caller)
        '   runs asynchronously to frmJobProgress
        '   job method called to complete work. can call other methods without restriction.
        '   job has event consumers (multiple) that listen for job progress report events and new data object events
        '    these events consumers UI thread on caller owns them.
        'when thread completes, sends OK to frmJobProgress and it returns OK to caller. caller continues final UI acts on return values of job.
        'Return values are part of the result status object passed back as arguments in the OK or cancel events.
        'onfailure reports error to user but returns to user no value.

        Dim frmJobProgress1 As FrmJobProgress 'in general will be a new type for each job
        Dim result As DialogResult
        frmJobProgress1 = New FrmJobProgress(rJob)
        frmJobProgress1.StartPosition = FormStartPosition.CenterParent
        result = frmJobProgress1.ShowDialog(Me)
        frmJobProgress1.Dispose()
        If result = Windows.Forms.DialogResult.Cancel Then
            Return False
        ElseIf result = Windows.Forms.DialogResult.OK Then
            ' Stopped before the manual call so no further tick runs after the final pass.
            Timer3.Enabled = False
            Timer3_Tick(Nothing, Nothing)
            If LocationsListBox.Items.Count = 0 Then
                If FilterTB.TextLength > 0 Then
                    SelectAllCB.Enabled = False
                    Dim msg As String = "No Results found"
                    If locationCategoryId.Equals("CITY") Then
                        msg = msg & ". Results for Cities may also be found in the Zip Code category."
                    End If
                    ' The placeholder is set Indeterminate so ItemCheck ignores it, and
                    ' SelectAllCB was disabled so select-all cannot check it.
                    Dim index = LocationsListBox.Items.Add(msg)
                    LocationsListBox.SetItemCheckState(index, CheckState.Indeterminate)
                    Return True
                End If
            End If
        End If
        Return False
    End Function


    Private Sub FilterTB_KeyDown(sender As Object, e As KeyEventArgs) Handles FilterTB.KeyDown

        If e.KeyCode = Keys.Enter Then

            ' handle search value here
            ApplyFilter_Click(sender, e)

        End If

    End Sub


    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Me.Hide()
        ' Shows the first uoPickDataset found among the parent's controls.
        For Each frm As Control In mfrmParent.Controls
            If TypeOf frm Is uoPickDataset Then
                frm.Show()
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' For each downloaded page, updates miResultCount and totalPages from its reply, then matches
    ''' names against the filter.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        'bg thread handles download/parsing data
        Dim xFirstIndex As Integer = -1
        Dim namesHT As New Hashtable
        Dim filter As String = FilterTB.Text

        Dim addedLocationsCnt As Integer = 0
        Dim addedLocationsHT As New Hashtable

        For Each pair As DictionaryEntry In mColl

            Dim results As String = pair.Value
            If results.Length > 0 And Not results.Equals("{}") Then
                miResultCount = parser.GetResultSetCount(results)
                Dim spill As Integer = miResultCount Mod Limit
                If spill > 0 Then
                    totalPages = miResultCount \ Limit + 1
                Else
                    totalPages = (miResultCount \ Limit)
                End If
                namesHT = parser.ParseResultsArrayResponse(results, Nothing)
            End If
            For Each pair2 As DictionaryEntry In namesHT
                Dim key As String = pair2.Key
                Dim value As String = pair2.Value
                Dim b As Boolean = False

                ' The match is a case-insensitive substring test, so "park" matches "Central
                ' Park".
                filter = LCase(filter)
                Dim value2 As String = LCase(value)

                b = value2.Contains(filter)

                If b Then
                    addedLocationsCnt += 1
                    ' addedLocationsHT gathers matches from every page handled in this tick;
                    ' matched names are also added to allLocationsHT so btnNext can find their
                    ' ids.
                    If addedLocationsHT(value) Is Nothing Then
                        addedLocationsHT.Add(value, key)
                    End If
                    If allLocationsHT(value) Is Nothing Then
                        allLocationsHT.Add(value, key)
                    End If
                End If

            Next


            'Added entries sought by user here
            For Each xentry In addedLocationsHT

                ' Names already shown are skipped, so later ticks and the final pass add no
                ' duplicates.
                If Not LocationsListBox.Items.Contains(xentry.Key.ToString) Then
                    xFirstIndex = LocationsListBox.Items.Add(xentry.Key.ToString)
                    ' Matches that were selected earlier come back already checked.
                    If selectedLocationsList.Contains(xentry.key.ToString) Then
                        LocationsListBox.SetItemChecked(xFirstIndex, True)
                    End If
                End If

            Next
            RestoreSelectAllCB()
        Next
        ' xFirstIndex holds the index of the last item added, so the list scrolls to the newest
        ' match; DoEvents lets it repaint while the dialog is open.
        If xFirstIndex > -1 Then
            LocationsListBox.TopIndex = xFirstIndex
            Application.DoEvents()
        End If

        ' The page count here comes from the matches counted in this tick only; fewer than 1000
        ' matches give "1/1".
        If addedLocationsHT.Count > 0 Then
            pageNumber = 1
            If addedLocationsHT.Count < Limit Then
                totalPages = 1
            Else
                Dim spill = addedLocationsHT.Count Mod Limit
                If spill > 0 Then
                    totalPages = addedLocationsHT.Count \ Limit + 1
                Else
                    totalPages = (addedLocationsHT.Count \ Limit)
                End If
            End If
            TotalPagesTB.Text = pageNumber & "/" & totalPages
            UpdateLabel()
        End If

        If addedLocationsHT.Count = 0 Then
            If FilterTB.TextLength > 0 Then
                TotalPagesTB.Text = "1/1"
            End If
        End If

        If FilterTB.TextLength > 0 Then
            FoundLB.Visible = True
            FoundLB.Text = LocationsListBox.Items.Count & " items(s) found"
        End If
        ' Cleared so the same pages are not matched again on the next tick.
        mColl.Clear()
    End Sub

    Private Sub RestoreSelectAllCB()
        'update the select all checkbox
        Dim bCheck As Boolean = False

        ' The box is checked only when the list has items and every one of them is checked.
        If LocationsListBox.Items.Count = LocationsListBox.CheckedItems.Count AndAlso LocationsListBox.Items.Count > 0 Then
            bCheck = True
        End If
        ' The flag blocks SelectAllCB_CheckedChanged from rewriting every item because of this
        ' programmatic change.
        mbSkipCheckChange = True
        SelectAllCB.Checked = bCheck
        mbSkipCheckChange = False

    End Sub


    Private Sub SelectAllCB_CheckedChanged(sender As Object, e As EventArgs) Handles SelectAllCB.CheckedChanged

        If mbSkipCheckChange Then Return

        For i As Integer = 0 To LocationsListBox.Items.Count - 1
            ' Each SetItemChecked raises ItemCheck, which adds or removes that name in
            ' selectedLocationsList; names not in the current list are not affected.
            LocationsListBox.SetItemChecked(i, IIf(SelectAllCB.CheckState = CheckState.Checked, True, False))
        Next

        UpdateLabel()
    End Sub

    Private Sub ClearFilter_Click(sender As Object, e As EventArgs) Handles ClearFilter.Click
        FilterTB.Text = ""
        ' With the filter box empty, ApplyFilter_Click reloads page 1 of the unfiltered listing.
        ApplyFilter_Click(Nothing, Nothing)
    End Sub

    Private Sub SelectedOnly_Click(sender As Object, e As EventArgs) Handles SelectedOnly.Click

        ' Shows only the selected names, all checked; the paging buttons, with the filter box
        ' empty, load service pages again.
        LocationsListBox.Items.Clear()
        For Each item As String In selectedLocationsList
            Dim key As String = item.ToString
            Dim value As String = allLocationsHT(key)
            Dim index = LocationsListBox.Items.Add(key)
            LocationsListBox.SetItemChecked(index, True)
        Next

    End Sub

End Class
