' Lets the user pick a dataset from the server's list and hands it on to the next page. After the
' control loads, a one-shot timer fetches the datasets through the parser in mPrefs and fills a
' single-table DataSet. It then binds a filterable DataView over that table to the grid. Clicks
' and key presses store the selected row's namespace so that a re-sort can select it again, and
' the filter box rewrites the view's RowFilter. Choosing a row builds mSelectedDataSet, then
' NextPageSelect replaces this control in the parent with a batch page or a time-series page,
' depending on the namespace metadata.
Imports EViews


Public Class ucSearchDatasets
    Dim mPrefs As ObreNexPrefs
    Private mfrmParent As BrowseControl
    ''' <summary>
    ''' Holds at most one table, "DataSets", whose columns Namespace, Name and Description are grid
    ''' columns 0, 1 and 2.
    ''' </summary>
    Private mds As New DataSet
    Private mdv As DataView
    Delegate Sub SetProgressCallback(ByVal iPercent As Integer)
    Private mSelectedDataSet As ObreNexDataset
    Private BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Private mEntitiesList As List(Of String)
    Private mlookupFieldsHT As Hashtable
    Private mMetadataHT As Hashtable
    Private mVarsList As List(Of String)
    Const Filter As String = "Price"
    Private miDotCnt As Integer = 0

    Dim mbTaskFinished As Boolean = False

    ''' <summary>
    ''' Result of GetDatasets, kept so CellFormatting can find a row's full description for its
    ''' tooltip.
    ''' </summary>
    Dim mdatasetsHT As New Hashtable
    ''' <summary>
    ''' Namespace of the row last clicked or reached by keyboard; empty means nothing has been
    ''' chosen yet.
    ''' </summary>
    Dim mSelectedRowID As String

    Private mUrlBrowse As String
    ''' <summary>
    ''' Placeholder shown in gray in the filter box; TextChanged ignores text equal to it, so
    ''' showing it never filters.
    ''' </summary>
    Private grayedText As String = "Click here to enter text"

    Sub New(ByVal frmParent As UserControl, ByRef rPrefs As ObreNexPrefs)
        InitializeComponent()
        ' CType throws if the parent is not a BrowseControl, because later code adds and removes
        ' pages in its Controls.
        mfrmParent = CType(frmParent, BrowseControl)
        mPrefs = rPrefs
        mSelectedRowID = ""
    End Sub

    Private Sub ucSearchDatasets_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Size = mfrmParent.Size
        ' Loading is deferred to Timer1's first tick, so the control can finish Load before the
        ' server call is made.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the load runs only once.
        Timer1.Enabled = False
        Dim allatiaError As New ObreNexAPIError

        Dim garralinDT As New DataTable("DataSets")
        garralinDT.Columns.Add("Namespace")
        garralinDT.Columns.Add("Name")
        garralinDT.Columns.Add("Description")
        mdatasetsHT = mPrefs.parser.GetDatasets(allatiaError)
        For Each ds In mdatasetsHT
            Dim de As DictionaryEntry = ds
            Dim row As DataRow = garralinDT.NewRow
            Dim sns As ObreNexDataset = CType(de.Value, ObreNexDataset)
            row("Namespace") = sns.dsnamespace
            row("Name") = sns.dsname
            Dim strDesc = ""
            ' Only the first sentence is shown: "A. B" becomes "A..." and "Ends." also becomes
            ' "Ends..." because Split leaves an empty second part, while text without a period is
            ' kept whole.
            Dim strs = sns.dsdescription.Split(".")
            If strs.Count > 1 Then
                strDesc = strs(0) & "..."
            Else
                strDesc = strs(0)
            End If
            row("Description") = strDesc
            garralinDT.Rows.Add(row)
        Next

        ' The table is added only once, so a later tick would rebind the view to the first table
        ' rather than to the new rows.
        If mds.Tables.Count = 0 Then
            mds.Tables.Add(garralinDT)
        End If

        mdv = New DataView(mds.Tables(0))
        datasetsGridView.DataSource = mdv
        Dim defaultCellStyle As DataGridViewCellStyle = datasetsGridView.ColumnHeadersDefaultCellStyle

        ' Indices follow the column order added above: 0 Namespace, 1 Name, 2 Description.
        datasetsGridView.Columns(0).ReadOnly = True
        datasetsGridView.Columns(1).ReadOnly = True
        datasetsGridView.Columns(2).ReadOnly = True
        datasetsGridView.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        datasetsGridView.Columns(1).DefaultCellStyle.WrapMode = DataGridViewTriState.True
        datasetsGridView.Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.True
        datasetsGridView.Sort(datasetsGridView.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        datasetsGridView.ColumnHeadersHeight = 30
        datasetsGridView.DefaultCellStyle.SelectionBackColor = Color.LightGray
        datasetsGridView.DefaultCellStyle.SelectionForeColor = Color.Black
        datasetsGridView.DefaultCellStyle.Padding = New Padding(0, 5, 0, 0)

        SearchPanel.Visible = True

        filterTextBox.Visible = True
        filterTextBox.Text = grayedText
        filterTextBox.ForeColor = Color.Gray
        filterTextBox.Enabled = True

        ' The API key travels in the query string of this page, which BrowseLink opens in the
        ' default browser.
        mUrlBrowse = mPrefs.ServerURL & "/meta" & "?apikey=" & mPrefs.apiKey & "&format=HTML"

    End Sub


    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        mSelectedDataSet = New ObreNexDataset
        mSelectedDataSet.dsnamespace = datasetsGridView.CurrentRow.Cells(0).Value.ToString
        mSelectedDataSet.dsname = datasetsGridView.CurrentRow.Cells(1).Value.ToString
        mSelectedDataSet.dsdescription = datasetsGridView.CurrentRow.Cells(2).Value.ToString
        NextPageSelect()
    End Sub

    ''' <summary>
    ''' Same as btnNext, but also resets the progress counter and bar before leaving the page.
    ''' </summary>
    Private Sub datasetsGridView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles datasetsGridView.CellDoubleClick
        miDotCnt = 0
        UpdateStatusBarProgress(0)
        mSelectedDataSet = New ObreNexDataset
        mSelectedDataSet.dsnamespace = datasetsGridView.CurrentRow.Cells(0).Value.ToString
        mSelectedDataSet.dsname = datasetsGridView.CurrentRow.Cells(1).Value.ToString
        mSelectedDataSet.dsdescription = datasetsGridView.CurrentRow.Cells(2).Value.ToString
        NextPageSelect()
    End Sub

    Private Sub UpdateStatusBarProgress(ByVal iperc As Integer)
        ' Invoke sends the call back to the UI thread when it comes from another thread, because
        ' the progress bar may only be set on that thread.
        If StatusStrip1.InvokeRequired Then
            Dim d As New SetProgressCallback(AddressOf UpdateStatusBarProgress)
            StatusStrip1.Invoke(d, New Object() {iperc})
        Else
            Me.ToolStripProgressBar1.Value = iperc
        End If

    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs)
        UpdateStatusBarProgress(e.ProgressPercentage)
    End Sub

    Private Sub NextPageSelect()
        ' Removes the first batch or time-series page left by an earlier choice, so the parent
        ' never holds two of them.
        For Each ctl As Control In mfrmParent.Controls
            If TypeOf (ctl) Is ucSelectBatch OrElse TypeOf (ctl) Is ucSelectTimeSeries Then
                mfrmParent.Controls.Remove(ctl)
                ctl.Dispose()
                Exit For
            End If
        Next
        Me.Hide()

        ' A non-null dictionary under the key "Batch" leads to the batch page. A missing key gives
        ' Nothing from the Hashtable and leads to the time-series page. The call also refills
        ' mEntitiesList.
        If Not CType(GetNamespaceMetadata(mEntitiesList)("Batch"), Dictionary(Of String, String)) Is Nothing Then
            Dim batchControl As New ucSelectBatch(mfrmParent, mPrefs, mSelectedDataSet)
            batchControl.Size = Me.Size
            mfrmParent.Controls.Add(batchControl)
        Else
            Dim timeSeriesControl As New ucSelectTimeSeries(mfrmParent, mPrefs, mSelectedDataSet)
            timeSeriesControl.Size = Me.Size
            mfrmParent.Controls.Add(timeSeriesControl)
        End If
    End Sub


    ' Fills rEntitiesList with the names of the metadata items of type "entity"
    ' and returns the whole metadata hashtable of the selected namespace.
    Private Function GetNamespaceMetadata(ByRef rEntitiesList As List(Of String)) As Hashtable

        Dim allatiaError As New ObreNexAPIError
        Dim ns As String = mSelectedDataSet.dsnamespace
        ' A new list is created on every call, so earlier entities never carry over.
        rEntitiesList = New List(Of String)

        Dim mdatasetsHT As Hashtable
        mdatasetsHT = mPrefs.parser.GetNamespaceMetadata(ns, allatiaError)
        For Each ds In mdatasetsHT
            Dim de As DictionaryEntry = ds
            Dim dict As Dictionary(Of String, String) = CType(de.Value, Dictionary(Of String, String))
            Dim dsName As String = dict.Item("name")
            ' Matching ignores case: "entity", "Entity" and "ENTITY" all count.
            If dict.Item("type").ToUpper.Equals("ENTITY") Then
                rEntitiesList.Add(dsName)
            End If

        Next
        Return mdatasetsHT
    End Function

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        miDotCnt += 1

        If mbTaskFinished = False Then
            ' Makes the reported percentage cycle from 10 to 100: when the count reaches 11, it
            ' returns to 1, which reports 10.
            If miDotCnt * 10 > 100 Then
                miDotCnt = 1
            End If
            BackgroundWorker1.ReportProgress(miDotCnt * 10)
        End If

    End Sub

    Private Sub datasetsGridView_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles datasetsGridView.CellFormatting
        If Not datasetsGridView.Rows(e.RowIndex).Cells(0).Value Is Nothing Then
            ' Looks the row up by its Namespace value; when no dataset matches, the cell keeps its
            ' current tooltip.
            Dim ds As ObreNexDataset = mdatasetsHT(datasetsGridView.Rows(e.RowIndex).Cells(0).Value)
            Dim cell As DataGridViewCell = datasetsGridView.Rows(e.RowIndex).Cells(2)
            If Not ds Is Nothing Then
                cell.ToolTipText = clsUtil.SplitToolTip(ds.dsdescription)
            End If
        End If
    End Sub

    Private Sub datasetsGridView_Sorted(sender As Object, e As EventArgs) Handles datasetsGridView.Sorted
        ' Re-selects every row whose namespace equals the stored one, since sorting leaves the old
        ' selection on a different row.
        If mSelectedRowID.Length > 0 Then
            For Each row As DataGridViewRow In datasetsGridView.Rows
                If row.Cells(0).Value = mSelectedRowID Then
                    row.Selected = True
                End If
            Next
        End If
    End Sub

    Private Sub datasetsGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles datasetsGridView.KeyUp
        If datasetsGridView.CurrentRow IsNot Nothing Then
            Dim index As Integer
            index = Me.datasetsGridView.CurrentCell.RowIndex
            ' A row index of -1 is the header row, so a header click does not change the stored
            ' namespace.
            If index <> -1 Then
                If datasetsGridView.Rows(index).Cells(0).Value IsNot DBNull.Value Then mSelectedRowID = datasetsGridView.Rows(index).Cells(0).Value
            End If
        End If
    End Sub
    Private Sub datasetsGridView_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles datasetsGridView.CellClick
        If datasetsGridView.CurrentRow IsNot Nothing Then
            Dim index As Integer
            index = e.RowIndex
            If index <> -1 Then
                If datasetsGridView.Rows(index).Cells(0).Value IsNot DBNull.Value Then mSelectedRowID = datasetsGridView.Rows(index).Cells(0).Value
            End If
        End If
    End Sub

    Private Sub BrowseLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseLink.LinkClicked
        BrowseLink.LinkVisited = True
        System.Diagnostics.Process.Start(mUrlBrowse)
    End Sub

    Private Sub filterTextBox_TextChanged(sender As Object, e As EventArgs) Handles filterTextBox.TextChanged
        If Not filterTextBox.Text.Equals(grayedText) Then
            ' Guards against typing before Timer1 has built the table and the view.
            If mds.Tables.Count > 0 Then
                ' Empty text clears the filter, so every row shows again.
                If Not filterTextBox.Text.Equals(grayedText) AndAlso filterTextBox.TextLength > 0 Then
                    ' The same escaped text is searched for in all three columns, so a row shows
                    ' if any column contains it, e.g. "50%" becomes '%50[%]%'.
                    Dim searchfilter As String = String.Format("Namespace like '%{0}%' Or Name like '%{0}%' Or Description like '%{0}%'", EscapeFilterText(filterTextBox.Text))
                    mdv.RowFilter = searchfilter
                Else
                    mdv.RowFilter = ""
                End If

                datasetsGridView.DataSource = mdv
            End If
        End If

    End Sub

    ' Escapes quotes and LIKE wildcards so the typed text is matched literally.
    Private Function EscapeFilterText(ByVal text As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In text
            ' Brackets make each of these characters a literal in a LIKE pattern, e.g. "*" becomes
            ' "[*]".
            If c = "["c OrElse c = "]"c OrElse c = "*"c OrElse c = "%"c Then
                sb.Append("[").Append(c).Append("]")
            ElseIf c = "'"c Then
                ' A doubled quote keeps the text inside the quoted filter string, e.g. "O'Neil"
                ' becomes "O''Neil".
                sb.Append("''")
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString
    End Function

    Private Sub filterTextBox_Click(sender As Object, e As EventArgs) Handles filterTextBox.Click
        ' Only acts while the gray placeholder is shown, so a click on real typed text leaves it
        ' alone.
        If filterTextBox.ForeColor = Color.Gray Then
            grayedText = filterTextBox.Text
            ' Clearing the text fires TextChanged, which sets an empty RowFilter and shows all
            ' rows.
            filterTextBox.Text = ""
            filterTextBox.ForeColor = Color.Black
        End If
    End Sub
End Class
