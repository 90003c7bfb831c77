' Lists the series of one DBnomics dataset that match a search text and a set of checked dimension
' values, fifteen to a page, charts the series under the cursor, and hands selected series to the
' parent browse control for copy, preview, export or drag. Load fills the labels and the table
' schema, then enables Timer1 and Timer2, whose first ticks run the series query and build the
' dimension panel. Searching, filtering and paging only set mSearchText, mDimDictionary, offset
' and mPageNumber and re-enable Timer1, which queries with that shared state and refills the grid.
' Clicks and keys in the grid set mCurrentPreviewVariable and enable Timer3, whose tick draws the
' chart.
Option Compare Text
Imports Newtonsoft.Json

Public Class ucSearchSeries

    Public mPrefs As DBNomicsPrefs
    Dim mfrmParent As AllatiaDBnomics.BrowseControl
    ''' <summary>
    ''' Parser taken from the preferences passed in; every network call and response parse in this
    ''' control goes through it.
    ''' </summary>
    Public jReader As jsonResponseReader
    ''' <summary>
    ''' Gets dt as its only table after the first non-empty result; later queries refill that same
    ''' table, so the view bound to the grid stays valid.
    ''' </summary>
    Dim mds As New DataSet
    Dim mdv As DataView
    Dim dt As DataTable
    Dim mProviderInfo As AllatiaDBnomics.provider_object
    Dim mDatasetInfo As AllatiaDBnomics.dataset_object
    ''' <summary>
    ''' Page size, used both in the page arithmetic here and as the literal limit in the browse URL.
    ''' </summary>
    Dim mLimit As Integer = 15
    Dim mTotalPages As Integer = 1
    Dim mPageNumber As Integer = 1
    ''' <summary>
    ''' Zero on page 1, otherwise (page - 1) * mLimit + 1; the query and the URL send one less, so
    ''' page 3 gives offset 31 and a query offset of 30.
    ''' </summary>
    Dim offset As Integer = 0
    Dim totalFound As Integer = 0
    ''' <summary>
    ''' Maps a dimension label to its checked values; a label whose values all get unchecked is
    ''' removed, so every entry holds at least one value.
    ''' </summary>
    Dim mDimDictionary As Dictionary(Of String, String())
    Dim mbSkipCheckChange As Boolean
    ''' <summary>
    ''' Snapshot of the rows selected when a Ctrl+left click starts, read after a sort to decide how
    ''' the selection is restored.
    ''' </summary>
    Dim mSelectedRows As New Collection()
    Dim mSearchText As String = ""
    ''' <summary>
    ''' Series code of the row being previewed; it also names the series in the browse URL.
    ''' </summary>
    Dim mCurrentPreviewVariable As String = ""
    Dim mUrlBrowse As String = ""
    ''' <summary>
    ''' Set by a Ctrl+left click so that the next PreviewVariable call returns at once instead of
    ''' charting one row of a multi-selection.
    ''' </summary>
    Dim mbSkipSelectChange As Boolean
    ''' <summary>
    ''' Replaced by the parsed result of each query; CellFormatting looks up tooltip text in it by
    ''' series code.
    ''' </summary>
    Dim mseriesHT As New Hashtable(StringComparer.InvariantCultureIgnoreCase)

    ''' <summary>
    ''' Only stores references and clears the chart; the provider name may arrive empty and is
    ''' filled in Load, and no query runs until the timers fire.
    ''' </summary>
    Public Sub New(ByVal frmParent As UserControl, ByRef rPrefs As DBNomicsPrefs, ByRef rProviderInfo As AllatiaDBnomics.provider_object, ByRef rDataSetInfo As AllatiaDBnomics.dataset_object, ByVal searchText As String)
        InitializeComponent()
        Me.mfrmParent = frmParent
        Me.mPrefs = rPrefs
        Me.jReader = mPrefs.parser
        Me.mbSkipCheckChange = False
        Me.mProviderInfo = rProviderInfo
        Me.mDatasetInfo = rDataSetInfo
        Me.mDimDictionary = New Dictionary(Of String, String())
        Me.mSearchText = searchText
        Me.Chart1.Visible = False
        Me.Chart1.Series.Clear()
    End Sub
    ''' <summary>
    ''' Runs no query itself: a missing provider name is looked up from the full provider list keyed
    ''' by provider code, the grid table gets its three columns, and the two timers start the series
    ''' and dimension loads after Load returns.
    ''' </summary>
    Private Sub ucSearchSeries_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        mbSkipSelectChange = False
        Me.Size = mfrmParent.Size
        SearchTB.AutoSize = False
        SearchTB.Height = 20

        If mProviderInfo.provider_name Is Nothing Then
            Dim results As String = jReader.GetDBNomicsProviders()
            Dim mapping_providers As Hashtable = jReader.ParseDataProvidersResponse(results)   'Build mapping between provider name and provider code

            Dim selected_provider As provider_object = mapping_providers.Item(mProviderInfo.provider_code)
            mProviderInfo.provider_name = selected_provider.provider_name
        End If
        ProviderLabel.Text = mProviderInfo.provider_code & " - " & mProviderInfo.provider_name

        DatasetLabel.Text = "Dataset: " & mDatasetInfo.dataset_code & " - " & mDatasetInfo.dataset_name
        SearchTB.Text = mSearchText

        Me.Text = "DBnomics: " & mProviderInfo.provider_code & "/" & mDatasetInfo.dataset_code

        dt = New DataTable("Series")
        ' The icon column holds image bytes; FillSeriesTable puts the same bytes in every row.
        Dim func As DataColumn = dt.Columns.Add("SeriesIco", GetType(Byte()))
        func.ReadOnly = False

        dt.Columns.Add("SeriesCode")
        dt.Columns.Add("SeriesName")

        Timer1.Enabled = True

        Timer2.Enabled = True
    End Sub
    ''' <summary>
    ''' Sends one series query per enabling of Timer1, using the current search text, dimension
    ''' filter and offset, then works out the page count and refills the grid.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False  'disable the timer right away
        Dim queryOffset As Integer = offset
        If offset > 0 Then
            queryOffset = queryOffset - 1
        End If
        Dim results As String = jReader.GetSeriesByDimensions(mProviderInfo.provider_code, mDatasetInfo.dataset_code, mSearchText, mDimDictionary, queryOffset)

        mseriesHT = jReader.ParseSeriesResponse(results, totalFound)
        ' More matches than came back means several pages; the count is a ceiling division, so 47
        ' found gives 47 \ 15 = 3 plus 1 for the remainder, 4 pages.
        If totalFound > mseriesHT.Count Then
            If totalFound Mod mLimit > 0 Then
                mTotalPages = totalFound \ mLimit + 1
            Else
                mTotalPages = totalFound \ mLimit
            End If
            NextPage.Enabled = True
            FirstPage.Enabled = True
            PreviousPage.Enabled = True
            LastPage.Enabled = True
            TotalPagesTB.Text = CStr(mPageNumber) & "/" & CStr(mTotalPages)
        Else
            ' Everything fits on one page, so all four paging buttons are disabled.
            mTotalPages = totalFound \ mLimit
            TotalPagesTB.Text = "1/1"
            NextPage.Enabled = False
            FirstPage.Enabled = False
            PreviousPage.Enabled = False
            LastPage.Enabled = False
        End If

        TotalFoundLabel.Text = CStr(totalFound) & " series matching your search found"
        TotalPagesTB.Text = CStr(mPageNumber)
        TotalPagesLbl.Text = "(Total pages: " & CStr(mTotalPages) & ")"
        FillSeriesTable(mseriesHT)
    End Sub
    ''' <summary>
    ''' Rebuilds the grid rows from a parsed result, keyed by series code with series objects as
    ''' values, then sorts by code, so the hashtable's order does not matter.
    ''' </summary>
    Private Sub FillSeriesTable(seriesHT As Hashtable)
        ' Clearing the bound table also clears the grid, so an empty result shows no rows while
        ' the labels below still update.
        dt.Clear()
        Dim converter As ImageConverter = New ImageConverter
        Dim imgArray As Byte() = CType(converter.ConvertTo(ImageList1.Images(0), GetType(Byte())), Byte())
        If seriesHT.Count > 0 Then

            Dim myEnumerator As IDictionaryEnumerator = seriesHT.GetEnumerator()
            While myEnumerator.MoveNext()
                Dim objdict As DictionaryEntry = myEnumerator.Current
                Dim series_code As String = objdict.Key.ToString()
                Dim series_name As String = DirectCast(objdict.Value, jsonResponseReader.series_object).series_name
                Dim row As DataRow = dt.NewRow()
                row("SeriesIco") = imgArray
                row("SeriesCode") = series_code
                row("SeriesName") = series_name
                dt.Rows.Add(row)
            End While
            ' The table is attached and the view created only once; the grid stays bound to that
            ' view across queries.
            If mds.Tables.Count = 0 Then
                mds.Tables.Add(dt)
                mdv = New DataView(mds.Tables(0))
            End If

            SeriesGridView.DataSource = mdv
            ' Mono generates no column for a Byte() field, so there the icon column is added here.
            If Not SeriesGridView.Columns.Contains("SeriesIco") Then
                SeriesGridView.Columns.Insert(0, New DataGridViewImageColumn With {.Name = "SeriesIco", .DataPropertyName = "SeriesIco"})
                ' Mono also draws no text in a cell with vertical padding.
                SeriesGridView.RowsDefaultCellStyle.Padding = Padding.Empty
            End If
            SeriesGridView.Columns(0).Width = 30
            SeriesGridView.Columns(0).HeaderText = "  "
            SeriesGridView.Columns(1).HeaderText = "Series Code  "
            SeriesGridView.Columns(2).HeaderText = "Description"

            ' Only the icon column stays editable.
            SeriesGridView.Columns(1).ReadOnly = True
            SeriesGridView.Columns(2).ReadOnly = True

            SeriesGridView.Sort(SeriesGridView.Columns(1), System.ComponentModel.ListSortDirection.Ascending)

            SeriesGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing 'turn off column header resize
            SeriesGridView.ColumnHeadersHeight = 30
            SeriesGridView.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightGray
            SeriesGridView.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            SeriesGridView.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

            ' After the sort, row 0 holds the lowest code; it becomes the preview series and the
            ' first selected row.
            mCurrentPreviewVariable = SeriesGridView.Rows(0).Cells(1).Value()
            CopyStripMenuItem.Enabled = True
            OpenLinkToolStripMenuItem.Enabled = True

            SeriesGridView.Rows(0).Selected = True  ' Select the first row
        End If

        ' Page 2 has offset 16 and shows 16 to 30; the last of 4 pages for 47 matches has offset
        ' 46 and stops at 47 because 4 * 15 = 60 is not below the total.
        If offset > 0 Then
            If mPageNumber * mLimit < totalFound Then
                SelectionsLabel.Text = "Showing results: " & CStr(offset) & " to " & CStr(mPageNumber * mLimit)
            Else
                SelectionsLabel.Text = "Showing results: " & CStr(offset) & " to " & CStr(totalFound)
            End If
        Else
            ' The first page reports 1 to 15, or to the total found when fewer.
            SelectionsLabel.Text = "Showing results: " & CStr(offset + 1) & " to " & CStr(Math.Min(mLimit, totalFound))
        End If


    End Sub
    ''' <summary>
    ''' Rebuilds the dimension filter panel with one ucDimension per dimension, stacked one per row.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False  'disable the timer right away
        DimensionsPanel.Controls.Clear()    'clean any other previous content

        Dim provider_code As String = mProviderInfo.provider_code
        Dim dataset_code As String = mDatasetInfo.dataset_code

        ' A single request serves every dimension: each dimension's values are parsed from this
        ' same response text below.
        Dim results As String = jReader.GetDimensions(provider_code, dataset_code)
        Dim htdimensions As Hashtable = jReader.ParseDimensions(results, dataset_code)

        Dim row_count As Integer = htdimensions.Count
        DimensionsPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))     ' Mod Eviews10.1
        DimensionsPanel.Dock = DockStyle.Fill   ' Mod Evviews10.1
        DimensionsPanel.AutoSize = True     ' Mod Evviews10.1
        DimensionsPanel.AutoScroll = True   ' Mod Evviews10.1
        DimensionsPanel.RowCount = row_count
        For i As Integer = 0 To row_count - 1

            ' The parsed dimensions are keyed by row position 0 to count - 1, which also sets
            ' their order in the panel.
            Dim dimObj As jsonResponseReader.dimension_Object = htdimensions(i)

            Dim htdimensionValues As Hashtable = jReader.ParseDimensionsValues(results, dataset_code, dimObj.dimension_name)
            Dim ucDim As New ucDimension(dimObj, htdimensionValues)
            DimensionsPanel.Controls.Add(ucDim, 0, i)
            ' Checking all values of a dimension raises the plural event, handled by
            ' Dimensions_Click; checking or unchecking one value is handled by Dimension_Click.
            AddHandler ucDim.SelectDimensionsEvent, New ucDimension.SelectDimensionsEventEventHandler(AddressOf Dimensions_Click)
            AddHandler ucDim.SelectDimensionEvent, New ucDimension.SelectDimensionEventEventHandler(AddressOf Dimension_Click)

        Next

    End Sub
    ''' <summary>
    ''' Toggles one value of one dimension in the filter and requeries from page 1. With FREQ
    ''' holding A, a click on Q gives A and Q, and a second click on A leaves Q.
    ''' </summary>
    Private Sub Dimension_Click(dimLabel As String, dimValue As String)
        ' when slecting or unchecking a dimension value 
        Dim arrValues As String() = {dimValue}
        If Not mDimDictionary.ContainsKey(dimLabel) Then
            mDimDictionary.Add(dimLabel, arrValues)
        Else
            Dim currentValues As String() = mDimDictionary.Item(dimLabel)
            Dim newArray As List(Of String) = mDimDictionary(dimLabel).ToList

            ' A value already in the filter is unchecked, and a dimension left with no value is
            ' dropped from the filter.
            If Not newArray.Contains(dimValue) Then
                newArray.Add(dimValue)
            Else
                newArray.Remove(dimValue)
            End If
            arrValues = newArray.ToArray()
            If arrValues.Length > 0 Then
                mDimDictionary(dimLabel) = arrValues
            Else
                mDimDictionary.Remove(dimLabel)
            End If
        End If

        ' A changed filter starts again at the first page.
        FirstPage_Click(Nothing, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Sets a dimension's whole value list at once, replacing any values checked before, then
    ''' requeries from page 1.
    ''' </summary>
    Private Sub Dimensions_Click(dimLabel As String, dimValues As String())
        ' when selecting all the dimension values
        ' A dimension with no value checked filters nothing, so it is left out of the filter.
        If dimValues.Length > 0 Then
            mDimDictionary(dimLabel) = dimValues
        Else
            mDimDictionary.Remove(dimLabel)
        End If
        FirstPage_Click(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Returns to the dataset search by hiding this control and showing the first ucSearchDatasets
    ''' control found in the parent's controls.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Me.Hide()
        Dim ctrl As Control
        For Each ctrl In mfrmParent.Controls
            If TypeOf ctrl Is AllatiaDBnomics.ucSearchDatasets Then
                ctrl.Show()
                Exit For
            End If
        Next ctrl

    End Sub

    Private Sub CopyStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyStripMenuItem.Click
        SelectSeries(EViewsAllatia.MessageId.CopySelected)
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        SelectSeries(EViewsAllatia.MessageId.PreviewSelected)
    End Sub

    ''' <summary>
    ''' Opens the current page of this dataset's series in the default browser, with the same page
    ''' size, offset, search text and dimension filter as the grid.
    ''' </summary>
    Private Sub OpenLinkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenLinkToolStripMenuItem.Click
        Dim queryOffset As Integer = offset
        If offset > 0 Then
            queryOffset = queryOffset - 1
        End If
        mUrlBrowse = "https://db.nomics.world/" & CStr(mProviderInfo.provider_code) & "/" & CStr(mDatasetInfo.dataset_code) & "/" & CStr(mCurrentPreviewVariable) & "?limit=15&offset=" & CStr(queryOffset)
        If mSearchText.Length > 0 Then
            mUrlBrowse &= "&q=" & Uri.EscapeDataString(mSearchText)
        End If
        If mDimDictionary.Count > 0 Then
            ' The filter goes in as compact JSON, such as {"FREQ":["A","Q"]}, escaped as one query
            ' value.
            Dim json As String = JsonConvert.SerializeObject(mDimDictionary, Formatting.None)
            mUrlBrowse &= "&dimensions=" & Uri.EscapeDataString(json)
        End If
        System.Diagnostics.Process.Start(mUrlBrowse)
    End Sub
    ''' <summary>
    ''' Collects the selected grid rows into a table keyed by provider__dataset__series code and, if
    ''' the parent accepts it, sends the given message to the parent.
    ''' </summary>
    Private Sub SelectSeries(Message As EViewsAllatia.MessageId)
        Dim seriesCodeVar As String
        Dim seriesList As New List(Of String)
        Dim dbcodes_ht As New Hashtable
        ' dt is the table that mds gets after the first non-empty result, and it has its columns
        ' from Load on, so this also works before any series has been listed.
        Dim colCount As Integer = dt.Columns.Count

        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Lets the wait cursor appear before the parent's work starts.
        System.Windows.Forms.Application.DoEvents()
        If SeriesGridView.SelectedRows.Count > 0 Then
            For Each SelRow As DataGridViewRow In SeriesGridView.SelectedRows
                Dim ht As New Hashtable
                ' Starts at column 1, so each row's entry holds the code and name but not the icon
                ' bytes.
                For i As Integer = 1 To colCount - 1
                    Dim colName As String = SeriesGridView.Columns(i).Name
                    ht.Add(colName, SeriesGridView.Rows(SelRow.Index).Cells(i).Value)
                Next
                seriesCodeVar = CStr(SeriesGridView.Rows(SelRow.Index).Cells("SeriesCode").Value)
                Dim dbcode As String = mProviderInfo.provider_code & "__" & mDatasetInfo.dataset_code & "__" & seriesCodeVar
                dbcodes_ht.Add(dbcode, ht)
            Next
        End If

        If dbcodes_ht.Count = 0 Then
            MsgBox("No series selected.")
        Else
            With mfrmParent
                If .PrepareCurrentSelection(dbcodes_ht) Then
                    ' Export first sends AddSelected, so the selection is added before the export
                    ' message follows.
                    If Message = EViewsAllatia.MessageId.ExportToWorkfile Then
                        .SendMessage(EViewsAllatia.MessageId.AddSelected, Nothing)
                    End If
                    .SendMessage(Message, Nothing)
                End If
            End With
        End If

        Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        SelectSeries(EViewsAllatia.MessageId.ExportToWorkfile)
    End Sub

    ''' <summary>
    ''' Clears the whole filter, requeries page 1 and rebuilds the dimension panel, which drops the
    ''' checks shown in it.
    ''' </summary>
    Private Sub ResetBT_Click(sender As Object, e As EventArgs) Handles ResetBT.Click
        mDimDictionary.Clear()
        FirstPage_Click(sender, e)
        Timer2.Enabled = True
    End Sub
    ''' <summary>
    ''' A click on a data row marks its code for preview; the header row has index -1 and is
    ''' ignored. The preview runs on Timer3's tick, after the click has been handled.
    ''' </summary>
    Private Sub SeriesGridView_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SeriesGridView.CellContentClick
        SeriesGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
        If e.RowIndex > -1 Then
            mCurrentPreviewVariable = SeriesGridView.Rows(e.RowIndex).Cells(1).Value()
            Timer3.Enabled = True
        End If

    End Sub
    Private Sub SeriesGridView_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SeriesGridView.CellValueChanged
        Timer3.Enabled = True
    End Sub

    ''' <summary>
    ''' One-shot: runs one preview for each enabling of Timer3.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        PreviewVariable()
    End Sub
    Private Sub RestoreSelectAllCB()
        Dim SelectedRowsCount As Integer = 0

        For Each dgRow As DataGridViewRow In SeriesGridView.Rows
            If dgRow.Cells(0).Value = "1" Then
                SelectedRowsCount += 1
            End If
        Next
        If SeriesGridView.RowCount = SelectedRowsCount Then
            Dim i As Integer = SeriesGridView.RowCount
        End If
    End Sub
    Private Sub btnFind_Click(sender As Object, e As EventArgs) Handles btnFind.Click
        mSearchText = SearchTB.Text
        ' A new search starts at the first page.
        FirstPage_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Moves one page forward unless already on the last; on page 2 of 4 this sets offset 2 * 15 +
    ''' 1 = 31 and page 3.
    ''' </summary>
    Private Sub NextPage_Click(sender As Object, e As EventArgs) Handles NextPage.Click
        ' A plain integer in TotalPagesTB sets the page, which is why Timer1_Tick leaves only the
        ' page number in it; other text keeps the current page.
        Dim typedPage As Integer
        If Integer.TryParse(TotalPagesTB.Text, typedPage) Then mPageNumber = typedPage
        If mPageNumber < mTotalPages Then
            offset = mPageNumber * mLimit + 1
            mPageNumber = mPageNumber + 1
        Else
            Exit Sub
        End If
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Moves one page back unless on page 1; going from 3 to 2 sets offset 16, and going to page 1
    ''' sets offset 0.
    ''' </summary>
    Private Sub PreviousPage_Click(sender As Object, e As EventArgs) Handles PreviousPage.Click
        Dim typedPage As Integer
        If Integer.TryParse(TotalPagesTB.Text, typedPage) Then mPageNumber = typedPage
        If mPageNumber > 1 Then
            mPageNumber = mPageNumber - 1
            If mPageNumber = 1 Then
                offset = 0
            Else
                offset = (mPageNumber - 1) * mLimit + 1
            End If
        Else
            Exit Sub
        End If
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' With 4 pages this sets page 4 and offset 46.
    ''' </summary>
    Private Sub LastPage_Click(sender As Object, e As EventArgs) Handles LastPage.Click
        mPageNumber = mTotalPages
        offset = (mPageNumber - 1) * mLimit + 1
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Every new search, filter change and reset goes through here, so each starts from offset 0.
    ''' </summary>
    Private Sub FirstPage_Click(sender As Object, e As EventArgs) Handles FirstPage.Click
        offset = 0
        mPageNumber = 1
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Sorting a bound grid changes which rows are selected, so the selection is set again here;
    ''' with at most one recorded row, only the row of the preview series stays selected.
    ''' </summary>
    Private Sub SeriesGridView_Sorted(sender As Object, e As EventArgs) Handles SeriesGridView.Sorted
        If mSelectedRows.Count <= 1 Then
            For Each row As DataGridViewRow In SeriesGridView.Rows  'After sorting, make sure the selected row is still selected (just one)
                If row.Cells(1).Value = mCurrentPreviewVariable Then
                    row.Selected = True
                Else
                    row.Selected = False
                End If
            Next
        Else
            For Each row As DataGridViewRow In SeriesGridView.Rows  'After sorting, make sure multiple selected rows are still selected
                If mSelectedRows.Contains(CStr(row.Cells(1).Value)) Then
                    row.Selected = True
                Else
                    row.Selected = False
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Starts a drag of the selected series: the parent turns the selection into bytes, which
    ''' travel in a memory stream under a named data format with a copy effect. A left button drags
    ''' the series, any other button drags them as a link.
    ''' </summary>
    Private Sub SeriesGridView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SeriesGridView.MouseMove
        If SeriesGridView.AllowMultiRowDrag Then
            Dim seriesList As New List(Of String)
            Dim dbcodes_ht As New Hashtable
            ' mds has a table only after the first non-empty result has been listed.
            Dim colCount As Integer = mds.Tables(0).Columns.Count

            Cursor = System.Windows.Forms.Cursors.WaitCursor
            System.Windows.Forms.Application.DoEvents()
            For Each SelRow As DataGridViewRow In SeriesGridView.SelectedRows
                Dim ht As New Hashtable
                For i As Integer = 1 To colCount - 1
                    Dim colName As String = SeriesGridView.Columns(i).Name
                    ht.Add(colName, SeriesGridView.Rows(SelRow.Index).Cells(i).Value)
                Next
                Dim seriesCode As String = CStr(SeriesGridView.Rows(SelRow.Index).Cells("SeriesCode").Value)
                Dim dbcode As String = mProviderInfo.provider_code & "__" & mDatasetInfo.dataset_code & "__" & seriesCode
                dbcodes_ht.Add(dbcode, ht)
            Next

            With mfrmParent
                If .PrepareCurrentSelection(dbcodes_ht) Then
                    Dim message As EViewsAllatia.MessageId
                    If e.Button = MouseButtons.Left Then
                        message = EViewsAllatia.MessageId.DragSelected
                    Else
                        message = EViewsAllatia.MessageId.DragSelectedAsLink
                    End If

                    Dim dropBytesArr As Object
                    dropBytesArr = .SendMessage(message, Nothing)
                    If Not (dropBytesArr Is Nothing) Then
                        Dim bytes As Byte() = CType(dropBytesArr, Byte())
                        Dim dataObj As New DataObject()
                        dataObj.SetData("EViewsAllatiaBrowserSelection", New System.IO.MemoryStream(bytes))
                        Call SeriesGridView.DoDragDrop(dataObj, DragDropEffects.Copy)
                    End If
                End If
            End With
        End If
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Cancels the grid's own error handling and shows the error context and message on the current
    ''' row; if that fails, for example with no current cell, the error appears in a message box.
    ''' </summary>
    Private Sub SeriesGridView_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles SeriesGridView.DataError
        Try
            Cursor = System.Windows.Forms.Cursors.WaitCursor

            e.Cancel = True
            SeriesGridView.Rows(SeriesGridView.CurrentCell.RowIndex). _
                ErrorText = e.Context.ToString() & ";" & e.Exception.Message
        Catch exc As Exception
            Cursor = Cursors.Default
            MessageBox.Show(exc.Message, Me.Text, MessageBoxButtons.OK, _
            MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' On Ctrl+left click, records the rows already selected and sets the flag that makes the next
    ''' preview call return at once.
    ''' </summary>
    Private Sub SeriesGridView_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles SeriesGridView.CellMouseDown
        With SeriesGridView
            Dim ht As DataGridView.HitTestInfo
            ht = .HitTest(e.X, e.Y)
            If e.Button = MouseButtons.Left AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                mbSkipSelectChange = True
                mSelectedRows.Clear()
                For Each dgvrSel As DataGridViewRow In SeriesGridView.SelectedRows
                    mSelectedRows.Add(dgvrSel, CStr(dgvrSel.Index))
                Next
            End If
        End With

    End Sub

    ''' <summary>
    ''' Gives the description cell a tooltip with the series name, found by code in the last parsed
    ''' result; codes not in that result get no tooltip.
    ''' </summary>
    Private Sub SeriesGridView_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles SeriesGridView.CellFormatting
        If SeriesGridView.Rows(e.RowIndex).Cells(1).Value IsNot Nothing Then
            Dim selected_series As jsonResponseReader.series_object = mseriesHT.Item(SeriesGridView.Rows(e.RowIndex).Cells(1).Value)
            Dim cell As DataGridViewCell = SeriesGridView.Rows(e.RowIndex).Cells(2)
            If selected_series IsNot Nothing Then
                cell.ToolTipText = clsUtil.SplitToolTip(selected_series.series_name)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Charts the series named by mCurrentPreviewVariable, or shows a note in place of the chart
    ''' when several rows are selected or when drawing fails.
    ''' </summary>
    Private Sub PreviewVariable()
        Dim series_ As New Object()
        Dim the_period As New Object()
        Dim the_value As New Object()
        Dim serieName As String = ""
        Dim dbcode As String = mProviderInfo.provider_code & "__" & mDatasetInfo.dataset_code & "__" & mCurrentPreviewVariable

        If mbSkipSelectChange Then  'Skip this if we are doing a multiselect
            mbSkipSelectChange = False
            Exit Sub
        End If

        If SeriesGridView.SelectedRows.Count > 1 Then   'only preview if we are doing single variable. 
            Chart1.Series.Clear()
            Chart1.Visible = False
            RichTextBox1.Visible = True
            RichTextBox1.Text = "No preview avaiable for multiple selections"
            Exit Sub
        End If

        ' ReadSeries fills the three objects passed by reference with the values and the periods;
        ' they are used as arrays through late binding below.
        Dim is_read As Boolean = jReader.ReadSeries(dbcode, the_value, series_, the_period, serieName)
        If is_read = True Then
            RichTextBox1.Visible = False
            Chart1.Visible = True
            Chart1.Series.Clear()

            Dim values As New List(Of Double)

            ' NaN values are left out only when working out the axis range; they are still passed
            ' to the chart below.
            For it As Double = 0 To series_.Length - 1
                If Not Double.IsNaN(series_(it)) Then
                    values.Add(series_(it))
                End If
            Next

            If values.Count > 0 Then
                Dim x As Long = CLng(Math.Ceiling(values.Max))
                Dim n As Long = CLng(Math.Floor(values.Min))
                ' The axis spans the data range rounded out to whole numbers, in about five steps.
                ' Values from 2.4 to 13.6 give 2 to 14 with an interval of CLng(12 / 5) = 2.
                Dim range As Long = CLng(CLng(x - n) / 5)

                Try
                With Chart1.ChartAreas(0)
                    .AxisY.Minimum = CDbl(n)
                    .AxisY.Maximum = CDbl(x)
                    .AxisY.Interval = CDbl(range)
                    ' A flat series would give equal minimum and maximum, so the axis is widened
                    ' by one with a step of 1: values all equal to 5 show from 5 to 6.
                    If n = x Then
                        .AxisY.Maximum = CDbl(x + 1)
                        .AxisY.Interval = 1
                    End If
                End With

                Dim s As New System.Windows.Forms.DataVisualization.Charting.Series
                s.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
                s.Name = mCurrentPreviewVariable
                Chart1.Series.Add(s)
                ' Points pair each period with its value by position, so the period and value
                ' arrays are read in step.
                For i As Integer = 0 To the_period.Length - 1
                    s.Points.AddXY(the_period(i), series_(i))
                Next
                Chart1.Series(0).IsVisibleInLegend = False
                Chart1.Invalidate()
                Catch ex As Exception ' Mono's chart is a stub without chart areas.
                    Chart1.Visible = False
                    RichTextBox1.Visible = True
                    RichTextBox1.Text = "No preview available: " & ex.Message
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Ctrl+A selects every visible row; after any key, such as an arrow that moves the current
    ''' cell, the current row becomes the preview series and Timer3 is enabled.
    ''' </summary>
    Private Sub SeriesGridView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SeriesGridView.KeyUp
        Dim row As DataGridViewRow
        If (Control.ModifierKeys And Keys.Control) = Keys.Control And e.KeyCode = Keys.A Then
            For Each row In SeriesGridView.Rows
                row.Selected = row.Visible
            Next row
            e.Handled = True
            e.SuppressKeyPress = True
        End If

        If SeriesGridView.CurrentCell IsNot Nothing AndAlso SeriesGridView.CurrentCell.RowIndex > -1 Then
            mCurrentPreviewVariable = SeriesGridView.Rows(SeriesGridView.CurrentCell.RowIndex).Cells(1).Value()
            Timer3.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Enter jumps to the typed page if it lies from 1 to mTotalPages, so typing 3 sets offset 31
    ''' and requeries; any other text resets the box and page number to 1 without a new query.
    ''' </summary>
    Private Sub TotalPagesTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TotalPagesTB.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            If IsNumeric(TotalPagesTB.Text) AndAlso (CInt(TotalPagesTB.Text) > 0 And CInt(TotalPagesTB.Text) <= mTotalPages) Then
                mPageNumber = CInt(TotalPagesTB.Text)
                If mPageNumber = 1 Then
                    offset = 0
                Else
                    offset = (mPageNumber - 1) * mLimit + 1
                End If
                Timer1.Enabled = True
            Else
                TotalPagesTB.Text = 1
                mPageNumber = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter in the search box runs the same search as the Find button, from page 1.
    ''' </summary>
    Private Sub SearchTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles SearchTB.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            mSearchText = SearchTB.Text
            FirstPage_Click(sender, e)
        End If

    End Sub
End Class
