' Lets the user pick stations for a chosen dataset, locations and data types, then hands the
' ticked station/data-type pairs to the main form. Once the control is shown, a one-shot timer
' builds one query URL per location, station or data type and runs a download job in a modal
' progress dialog. While that dialog is open, Timer3 polls the shared mColl2 collection and merges
' each result into stationsDataTable. Rows are keyed by station and data type, and the grid shows
' them in pages of Limit rows. The grid checkboxes and the header checkbox are kept in step with
' the MyCheck column of the full table, so selections survive paging and filtering.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Threading
Imports ZallaTor.NOAADatabaseMgr
Imports System.Security.Cryptography
Imports Newtonsoft.Json

''' <summary>
''' Hosted inside mfrmParent, which must be a frmMain for the Select button to work; the Back button
''' finds its sibling uoPickDataTypes among that form's controls.
''' </summary>
Public Class uoPickStationDataTypes

    ''' <summary>
    ''' Used both as the limit= value in every station query and as the number of rows shown per
    ''' grid page.
    ''' </summary>
    Const Limit As Integer = 1000

    Public datasetId As String
    Private datasetName As String
    ''' <summary>
    ''' Entries are query fragments such as "locationid=X" or "stationid=X"; the ID is taken from
    ''' the text after the last "=".
    ''' </summary>
    Public locationIdsList As List(Of String)
    Private locationNamesList As List(Of String)
    ''' <summary>
    ''' Key is the data type ID; the pairs are also passed to the download job and compared by the
    ''' Back button.
    ''' </summary>
    Public dataTypeIdslist As List(Of KeyValuePair(Of String, String))
    Private parser As clsJsonResponseReader
    Private mPrefs As NOAAPrefs
    Public mlocationCategoryId As String
    Private mlocationCategoryName As String
    Private mfrmParent As System.Windows.Forms.Form
    ''' <summary>
    ''' Holds "datatypeid=A&amp;datatypeid=B" built from dataTypeIdslist. An empty string means no
    ''' data type filter is added to the location URLs.
    ''' </summary>
    Dim mdatatypeIds As String = ""

    ''' <summary>
    ''' The full result set. Its primary key (StationId, DataTypeId) drives de-duplication and every
    ''' Rows.Find lookup in this class.
    ''' </summary>
    Dim stationsDataTable As DataTable = New DataTable("StationsTable")

    ''' <summary>
    ''' Shared with the download job; Timer3_Tick reads its entries as
    ''' jobDownloadStationData.CollInfo and clears it after each pass.
    ''' </summary>
    Dim mColl2 As New Collection
    Dim miWorkUnits As Integer = 1

    Dim mdataTypesPerStation As New Hashtable
    Dim stationsHT As New Hashtable
    Dim dataTypesHT As New Hashtable

    Dim mdv As DataView
    ''' <summary>
    ''' Holds only the rows of the current page; it is rebuilt by Timer3_Tick and by
    ''' CreateNextPageView.
    ''' </summary>
    Dim dtn As DataTable = New DataTable("CloneTable")
    ''' <summary>
    ''' Timer3_Tick adds stationsDataTable as the first table, so Tables(0) always means the full
    ''' table and never the current page.
    ''' </summary>
    Dim mds As DataSet = New DataSet()
    Dim mbSelectedAll As Boolean

    ''' <summary>
    ''' Maps a data type ID to a dataTypeInfo whose datatypeNotes list holds the location IDs that
    ''' offer that data type.
    ''' </summary>
    Dim mAllDataTypesForStationsHT As New Hashtable

    Dim mSelectedRows As New Collection
    Dim mdatasetAttributes As Hashtable
    Dim maxInfoLength As Integer = 100

    ''' <summary>
    ''' Set around code that sets CheckBox1.Checked, so CheckBox1_CheckedChanged does not rewrite
    ''' every row.
    ''' </summary>
    Dim mbSkipCheckChange As Boolean

    ''' <summary>
    ''' pageNumber and offset are 1-based. Offset is the 1-based position of the first row on the
    ''' page, so page 2 starts at offset 1001.
    ''' </summary>
    Dim pageNumber As Integer = 1
    Dim totalPages As Integer = 1
    Dim offset As Integer = 1


    ''' <summary>
    ''' The datasetAttributes table must contain "name". Later code also reads "yrsPerQuery",
    ''' "mindate" and "maxdate" from it and writes "startdate" and "enddate" back into the same
    ''' instance.
    ''' </summary>
    Public Sub New(frmParent As Form, vparser As clsJsonResponseReader, ByRef rPrefs As NOAAPrefs,
                             vDatasetId As String, datasetAttributes As Hashtable,
                             vLocationIds As List(Of String), vDataTypesList As List(Of KeyValuePair(Of String, String)),
                             vLocationCategoryId As String, vLocationCategoryName As String,
                             vlocationNames As List(Of String),
                             bAllDataTypes As Boolean,
                             allDataTypesForStationsHT As Hashtable)

        InitializeComponent()
        parser = vparser
        mPrefs = rPrefs
        datasetId = vDatasetId
        locationIdsList = vLocationIds
        dataTypeIdslist = vDataTypesList
        mlocationCategoryId = vLocationCategoryId
        mlocationCategoryName = vLocationCategoryName
        locationNamesList = vlocationNames
        mdatasetAttributes = datasetAttributes
        datasetName = mdatasetAttributes.Item("name")
        mfrmParent = frmParent
        mbSelectedAll = bAllDataTypes
        mAllDataTypesForStationsHT = allDataTypesForStationsHT

        mbSkipCheckChange = False

    End Sub


    ''' <summary>
    ''' The loading work runs from Timer1 instead of here, so the control can show before the slow
    ''' download begins.
    ''' </summary>
    Private Sub SelectDataTypeForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Disabled at once, so the tick runs only once per Load.
        Timer1.Enabled = False

        ' The grid is still empty here, so this shows "0 / 0" until UpdateLabel runs after the
        ' download.
        SelectionsLabel.Text = "0 / " & StationsDataGridView.RowCount & " item(s) selected."


        Dim dataTypeNames As New List(Of String)
        For Each dataTypeKVP As KeyValuePair(Of String, String) In dataTypeIdslist
            Dim datatypeId As String = dataTypeKVP.Key
            dataTypeNames.Add(datatypeId)
        Next
        Dim locationNames As String = ""

        ' With no display names, raw IDs are shown with their "stationid=" or "locationid="
        ' prefixes removed.
        If locationNamesList.Count = 0 Then

            Dim locationIds As New List(Of String)
            For Each locationId As String In locationIdsList
                locationId = locationId.Replace("stationid=", "")
                locationId = locationId.Replace("locationid=", "")
                locationIds.Add(locationId)
            Next
            locationNames = mlocationCategoryName & ": " & String.Join(", ", locationIds.ToArray)
            ' Past maxInfoLength (100) characters, only the first five items are listed, followed
            ' by "...". For example, 30 location IDs of 8 characters each exceed 100 and become
            ' five IDs plus "...".
            If locationNames.Length > maxInfoLength Then
                locationNames = mlocationCategoryName & ": " & String.Join(", ", locationIds.ToArray.Take(5).ToArray) & "..."
            End If
        Else
            locationNames = clsUtil.MakePluralLocationCategoryName(mlocationCategoryName) & ": " & String.Join(", ", locationNamesList.ToArray)
            If locationNames.Length > maxInfoLength Then
                locationNames = clsUtil.MakePluralLocationCategoryName(mlocationCategoryName) & ": " & String.Join(", ", locationNamesList.ToArray.Take(5).ToArray) & "..."
            End If
        End If

        Dim dataTypeIdsNames As String = String.Join(", ", dataTypeNames.ToArray)
        If dataTypeIdsNames.Length > maxInfoLength Then
            dataTypeIdsNames = String.Join(", ", dataTypeNames.ToArray.Take(5).ToArray) & "..."
        End If

        CrumbLabel.Text = "Select Stations:" & vbCrLf & vbCrLf & "Dataset: " & datasetName & " (" & datasetId & ")" & vbCrLf & locationNames & vbCrLf & "Data Types: " & dataTypeIdsNames

        ' Must run after the breadcrumb text is built, because it blocks inside a modal progress
        ' dialog until the download ends.
        LoadStationsList()

    End Sub


    Private Sub LoadStationsList()

        Dim baseURL As String = mPrefs.ServerURL
        Dim endDate As String = ""
        Dim startDate As String = ""
        Dim stations As String = ""
        Dim totalItemCount As Integer = 0
        Dim resultCount As Integer = 0

        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' allLocationsString is built here, but the URLs below are built one location at a time
        ' instead.
        Dim allLocationsString As String = String.Join("&", locationIdsList.ToArray)

        Dim mdatatypeIdsList As New List(Of String)
        For Each dataTypeKvp As KeyValuePair(Of String, String) In dataTypeIdslist
            mdatatypeIdsList.Add("datatypeid=" & dataTypeKvp.Key)
        Next
        mdatatypeIds = String.Join("&", mdatatypeIdsList.ToArray)


        'define columns for table

        stationsDataTable.Columns.Clear()
        Dim coly As DataColumn = stationsDataTable.Columns.Add("MyCheck", GetType(Boolean))
        coly.ReadOnly = False
        coly = stationsDataTable.Columns.Add("StationId") : coly.ReadOnly = True
        coly = stationsDataTable.Columns.Add("StationName") : coly.ReadOnly = True
        coly = stationsDataTable.Columns.Add("LocationId") : coly.ReadOnly = True
        coly = stationsDataTable.Columns.Add("DataTypeId") : coly.ReadOnly = True
        coly = stationsDataTable.Columns.Add("DataTypeName") : coly.ReadOnly = True

        ' A station offering several data types gives one row per pair. A pair returned by more
        ' than one URL is kept only once by the Find check in Timer3_Tick.
        Dim key(1) As DataColumn
        key(0) = stationsDataTable.Columns("StationId")
        key(1) = stationsDataTable.Columns("DataTypeId")
        stationsDataTable.PrimaryKey = key



        Dim urlList As New List(Of String)
        ' For the "stations" category, each station is fetched directly by ID. For example,
        ' "stationid=ABC" gives ServerURL & "/stations/ABC".
        If mlocationCategoryId.Equals("stations") Then
            For Each stationParam As String In locationIdsList
                Dim index As Integer = stationParam.LastIndexOf("=")
                Dim stationId As String = stationParam.Substring(index + 1)
                Dim URLStr As String = mPrefs.ServerURL
                URLStr = URLStr & "/stations/" & stationId
                urlList.Add(URLStr)
            Next
        Else
            For Each locationsParam As String In locationIdsList
                Dim index As Integer = locationsParam.LastIndexOf("=")
                Dim locationId As String = locationsParam.Substring(index + 1)

                Dim URLStr As String

                If Not mdatatypeIds = "" Then

                    ' In all-data-types mode, one URL is made per data type whose location list
                    ' contains this location. For example, 3 matching types for a location give 3
                    ' URLs for it; a location matched by none gives no URL at all.
                    If mbSelectedAll Then


                        Dim stationDataTypeKVPList As New List(Of KeyValuePair(Of String, String))
                        Dim stationProperDataTypeKVPList As New List(Of KeyValuePair(Of String, String))
                        Dim myDataTypesHTenum As IDictionaryEnumerator = mAllDataTypesForStationsHT.GetEnumerator
                        While myDataTypesHTenum.MoveNext()
                            Dim dataTypeEntry As Object = myDataTypesHTenum.Current
                            Dim dataTypeId As String = dataTypeEntry.key
                            Dim htDataTypes As New dataTypeInfo
                            htDataTypes = dataTypeEntry.Value
                            Dim dataTypeLocationIds As List(Of String) = htDataTypes.datatypeNotes

                            If dataTypeLocationIds.Contains(locationId) Then
                                stationDataTypeKVPList.Add(New KeyValuePair(Of String, String)(dataTypeId, htDataTypes.datatypeName))

                                URLStr = mPrefs.ServerURL & "/stations?limit=" & Limit.ToString & "&locationid=" & locationId & "&datatypeid=" & dataTypeEntry.Key & "&datasetid=" & datasetId
                                urlList.Add(URLStr)

                            End If
                        End While
                    Else
                        ' Otherwise, one URL per location carries every chosen datatypeid
                        ' parameter together.
                        URLStr = mPrefs.ServerURL & "/stations?limit=" & Limit.ToString & "&locationid=" & locationId & "&" & mdatatypeIds & "&datasetid=" & datasetId
                        urlList.Add(URLStr)
                    End If


                Else
                    URLStr = mPrefs.ServerURL & "/stations?limit=" & Limit.ToString & "&locationid=" & locationId & "&datasetid=" & datasetId
                    urlList.Add(URLStr)
                End If
            Next
        End If

        Me.Cursor = Cursors.Default

        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' Timer3 keeps ticking every 500 ms while the modal progress dialog pumps messages, so
        ' rows appear in the grid during the download.
        Timer3.Interval = 500
        Timer3.Enabled = True

        ' One work unit per URL. An empty urlList still starts the job with a count of 0.
        miWorkUnits = urlList.Count

        Dim someJob As IJob = New jobDownloadStationData(mColl2, urlList.Count, "Getting station results", mlocationCategoryId, parser, mPrefs, Me.datasetId, Me.dataTypeIdslist, urlList, parser.GetRegistrationKey, mAllDataTypesForStationsHT)

        resultCount = PerformAction(someJob)

        ' The rows added by Timer3_Tick already have MyCheck = 1. The skip flag stops the header
        ' checkbox handler from looping over them all again.
        mbSkipCheckChange = True

        CheckBox1.Checked = True

        mbSkipCheckChange = False

        Me.Cursor = Cursors.Default

        ' Tables(0) exists only after Timer3_Tick has run at least once, so UpdateLabel would fail
        ' before that.
        If mds.Tables.Count > 0 Then UpdateLabel()


    End Sub


    ''' <summary>
    ''' Runs the job in a modal FrmJobProgress dialog and returns True only when the dialog closes
    ''' with OK. Cancel or any other result returns False.
    ''' </summary>
    Public Function PerformAction(ByRef rJob As Object)


        Dim job As BaseJob = rJob

        Dim frm As New FrmJobProgress(job)
        rJob = job
        frm.StartPosition = FormStartPosition.CenterParent

        Dim aa As DialogResult = frm.ShowDialog(Me)
        frm.Dispose()

        If aa = Windows.Forms.DialogResult.Cancel Then
            Return False
        ElseIf aa = Windows.Forms.DialogResult.OK Then
            ' Timer3 is stopped, then ticked once by hand, so results queued after its last poll
            ' still reach the table.
            Timer3.Enabled = False
            Timer3_Tick(Timer3, EventArgs.Empty)

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Counts ticks over the full table in Tables(0), so the "n / total" label covers all pages,
    ''' not only the rows shown.
    ''' </summary>
    Private Sub UpdateLabel()

        Dim mytotalCheckedCount As Integer = 0

        For Each r As DataRow In mds.Tables(0).Rows
            If r.Item("MyCheck") Then
                mytotalCheckedCount += 1
            End If
        Next

        Dim totalCount As Integer = mds.Tables(0).Rows.Count

        SelectionsLabel.Text = mytotalCheckedCount & " / " & totalCount & " item(s) selected."

    End Sub

    Private Sub StationsDataGridView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles StationsDataGridView.CellContentClick
        'the idea here is to trip the cell_value_changed event whenever we click in a cell. The datatable doesn't see the changes until u tab or enter or something
        Me.StationsDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
    Private Sub StationsDataGridView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles StationsDataGridView.CellValueChanged
        Me.Timer2.Enabled = True 'start timer to wait for selecting all cells to go through
    End Sub
    ''' <summary>
    ''' The view is built on the full table, so a search covers every page. An empty search box
    ''' binds the whole table with no filter and no paging.
    ''' </summary>
    Private Sub FilterByText()

        Dim rows As DataGridViewRowCollection = StationsDataGridView.Rows

        Dim mydv As New DataView(mds.Tables(0))
        If FindTextBox.TextLength > 0 Then
            ' Single quotes are doubled so the search text can sit inside the quoted RowFilter
            ' literals. For example, O'Hare becomes O''Hare.
            Dim findText As String = FindTextBox.Text.Replace("'", "''")
            Dim strFIlter As String = String.Format("StationId like '%{0}%' Or StationName like '%{0}%'  Or DataTypeId like '%{0}%' Or DataTypeName like '%{0}%'", findText)
            mydv.RowFilter = strFIlter
        End If
        StationsDataGridView.DataSource = mydv
        If FindTextBox.TextLength > 0 Then
            TotalDisplayedLabel.Text = StationsDataGridView.RowCount & " item(s) found"
        Else
            TotalDisplayedLabel.Text = ""
        End If
        Me.Timer2.Enabled = True 'start timer to wait for selecting all cells to go through

    End Sub


    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click

        Dim rv As MsgBoxResult = MsgBoxResult.Ok
        Dim bAtLeastOneChecked As Boolean = False

        ' The ticks are read from the full table, so rows on every page are tested here and
        ' passed on below.
        For Each row As DataRow In stationsDataTable.Rows
            Dim bChecked As Boolean = row.Item("MyCheck")
            If bChecked Then
                bAtLeastOneChecked = True
                Exit For
            End If
        Next
        If Not bAtLeastOneChecked Then
            MsgBox("You must select at least one row.", MsgBoxStyle.Critical)
            Return
        End If

        ' The span is compared in calendar years only. For example, mindate 2010-06-01 and maxdate
        ' 2020-01-01 give 10.
        Dim tooManyYears As Integer = CInt(mdatasetAttributes.Item("yrsPerQuery"))

        Dim datasethigh As Date = Date.Parse(mdatasetAttributes.Item("maxdate"))
        Dim datasetlow As Date = Date.Parse(mdatasetAttributes.Item("mindate"))

        Dim datasetSpanYrs As Integer = datasethigh.Year - datasetlow.Year
        Dim selectedStartDate As String = ""
        Dim selectedEndDate As String = ""
        Dim selectedEndDate2 As Date
        Dim selectedStartDate2 As Date

        Dim allDataTypesNamesList As New List(Of String)

        ' Only datasets spanning more than yrsPerQuery years ask the user for a date range;
        ' shorter ones use the whole dataset range.
        If datasetSpanYrs > tooManyYears Then
            Dim frm As New frmSelectDateRange(mdatasetAttributes)

            If Not mfrmParent Is Nothing Then
                frm.StartPosition = FormStartPosition.CenterParent
                rv = frm.ShowDialog(mfrmParent)
            Else
                frm.StartPosition = FormStartPosition.CenterScreen
                rv = frm.ShowDialog
            End If

            Dim bUsingLatestDate As Boolean
            ' Closing the range dialog without OK abandons the selection and leaves the rows as
            ' they are.
            If Not rv = Windows.Forms.DialogResult.OK Then
                Return
            Else
                bUsingLatestDate = frm.CheckBox1.Checked
            End If

            If rv = System.Windows.Forms.DialogResult.OK Then

                ' An end date goes into the file names only when the dialog's CheckBox1 is ticked.
                ' Otherwise the names carry only a start date, while the stored enddate becomes
                ' the dataset's maxdate.
                If bUsingLatestDate Then
                    selectedEndDate2 = frm.EndDatePicker.Value
                Else
                    selectedEndDate2 = datasethigh
                End If
                If Not bUsingLatestDate Then
                    selectedEndDate = ""
                Else
                    selectedEndDate = selectedEndDate2.ToString("yyyyMMdd")
                End If

                selectedStartDate2 = frm.StartDatePicker.Value
                selectedStartDate = selectedStartDate2.ToString("yyyyMMdd")

            End If

            frm.Close()

            ' The warning's OK keeps rv as OK, so the selection goes ahead; Cancel makes the check
            ' at the next If fail, so nothing is sent.
            If selectedEndDate2.Year - selectedStartDate2.Year > tooManyYears Then
                Dim prompt As String
                prompt = "Querying NOAA database for more than " & CStr(tooManyYears) & " years might take a long time. Annual and Monthly data is limited to a ten year range while all other data is limted to a one year range."

                rv = MsgBox(prompt, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information)
            End If

        Else
            ' selectedEndDate stays empty here, so the names take the start-only form.
            selectedStartDate = datasetlow.ToString("yyyyMMdd")
            selectedStartDate2 = datasetlow
            selectedEndDate2 = datasethigh
        End If

        ' A result of OK from the range dialog passes here too, because DialogResult.OK and
        ' MsgBoxResult.Ok have the same value.
        If rv = MsgBoxResult.Ok Then

            For Each row As DataRow In stationsDataTable.Rows

                Dim bChecked As Boolean = row.Item("MyCheck")
                If bChecked Then

                    Dim stationId As String = row.Item("StationId")
                    Dim datatypeId As String = row.Item("DataTypeId")
                    Dim locationId As String = row.Item("LocationId")

                    ' Each ticked row becomes
                    ' stationId.datatypeId.datasetId[.locationId].start[.end]. LocationId is empty
                    ' for rows from the "stations" category, so that segment is dropped for them.
                    Dim filename As String
                    If selectedEndDate = "" Then
                        If locationId.Length > 0 Then
                            filename = stationId & "." & datatypeId & "." & datasetId & "." & locationId & "." & selectedStartDate
                        Else
                            filename = stationId & "." & datatypeId & "." & datasetId & "." & selectedStartDate
                        End If
                    Else
                        If locationId.Length > 0 Then
                            filename = stationId & "." & datatypeId & "." & datasetId & "." & locationId & "." & selectedStartDate & "." & selectedEndDate
                        Else
                            filename = stationId & "." & datatypeId & "." & datasetId & "." & selectedStartDate & "." & selectedEndDate
                        End If
                    End If

                    allDataTypesNamesList.Add(filename)

                End If
            Next 'dgvr


            ' Both dates are stored with Date.ToString, which uses the current culture, not the
            ' yyyyMMdd form used in the names.
            mdatasetAttributes.Item("startdate") = selectedStartDate2.ToString
            mdatasetAttributes.Item("enddate") = selectedEndDate2.ToString

            ' The cast assumes the parent is a frmMain, even though the range dialog above also
            ' allows a missing parent.
            Dim frmMain As frmMain = CType(Me.mfrmParent, ZallaTor.frmMain)
            frmMain.PrepareCurrentSelection(allDataTypesNamesList, mdatasetAttributes)

        End If

    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Programmatic changes, made while the flag is set, stop here and leave the rows
        ' untouched.
        If mbSkipCheckChange Then Return

        ' Index i writes both the visible grid cell, when the grid has that many rows, and the
        ' full-table row at the same position.
        For i As Integer = 0 To mds.Tables(0).Rows.Count - 1 'use the dataset, not the view, because only the first 10 rows may be loaded in the view
            Dim row As DataRow
            If i < StationsDataGridView.Rows.Count Then
                Dim dgvRow = StationsDataGridView.Rows(i)
                dgvRow.Cells(0).Value = CheckBox1.Checked
            End If
            row = mds.Tables(0).Rows(i)
            row.Item("MyCheck") = CheckBox1.Checked
        Next
        UpdateLabel()
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        ' Timer3 is stopped first so no late poll adds rows while this control is hidden.
        Me.Timer3.Enabled = False
        Me.Hide()
        For Each c As Control In mfrmParent.Controls
            If TypeOf c Is ZallaTor.uoPickDataTypes Then
                Dim dt As uoPickDataTypes = CType(c, ZallaTor.uoPickDataTypes)
                ' The matching uoPickDataTypes must have the same category, the same dataset and
                ' the same location and data type lists in the same order. The pairs are compared
                ' as their KeyValuePair string forms, such as "[id, name]". If none match, nothing
                ' is shown.
                If dt.locationCategoryId.Equals(Me.mlocationCategoryId) And
                    dt.datasetId.Equals(Me.datasetId) And
                    String.Join(",", Me.locationIdsList.ToArray).Equals(String.Join(",", dt.mlocationsList.ToArray)) And
                    String.Join(",", Me.dataTypeIdslist.ToArray).Equals(String.Join(",", dt.mdataTypesSelectedList.ToArray)) Then
                    c.Show()
                    Exit For
                End If

            End If

        Next


    End Sub

    Private Sub btnFilter_Click(sender As Object, e As EventArgs) Handles btnFilter.Click
        FilterByText()
    End Sub

    ''' <summary>
    ''' viRowToSkip is the row whose checkbox the grid is already toggling itself, so flipping it
    ''' here too would undo that click.
    ''' </summary>
    Private Sub ToggleCheckbox(ByVal vbChecked As Boolean, Optional ByVal viRowToSkip As Integer = -1)
        If StationsDataGridView.SelectedRows.Count = 0 Then Return
        For Each dgvrow As DataGridViewRow In StationsDataGridView.SelectedRows
            If dgvrow.Index = viRowToSkip Then
                'skip this one
            Else
                dgvrow.Cells.Item(0).Value = vbChecked

                ' The keys are read from grid cells 1 and 4, not from a DataRowView, so the lookup
                ' works whether the grid is bound to the page clone or to a filter view.
                Dim stationId As String = StationsDataGridView.Rows(dgvrow.Index).Cells(1).Value 'get the cell value, not the dataview value
                Dim dataTypeId As String = StationsDataGridView.Rows(dgvrow.Index).Cells(4).Value
                ' The argument order must match the primary key: StationId, then DataTypeId.
                Dim drow As DataRow = stationsDataTable.Rows.Find({stationId, dataTypeId})
                If Not drow Is Nothing Then
                    drow.Item("MyCheck") = vbChecked
                End If
            End If

        Next

        UpdateLabel()
    End Sub
    ''' <summary>
    ''' When the clicked checkbox row was part of the selection saved at mouse-down, that selection
    ''' is restored. Every other row in it is then set to the opposite of the clicked cell's current
    ''' value.
    ''' </summary>
    Private Sub StationsDataGridView_CellBeginEdit(ByVal sender As Object, e As DataGridViewCellCancelEventArgs) Handles StationsDataGridView.CellBeginEdit
        If Not e.RowIndex = -1 Then
            ' mSelectedRows is keyed by the row index as a string, so this tests a key, while the
            ' loop below walks the stored DataGridViewRow values.
            If mSelectedRows.Contains(e.RowIndex.ToString) Then
                For Each r As DataGridViewRow In mSelectedRows
                    r.Selected = True
                Next

                Dim myAction As Boolean = Not (StationsDataGridView.Rows(e.RowIndex).Cells(0).Value)
                ToggleCheckbox(myAction, e.RowIndex)
            End If
        End If
        UpdateLabel()
    End Sub

    ''' <summary>
    ''' Timer2 lets a burst of CellValueChanged events end before the header checkbox is checked
    ''' against the data once.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        Timer2.Enabled = False

        RestoreSelectAllCB()

    End Sub

    Private Sub RestoreSelectAllCB()
        Dim mydtrueCount As Integer = 0

        Dim mytotalCheckedCount2 As Integer = 0
        Dim bvalue As Boolean

        For Each r As DataRow In mds.Tables(0).Rows
            If r.Item("MyCheck") Then
                mytotalCheckedCount2 += 1
            End If
        Next

        Dim totalCount As Integer = mds.Tables(0).Rows.Count 'get number of datarows
        ' bvalue keeps its default of False unless every row in the full table is ticked and the
        ' grid shows at least one row.
        If totalCount = mytotalCheckedCount2 AndAlso StationsDataGridView.RowCount > 0 Then
            bvalue = True
        End If

        mbSkipCheckChange = True 'siince we are checking individual checkboses, we don't want to mass check them all!
        CheckBox1.Checked = bvalue
        mbSkipCheckChange = False
        UpdateLabel()

    End Sub

    ''' <summary>
    ''' Drains mColl2 into stationsDataTable, makes sure the data set holds it, and rebuilds the
    ''' first grid page and page count. It runs on each Timer3 tick and once more after the job
    ''' ends.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick

        Dim remainder As Integer = 0


        For Each o As Object In Me.mColl2

            Dim info As jobDownloadStationData.CollInfo
            If o Is Nothing Then
                info = Nothing
            Else
                info = CType(o, jobDownloadStationData.CollInfo)
            End If

            Dim drow As DataRow = stationsDataTable.NewRow
            ' New rows start ticked, which is why LoadStationsList ticks the header checkbox
            ' afterwards.
            drow.Item("MyCheck") = 1
            drow.Item("StationId") = info.StationID
            drow.Item("StationName") = info.StationNm
            drow.Item("DataTypeId") = info.DataTypeID
            drow.Item("DataTypeName") = info.DataTypeNm
            drow.Item("LocationId") = info.LocationID

            Dim drow2 As DataRow = stationsDataTable.Rows.Find({info.StationID, info.DataTypeID})
            ' A pair already in the table is skipped, so repeated polls and overlapping URLs add
            ' no duplicates.
            If drow2 Is Nothing Then
                stationsDataTable.Rows.Add(drow)
            End If

        Next

        ' Clearing after the loop means each polled result is merged only once.
        mColl2.Clear()

        If mds Is Nothing Then Return

        If mds.Tables.Count = 0 Then

            ' Renamed before adding, so the full table is Tables(0) under the name "AllTable".
            stationsDataTable.TableName = "AllTable"
            mds.Tables.Add(stationsDataTable)
        End If

        ' The paging buttons are only ever enabled here, once the table first holds more than
        ' Limit rows.
        If stationsDataTable.Rows.Count > Limit Then
            NextPage.Enabled = True
            FirstPage.Enabled = True
            PreviousPage.Enabled = True
            LastPage.Enabled = True
        End If

        If stationsDataTable.Rows.Count > 0 Then
            dtn = stationsDataTable.Clone
            dtn.TableName = "Clone"
            Dim desiredrows As Integer = 0
            ' The first page holds indexes 0 to 999 when there are more than Limit rows, or else
            ' every row. For example, 350 rows give indexes 0 to 349.
            If stationsDataTable.Rows.Count > Limit Then
                desiredrows = 999
            Else
                desiredrows = stationsDataTable.Rows.Count - 1
            End If


            For i As Integer = 0 To CInt(desiredrows)
                dtn.ImportRow(stationsDataTable.Rows(i))
            Next

            ' Only the first clone is added to mds; the grid is bound to the newest dtn through
            ' mdv either way.
            Dim bcloneExists As Boolean = False
            For Each dt As DataTable In mds.Tables
                If dt.TableName.Contains("Clone") Then
                    bcloneExists = True
                End If
            Next

            If Not bcloneExists Then
                Me.mds.Tables.Add(dtn)
            End If

            mdv = New DataView(dtn)

            StationsDataGridView.DataSource = Me.mdv
            Dim strnm As String = ""
            For Each dgvc As DataGridViewColumn In StationsDataGridView.Columns

                strnm = strnm & dgvc.Name & vbCrLf

                ' The checkbox column is frozen, with a blank header, so it stays in view when the
                ' grid scrolls sideways.
                If dgvc.Name = "MyCheck" Then
                    dgvc.HeaderText = "  "
                    dgvc.Frozen = True
                End If
            Next
        End If

        ' The page count rounds up, with a minimum of 1. For example, 2500 rows leave a remainder
        ' of 500 and give 3 pages; 2000 rows give 2; 0 rows give 1.
        Dim remAtt As Integer = stationsDataTable.Rows.Count Mod Limit

        If remAtt > 0 Then
            totalPages = (stationsDataTable.Rows.Count \ Limit) + 1

        Else
            If stationsDataTable.Rows.Count = 0 Then
                totalPages = 1
            Else
                totalPages = stationsDataTable.Rows.Count \ Limit
            End If

        End If

        ' pageNumber is not reset here, so each poll keeps the page the user is on.
        TotalPagesTB.Text = CStr(pageNumber) & "/" & CStr(totalPages)


    End Sub

    ''' <summary>
    ''' Space sets every selected row to the opposite of the first selected row's value. With no
    ''' selection, ToggleCheckbox returns at once.
    ''' </summary>
    Private Sub StationsDataGridView_KeyPress(sender As Object, e As KeyPressEventArgs) Handles StationsDataGridView.KeyPress
        If e.KeyChar = " " Then
            Dim vbChecked As Boolean = False
            If StationsDataGridView.SelectedRows.Count > 0 Then
                vbChecked = Not (StationsDataGridView.SelectedRows.Item(0).Cells(0).Value)
            End If
            ToggleCheckbox(vbChecked)
        End If
    End Sub

    ''' <summary>
    ''' While a search is active, paging only reapplies the filter, because the filtered view
    ''' already covers all pages.
    ''' </summary>
    Private Sub NextPage_Click(sender As Object, e As EventArgs) Handles NextPage.Click
        If Me.FindTextBox.TextLength = 0 Then
            If Me.pageNumber < Me.totalPages Then
                ' Offset moves by one page. For example, it goes from 1 to 1001 when moving from
                ' page 1 to page 2.
                Me.offset = Me.offset + Limit
                Me.pageNumber = Me.pageNumber + 1
                CreateNextPageView(Me.offset)
            End If
        Else
            btnFilter_Click(sender, e)
        End If

    End Sub

    Private Sub LastPage_Click(sender As Object, e As EventArgs) Handles LastPage.Click
        If Me.FindTextBox.TextLength = 0 Then

            ' For example, with 3 pages the last page starts at offset 2001, which is index 2000.
            Me.offset = ((Me.totalPages - 1) * Limit) + 1
            Me.pageNumber = Me.totalPages
            CreateNextPageView(Me.offset)
        Else
            btnFilter_Click(sender, e)
        End If

    End Sub

    Private Sub PreviousPage_Click(sender As Object, e As EventArgs) Handles PreviousPage.Click
        If Me.FindTextBox.TextLength = 0 Then
            If Me.pageNumber > 1 Then

                Me.pageNumber = Me.pageNumber - 1
                ' Page 1 always resets to offset 1, so offset cannot go below 1.
                If Me.pageNumber = 1 Then
                    Me.offset = 1
                Else
                    Me.offset = Me.offset - Limit
                End If
                CreateNextPageView(Me.offset)
            End If
        Else
            btnFilter_Click(sender, e)
        End If

    End Sub

    Private Sub FirstPage_Click(sender As Object, e As EventArgs) Handles FirstPage.Click
        If Me.FindTextBox.TextLength = 0 Then

            Me.offset = 1
            Me.pageNumber = 1
            CreateNextPageView(Me.offset)
        Else
            btnFilter_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' A page p covers table indexes (p-1)*Limit through p*Limit-1, or through the
    ''' last row on the final page. For example, page 2 imports indexes 1000 to 1999.
    ''' </summary>
    Private Sub CreateNextPageView(offset As Integer)


        ' The old page table is emptied and then replaced by a fresh empty copy of the full
        ' table's schema.
        Me.dtn.Clear()
        Me.dtn = Me.stationsDataTable.Clone

        Dim desiredrows As Integer = 0
        ' The page count is worked out again here from the row count, in the same way as in
        ' Timer3_Tick.
        Dim totalPagesTemp As Integer = Me.stationsDataTable.Rows.Count \ Limit
        Dim remainder As Integer = stationsDataTable.Rows.Count Mod Limit
        If remainder > 0 Then totalPagesTemp += 1
        ' Every page before the last ends at pageNumber*Limit-1. For example, page 3 of 3 with
        ' 2500 rows ends at index 2499.
        If totalPagesTemp > Me.pageNumber Then
            desiredrows = Me.pageNumber * Limit - 1
        Else
            desiredrows = stationsDataTable.Rows.Count - 1
        End If

        If Me.stationsDataTable.Rows.Count > 0 Then
            Me.dtn.TableName = "Clone"

            ' The offset is 1-based, so offset-1 is the first table index. For example, offset
            ' 1001 starts at index 1000.
            For g As Integer = offset - 1 To desiredrows
                Me.dtn.ImportRow(Me.stationsDataTable.Rows(g))
            Next

            ' The grid is rebound only when the page holds at most Limit rows.
            If Me.dtn.Rows.Count > Limit Then
            Else
                Me.mdv = New DataView(Me.dtn)
                StationsDataGridView.DataSource = Me.mdv


                Dim strnm As String = ""
                For Each dgvc As DataGridViewColumn In StationsDataGridView.Columns

                    strnm = strnm & dgvc.Name & vbCrLf

                    If dgvc.Name = "MyCheck" Then
                        dgvc.HeaderText = "  "
                        dgvc.Frozen = True
                    End If
                Next

            End If

        End If

        ' totalPages is the value set by Timer3_Tick, not totalPagesTemp.
        Me.TotalPagesTB.Text = CStr(Me.pageNumber) & "/" & CStr(Me.totalPages)

    End Sub

    ''' <summary>
    ''' The selection is saved before the click changes it, so CellBeginEdit can apply a checkbox
    ''' click to every row that was selected.
    ''' </summary>
    Private Sub StationsDataGridView_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles StationsDataGridView.CellMouseDown
        Dim hitTestInfo As DataGridView.HitTestInfo = StationsDataGridView.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If hitTestInfo.ColumnIndex = 0 Then
                mSelectedRows.Clear()
                For Each rr As DataGridViewRow In StationsDataGridView.SelectedRows
                    mSelectedRows.Add(rr, rr.Index.ToString)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' After a left click in the checkbox column, the grid cell value is copied into the full
    ''' table's row, found by its station and data type key.
    ''' </summary>
    Private Sub StationsDataGridView_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles StationsDataGridView.CellMouseUp
        Dim hitTestInfo As DataGridView.HitTestInfo = StationsDataGridView.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If hitTestInfo.ColumnIndex = 0 Then
                If e.RowIndex > -1 Then
                    Dim bCheck As Boolean = Me.StationsDataGridView.Rows(e.RowIndex).Cells(0).Value
                    Dim stationId1 As String = Me.StationsDataGridView.Rows(e.RowIndex).Cells(1).Value
                    Dim datatypeId1 As String = Me.StationsDataGridView.Rows(e.RowIndex).Cells(4).Value
                    Dim drow As DataRow = stationsDataTable.Rows.Find({stationId1, datatypeId1})
                    If Not drow Is Nothing Then
                        drow.Item("MyCheck") = bCheck
                    End If

                End If
            End If
        End If

    End Sub
End Class
