' Lists DBnomics datasets in a paged grid, either as the results of a free-text search across
' providers or as the datasets of one provider, and opens a series view for the chosen row. An
' empty search text selects provider mode; this choice fixes the table's columns (two or three)
' and which reader calls load each page. Load builds the table and starts one of two timers that
' fetch the first page. The paging controls compute an offset, and CreateNextPageView refetches
' and refills the same table in place. The table, its view, offset, page number, page count and
' total are shared by all these handlers, and the grid's column positions depend on the mode.
Imports System.Data
Imports System.Text

Public Class ucSearchDatasets

    Public mPrefs As DBNomicsPrefs
    Dim mfrmParent As BrowseControl
    Public jReader As jsonResponseReader

    ''' <summary>
    ''' Page size used in all page-count and offset arithmetic; the reader calls are never passed
    ''' it.
    ''' </summary>
    Dim mLimit As Integer = 10
    Dim mTotalPages As Integer = 1
    Dim mPageNumber As Integer = 1
    ''' <summary>
    ''' Zero on page 1; on later pages it is the 1-based index of the page's first row, for example
    ''' 11 for page 2.
    ''' </summary>
    Dim offset As Integer = 0
    Dim totalFound As Integer = 0
    Dim mbSkipCheckChange As Boolean
    Dim mSearchText As String

    ''' <summary>
    ''' Holds dt once its first page is filled; later pages clear and refill that same table, so mdv
    ''' stays bound to it.
    ''' </summary>
    Dim mds As New System.Data.DataSet
    Dim mdv As System.Data.DataView
    Dim dt As System.Data.DataTable

    Dim mProviderInfo As provider_object
    ''' <summary>
    ''' Value of the second cell of the last clicked or keyed row, used to reselect it after a sort.
    ''' </summary>
    Dim mSelectedRowID As String


    Sub New(frmParent As UserControl, ByRef rPrefs As DBNomicsPrefs, vSearchText As String,
            Optional ByRef rProviderInfo As provider_object = Nothing)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        mfrmParent = frmParent
        ' Provider mode (empty vSearchText) needs rProviderInfo, because Load and every page fetch
        ' read its provider_code.
        mPrefs = rPrefs
        jReader = mPrefs.parser
        mbSkipCheckChange = False
        mSearchText = vSearchText
        mProviderInfo = rProviderInfo
        mSelectedRowID = ""
    End Sub

    Private Sub ucSearchDatasets_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' A TextBox ignores Height while AutoSize is on, so it is turned off first.
        filterTextBox.AutoSize = False
        filterTextBox.Height = 20 ' select your height

        Me.Size = mfrmParent.Size
        Me.Text = "Search DBnomics"

        dt = New System.Data.DataTable("Datasets")
        ' Only search results carry a Provider column, so the grid has three columns in search
        ' mode and two in provider mode; later code picks cells by position on this basis.
        If mSearchText.Length > 0 Then
            dt.Columns.Add("Provider")
        End If

        dt.Columns.Add("Dataset")
        dt.Columns.Add("Description")

        ' The first fetch runs on a timer tick, not here; each tick handler disables its timer
        ' first, so the fetch happens once.
        If mSearchText.Length = 0 Then
            CrumbLabel.Text = mProviderInfo.provider_code + " - " + mProviderInfo.provider_name
            Timer2.Enabled = True
        Else
            CrumbLabel.Text = "Searched for: " + mSearchText.ToUpper
            Timer1.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Resizes the first ucSearchSeries found in the parent to the parent's size, not this control.
    ''' </summary>
    Private Sub ucSearchDatasets_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        If Me.mfrmParent IsNot Nothing Then


            For Each ctl As Object In Me.mfrmParent.Controls

                If TypeOf ctl Is ucSearchSeries Then
                    ctl.Size = Me.mfrmParent.Size
                    Exit Sub
                End If

            Next

        End If


    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False

        ' offset is still 0 here, so this loads the first page of search results.
        Dim providerDatasetsResponse As String = jReader.SearchDBNomics(mSearchText, offset)
        Dim HT As Hashtable = jReader.ParseSearchResponse(providerDatasetsResponse, totalFound)

        If HT.Count > 0 Then
            ' Rounds the page count up: 25 found gives 25 \ 10 = 2 plus 1 = 3 pages, while 30
            ' found gives exactly 3.
            If totalFound Mod mLimit > 0 Then
                mTotalPages = (totalFound \ mLimit) + 1
                TotalPagesTB.Text = "1"
                TotalPagesLbl.Text = "(Total pages: " & mTotalPages & ")"
            Else
                mTotalPages = totalFound \ mLimit
                TotalPagesTB.Text = "1"
                TotalPagesLbl.Text = "(Total pages: " & mTotalPages & ")"
            End If

            NextPage.Enabled = True
            FirstPage.Enabled = True
            PreviousPage.Enabled = True
            LastPage.Enabled = True

            TotalFoundLabel.Text = totalFound & " datasets found"
            FillSearchResultsTable(HT)

        End If


    End Sub

    ''' <summary>
    ''' Search results arrive keyed by a provider object whose key property is resolved at run time,
    ''' since it is declared Object; each value is a list of dataset code and name pairs, and each
    ''' pair becomes one row.
    ''' </summary>
    Private Sub FillSearchResultsTable(resultsHT As Hashtable)

        ' Clearing rather than replacing dt keeps mds and mdv pointing at the same table across
        ' pages.
        dt.Clear()

        If resultsHT.Count > 0 Then

            Dim pairs As IDictionaryEnumerator = resultsHT.GetEnumerator()

            While (pairs.MoveNext())

                Dim kvp As DictionaryEntry = pairs.Current
                Dim ds As List(Of KeyValuePair(Of String, String)) = kvp.Value
                Dim provider_info As Object = kvp.Key

                For Each dsEntry As KeyValuePair(Of String, String) In ds
                    Dim nRow As DataRow = dt.NewRow
                    nRow.Item("Provider") = provider_info.key.ToString
                    nRow.Item("Dataset") = dsEntry.Key.ToString
                    nRow.Item("Description") = dsEntry.Value.ToString
                    dt.Rows.Add(nRow)
                Next

            End While

            ' The table is added to the DataSet only on the first fill; later fills reuse it and
            ' mdv.
            If mds.Tables.Count = 0 Then
                mds.Tables.Add(dt)
                mdv = New DataView(mds.Tables(0))
            End If

            ResultsGridView.DataSource = mdv
            ResultsGridView.Columns(0).ReadOnly = True
            ResultsGridView.Columns(1).ReadOnly = True
            ResultsGridView.Columns(2).ReadOnly = True
            ResultsGridView.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ResultsGridView.Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            ' Column 0 is Provider here, so rows are ordered by provider regardless of the
            ' Hashtable's enumeration order.
            ResultsGridView.Sort(ResultsGridView.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
            ResultsGridView.ColumnHeadersHeight = 30

            ResultsGridView.DefaultCellStyle.SelectionBackColor = Color.LightGray
            ResultsGridView.DefaultCellStyle.SelectionForeColor = Color.Black
            ResultsGridView.DefaultCellStyle.Padding = New Padding(0, 5, 0, 0)

            ' The Count check above protects this call, which needs at least one row.
            ResultsGridView.Rows(0).Selected = True

        End If

        ' Range label: with 25 found, page 2 (offset 11) shows "11 to 20" and page 3 (offset 21)
        ' shows "21 to 25", because 30 is not below 25; page 1 shows 1 to Min(10, total).
        If offset > 0 Then

            If (mPageNumber * mLimit) < totalFound Then

                SelectionsLabel.Text = "Showing results: " & offset & " to " & (mPageNumber * mLimit)

            Else

                SelectionsLabel.Text = "Showing results: " & offset & " to " & totalFound

            End If
        Else
            SelectionsLabel.Text = "Showing results: " & offset + 1 & " to " & Math.Min(mLimit, totalFound)
        End If


    End Sub


    ''' <summary>
    ''' Provider-mode counterpart of FillSearchResultsTable: values are dataset objects, keys go
    ''' unused, and only Dataset and Description are filled.
    ''' </summary>
    Private Sub FillResultsTable(resultsHT As Hashtable)

        dt.Clear()

        If resultsHT.Count > 0 Then

            Dim pairs As IDictionaryEnumerator = resultsHT.GetEnumerator()

            While (pairs.MoveNext())

                Dim kvp As DictionaryEntry = pairs.Current

                Dim result_object As dataset_object = kvp.Value
                Dim nRow As DataRow = dt.NewRow
                nRow.Item("Dataset") = result_object.dataset_code
                nRow.Item("Description") = result_object.dataset_name
                dt.Rows.Add(nRow)

            End While

            If mds.Tables.Count = 0 Then
                mds.Tables.Add(dt)
                mdv = New DataView(mds.Tables(0))
            End If

            ResultsGridView.DataSource = mdv
            ResultsGridView.Columns(0).ReadOnly = True
            ResultsGridView.Columns(1).ReadOnly = True
            ResultsGridView.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ResultsGridView.Columns(1).DefaultCellStyle.WrapMode = DataGridViewTriState.True

            ' Column 0 is Dataset in provider mode, so rows sort by dataset code.
            ResultsGridView.Sort(ResultsGridView.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
            ResultsGridView.ColumnHeadersHeight = 30

            ResultsGridView.DefaultCellStyle.SelectionBackColor = Color.LightGray
            ResultsGridView.DefaultCellStyle.SelectionForeColor = Color.Black
            ResultsGridView.DefaultCellStyle.Padding = New Padding(0, 5, 0, 0)

            ResultsGridView.Rows(0).Selected = True

            'TotalPagesLbl
            If totalFound Mod mLimit > 0 Then
                mTotalPages = (totalFound \ mLimit) + 1
                TotalPagesTB.Text = "1"
                TotalPagesLbl.Text = "(Total pages: " & mTotalPages & ")"
            Else
                mTotalPages = totalFound \ mLimit
                TotalPagesTB.Text = "1"
                TotalPagesLbl.Text = "(Total pages: " & mTotalPages & ")"
            End If

            NextPage.Enabled = True
            FirstPage.Enabled = True
            PreviousPage.Enabled = True
            LastPage.Enabled = True

            If offset > 0 Then

                If (mPageNumber * mLimit) < totalFound Then

                    SelectionsLabel.Text = "Showing results: " & offset & " to " & (mPageNumber * mLimit)

                Else

                    SelectionsLabel.Text = "Showing results: " & offset & " to " & totalFound

                End If
            Else
                SelectionsLabel.Text = "Showing results: " & offset + 1 & " to " & Math.Min(mLimit, totalFound)
            End If

        End If


    End Sub

    ''' <summary>
    ''' Returns to the first ucDBNomicsMain in the parent by hiding this control and showing that
    ''' one.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click

        Me.Hide()
        For Each ctl As Control In mfrmParent.Controls
            If TypeOf ctl Is ucDBNomicsMain Then
                ctl.Show()
                Exit For
            End If
        Next

    End Sub


    Private Sub NextPage_Click(sender As Object, e As EventArgs) Handles NextPage.Click

        Dim typedPage As Integer
        ' TotalPagesTB holds the current page number, so a typed value becomes the starting page
        ' for the move.
        If Integer.TryParse(TotalPagesTB.Text, typedPage) Then mPageNumber = typedPage

        If mPageNumber < mTotalPages Then

            ' From page 1 this gives offset 11 and page 2; CreateNextPageView turns 11 into a
            ' zero-based request of 10.
            offset = (mPageNumber * mLimit) + 1
            mPageNumber = mPageNumber + 1

            CreateNextPageView(offset)

        End If

    End Sub

    Private Sub LastPage_Click(sender As Object, e As EventArgs) Handles LastPage.Click
        mPageNumber = mTotalPages
        ' With 3 pages: (3 - 1) * 10 + 1 = 21, fetched from zero-based 20.
        offset = ((mPageNumber - 1) * mLimit) + 1
        CreateNextPageView(offset)
    End Sub

    Private Sub PreviousPage_Click(sender As Object, e As EventArgs) Handles PreviousPage.Click

        Dim typedPage As Integer
        If Integer.TryParse(TotalPagesTB.Text, typedPage) Then mPageNumber = typedPage

        If mPageNumber > 1 Then

            mPageNumber = mPageNumber - 1

            ' Page 1 uses offset 0 instead of 1, matching the first-page case that
            ' CreateNextPageView passes through unchanged.
            If mPageNumber = 1 Then

                offset = 0

            Else

                offset = ((mPageNumber - 1) * mLimit) + 1

            End If


            CreateNextPageView(offset)

        End If


    End Sub

    Private Sub FirstPage_Click(sender As Object, e As EventArgs) Handles FirstPage.Click


        offset = 0
        mPageNumber = 1
        CreateNextPageView(offset)


    End Sub

    ''' <summary>
    ''' The parameter shadows the offset field. A positive 1-based offset becomes zero-based for the
    ''' reader (11 becomes 10), and 0 stays 0. In search or provider mode the page is refetched, and
    ''' a response with no entries leaves the grid as it was.
    ''' </summary>
    Private Sub CreateNextPageView(offset As Integer)

        Dim nextPageOffset As Integer = offset

        If offset > 0 Then
            nextPageOffset = nextPageOffset - 1
        End If

        If mSearchText.Length > 0 Then

            Dim providerDatasetsResponse As String = jReader.SearchDBNomics(mSearchText, nextPageOffset)
            Dim HT As Hashtable = jReader.ParseSearchResponse(providerDatasetsResponse, totalFound)

            If HT.Count > 0 Then
                FillSearchResultsTable(HT)
            End If
        Else

            Dim provider_code As String = mProviderInfo.provider_code

            Dim provDatasets As String = jReader.GetDatasets(provider_code, nextPageOffset)

            Dim datasetsHT As Hashtable = jReader.ParseDataSetsResponse(provDatasets, totalFound)
            If datasetsHT.Count > 0 Then
                FillResultsTable(datasetsHT)
            End If

        End If

        ' Integer page number converted implicitly to text; this overrides the "1" that
        ' FillResultsTable writes.
        TotalPagesTB.Text = mPageNumber
        TotalPagesLbl.Text = "(Total pages: " & mTotalPages & ")"

    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        Timer2.Enabled = False
        Dim providerDatasetsResponse As String = jReader.GetDatasets(mProviderInfo.provider_code, offset)

        Dim HT As Hashtable = jReader.ParseDataSetsResponse(providerDatasetsResponse, totalFound)
        TotalFoundLabel.Text = totalFound & " datasets found"
        ' No Count check is needed here because FillResultsTable does its own.
        FillResultsTable(HT)

    End Sub


    ''' <summary>
    ''' Opens the series view for the selected row; nothing happens if no cell is selected.
    ''' </summary>
    Private Sub NextPageSelect()


        Dim selectedSeries As New List(Of String)

        If ResultsGridView.SelectedCells.Count = 0 Then Exit Sub

        ' Any existing ucSearchSeries is removed and disposed first, so the parent holds at most
        ' one.
        For Each ctl As Control In mfrmParent.Controls
            If TypeOf ctl Is ucSearchSeries Then
                Dim fSearchSeries As ucSearchSeries = ctl

                mfrmParent.Controls.Remove(ctl)
                ctl.Dispose()
                Exit For
            End If
        Next

        Dim fProviderInfo As New provider_object
        Dim fDatasetInfo As New dataset_object

        ' In search mode the first three selected cells give provider code, dataset code and name;
        ' in provider mode the provider comes from mProviderInfo and two cells give code and name.
        If mSearchText.Length > 0 Then

            Dim providerCode As String = ResultsGridView.SelectedCells.Item(0).Value.ToString
            Dim datasetCode As String = ResultsGridView.SelectedCells.Item(1).Value.ToString
            fProviderInfo.provider_code = providerCode
            fDatasetInfo.dataset_code = datasetCode
            fDatasetInfo.dataset_name = ResultsGridView.SelectedCells.Item(2).Value.ToString
        Else

            fProviderInfo = mProviderInfo
            Dim datasetCode As String = ResultsGridView.SelectedCells.Item(0).Value.ToString
            fDatasetInfo.dataset_code = datasetCode
            fDatasetInfo.dataset_name = ResultsGridView.SelectedCells.Item(1).Value.ToString

        End If

        ' This control is only hidden, not disposed, so btnBack on the series view can bring it
        ' back with its page state intact.
        Me.Hide()
        Dim ucSS As New ucSearchSeries(mfrmParent, mPrefs, fProviderInfo, fDatasetInfo, mSearchText)

        mfrmParent.Controls.Add(ucSS)


    End Sub

    Private Sub btnNext_Click_1(sender As Object, e As EventArgs) Handles btnNext.Click
        NextPageSelect()
    End Sub

    ''' <summary>
    ''' Sorting moves rows, so each row whose second cell equals the stored value is selected again;
    ''' other selections are left alone.
    ''' </summary>
    Private Sub ResultsGridView_Sorted(sender As Object, e As EventArgs) Handles ResultsGridView.Sorted
        If mSelectedRowID.Length > 0 Then
            For Each row As DataGridViewRow In ResultsGridView.Rows
                If row.Cells(1).Value.Equals(mSelectedRowID) Then
                    row.Selected = True
                End If
            Next
        End If
    End Sub

    Private Sub ResultsGridView_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles ResultsGridView.CellClick
        Dim aSelectedRow As DataGridViewRow = ResultsGridView.CurrentRow

        If aSelectedRow IsNot Nothing Then

            Dim currentRow As Integer = e.RowIndex

            ' A header click reports row -1, which is skipped.
            If currentRow <> -1 Then
                If ResultsGridView.Rows(currentRow).Cells(1).Value IsNot DBNull.Value Then
                    mSelectedRowID = ResultsGridView.Rows(currentRow).Cells(1).Value
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Keeps the stored selection in step when the current row is moved with the keyboard instead
    ''' of the mouse.
    ''' </summary>
    Private Sub ResultsGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles ResultsGridView.KeyUp
        If ResultsGridView.CurrentRow IsNot Nothing Then
            Dim currentRowIndex As Integer = ResultsGridView.CurrentCell.RowIndex
            If currentRowIndex <> -1 Then
                If ResultsGridView.Rows(currentRowIndex).Cells(1).Value IsNot DBNull.Value Then
                    mSelectedRowID = ResultsGridView.Rows(currentRowIndex).Cells(1).Value
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Wired to CellContentDoubleClick, so it fires only for a double-click on a cell's content and
    ''' then acts like btnNext.
    ''' </summary>
    Private Sub ResultsGridView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles ResultsGridView.CellContentDoubleClick
        NextPageSelect()
    End Sub

    Private Sub ResultsGridView_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles ResultsGridView.CellFormatting

        ' The column is found by name because its index is 1 or 2 depending on the mode.
        If e.ColumnIndex = ResultsGridView.Columns("Description").Index And e.Value IsNot Nothing Then

            Dim cell As DataGridViewCell = ResultsGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)
            Dim dcValue As String = ResultsGridView.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            cell.ToolTipText = clsUtil.SplitToolTip(dcValue)

        End If

    End Sub

    Private Sub BrowseLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseLink.LinkClicked

        BrowseLink.LinkVisited = True
        If mProviderInfo IsNot Nothing Then
            System.Diagnostics.Process.Start("https://db.nomics.world/" + mProviderInfo.provider_code)
        End If

    End Sub

    ''' <summary>
    ''' Makes text literal inside a DataView LIKE pattern: wildcards and brackets are wrapped in
    ''' brackets and quotes doubled, so "50%" becomes "50[%]" and "O'Neil" becomes "O''Neil".
    ''' </summary>
    Private Function EscapeLikeValue(value As String) As String
        Dim sb As New StringBuilder()
        For Each c As Char In value
            Select Case c
                Case "["c, "]"c, "*"c, "%"c
                    sb.Append("[").Append(c).Append("]")
                Case "'"c
                    sb.Append("''")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Filters only the rows of the current page, through a new view; a page change rebinds the
    ''' grid to mdv, which shows the refilled table unfiltered until the text changes again.
    ''' </summary>
    Private Sub filterTextBox_TextChanged(sender As Object, e As EventArgs) Handles filterTextBox.TextChanged

        If mds.Tables.Count > 0 Then

            Dim dv As DataView = New DataView(mds.Tables.Item(0))

            If filterTextBox.TextLength > 0 Then

                Dim filterText As String = ""
                Dim safeText As String = EscapeLikeValue(filterTextBox.Text)
                ' The grid's column count stands in for the mode and picks which columns the
                ' expression may name.
                If ResultsGridView.Columns.Count = 3 Then

                    filterText = String.Format("Provider like '%{0}%'  Or Dataset like '%{0}%' Or Description like '%{0}%'", safeText)
                ElseIf ResultsGridView.Columns.Count = 2 Then
                    filterText = String.Format("Dataset like '%{0}%' Or Description like '%{0}%'", safeText)

                End If
                dv.RowFilter = filterText

            End If

            ' Empty text binds a view with no RowFilter, which shows every row again.
            ResultsGridView.DataSource = dv

        End If

    End Sub

    Private Sub TotalPagesTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TotalPagesTB.KeyPress

        ' Enter jumps to the typed page if it is between 1 and mTotalPages, using the same offset
        ' rule as the buttons.
        If e.KeyChar = Chr(13) Then

            Dim enteredPage As Integer
            If Integer.TryParse(TotalPagesTB.Text, enteredPage) AndAlso (enteredPage > 0 And enteredPage <= mTotalPages) Then

                mPageNumber = enteredPage
                If mPageNumber = 1 Then

                    offset = 0

                Else

                    offset = ((mPageNumber - 1) * mLimit) + 1

                End If

                CreateNextPageView(offset)

            Else

                ' Bad input resets the box and page number to 1 but does not reload, so the grid
                ' keeps showing the previous page.
                TotalPagesTB.Text = 1
                mPageNumber = 1

            End If
        End If


    End Sub
End Class
