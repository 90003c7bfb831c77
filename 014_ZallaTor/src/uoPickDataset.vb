' Lets the user choose a NOAA dataset and then either a location category or a typed list of
' station ids, and opens the next step on the parent form. The Load event starts a timer, and the
' dataset download runs in its tick, after Load has returned. Datasets come back as a hashtable
' keyed by id and are shown in the combo as "name - id". Each dataset change stores the id in
' mDataSetId and the registry, shows the date range and reloads location categories for that id.
' NextBtn hides this control, removes any matching earlier step control and adds a new
' uoPickDataTypes or uoPickLocations to the parent.
Imports ZallaTor.NOAADatabaseMgr
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Public Class uoPickDataset

    Private parser As clsJsonResponseReader
    Private mPrefs As NOAADatabaseMgr.NOAAPrefs
    ''' <summary>
    ''' Dataset id mapped to a hashtable of that dataset's fields; "name", "mindate" and "maxdate"
    ''' are read here, and the entry for the chosen id is passed on to the next step.
    ''' </summary>
    Dim datasetsHT As Hashtable = New Hashtable
    ''' <summary>
    ''' Category name mapped to category id, the reverse of what its key and value names suggest; it
    ''' stays Nothing until LoadLocationCategories first runs.
    ''' </summary>
    Dim locationcategoriesHT As Hashtable
    ''' <summary>
    ''' Current dataset id; it goes into the categories URL and decides which existing step controls
    ''' count as duplicates.
    ''' </summary>
    Dim mDataSetId As String = ""
    ''' <summary>
    ''' Owner of the download calls; the next step controls are added to its Controls, and it is
    ''' closed if the dataset list fails to load.
    ''' </summary>
    Dim mfrmParent As Form
    Public Sub New(frmParent As Form, ByRef rPrefs As NOAADatabaseMgr.NOAAPrefs)

        ' This call is required by the designer.
        InitializeComponent()
        mfrmParent = frmParent
        ' Add any initialization after the InitializeComponent() call.
        mPrefs = rPrefs
        parser = New clsJsonResponseReader(mPrefs)
    End Sub


    Private Sub uoPickDataset_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Timer1.Enabled = True
        ' Turning off built-in shortcuts stops the box's own Ctrl+V, so the KeyUp handler does the
        ' paste instead.
        StationIdsRichEditBox.ShortcutsEnabled = False

    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the tick runs only once.
        Timer1.Enabled = False
        EnableControls()
        ' False only on cancel or error; an empty or "{}" response still returns True.
        Dim bHasData As Boolean = LoadDataSets()
        If bHasData Then
            SelectLocCategoryRB.Select()
        End If

    End Sub


    ''' <summary>
    ''' Fills the dataset combo and picks the remembered or the first entry. Setting SelectedIndex
    ''' raises SelectedIndexChanged, so the registry write, the date range and the category load all
    ''' run from inside this call.
    ''' </summary>
    Private Function LoadDataSets() As Boolean
        Dim uriStr As String = mPrefs.ServerURL & "/datasets?sortfield=name&sortorder=asc"
        Dim responseStr As String = ""
        Dim err_msg As String = ""
        Dim statusStr As String = ""
        Dim loadStationBased As Boolean = SelectLocCategoryRB.Checked
        DataSetsCB.Items.Clear()

        responseStr = parser.DownloadData(mfrmParent, uriStr, err_msg, "DataSets", statusStr)
        ' The cancel text is added as a plain item and never selected, so the selection handler
        ' does not run for it.
        If responseStr.Equals("User cancelled") Then
            DataSetsCB.Items.Add(responseStr)
            Return False

        End If
        ' Any download error gets the same API-key message, and the whole parent form is closed.
        If err_msg.Length > 0 Then
            err_msg = "Failed to load datasets. Please check the NOAA API key."
            MsgBox(err_msg, MsgBoxStyle.Critical, "NOAA Database Error")
            mfrmParent.Close()
            Return False
        End If

        ' Id of the dataset chosen last time, or empty when nothing was saved.
        Dim lastDatasetId As String = clsUtil.myCStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\ZallaTor", "LastDatasetID", ""))

        ' A "{}" body counts as no datasets: the combo stays empty and mDataSetId keeps its old
        ' value.
        If responseStr.Length > 0 And responseStr.Equals("{}") = False Then
            Dim selectedIndex As Integer = 0
            Dim selectedDatasetStr As String = ""
            datasetsHT = parser.ParseDataSetsResponse(responseStr)
            For Each dataSet As DictionaryEntry In datasetsHT
                Dim datasetid As String = dataSet.Key
                Dim htValues As Hashtable = CType(dataSet.Value, Hashtable)
                Dim name As String = htValues("name")
                ' The id is read back later from after the last hyphen, skipping its trailing
                ' space: "Daily - ABC" gives LastIndexOf 6 and Substring(8) = "ABC".
                Dim datasetStr As String = name & " - " & datasetid
                Dim iteminserted As Integer = DataSetsCB.Items.Add(datasetStr)
                If lastDatasetId > "" AndAlso datasetid = lastDatasetId Then
                    selectedDatasetStr = datasetStr
                End If
            Next
            'The list is sorted, so look the remembered item up after all items are in
            If selectedDatasetStr <> "" Then
                selectedIndex = DataSetsCB.Items.IndexOf(selectedDatasetStr)
            End If
            ' After Clear the index is -1, so this always changes it and raises the selection
            ' handler. The index is 0 when the saved id was not found.
            DataSetsCB.SelectedIndex = selectedIndex
            'Get selected item text from the combo box - name-datasetid
            Dim selectedText As String = DataSetsCB.SelectedItem
            Dim idx As Integer = selectedText.LastIndexOf("-")
            'Get the dataset id from the name-datasetid
            Dim selectedDatasetId As String = selectedText.Substring(idx + 2)
            mDataSetId = selectedDatasetId
        End If
        Return True
    End Function


    ''' <summary>
    ''' The URL filters by mDataSetId, so the dataset id must be set before this runs.
    ''' </summary>
    Private Sub LoadLocationCategories()
        Dim uriStr As String = mPrefs.ServerURL & "/locationcategories?sortfield=name&sortorder=asc&datasetid=" & mDataSetId
        Dim responseStr As String = ""
        Dim err_msg As String = ""
        Dim statusStr As String = ""
        LocationCategoriesCB.Items.Clear()
        Dim loadStationBased As Boolean = SelectLocCategoryRB.Checked

        ' Reset before the download so a cancel or error leaves no categories from the previous
        ' dataset for NextBtn to look up.
        locationcategoriesHT = New Hashtable
        responseStr = parser.DownloadData(mfrmParent, uriStr, err_msg, "Location Categories", statusStr)
        If responseStr.Equals("User cancelled") Then
            Return
        End If

        If err_msg.Length > 0 Then
            ' Unlike a dataset failure, the raw message is shown and the form stays open.
            MsgBox(err_msg, MsgBoxStyle.Critical, "NOAA Database Error")
        Else
            If responseStr.Length > 0 And responseStr.Equals("{}") = False Then
                locationcategoriesHT = parser.ParseLocationCategoriesResponse(responseStr)

                For Each locationcategory As DictionaryEntry In locationcategoriesHT
                    Dim locationcategoryid As String = locationcategory.Value
                    Dim name As String = locationcategory.Key
                    LocationCategoriesCB.Items.Add(name)
                Next
                LocationCategoriesCB.SelectedIndex = 0
            End If

        End If

    End Sub

    Private Sub StationIdsRichEditBox_KeyUp(sender As Object, e As KeyEventArgs) Handles StationIdsRichEditBox.KeyUp
        ' Appends the whole clipboard text at the end, whatever the caret position or selection.
        If e.Control AndAlso e.KeyCode = Keys.V AndAlso Not StationIdsRichEditBox.ReadOnly Then
            StationIdsRichEditBox.Text += Clipboard.GetText
        End If
    End Sub

    Private Sub SeriesIdsRichEditBox_TextChanged(sender As Object, e As EventArgs)
        EnterStationIdsRB.Checked = True
    End Sub

    Private Sub PasteBtn_Click(sender As Object, e As EventArgs) Handles PasteBtn.Click
        ' Collapsing a selection to the end makes the paste append instead of replacing the
        ' selected ids.
        If StationIdsRichEditBox.SelectionLength > 0 Then
            StationIdsRichEditBox.Select(StationIdsRichEditBox.Text.Length, 0)
        End If
        StationIdsRichEditBox.Paste()
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        StationIdsRichEditBox.Copy()
    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click
        ' Same append-at-end rule as the Paste button.
        If StationIdsRichEditBox.SelectionLength > 0 Then
            StationIdsRichEditBox.Select(StationIdsRichEditBox.Text.Length, 0)
        End If
        StationIdsRichEditBox.Paste()
    End Sub

    Private Sub ClearToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearToolStripMenuItem.Click
        StationIdsRichEditBox.Clear()
    End Sub

    Private Sub NextBtn_Click(sender As Object, e As EventArgs) Handles NextBtn.Click

        If SelectLocCategoryRB.Checked = False And EnterStationIdsRB.Checked = False Then
            MsgBox("You need to select a location category or enter station id(s)")
            Return
        End If

        If EnterStationIdsRB.Checked = True And StationIdsRichEditBox.Text = "" Then
            MsgBox("You need to  enter station id(s)")
            Return
        End If

        ' The id is parsed from the combo text the same way as in LoadDataSets.
        Dim selectedText As String = DataSetsCB.SelectedItem
        Dim idx As Integer = selectedText.LastIndexOf("-")
        If idx < 0 Then
            Return
        End If
        Dim datasethumanStr As String = selectedText.Substring(0, idx)
        Dim datasetkey As String = selectedText.Substring(idx + 2)


        ' Passed on empty.
        Dim serieIdsList As New List(Of String)

        If EnterStationIdsRB.Checked = True Then

            Dim seriesIdsArr As String() = GetSelectedStationIds()

            Dim locationList As New List(Of String)()
            ' Each id becomes a query fragment: input "A B" gives "stationid=A" and "stationid=B".
            For Each seriesId As String In seriesIdsArr
                locationList.Add("stationid=" & seriesId)
            Next
            Me.Hide()
            Dim found As Boolean = False
            ' A step control for the same dataset and the same id list in the same order is
            ' removed and replaced, not stacked. Exit For is needed because the loop's collection
            ' has just changed.
            For Each ctl As Control In mfrmParent.Controls
                If TypeOf (ctl) Is uoPickDataTypes Then
                    Dim uoPickDataType As uoPickDataTypes = ctl
                    If uoPickDataType.locationCategoryId.Equals("stations") And
                        uoPickDataType.datasetId.Equals(mDataSetId) And
                        String.Join(",", uoPickDataType.mlocationsList.ToArray).Equals(String.Join(",", locationList.ToArray)) Then
                        mfrmParent.Controls.Remove(ctl)
                        ctl.Dispose()
                        Exit For
                    End If
                End If
            Next


            ' datasetsHT(datasetkey) passes that dataset's field hashtable.
            Dim frm = New uoPickDataTypes(mfrmParent, parser, mPrefs, datasetkey, datasetsHT(datasetkey), locationList, serieIdsList, "stations", "Stations")
            mfrmParent.Controls.Add(frm)

        Else

            Dim locationcategoryid As String = ""
            Dim serieIdsList1 As New List(Of KeyValuePair(Of String, String))
            Dim locationcategory As String = LocationCategoriesCB.SelectedItem
            If locationcategory Is Nothing Then
                MsgBox("You need to select a location category")
                Return
            End If
            If locationcategoriesHT IsNot Nothing Then
                ' Turns the shown name into the id via the name-keyed table.
                locationcategoryid = locationcategoriesHT(locationcategory)
            End If

            Me.Hide()
            Dim found As Boolean = False
            ' Replaced on dataset and category id alone, since no location list exists at this
            ' point.
            For Each ctl As Control In mfrmParent.Controls
                If TypeOf (ctl) Is uoPickLocations Then
                    Dim uoPickLocation As uoPickLocations = ctl
                    If uoPickLocation.locationCategoryId.Equals(locationcategoryid) And
                        uoPickLocation.datasetId.Equals(mDataSetId) Then
                        mfrmParent.Controls.Remove(ctl)
                        ctl.Dispose()
                        Exit For
                    End If
                End If
            Next

            Dim frm = New uoPickLocations(mfrmParent, parser, mPrefs, datasetkey, datasetsHT(datasetkey), locationcategoryid, locationcategory)
            mfrmParent.Controls.Add(frm)
        End If

    End Sub
    ''' <summary>
    ''' Splits each trimmed line on single spaces and drops the empty pieces. Lines "  A  B", "" and
    ''' "C" give A, B, C. Tabs and commas are not separators.
    ''' </summary>
    Private Function GetSelectedStationIds() As String()
        Dim listStationIdsArr As String() = Nothing
        Dim allStationsList As New List(Of String)()

        For Lines As Integer = 0 To StationIdsRichEditBox.Lines.Length - 1
            If StationIdsRichEditBox.Lines(Lines) = "" Then
                Continue For
            End If
            Dim lineText As String = StationIdsRichEditBox.Lines(Lines)
            lineText = lineText.Trim
            listStationIdsArr = lineText.Split(New Char() {" "c})
            Dim idCount As Integer = listStationIdsArr.Count
            For idIndex As Integer = 0 To idCount - 1
                If listStationIdsArr(idIndex) <> "" Then
                    allStationsList.Add(listStationIdsArr(idIndex))
                End If
            Next
        Next Lines

        Dim stationIds = allStationsList.ToArray
        Return allStationsList.ToArray
    End Function

    Private Sub SelectLocCategoryRB_Click(sender As Object, e As EventArgs) Handles SelectLocCategoryRB.Click
        EnableControls()
    End Sub

    Private Sub EnterStationIdsRB_Click(sender As Object, e As EventArgs) Handles EnterStationIdsRB.Click
        EnableControls()
    End Sub

    ''' <summary>
    ''' Saves the new id, shows its date range and reloads its location categories on each change.
    ''' An item with no hyphen is ignored.
    ''' </summary>
    Private Sub DataSetsCB_SelectedIndexChanged1(sender As Object, e As EventArgs) Handles DataSetsCB.SelectedIndexChanged

        Dim selectedText As String = DataSetsCB.SelectedItem
        Dim idx As Integer = selectedText.LastIndexOf("-")
        If idx < 0 Then
            Return
        End If
        'Get the dataset id from the name-datasetid
        mDataSetId = selectedText.Substring(idx + 2)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\ZallaTor", "LastDatasetID",
                             clsUtil.myCStr(mDataSetId))
        Dim name = selectedText.Substring(0, idx)
        ' An id not in the table gives Nothing, and the previous date range text stays.
        Dim dataset As Hashtable = datasetsHT(mDataSetId)
        If dataset IsNot Nothing Then
            Dim mindate As String = dataset("mindate")
            Dim maxdate As String = dataset("maxdate")
            DateRangeTB.Text = mindate & " to " & maxdate

        End If
        Dim datasetStr As String = name & " (" & mDataSetId & ")"
        LoadLocationCategories()


    End Sub


    ''' <summary>
    ''' Only the location-category radio button is read. When it is unchecked, the station box is
    ''' editable, the paste button is enabled and the category combo is disabled.
    ''' </summary>
    Private Sub EnableControls()
        LocationCategoriesCB.Enabled = SelectLocCategoryRB.Checked
        StationIdsRichEditBox.ReadOnly = SelectLocCategoryRB.Checked
        If StationIdsRichEditBox.ReadOnly Then
            StationIdsRichEditBox.BackColor = System.Drawing.SystemColors.Control
        Else
            StationIdsRichEditBox.BackColor = System.Drawing.SystemColors.Window
        End If
        PasteBtn.Enabled = Not StationIdsRichEditBox.ReadOnly

    End Sub
End Class
