' Lists the variables of one entity batch in a grid and lets the user preview, filter, copy, open
' or drag them as series. On load, the metadata and variable fetches run on a background worker
' while the UI thread pumps messages. FillDataGrid then flattens the result into a DataTable that
' is bound through a DataView. Cell clicks, key releases and the end of FillDataGrid record a
' preview variable and arm Timer1, whose tick calls PreviewVariable to read and chart that series.
' Selection actions build a Hashtable keyed by namespace__entity__identifier__batch__name and pass
' it to the parent BrowseControl, which must accept it before any message is sent.
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports EViewsAllatia

Public Class ucSelectVariables
    Private mPrefs As ObreNexPrefs
    Private mfrmParent As BrowseControl
    Private mDataSetInfo As ObreNexDataset
    Private mBatchId As String
    Private mIdentifier As String
    Private mCurrentEntity As String
    ''' <summary>
    ''' Maps each variable name to a Hashtable whose entries hold lists of lookup names. It is set
    ''' to Nothing when the worker fails, and FillDataGrid then returns without building the grid.
    ''' </summary>
    Private mVarsList As New Dictionary(Of String, Hashtable)
    ''' <summary>
    ''' Per-variable metadata, read in FillDataGrid as a Dictionary(Of String, String) with optional
    ''' "type" and "description" keys.
    ''' </summary>
    Private mEntityMetaHT As Hashtable
    Private mlookupFieldsHT As Hashtable
    Private BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Grows by one on each pass of the wait loop in Load and is passed as the progress increment,
    ''' so the bar advances faster the longer the fetch takes.
    ''' </summary>
    Private miDotCnt As Integer = 0
    ''' <summary>
    ''' Holds the entity's table. The view, the filter and the selection code all read Tables(0).
    ''' </summary>
    Private mds As New DataSet("Series")
    Private mdv As DataView
    Public Delegate Sub SetProgressCallback(ByVal iPercent As Integer)
    Private mbSkipCheckChange As Boolean
    ''' <summary>
    ''' Name and type of the variable to preview. They are set by FillDataGrid, cell clicks and key
    ''' releases, and read by PreviewVariable when Timer1 fires.
    ''' </summary>
    Private mCurrentPreviewVariable As String = ""
    Private mCurrentPreviewVariableType As String = ""
    ''' <summary>
    ''' Starts as the entity's latest HTML page and is replaced by the series URL after each
    ''' successful preview. Both link handlers open it.
    ''' </summary>
    Private mUrlBrowse As String
    Private mSelectedCheckedRows As New Collection
    ''' <summary>
    ''' Names of the selected rows, recorded on Ctrl+click and key release, so that Sorted can
    ''' restore a multi-row selection.
    ''' </summary>
    Private mSelectedVariables As New List(Of String)
    Public Property AllowMultiRowDrag As Boolean = True
    ''' <summary>
    ''' Set by a Ctrl+left click so that the next PreviewVariable call only clears the flag and
    ''' returns, leaving the current preview in place.
    ''' </summary>
    Private mbSkipSelectChange As Boolean
    ''' <summary>
    ''' Placeholder text for the filter box; filterResults ignores the box while it shows exactly
    ''' this text.
    ''' </summary>
    Private grayedText As String = "Click here enter text"
    ''' <summary>
    ''' Only stores its arguments and builds the initial browse URL. All fetching waits until Load,
    ''' and the chart stays hidden until a preview draws it.
    ''' </summary>
    Public Sub New(ByVal frmParent As UserControl, ByRef rPrefs As ObreNexPrefs, ByRef datasetObject As ObreNexDataset, ByVal vEntity As String, ByVal vBatchId As String, ByVal vIdentifier As String)

        ' This call is required by the designer.
        InitializeComponent()

        ToolStripProgressBar1.Visible = False
        Chart1.Visible = False
        Chart1.Series.Clear() 'clear old series


        mfrmParent = frmParent
        mPrefs = rPrefs
        mDataSetInfo = datasetObject
        mBatchId = vBatchId
        mIdentifier = vIdentifier
        mCurrentEntity = vEntity
        mUrlBrowse = mPrefs.ServerURL & "/" & mDataSetInfo.dsnamespace & "/" & mCurrentEntity & "/latest?format=HTML&apikey=" & mPrefs.apiKey

    End Sub

    ''' <summary>
    ''' Sizes the control to its parent, starts the fetch on the worker, and spins a DoEvents loop
    ''' until the worker is no longer busy. The grid is therefore filled before Load returns, while
    ''' the UI keeps handling messages.
    ''' </summary>
    Private Sub ucSelectVariables_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.Size = mfrmParent.Size
        mbSkipSelectChange = False

        ' Set BackgroundWorker1.
        BackgroundWorker1 = New System.ComponentModel.BackgroundWorker
        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.WorkerSupportsCancellation = True

        ' Tell BackgroundWorker1 the function that performs its work.
        AddHandler BackgroundWorker1.DoWork, AddressOf BackgroundWorker1_DoWork

        ' Tell BackgroundWorker1 the function that runs when it finishes.
        AddHandler BackgroundWorker1.RunWorkerCompleted, AddressOf BackgroundWorker1_RunWorkerCompleted
        AddHandler BackgroundWorker1.ProgressChanged, AddressOf BackgroundWorker1_ProgressChanged

        ToolStripProgressBar1.Visible = True
        Me.Cursor = Cursors.WaitCursor

        ' Start the main process.
        BackgroundWorker1.RunWorkerAsync()

        ' Run until BackgroundWorker1 finishes.
        Do While BackgroundWorker1.IsBusy
            UpdateStatusBarProgress(miDotCnt)
            System.Windows.Forms.Application.DoEvents()
            miDotCnt += 1
        Loop

        ' FillDataGrid exits early when mVarsList is Nothing, so a failed fetch leaves the grid
        ' empty.
        FillDataGrid()
        ToolStripProgressBar1.Value = 0
        Me.Cursor = Cursors.Default
        ToolStripProgressBar1.Visible = False

        ' Selects and scrolls to the row matching the preview variable picked in FillDataGrid.
        ' Cells("Name") relies on the column name given to the bound DataTable.
        For Each row As DataGridViewRow In VariablesDataGridView.Rows()
            If row.Cells("Name").Value.Equals(mCurrentPreviewVariable) Then
                VariablesDataGridView.Rows(row.Index).Cells(0).Selected = True
                VariablesDataGridView.FirstDisplayedScrollingRowIndex = row.Index
                Exit For
            End If
        Next
        Me.StatusLabel.Text = mDataSetInfo.dsnamespace & " / " & mCurrentEntity & " / timeseries " & mIdentifier & " " & mBatchId
    End Sub
    ''' <summary>
    ''' Can be called from any thread. Off the UI thread it re-invokes itself on the status strip's
    ''' thread through the delegate, with the same increment.
    ''' </summary>
    Private Sub UpdateStatusBarProgress(ByVal iperc As Integer)
        If Me.StatusStrip1.InvokeRequired Then
            ' Sure, call to UI thread via delegate.
            Dim d As New SetProgressCallback(AddressOf UpdateStatusBarProgress)
            Me.StatusStrip1.Invoke(d, New Object() {iperc})
        Else
            ' Safe to update UI because I'm on UI thread.
            Me.ToolStripProgressBar1.Increment(iperc)
        End If
    End Sub
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Me.UpdateStatusBarProgress(e.ProgressPercentage)
    End Sub
    ''' <summary>
    ''' Runs off the UI thread and only fills fields that Load reads after the loop. The identifier
    ''' must have the form key=value, for example "id=42" giving "id" and "42". Without an "=",
    ''' tokenval(1) throws, and the exception reaches RunWorkerCompleted through e.Error.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim vApiError As New ObreNexAPIError
        mlookupFieldsHT = New Hashtable
        Dim tokenval() As String = mIdentifier.Split("="c)

        mEntityMetaHT = mPrefs.parser.GetEntityMetadata(mDataSetInfo.dsnamespace, mCurrentEntity, vApiError, mlookupFieldsHT)
        mVarsList = mPrefs.parser.GetLatestVariables(mDataSetInfo.dsnamespace, mCurrentEntity, tokenval(0), tokenval(1), mBatchId, vApiError)

    End Sub
    ''' <summary>
    ''' On a worker exception the variable list is dropped and the message is shown, so FillDataGrid
    ''' builds nothing.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            mVarsList = Nothing
            MessageBox.Show(e.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    ''' <summary>
    ''' Flattens mVarsList into a four-column table, binds it, and styles the grid. It then picks
    ''' the first numeric row as the default preview and arms Timer1 to show it.
    ''' </summary>
    Private Sub FillDataGrid()


        Dim vApiError As New ObreNexAPIError

        If mVarsList Is Nothing Then Exit Sub

        ' Create a DataTable and define the columns.
        Dim dtSeries = New DataTable(mCurrentEntity)
        ' Column order is fixed: 0 icon, 1 Name, 2 Type, 3 Description. The rest of the control
        ' addresses cells by these indices.
        dtSeries.Columns.Add("SeriesIco", GetType(Byte()))
        dtSeries.Columns.Add("Name", GetType(String))
        dtSeries.Columns.Add("Type", GetType(String))
        dtSeries.Columns.Add("Description", GetType(String))

        Dim mytype As String = ""
        Dim description As String = ""
        ' Add rows to the table.
        For Each metaitem In mVarsList
            Dim lookups As New List(Of String)
            Dim variableName As String = metaitem.Key
            Dim varValue = metaitem.Value

            ' Value As Hashtable 
            Dim vartype As String = ""

            ' Bookkeeping fields are skipped, including any name ending in "id".
            If Not variableName.Equals("asOf") And Not variableName.Equals("asOfDateTime") And Not variableName.Contains("batch") And Not variableName.Equals("isin") And Not variableName.Equals("cusip") And Not variableName.EndsWith("id", StringComparison.Ordinal) Then
                description = ""

                ' A missing key yields Nothing from the Hashtable, so a variable without metadata
                ' keeps an empty type and description.
                Dim ht As Dictionary(Of String, String) = mEntityMetaHT(variableName)
                If Not ht Is Nothing Then
                    If ht.ContainsKey("type") Then
                        vartype = ht("type")
                    End If
                    If ht.ContainsKey("description") Then
                        description = ht("description")
                    End If
                End If

                'set the type ico
                Dim myconv As New System.Drawing.ImageConverter
                Dim typeIco() As Byte

                ' Image 0 marks "double" and "long", and image 2 marks any type containing "date",
                ' for example "datetime". Every other type, including an empty one, gets image 1.
                If vartype.Equals("double") OrElse vartype.Equals("long") Then
                    typeIco = myconv.ConvertTo(ImageList1.Images(0), GetType(Byte()))
                ElseIf vartype.Contains("date") Then
                    typeIco = myconv.ConvertTo(ImageList1.Images(2), GetType(Byte()))
                Else
                    typeIco = myconv.ConvertTo(ImageList1.Images(1), GetType(Byte()))
                End If

                ' A non-Nothing value expands the variable into one row per lookup, named
                ' variable.key.lookup, for example "A.B.C". Without entity metadata for the
                ' variable, the type stays empty.
                If Not varValue Is Nothing Then
                    mytype = ""
                    'get the type
                    If Not ht Is Nothing AndAlso ht.ContainsKey("type") Then
                        mytype = ht("type")
                    End If

                    ' Lookup metadata is fetched once per variable for that variable's type, then
                    ' indexed by each lookup name below.
                    Dim variableMetahash As Hashtable = mPrefs.parser.GetVariableMetadata(mDataSetInfo.dsnamespace, mytype, vApiError)
                    For Each entry As DictionaryEntry In varValue
                        Dim lookupsList As List(Of String) = entry.Value
                        For Each lookupItem In lookupsList
                            'get the lookup value
                            Dim ht2 As Dictionary(Of String, String) = variableMetahash(lookupItem)

                            ' Create a new Row.
                            Dim row = dtSeries.NewRow()

                            Dim thisVariableName As String
                            thisVariableName = variableName & "." & entry.Key.ToString() & "." & lookupItem
                            lookups.Add(thisVariableName)
                            row("SeriesIco") = typeIco
                            row("Name") = thisVariableName
                            ' Expanded rows take their type and description from the lookup's
                            ' metadata, not from the parent variable. A lookup without metadata
                            ' gets empty text.
                            row("Type") = If(ht2 Is Nothing, "", ht2("type"))
                            row("Description") = If(ht2 Is Nothing, "", ht2("description"))
                            dtSeries.Rows.Add(row)
                        Next
                    Next
                Else
                    Dim row = dtSeries.NewRow()
                    row("SeriesIco") = typeIco
                    row("Name") = variableName
                    row("Type") = vartype
                    row("Description") = description
                    dtSeries.Rows.Add(row)
                End If
            End If
        Next

        ' The table is added only if none with this entity's name exists, and the view always
        ' wraps Tables(0).
        If Not mds.Tables.Contains(mCurrentEntity) Then
            mds.Tables.Add(dtSeries)
        End If

        mdv = New DataView(mds.Tables(0))

        Me.VariablesDataGridView.DataSource = mdv

        Dim headerCellStyle As DataGridViewCellStyle = VariablesDataGridView.ColumnHeadersDefaultCellStyle

        Me.VariablesDataGridView.Columns(1).MinimumWidth = 150

        Me.VariablesDataGridView.Columns(0).HeaderText = ""
        Me.VariablesDataGridView.Columns(0).Width = 35

        Me.VariablesDataGridView.Columns(0).Frozen = True

        ' Set read-only columns.
        Me.VariablesDataGridView.Columns(1).ReadOnly = True
        Me.VariablesDataGridView.Columns(2).ReadOnly = True
        Me.VariablesDataGridView.Columns(3).ReadOnly = True

        ' Sorts by Name ascending. This raises Sorted, which reapplies the recorded selection.
        Me.VariablesDataGridView.Sort(Me.VariablesDataGridView.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
        Me.VariablesDataGridView.ColumnHeadersHeight = 30
        Me.VariablesDataGridView.DefaultCellStyle.SelectionBackColor = Color.LightGray
        Me.VariablesDataGridView.DefaultCellStyle.SelectionForeColor = Color.Black

        Me.VariablesDataGridView.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        SearchPanel.Visible = True
        filterTextBox.Visible = True
        ' Setting the placeholder raises TextChanged, but filterResults returns early on this
        ' exact text, so no filter is applied.
        filterTextBox.Text = grayedText
        filterTextBox.ForeColor = Color.Gray
        filterTextBox.Enabled = True


        OpenToolStripMenuItem.Enabled = True
        CopyStripMenuItem.Enabled = True
        ' The first row, when there is one, sets the default preview.
        OpenLinkToolStripMenuItem.Enabled = True
        'set preview variable
        If VariablesDataGridView.Rows.Count > 0 Then
            ' Row 0 after the sort is the default preview. The loop below replaces it with the
            ' first "double" or "long" row, if there is one.
            mCurrentPreviewVariable = VariablesDataGridView.Rows(0).Cells(1).Value
        End If

        Dim myname As String = ""

        Dim vartype2 As String = ""
        Dim myvar As String = ""
        For Each row As DataGridViewRow In VariablesDataGridView.Rows()
            vartype2 = row.Cells(2).Value
            myvar = row.Cells(1).Value
            If vartype2.Equals("double") OrElse vartype2.Equals("long") Then
                myname = myvar
                mCurrentPreviewVariable = myname
                mCurrentPreviewVariableType = vartype2
                Exit For
            End If
        Next


        ' Arming Timer1 defers the first preview until the next tick, after Load has finished.
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Serializes the icon into a memory stream and returns that stream's bytes.
    ''' </summary>
    Public Function GetByteArrayFromIcon(ByVal icoSource As Drawing.Icon) As Byte()

        Dim ms As New System.IO.MemoryStream
        icoSource.Save(ms)

        Return ms.ToArray
    End Function
    ''' <summary>
    ''' Hides this control and shows the first ucSelectBatch found among the parent's controls.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click

        Me.Hide()
        Dim ctrl As Control

        For Each ctrl In mfrmParent.Controls
            If TypeOf ctrl Is ucSelectBatch Then
                ctrl.Show()
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Commits any pending cell edit first. Header clicks (row index -1) are ignored, and a
    ''' data-row click only records the variable and arms Timer1 rather than previewing at once.
    ''' </summary>
    Private Sub VariablesDataGridView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles VariablesDataGridView.CellContentClick

        VariablesDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
        If e.RowIndex > -1 Then
            mCurrentPreviewVariable = VariablesDataGridView.Rows(e.RowIndex).Cells(1).Value
            mCurrentPreviewVariableType = VariablesDataGridView.Rows(e.RowIndex).Cells(2).Value
            Timer1.Enabled = True
        End If

    End Sub

    Private Sub VariablesDataGridView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles VariablesDataGridView.CellValueChanged
        Timer2.Enabled = True
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False

    End Sub
    ''' <summary>
    ''' A cell value of "1" in column 0 counts as checked. Next is enabled only while at least one
    ''' row is checked.
    ''' </summary>
    Private Sub RestoreCheckAllCB()
        'row.Cells(0).Value = "1" for selected, "0" otherwise = not selected

        Dim sizeCheckedRows As Integer = 0
        For Each row As DataGridViewRow In VariablesDataGridView.Rows
            If row.Cells(0).Value = "1" Then
                sizeCheckedRows += 1
            End If
        Next

        If (sizeCheckedRows > 0) Then
            btnNext.Enabled = True
        Else
            btnNext.Enabled = False
        End If

        If VariablesDataGridView.RowCount = sizeCheckedRows Then
            Dim rowsCount As Integer = VariablesDataGridView.RowCount
        End If
        mbSkipCheckChange = True

        mbSkipCheckChange = False
    End Sub


    ''' <summary>
    ''' Writes the box's Boolean into column 0 of every row, unless mbSkipCheckChange is set.
    ''' </summary>
    Private Sub CheckAllCB_CheckedChanged(sender As Object, e As EventArgs) Handles CheckAllCB.CheckedChanged
        If mbSkipCheckChange = False Then
            For Each row As DataGridViewRow In VariablesDataGridView.Rows
                row.Cells(0).Value = CheckAllCB.Checked
            Next
        End If
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        SelectSeries1(MessageId.ExportToWorkfile)
    End Sub
    ''' <summary>
    ''' Reads the series for mCurrentPreviewVariable and draws it as a line chart when its type is
    ''' "double" or "long". Otherwise it writes a message in the text box. If ReadSeries fails, the
    ''' chart, text and URL are left as they were.
    ''' </summary>
    Private Sub PreviewVariable()
        If mbSkipSelectChange = True Then
            mbSkipSelectChange = False
            Exit Sub
        End If

        ' With more than one selected row only a message is shown, and mUrlBrowse keeps its
        ' previous value.
        If VariablesDataGridView.SelectedRows.Count > 1 Then
            Chart1.Series.Clear()
            Chart1.Visible = False
            RichTextBox1.Visible = True
            RichTextBox1.Text = "No preview avaiable for multiple selections"
            Exit Sub
        End If
        Dim seriesUrl As String = ""
        Dim variableValues As List(Of String) = New List(Of String)
        Dim entityHt As New Hashtable
        Dim vApiError As New ObreNexAPIError


        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        Dim seriesPrefix As String = mDataSetInfo.dsnamespace & "__" & mCurrentEntity & "__"
        Dim myvariable As String = mCurrentPreviewVariable
        Dim identifieritem As String = mIdentifier
        Dim vseriesName As String = ""
        ' For example, namespace "n", entity "e", identifier "id=42", batch "b1" and variable "x"
        ' give "n__e__id=42__b1__x". Here "=" is kept, while selection keys turn it into ":".
        vseriesName = seriesPrefix & identifieritem & "__" & mBatchId & "__" & myvariable
        Dim rawJson As New Object()
        Dim myTagListValue As New Object()
        Dim myKey As New Object()

        Dim ds As Boolean
        ' On success, seriesUrl carries the series' JSON URL. It is rewritten to the HTML form and
        ' kept for the browse link.
        ds = mPrefs.parser.ReadSeries(vseriesName, myKey, rawJson, myTagListValue, vApiError, seriesUrl)
        If ds Then

            seriesUrl = seriesUrl.Replace("format=json", "format=HTML")
            mUrlBrowse = seriesUrl

            If mCurrentPreviewVariableType.Equals("double") OrElse mCurrentPreviewVariableType.Equals("long") Then

                RichTextBox1.Visible = False
                Chart1.Visible = True
                Chart1.Series.Clear()

                Dim thevalues As New List(Of Double)
                ' NaN values are left out only when computing the axis range; the plotting loop
                ' below still adds every point by index.
                For index As Double = 0 To rawJson.Length - 1
                    If Not Double.IsNaN(rawJson(index)) Then
                        thevalues.Add(rawJson(index))
                    End If

                Next

                If thevalues.Count > 0 Then
                    ' The maximum is rounded up and the minimum down, so every value lies within
                    ' the axis. For example, values 10.6 to 63.2 give minn 10, maxx 64 and
                    ' interv 54 / 5 = 10.8, which becomes 11.
                    Dim maxx As Long = Math.Ceiling(thevalues.Max())
                    Dim minn As Long = Math.Floor(thevalues.Min())
                    Dim interv As Long = (maxx - minn) / 5
                    Try
                    Dim lineSeries As DataVisualization.Charting.Series
                    With Me.Chart1.ChartAreas(0)
                        .AxisY.Minimum = minn
                        .AxisY.Maximum = maxx
                        .AxisY.Interval = interv
                        ' A flat series would give an empty range, so it is widened by one. For
                        ' example, all values 5 give an axis from 5 to 6 with interval 1.
                        If minn = maxx Then
                            .AxisY.Maximum = maxx + 1
                            .AxisY.Interval = 1
                        End If
                    End With


                    lineSeries = New DataVisualization.Charting.Series
                    lineSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line
                    lineSeries.Name = myvariable
                    Chart1.Series.Add(lineSeries)
                    ' Values and date tags are paired by index. A Nothing tag drops that point,
                    ' and each tag is parsed and shown on the x-axis as yyyy-MM-dd.
                    For pointIndex As Integer = 0 To myTagListValue.Length - 1
                        If (myTagListValue(pointIndex) IsNot Nothing) Then
                            Dim dt As DateTime = DateTime.Parse(myTagListValue(pointIndex))
                            Dim formattedDate As String = dt.ToString("yyyy-MM-dd")
                            lineSeries.Points.AddXY(formattedDate, rawJson(pointIndex))
                        End If
                    Next
                    ' Series was cleared above, so Series(0) is lineSeries.
                    Chart1.Series(0).IsVisibleInLegend = False
                    Chart1.Invalidate()
                    Catch ex As Exception ' Mono's chart is a stub without chart areas.
                        Chart1.Visible = False
                        RichTextBox1.Visible = True
                        RichTextBox1.Text = "No preview available: " & ex.Message
                    End Try
                Else
                    Chart1.Visible = False
                    RichTextBox1.Visible = True
                    RichTextBox1.Text = "No data"
                End If
            Else

                Chart1.Visible = False
                RichTextBox1.Visible = True
                RichTextBox1.Text = "No preview avaiable for alphanumeric series"
            End If

        End If
        'select the name cell after the search
        For Each row As DataGridViewRow In VariablesDataGridView.Rows()
            ' Reselects the first cell of the previewed row, which may have moved after a sort or
            ' filter.
            If row.Cells("Name").Value.Equals(mCurrentPreviewVariable) Then
                VariablesDataGridView.Rows(row.Index).Cells(0).Selected = True

                Exit For
            End If
        Next
        Me.Cursor = Cursors.Default


    End Sub
    'The Timer controls are only so that preview is not executed with every
    'slection change since tooltip would be affected     
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes each arming produce exactly one preview.
        Timer1.Enabled = False
        PreviewVariable()
    End Sub
    ''' <summary>
    ''' Cancels the grid's default error handling and writes the context and exception message into
    ''' the row's error text instead.
    ''' </summary>
    Private Sub VariablesDataGridView_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles VariablesDataGridView.DataError
        Try
            Me.Cursor = Cursors.WaitCursor
            e.Cancel = True

            VariablesDataGridView.Rows(e.RowIndex).ErrorText = e.Context.ToString + ";" + e.Exception.Message
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+A selects only visible rows, so rows hidden by the grid stay out of the selection. The
    ''' handler then always selects the current row, records the selection and arms a preview for
    ''' the current row.
    ''' </summary>
    Private Sub VariablesDataGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles VariablesDataGridView.KeyUp

        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.A Then
            'if vector.visible=false then wont appear in selection

            For Each row As DataGridViewRow In VariablesDataGridView.Rows()
                row.Selected = row.Visible

            Next

            ' mark as handled to kill both an op sys alert and annoying "a is pressed" behavior from the grid
            e.Handled = True
            e.SuppressKeyPress = True
        End If


        VariablesDataGridView.Rows(VariablesDataGridView.CurrentCell.RowIndex).Selected = True

        ' On every key release the list is rebuilt from the rows now selected.
        mSelectedVariables.Clear()
        For Each selRow As DataGridViewRow In VariablesDataGridView.SelectedRows
            mSelectedVariables.Add(selRow.Cells(1).Value)
        Next

        If VariablesDataGridView.CurrentCell.RowIndex > -1 Then
            Dim keyCode = e.KeyCode
            mCurrentPreviewVariable = VariablesDataGridView.Rows(VariablesDataGridView.CurrentCell.RowIndex).Cells(1).Value
            mCurrentPreviewVariableType = VariablesDataGridView.Rows(VariablesDataGridView.CurrentCell.RowIndex).Cells(2).Value
            Timer1.Enabled = True

        End If

    End Sub
    ''' <summary>
    ''' With several rows selected the link goes to the entity's latest page. Otherwise it opens the
    ''' last successfully previewed series, or the initial entity page.
    ''' </summary>
    Private Sub BrowseLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseLink.LinkClicked
        BrowseLink.LinkVisited = True
        If VariablesDataGridView.SelectedRows.Count > 1 Then
            mUrlBrowse = mPrefs.ServerURL & "/" & mDataSetInfo.dsnamespace & "/" & mCurrentEntity & "/latest?format=HTML&apikey=" & mPrefs.apiKey

        End If

        System.Diagnostics.Process.Start(mUrlBrowse)
    End Sub



    Private Sub VariablesDataGridView_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles VariablesDataGridView.CellBeginEdit


    End Sub

    ''' <summary>
    ''' Sets column 0 on each selected row except viRowToSkip, and enables Next only while there is
    ''' a selection.
    ''' </summary>
    Private Sub ToggleCheckbox(vbChecked As Boolean, Optional viRowToSkip As Integer = -1)
        If VariablesDataGridView.SelectedRows.Count = 0 Then
            btnNext.Enabled = False
            Exit Sub
        End If

        btnNext.Enabled = True

        For Each row As DataGridViewRow In VariablesDataGridView.SelectedRows
            If row.Index <> viRowToSkip Then
                row.Cells(0).Value = vbChecked
            End If
        Next
    End Sub

    ''' <summary>
    ''' With at most one recorded name, only the preview variable's row stays selected. Otherwise
    ''' every row whose name is in mSelectedVariables is selected.
    ''' </summary>
    Private Sub VariablesDataGridView_Sorted(sender As Object, e As EventArgs) Handles VariablesDataGridView.Sorted
        If mSelectedVariables.Count <= 1 Then

            For Each row As DataGridViewRow In VariablesDataGridView.Rows
                If row.Cells(1).Value = mCurrentPreviewVariable Then
                    row.Selected = True
                Else
                    row.Selected = False
                End If

            Next
        Else

            For Each row As DataGridViewRow In VariablesDataGridView.Rows
                If mSelectedVariables.Contains(row.Cells(1).Value) Then
                    row.Selected = True
                Else
                    row.Selected = False
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' On Ctrl+left click the selection is recorded as it stands before the click changes it. The
    ''' flag makes the preview armed by this click return without redrawing.
    ''' </summary>
    Private Sub VariablesDataGridView_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles VariablesDataGridView.CellMouseDown

        If e.Button = MouseButtons.Left Then
            If (ModifierKeys And Keys.Control) = Keys.Control Then

                mSelectedVariables.Clear()
                mbSkipSelectChange = True
                For Each row As DataGridViewRow In VariablesDataGridView.SelectedRows
                    mSelectedVariables.Add(VariablesDataGridView.Rows(row.Index).Cells(1).Value)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebinds the grid to a fresh view of Tables(0), filtered when the box has text. Empty text
    ''' binds an unfiltered view.
    ''' </summary>
    Private Sub filterResults()
        If filterTextBox.Text.Equals(grayedText) Then Exit Sub


        If mds.Tables.Count = 0 Then Exit Sub

        Dim d As DataView
        d = New DataView(mds.Tables(0))

        If filterTextBox.TextLength > 0 Then
            ' LIKE wildcard and bracket characters are wrapped in brackets so they match
            ' literally, and quotes are doubled. For example, "50%" becomes "50[%]", giving Name
            ' like '%50[%]%'.
            Dim escaped As New System.Text.StringBuilder
            For Each ch As Char In filterTextBox.Text
                Select Case ch
                    Case "["c, "]"c, "*"c, "%"c
                        escaped.Append("[").Append(ch).Append("]")
                    Case "'"c
                        escaped.Append("''")
                    Case Else
                        escaped.Append(ch)
                End Select
            Next
            Dim rowfilter As String
            rowfilter = String.Format("Name like '%{0}%' Or Type like '%{0}%' Or Description like '%{0}%'", escaped.ToString())
            d.RowFilter = rowfilter

        End If
        Me.VariablesDataGridView.DataSource = d

    End Sub

    Private Sub filterTextBox_TextChanged(sender As Object, e As EventArgs) Handles filterTextBox.TextChanged
        filterResults()
    End Sub
    Private Sub filterTextBox_Click(sender As Object, e As EventArgs) Handles filterTextBox.Click
        ' A click clears the box only while it shows the placeholder.
        ' Clearing raises TextChanged with "", which shows all rows.
        If filterTextBox.Text.Equals(grayedText) Then
            filterTextBox.Text = ""
            filterTextBox.ForeColor = Color.Black
        End If
    End Sub
    Private Sub SelectSeries()

        Dim currentSeriesColl As New Hashtable
        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()


        For Each tableObj As DataTable In mds.Tables

            Dim numCols As Integer = tableObj.Columns.Count
            Dim tableName As String = tableObj.TableName
            Dim seriesPrefix As String = mDataSetInfo.dsnamespace & "__" & tableName & "__"
            For Each row As DataRow In tableObj.Rows
                Dim mySelectString As String = ""
                Dim insideHash As New Hashtable
                If row("MyCheck") Then
                    For colIndex As Integer = 1 To numCols - 1
                        Dim myName As String = tableObj.Columns(colIndex).ColumnName
                        insideHash.Add(myName, row(myName))

                    Next
                    Dim mIdentifierStr As String = mIdentifier.Replace("=", ":")
                    Dim mBatchStr As String = mBatchId.Replace("=", ":")
                    mySelectString = seriesPrefix & mIdentifierStr & "__" & mBatchStr & "__" & row("Name")
                    currentSeriesColl.Add(mySelectString, insideHash)
                End If
            Next
        Next

        Me.Cursor = Cursors.Default

        If currentSeriesColl.Count = 0 Then
            MsgBox("No series selected.")
            Exit Sub
        End If

        With mfrmParent
            If .PrepareCurrentSelection(currentSeriesColl) Then
                .NotifyTheSelection()

            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the selection from the grid's selected rows. Each key is the series name with "="
    ''' replaced by ":" in the identifier and batch, for example "n__e__id:42__b1__x". Each value
    ''' maps column names (skipping the icon column 0) to that row's cell values.
    ''' </summary>
    Private Sub SelectSeries1(Message As MessageId)

        Dim numCols As Integer = VariablesDataGridView.ColumnCount
        Dim currentSeriesColl As New Hashtable
        Dim seriesPrefix As String = mDataSetInfo.dsnamespace & "__" & mCurrentEntity & "__"

        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If VariablesDataGridView.SelectedRows.Count > 0 Then
            For Each row As DataGridViewRow In VariablesDataGridView.SelectedRows
                Dim mySelectString As String = ""
                Dim insideHash As New Hashtable
                For colIndex As Integer = 1 To numCols - 1
                    Dim myName As String = VariablesDataGridView.Columns(colIndex).Name
                    insideHash.Add(myName, VariablesDataGridView.Rows(row.Index).Cells(colIndex).Value)

                Next
                Dim mIdentifierStr As String = mIdentifier.Replace("=", ":")
                Dim mBatchStr As String = mBatchId.Replace("=", ":")
                mySelectString = seriesPrefix & mIdentifierStr & "__" & mBatchStr & "__" & VariablesDataGridView.Rows(row.Index).Cells("Name").Value
                currentSeriesColl.Add(mySelectString, insideHash)

            Next
        End If
        If currentSeriesColl.Count = 0 Then
            MsgBox("No series selected.")
        Else

            Dim parentControl As BrowseControl = mfrmParent
            ' Messages go out only if the parent accepts the selection. An export first sends
            ' AddSelected and then the export message itself.
            If parentControl.PrepareCurrentSelection(currentSeriesColl) Then
                If (Message = MessageId.ExportToWorkfile) Then
                    parentControl.SendMessage(MessageId.AddSelected, Nothing)
                End If
                parentControl.SendMessage(Message, Nothing)
            End If
        End If
        Me.Cursor = Cursors.Default


    End Sub

    Private Sub VariablesDataGridView_MouseMove(sender As Object, e As MouseEventArgs) _
        Handles VariablesDataGridView.MouseMove

        Dim numCols As Integer = VariablesDataGridView.ColumnCount

        ' This runs on every mouse move with a button pressed while rows are selected. It rebuilds
        ' the selection and starts a drag whenever the parent returns bytes.
        If VariablesDataGridView.AllowMultiRowDrag = True AndAlso e.Button <> MouseButtons.None Then
            Dim currentSeriesColl As New Hashtable
            Dim seriesPrefix As String = mDataSetInfo.dsnamespace & "__" & mCurrentEntity & "__"

            If VariablesDataGridView.SelectedRows.Count > 0 Then
                For Each row As DataGridViewRow In VariablesDataGridView.SelectedRows
                    Dim mySelectString As String = ""
                    Dim insideHash As New Hashtable
                    For colIndex As Integer = 1 To numCols - 1
                        Dim myName As String = VariablesDataGridView.Columns(colIndex).Name
                        insideHash.Add(myName, VariablesDataGridView.Rows(row.Index).Cells(colIndex).Value)

                    Next
                    Dim mIdentifierStr As String = mIdentifier.Replace("=", ":")
                    Dim mBatchStr As String = mBatchId.Replace("=", ":")
                    mySelectString = seriesPrefix & mIdentifierStr & "__" & mBatchStr & "__" & VariablesDataGridView.Rows(row.Index).Cells("Name").Value
                    currentSeriesColl.Add(mySelectString, insideHash)

                Next


                Dim parentControl As BrowseControl = mfrmParent
                If parentControl.PrepareCurrentSelection(currentSeriesColl) Then
                    Dim dragMessage As MessageId
                    ' Any other pressed button asks for the link form.
                    If (e.Button = MouseButtons.Left) Then
                        dragMessage = MessageId.DragSelected
                    Else
                        dragMessage = MessageId.DragSelectedAsLink
                    End If
                    Dim result1 = parentControl.SendMessage(dragMessage, Nothing)
                    If Not result1 Is Nothing Then
                        Dim myBytes As Byte() = CType(result1, Byte())
                        Dim myObject As New DataObject

                        ' Add the byte array to the myObject.

                        myObject.SetData("EViewsAllatiaBrowserSelection", New IO.MemoryStream(myBytes))
                        VariablesDataGridView.DoDragDrop(myObject, DragDropEffects.Copy)

                    End If

                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Copy, Open and Next all go through SelectSeries1 and differ only in the message sent to the
    ''' parent.
    ''' </summary>
    Private Sub CopyStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyStripMenuItem.Click
        SelectSeries1(MessageId.CopySelected)
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        SelectSeries1(MessageId.PreviewSelected)
    End Sub

    ''' <summary>
    ''' With several rows selected this opens the entity's timeseries page, whereas BrowseLink opens
    ''' the latest page. A single selection opens mUrlBrowse.
    ''' </summary>
    Private Sub OpenLinkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenLinkToolStripMenuItem.Click
        BrowseLink.LinkVisited = True
        If VariablesDataGridView.SelectedRows.Count > 1 Then
            mUrlBrowse = mPrefs.ServerURL & "/" & mDataSetInfo.dsnamespace & "/" & mCurrentEntity & "/timeseries?format=HTML&apikey=" & mPrefs.apiKey

        End If

        System.Diagnostics.Process.Start(mUrlBrowse)
    End Sub
End Class
