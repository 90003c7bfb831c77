' Lets the user pick an entity tab within a dataset namespace, enter one or more identifier
' values, list the matching batch rows in a filterable grid, and hand the chosen row on to a
' ucSelectVariables page. On Load, namespace metadata supplies the entity list and the current
' filter. Entity metadata is then fetched on a BackgroundWorker while the UI thread pumps
' messages, and the tabs and identifier combo are built from the result. Submit checks each
' identifier, pulls its latest rows into dt1, which lives in mds_batch, and shows them through a
' DataView. mCurrentFilter is the shared state that drives every API call, the status text and the
' browse URL.
Imports System.Data
Imports System.Drawing
Imports System.ComponentModel

Public Class ucSelectBatch
    ''' <summary>
    ''' Supplies the parser, server URL and API key used for every request made here.
    ''' </summary>
    Private mPrefs As ObreNexPrefs
    ''' <summary>
    ''' Host whose Controls collection holds this page and its sibling pages; Back and Next switch
    ''' visibility among them.
    ''' </summary>
    Private mfrmParent As BrowseControl
    Private mDataSetInfo As ObreNexDataset
    ''' <summary>
    ''' Created only on Load, and only when namespace metadata has a "Batch" entry; after that the
    ''' same instance is reused for every search, with its rows and columns cleared first.
    ''' </summary>
    Private dt1 As DataTable


    ''' <summary>
    ''' Entity names used as tab captions, filled by GetNamespaceMetadata without Batch and
    ''' BatchRun, then sorted with "Price" moved to the front when the tabs are built.
    ''' </summary>
    Private mEntitiesList As List(Of String)
    ''' <summary>
    ''' Name of the selected entity; it starts empty, so Load falls back to the first entity in the
    ''' list.
    ''' </summary>
    Private mCurrentFilter As String = ""
    Private BackgroundWorker1 As BackgroundWorker
    ''' <summary>
    ''' Grows by one on each pass of the wait loop and is passed as the progress increment, so the
    ''' bar advances in ever larger steps while the worker runs.
    ''' </summary>
    Private miDotCnt As Integer = 0
    Private mEntityMetaHT As Hashtable
    ''' <summary>
    ''' Filled by GetEntityMetadata on the worker thread; its keys are the only source of identifier
    ''' combo choices.
    ''' </summary>
    Private mlookupFieldsHT As Hashtable
    ''' <summary>
    ''' One-row table holding one LinkLabel per entity; it is built once and afterwards only the
    ''' highlight changes.
    ''' </summary>
    Private EntitiesTabsLayoutPanel1 As New TableLayoutPanel


    ''' <summary>
    ''' After the first successful search, Tables(0) is dt1; grid binding and filterResults both
    ''' read that table.
    ''' </summary>
    Private mds_batch As New DataSet("BatchDS")
    Private mdv As DataView

    ''' <summary>
    ''' Namespace metadata keyed by entry; only the "Batch" lookup is used here, to decide whether
    ''' dt1 exists.
    ''' </summary>
    Private mNamespaceMeta As Hashtable
    ''' <summary>
    ''' Opened by the Browse link; reset from prefs after each metadata load and replaced by the
    ''' latest URL after a valid submit.
    ''' </summary>
    Private mUrlBrowse As String

    ''' <summary>
    ''' First-cell value of the row last clicked or reached by keyboard, used to reselect that row
    ''' after a sort.
    ''' </summary>
    Private mSelectedRowID As String
    ''' <summary>
    ''' Placeholder text for the filter box; filterResults does nothing while the box shows exactly
    ''' this text.
    ''' </summary>
    Private grayedText As String = "Click here enter text"

    ''' <summary>
    ''' Only stores references; all API work waits for Load, which also sizes this control to its
    ''' host.
    ''' </summary>
    Public Sub New(ByVal frmParent As UserControl, ByRef rPrefs As ObreNexPrefs, ByRef datasetObject As ObreNexDataset)

        InitializeComponent()
        mfrmParent = frmParent
        mPrefs = rPrefs
        mDataSetInfo = datasetObject
        mSelectedRowID = ""
    End Sub

    Private Sub ucSelectBatch_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Match the host's size so this page fills the same area as the page it replaces.
        Me.Size = mfrmParent.Size

        Dim oError As New ObreNexAPIError()

        ' get the namespace metadata the set current filter to the first entity in the namespace if the current filter
        ' is not set
        mNamespaceMeta = GetNamespaceMetadata(mEntitiesList)

        ' When the filter is empty or names an entity this namespace lacks, the first entity is
        ' used; with no qualifying entity, mEntitiesList(0) throws.
        If Not (mEntitiesList.Contains(mCurrentFilter)) Then
            mCurrentFilter = mEntitiesList(0)
        End If

        ' dt1 stays Nothing unless the namespace metadata holds an entry keyed "Batch"; the
        ' Nothing checks elsewhere then skip the reset.
        If (DirectCast(mNamespaceMeta("Batch"), Dictionary(Of String, String)) IsNot Nothing) Then
            dt1 = New DataTable("Batch")
        End If


        ' get the latest row for the current filter, this will set the table structure in the collection
        GetMetaInformation()

        StatusLabel.Text = mDataSetInfo.dsnamespace & " / " & mCurrentFilter & " / latest"
        StatusStrip1.Refresh()
        ' Needs at least one identifier candidate from PrepareComponentsLayout, otherwise setting
        ' index 0 throws.
        identifierCB.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Asks the parser for namespace metadata, rebuilds the caller's entity list through the ByRef
    ''' parameter, and returns the whole table for later lookups such as "Batch".
    ''' </summary>
    Private Function GetNamespaceMetadata(ByRef rEntitiesList As List(Of String)) As Hashtable
        Dim oError As New ObreNexAPIError()
        Dim sNamespace As String = mDataSetInfo.dsnamespace
        Dim bIsTs As Boolean
        Dim sName As String

        ' A new list is assigned because the parameter is ByRef, so the caller's mEntitiesList
        ' field ends up with this list.
        rEntitiesList = New List(Of String)

        Dim result As Hashtable = mPrefs.parser.GetNamespaceMetadata(sNamespace, oError)

        ' loop though the results of each item and add the entity to the list which will be used to create the tabs
        For Each metaData As DictionaryEntry In result
            ' Each value must be a Dictionary(Of String, String) with "timeseries", "name" and
            ' "type" keys; a missing key throws KeyNotFoundException.
            Dim mdData As Dictionary(Of String, String) = metaData.Value
            bIsTs = mdData("timeseries")
            sName = mdData("name")

            ' has to be of type entity
            ' cannot be Batch
            ' cannot be BatchRun
            If (mdData("type").ToUpper.Equals("ENTITY") AndAlso Not sName.Equals("Batch") AndAlso Not sName.Equals("BatchRun")) Then

                ' The type test ignores case, but the Batch and BatchRun exclusions are exact, so
                ' an entity named "batch" in lower case would still get a tab.
                rEntitiesList.Add(sName)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Runs the entity metadata fetch on a new worker and blocks until it ends, then builds the
    ''' layout and refreshes the status text and browse URL.
    ''' </summary>
    Private Sub GetMetaInformation()

        ' A new worker is created and wired on each call, so handlers attached to an earlier
        ' instance are never triggered by this run.
        BackgroundWorker1 = New BackgroundWorker
        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.WorkerSupportsCancellation = True
        AddHandler BackgroundWorker1.DoWork, AddressOf BackgroundWorker1_DoWork
        AddHandler BackgroundWorker1.RunWorkerCompleted, AddressOf BackgroundWorker1_RunWorkerCompleted
        AddHandler BackgroundWorker1.ProgressChanged, AddressOf BackgroundWorker1_ProgressChanged

        Me.Cursor = Cursors.WaitCursor
        BackgroundWorker1.RunWorkerAsync()

        ' Blocks this method until DoWork returns while DoEvents keeps the window painting;
        ' because messages are pumped, clicks can re-enter handlers during the wait.
        While (BackgroundWorker1.IsBusy)
            ' Called on the UI thread, so UpdateStatusBarProgress takes its direct branch here.
            UpdateStatusBarProgress(miDotCnt)
            Application.DoEvents()
            miDotCnt += 1
        End While

        ' Safe to read mlookupFieldsHT now, because the loop above exits only after the worker has
        ' finished.
        PrepareComponentsLayout()

        Me.Cursor = Cursors.Default


        ToolStripProgressBar1.Value = 0
        StatusLabel.Text = mDataSetInfo.dsnamespace & " / " & mCurrentFilter & " / latest"
        ' With server S, namespace N and filter F this gives
        ' S/N/F/latest?format=HTML&inline=Batch,BatchRun&apikey= followed by the key.
        mUrlBrowse = mPrefs.ServerURL & "/" & mDataSetInfo.dsnamespace & "/" &
                mCurrentFilter & "/latest" & "?format=HTML&inline=Batch,BatchRun&apikey=" & mPrefs.apiKey
    End Sub

    ''' <summary>
    ''' Runs on a pool thread and touches no controls; the two fields it writes are read by the UI
    ''' thread only after IsBusy turns false.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim error1 As New ObreNexAPIError

        ' A fresh table each run, which GetEntityMetadata fills with the entity's lookup fields.
        mlookupFieldsHT = New Hashtable


        ' get the column names from the API using the ObreNexParser object
        mEntityMetaHT = mPrefs.parser.GetEntityMetadata(mDataSetInfo.dsnamespace, mCurrentFilter, error1, mlookupFieldsHT)

    End Sub

    ''' <summary>
    ''' Has no body; completion is detected instead by the IsBusy loop in GetMetaInformation.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    End Sub

    ''' <summary>
    ''' Matches UpdateStatusBarProgress so that call can be marshalled to the UI thread.
    ''' </summary>
    Delegate Sub SetProgressCallback(iPercent As Integer)


    ''' <summary>
    ''' Re-invokes itself on the UI thread when called from another thread. Increment adds to the
    ''' current value rather than setting it, so passes 0, 1, 2 and 3 add 6 in total.
    ''' </summary>
    Private Sub UpdateStatusBarProgress(iperc As Integer)

        If Me.StatusStrip1.InvokeRequired Then
            Dim d As New SetProgressCallback(AddressOf UpdateStatusBarProgress)
            Me.StatusStrip1.Invoke(d, New Object() {iperc})
        Else
            ToolStripProgressBar1.Increment(iperc)
        End If

    End Sub

    ''' <summary>
    ''' Raised on the UI thread; DoWork never calls ReportProgress, so progress comes only from the
    ''' wait loop.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        UpdateStatusBarProgress(e.ProgressPercentage)

    End Sub

    ''' <summary>
    ''' Fills the identifier combo from the lookup field keys, then either builds the entity tabs on
    ''' the first call or re-highlights the current tab on later calls.
    ''' </summary>
    Public Sub PrepareComponentsLayout()
        Dim kvp As DictionaryEntry

        Dim PKlist As List(Of String) = New List(Of String)
        ' Requires the worker to have filled mlookupFieldsHT; this method runs only after that
        ' fetch.
        Dim PKEnumerator As IDictionaryEnumerator = mlookupFieldsHT.GetEnumerator

        While PKEnumerator.MoveNext()
            kvp = PKEnumerator.Current

            ' Identifier candidates are the keys "isin" and "cusip" exactly, plus any key ending
            ' in "ID" ignoring case, for example "issuerId".
            Dim garralinKey As String = kvp.Key.ToString().ToUpper()
            ' Because the isin and cusip tests are exact, a key "ISIN" is not a candidate: it
            ' fails both tests and does not end in ID.
            If (kvp.Key.ToString().Equals("isin") OrElse kvp.Key.ToString().Equals("cusip") _
                    OrElse garralinKey.EndsWith("ID", StringComparison.Ordinal)) Then
                PKlist.Add(kvp.Key.ToString())
            End If

        End While


        ' Sorting gives the combo alphabetical order no matter how the Hashtable enumerates its
        ' keys.
        PKlist.Sort()
        identifierCB.Items.Clear()

        For Each Key As String In PKlist
            identifierCB.Items.Add(Key)
        Next
        ' Throws ArgumentOutOfRangeException when no key qualifies and the combo is empty.
        identifierCB.SelectedIndex = 0

        TextBox1.Visible = True
        TextBox1.Enabled = True

        If ((mEntitiesList IsNot Nothing) And mEntitiesList.Count > 0) Then


            ' create the tabs for the entities

            If EntitiesTabsLayoutPanel1.Controls.Count = 0 Then

                ' Tabs are built only while the panel is empty; calls from EntityClick take the
                ' Else branch.
                EntitiesTabsLayoutPanel1.ColumnCount = mEntitiesList.Count
                EntitiesTabsLayoutPanel1.RowCount = 1

                ' Sorts mEntitiesList in place, then moves Price to the front, so {Rating, Price,
                ' Bond} becomes {Price, Bond, Rating}.
                mEntitiesList.Sort()

                If mEntitiesList.Contains("Price") Then
                    mEntitiesList.Remove("Price")
                    mEntitiesList.Insert(0, "Price")
                End If

                Dim colCount = 0
                For Each entity As String In mEntitiesList

                    Dim lblFilter As New LinkLabel
                    lblFilter.AutoSize = True
                    lblFilter.BackColor = System.Drawing.SystemColors.ButtonFace
                    lblFilter.TextAlign = ContentAlignment.MiddleCenter
                    lblFilter.Dock = DockStyle.Top
                    lblFilter.ForeColor = SystemColors.ButtonHighlight
                    lblFilter.LinkColor = Color.Black
                    lblFilter.Location = New System.Drawing.Point(394, 0)
                    lblFilter.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
                    ' Name carries the entity, so Controls.Find and the click handler can recover
                    ' it even when Text is blank.
                    lblFilter.Name = entity
                    lblFilter.TabIndex = 1
                    lblFilter.TabStop = True
                    ' A single entity gets a tab with no caption, since there is nothing to choose
                    ' between.
                    If mEntitiesList.Count > 1 Then
                        lblFilter.Text = entity
                    End If
                    lblFilter.ActiveLinkColor = Color.Black
                    lblFilter.LinkBehavior = LinkBehavior.NeverUnderline
                    lblFilter.TextAlign = ContentAlignment.MiddleCenter
                    EntitiesTabsLayoutPanel1.Controls.Add(lblFilter, colCount, 0)

                    ' Percent columns are added only for six or fewer entities; with more, no
                    ' column style is added and AutoScroll on the panel takes over.
                    If mEntitiesList.Count <= 6 Then

                        Dim tabColumnStyle As New ColumnStyle
                        tabColumnStyle.SizeType = SizeType.Percent
                        ' With 6 entities each column gets CInt(100 / 6) = 17 percent; with 4
                        ' entities, 25.
                        tabColumnStyle.Width = CInt(100 / EntitiesTabsLayoutPanel1.ColumnCount)

                        EntitiesTabsLayoutPanel1.ColumnStyles.Add(tabColumnStyle)

                    End If

                    AddHandler lblFilter.LinkClicked, AddressOf LinkLabel1_LinkClicked


                    ' Highlighting here compares Text, so the current tab is highlighted only when
                    ' it has a caption.
                    If lblFilter.Text.Equals(mCurrentFilter) Then

                        lblFilter.BackColor = SystemColors.ControlDarkDark
                        lblFilter.LinkColor = Color.GhostWhite
                        lblFilter.ActiveLinkColor = Color.GhostWhite

                    End If

                    colCount = colCount + 1
                Next

            Else
                ' update the highlighted tab
                Dim label As LinkLabel = Controls.Find(mCurrentFilter, True).GetValue(0)

                ' label comes from a recursive search by Name across this control; GetValue(0)
                ' throws when no such control exists.
                label.BackColor = SystemColors.ControlDarkDark
                label.LinkColor = Color.GhostWhite
                label.ActiveLinkColor = Color.GhostWhite
            End If

            EntitiesTabsLayoutPanel1.Dock = DockStyle.Fill
            EntitiesTabsLayoutPanel1.AutoScroll = True
            ' Places the tab panel in the first cell of the designer's outer table on every call.
            EntitiesTableLayoutPanel1.Controls.Add(EntitiesTabsLayoutPanel1, 0, 0)

            ' Hidden after layout; GetMetaInformation resets its value to zero.
            ToolStripProgressBar1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Finds the clicked label through its panel cell, makes its entity current, highlights it and
    ''' reloads through EntityClick.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)

        Dim err As New ObreNexAPIError
        Dim hashTable As New Hashtable
        Dim existed As Boolean

        Dim rowIndex As Integer = EntitiesTabsLayoutPanel1.GetRow(sender)
        Dim colIndex As Integer = EntitiesTabsLayoutPanel1.GetColumn(sender)

        ' update the selected tab
        Dim link As LinkLabel = EntitiesTabsLayoutPanel1.GetControlFromPosition(colIndex, rowIndex)
        ' Name is used rather than Text, so an uncaptioned single tab still maps to its entity.
        mCurrentFilter = link.Name
        link.BackColor = SystemColors.ControlDarkDark
        link.LinkColor = Color.GhostWhite
        link.ActiveLinkColor = Color.GhostWhite

        EntityClick()

    End Sub

    ''' <summary>
    ''' Clears results and identifier choices for the new entity, un-highlights the other tabs, then
    ''' reloads metadata and layout.
    ''' </summary>
    Private Sub EntityClick()

        StatusLabel.Text = mDataSetInfo.dsnamespace & " / " & mCurrentFilter & " / latest"
        StatusStrip1.Refresh()
        ' Repopulated by PrepareComponentsLayout inside GetMetaInformation below.
        identifierCB.Items.Clear()


        ' Columns are cleared as well as rows because each entity can produce a different column
        ' set.
        If (dt1 IsNot Nothing) Then
            ' reset the data
            dt1.Rows.Clear()
            dt1.Columns.Clear()
        End If
        ResultsGridView.Columns.Clear()


        ' update the highlighted tab
        For Each tabItem As Object In EntitiesTabsLayoutPanel1.Controls
            Dim link As LinkLabel = tabItem
            Dim name As String = link.Text
            ' Tabs other than the current one are reset to normal colours; the current tab keeps
            ' the colours its caller set.
            If Not (mCurrentFilter.Equals(name)) Then
                link.BackColor = SystemColors.ButtonFace
                link.LinkColor = Color.Black
                link.ActiveLinkColor = Color.Black
            End If
        Next


        ' Blocks until the new entity's metadata is loaded; the layout step then re-highlights the
        ' current tab.
        GetMetaInformation()
        TextBox1.Clear()
        Timer2.Enabled = True

    End Sub
   
    ''' <summary>
    ''' Hides this page and shows the first ucSearchDatasets in the host; this control stays in the
    ''' host's Controls.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Me.Hide()
        For Each c As Control In mfrmParent.Controls
            If TypeOf c Is ucSearchDatasets Then
                c.Show()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each entered identifier value, checks the series key, fetches the latest rows, and adds
    ''' them to dt1 in a fixed column order, then binds the grid and resets the filter box.
    ''' </summary>
    Private Sub submitBtn_Click(sender As Object, e As EventArgs) Handles submitBtn.Click
        Dim htMetaData As New Hashtable
        Dim htNamespaceMetaData As New Hashtable
        Dim latest As String = ""
        Dim apiError As New ObreNexAPIError

        Me.Cursor = Cursors.WaitCursor
        ' Lets the wait cursor paint before the blocking API calls start.
        Application.DoEvents()

        Dim sIds As New IdentifierLookupObject

        If (TextBox1.Text.Length > 0) Then

            ' Splits on spaces and commas and drops empties, so "A1, B2  C3" gives {A1, B2, C3}.
            Dim anArray() As String = TextBox1.Text.Split(New String() {" ", ","}, StringSplitOptions.RemoveEmptyEntries)
            sIds.sIdentifier = identifierCB.GetItemText(identifierCB.SelectedItem)
            sIds.sIdentifierValues = anArray

            ' Reset once per submit, so rows from several valid identifiers pile up in the same
            ' table.
            If (dt1 IsNot Nothing) Then
                dt1.Rows.Clear()
                dt1.Columns.Clear()
            End If


            ' create namespace metadata if it has the Batch which can have the searched result
            ' if it has batch then add this  columns from the batch , batchrun and entities

            For Each anId As String In sIds.sIdentifierValues
                ' With identifier isin and value A1 this is "isin=A1".
                Dim selectionOption = sIds.sIdentifier & "=" & anId

                If mPrefs.parser.CheckSeriesKeyExist(mDataSetInfo.dsnamespace, mCurrentFilter, selectionOption, apiError) = True Then

                    Dim ht As New Hashtable
                    Dim keyList As New List(Of String)
                    ' keyList receives the column keys and latest receives the URL used for the
                    ' Browse link.
                    ht = mPrefs.parser.GetLatest(mDataSetInfo.dsnamespace, mCurrentFilter, sIds.sIdentifier, anId, keyList, apiError, latest)
                    ' Batch metadata is fetched only to supply column tooltips below.
                    htMetaData = mPrefs.parser.GetEntityMetadata(mDataSetInfo.dsnamespace, "Batch", apiError, htNamespaceMetaData)

                    If ht IsNot Nothing AndAlso ht.Count > 0 Then
                        Dim tmpHash As New Hashtable
                        Dim i As Integer = 0
                        Dim cptr As Integer
                        ' Maps known keys to fixed slots 0 to 13 so columns appear in the same
                        ' order whatever order keyList has; unmatched keys get no column.
                        ' Hashtable.Add throws if two keys map to the same slot.
                        For Each key As String In keyList

                            cptr = 0
                            ' Any key ending in lower-case "id" becomes the single column "id"; a
                            ' key shorter than two characters makes Substring throw.
                            If key.Substring(key.Length - 2).Equals("id") Then
                                cptr = 0   'Id may start with 0 digit, so let it be always first 
                                tmpHash.Add(cptr, "id")
                            ElseIf key.Contains("asOf") Then
                                cptr = 1
                                tmpHash.Add(cptr, key)
                            ElseIf key.Equals("hours") Then
                                cptr = 2
                                tmpHash.Add(cptr, "hours")
                            ElseIf key.Equals("minutes") Then
                                cptr = 3
                                tmpHash.Add(cptr, "minutes")
                            ElseIf key.Equals("seconds") Then
                                cptr = 4
                                tmpHash.Add(cptr, "seconds")
                            ElseIf key.Equals("month") Then
                                cptr = 5
                                tmpHash.Add(cptr, "month")
                            ElseIf key.Equals("year") Then
                                cptr = 6
                                tmpHash.Add(cptr, "year")
                            ElseIf key.Equals("dayOfMonth") Then
                                cptr = 7
                                tmpHash.Add(cptr, "dayOfMonth")
                            ElseIf key.Equals("dayOfWeek") Then
                                cptr = 8
                                tmpHash.Add(cptr, "dayOfWeek")
                            ElseIf key.Equals("batchRunEndSla") Then
                                cptr = 9
                                tmpHash.Add(cptr, "batchRunEndSla")
                            ElseIf key.Equals("batchRunStartSla") Then
                                cptr = 10
                                tmpHash.Add(cptr, "batchRunStartSla")
                            ElseIf key.Equals("timeZone") Then
                                cptr = 11
                                tmpHash.Add(cptr, "timeZone")
                            ElseIf key.Equals("name") Then
                                cptr = 12
                                tmpHash.Add(cptr, "name")
                            ElseIf key.Equals("batchRun") Then
                                cptr = 13 'BatchRun must be inserted last pour keep it in last column
                                tmpHash.Add(cptr, "batchRun")
                            End If
                        Next

                        ' add the latest entity to data set collection
                        Dim uCtr As Integer
                        Dim uColName As String
                        ' Reads slots 0 to Count-1 in order; with every key present, id is the
                        ' first column and batchRun the last.
                        For uCtr = 0 To CType((tmpHash.Count - 1), Integer)
                            uColName = CStr(tmpHash(uCtr))
                            ' The Contains check keeps a second valid identifier from adding the
                            ' same columns again.
                            If Not dt1.Columns.Contains(uColName) Then
                                dt1.Columns.Add(uColName)
                            End If
                        Next

                        Dim kvp As DictionaryEntry
                        Dim kvpEnumerator As IDictionaryEnumerator = ht.GetEnumerator

                        While kvpEnumerator.MoveNext()
                            kvp = kvpEnumerator.Current

                            Dim checkKey As String = kvp.Key.ToString()

                            ' Each value in ht is one row, given as a column-to-value dictionary;
                            ' a key with no matching dt1 column makes the assignment throw.
                            Dim htCT As Generic.Dictionary(Of String, String) = kvp.Value

                            Dim thisDataRow As DataRow = dt1.NewRow()
                            For Each kvp2 In htCT
                                ' Numeric hours, minutes, month and seconds are zero-padded, so
                                ' "7" is stored as "07"; dayOfMonth is stored as given.
                                If (IsNumeric(kvp2.Value) AndAlso (kvp2.Key.Equals("hours") Or kvp2.Key.Equals("minutes") Or kvp2.Key.Equals("month") Or kvp2.Key.Equals("seconds"))) Then
                                    thisDataRow(kvp2.Key.ToString()) = CInt(kvp2.Value).ToString("D2")
                                Else
                                    thisDataRow(kvp2.Key.ToString()) = kvp2.Value
                                End If
                            Next


                            dt1.Rows.Add(thisDataRow)
                        End While

                        ' create the basic dataset colection
                        If (mds_batch.Tables.Count = 0) Then
                            ' Added only once; because dt1 is never replaced after Load, Tables(0)
                            ' stays the same table on later submits.
                            mds_batch.Tables.Add(dt1)
                        End If
                        mdv = New DataView(mds_batch.Tables(0))

                        ' bind the grid to the dataset
                        ResultsGridView.DataSource = mdv

                        Dim ColsStyle As DataGridViewCellStyle = ResultsGridView.ColumnHeadersDefaultCellStyle
                        ResultsGridView.ColumnHeadersHeight = 25

                        Me.ResultsGridView.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightGray
                        Me.ResultsGridView.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black

                        ' Setting the placeholder fires TextChanged, which filterResults ignores
                        ' because the text equals grayedText.
                        SearchPanel.Visible = True
                        filterTextBox.Visible = True
                        filterTextBox.Text = grayedText
                        filterTextBox.ForeColor = Color.Gray
                        filterTextBox.Enabled = True

                        btnNext.Enabled = True

                        For Each column As DataGridViewColumn In ResultsGridView.Columns
                            Dim toolTipDescription As String = ""
                            ' A column with no Batch metadata entry gives Nothing and so an empty
                            ' tooltip.
                            Dim htColumn As Generic.Dictionary(Of String, String) = htMetaData(column.Name)
                            If (htColumn IsNot Nothing AndAlso htColumn.ContainsKey("description")) Then
                                toolTipDescription = htColumn("description")
                            End If
                            column.ToolTipText = clsUtil.SplitToolTip(toolTipDescription)
                        Next

                    End If

                    ' mUrlBrowse is assigned on every valid pass, so the Browse link ends up with the value
                    ' from the last valid identifier processed.
                    latest = latest.Replace("format=json", "format=HTML")
                    ' format=json is swapped for format=HTML so the link opens a readable page.
                    mUrlBrowse = latest
                Else        ' element is not valid
                    ' "isin=A1" is reported as "isin:A1 is not valid."; SelectEntity then reloads
                    ' the current entity, which clears any rows already added in this submit.
                    selectionOption = selectionOption.Replace("=", ":")
                    MsgBox(selectionOption & " is not valid.")
                    SelectEntity(mCurrentFilter)
                    TextBox1.Focus()
                End If
            Next

           
        Else
            MsgBox("Please enter a valid identification.")
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Does the same as a tab click but by entity name; nothing happens before the tabs exist.
    ''' </summary>
    Private Sub SelectEntity(sEntity As String)
        If EntitiesTabsLayoutPanel1.Controls.Count > 0 Then

            ' update the highlighted tab
            Dim link As LinkLabel = Controls.Find(sEntity, True).GetValue(0)
            mCurrentFilter = link.Name
            link.BackColor = SystemColors.ControlDarkDark
            link.LinkColor = Color.GhostWhite
            link.ActiveLinkColor = Color.GhostWhite

            EntityClick()
        End If

    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
       
        NextPageSelect()

    End Sub

    Private Sub NextPageSelect()
        Dim sIds As New IdentifierLookupObject
        Dim sSeriesKey As String

        ' 'Format of the string AmsId=1168856&sector=Quasi-Sovereign  

        Dim anArray() As String = TextBox1.Text.Split(New String() {" ", ","}, StringSplitOptions.RemoveEmptyEntries)
        ' Text made up only of spaces and commas counts as empty.
        If anArray.Count = 0 Then
            MsgBox("Please enter a valid identification.")
            Exit Sub
        End If

        sIds.sIdentifier = identifierCB.GetItemText(identifierCB.SelectedItem)
        sIds.sIdentifierValues = anArray


        ' Only the first entered value goes on, so "A1,B2" with identifier isin passes "isin=A1".
        Dim first As String = sIds.sIdentifier & "=" & anArray(0)
        Dim err As ObreNexAPIError = New ObreNexAPIError()

        ' The exact series name "batch" decides whether the selected row's "id" or "batchRun" cell
        ' becomes the filter.
        Dim selectSeriesKeys As List(Of String) = mPrefs.parser.GetEntitySeriesNames(mDataSetInfo.dsnamespace, mCurrentFilter, err)

        Dim hasBatch = False


        For Each Me_key As String In selectSeriesKeys
            If (Me_key.Equals("batch")) Then
                hasBatch = True
                Exit For
            End If
        Next

        If (ResultsGridView.SelectedRows.Count > 0) Then
            Dim selectBatchText As String = ""


            ' if the class has a batch then filter on batch, else filter on batchRun
            If (hasBatch) Then
                ' A selected row whose id cell holds 42 gives "batch=42"; the lookup throws if the
                ' grid has no "id" column.
                selectBatchText = "batch" & "=" & ResultsGridView.SelectedRows(0).Cells("id").Value.ToString()
            Else
                selectBatchText = "batchRun" & "=" & ResultsGridView.SelectedRows(0).Cells("batchRun").Value.ToString()
            End If

            Dim obj As Control
            ' Removes and disposes the first existing ucSelectVariables so the new page does not
            ' sit beside an old one.
            For Each obj In mfrmParent.Controls
                If TypeOf obj Is ucSelectVariables Then
                    Dim frm1 As ucSelectVariables = obj
                    mfrmParent.Controls.Remove(obj)
                    obj.Dispose()
                    Exit For
                End If
            Next obj

            Me.Hide()
            ' The new page gets this page's size and is added to the host after this page is
            ' hidden.
            Dim f As New ucSelectVariables(mfrmParent, mPrefs, mDataSetInfo, mCurrentFilter, selectBatchText, first)
            f.Size = Me.Size
            mfrmParent.Controls.Add(f)
        Else
            MsgBox("No batch is selected.")

        End If

    End Sub

    ''' <summary>
    ''' Column 0 is compared as integers, so "9" sorts before "10"; if either value fails to
    ''' convert, Handled stays False and the default text sort applies.
    ''' </summary>
    Private Sub ResultsGridView_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles ResultsGridView.SortCompare
        If e.Column.Index = 0 Then
            Try
                e.SortResult = If(CInt(e.CellValue1) < CInt(e.CellValue2), -1, 1)
                e.Handled = True
            Catch
            End Try
        End If
    End Sub

    Private Sub BrowseLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseLink.LinkClicked
        BrowseLink.LinkVisited = True
        ' Opens whichever URL was stored last, either by GetMetaInformation or by a valid submit.
        Process.Start(mUrlBrowse)
    End Sub

    Private Sub ResultsGridView_Sorted(sender As Object, e As EventArgs) Handles ResultsGridView.Sorted

        ' Reselects every row whose first cell equals the stored id, so the chosen row stays
        ' selected after sorting.
        For Each row As DataGridViewRow In DirectCast(ResultsGridView.Rows, IEnumerable)
            If row.Cells(0).Value = mSelectedRowID Then
                row.Selected = True
            End If
        Next
    End Sub

    Private Sub ResultsGridView_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles ResultsGridView.CellClick


        ' RowIndex -1 is the header row, which the user clicks to sort, so it is ignored.
        If (e.RowIndex <> -1) Then
            Me.ResultsGridView.Rows(e.RowIndex).ReadOnly = True
            Dim rowindex1 As Integer = Me.ResultsGridView.CurrentCell.RowIndex
            mSelectedRowID = ResultsGridView.Rows(rowindex1).Cells(0).Value

        End If
    End Sub

    Private Sub ResultsGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles ResultsGridView.KeyUp
        If (ResultsGridView.CurrentRow IsNot Nothing) Then
            Dim rowindex1 As Integer = Me.ResultsGridView.CurrentCell.RowIndex
            ' Keyboard movement updates the stored id the same way a click does.
            mSelectedRowID = ResultsGridView.Rows(rowindex1).Cells(0).Value
        End If
    End Sub

    Private Sub ResultsGridView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles ResultsGridView.CellDoubleClick
        ' Double-clicking a row does the same as the Next button.
        NextPageSelect()
    End Sub

    Private Sub filterTextBox_TextChanged(sender As Object, e As EventArgs) Handles filterTextBox.TextChanged
        filterResults()
    End Sub

    Private Sub filterTextBox_Click(sender As Object, e As EventArgs) Handles filterTextBox.Click
        ' Only a click while the placeholder shows clears the box.
        ' Clearing the box fires TextChanged, and with empty text no RowFilter is set, so all rows
        ' show.
        If filterTextBox.Text.Equals(grayedText) Then
            filterTextBox.Text = ""
            filterTextBox.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Builds one LIKE test per column, joined with Or, and applies it to a new view of Tables(0);
    ''' empty text sets no filter, so all rows show.
    ''' </summary>
    Private Sub filterResults()
        If Not filterTextBox.Text.Equals(grayedText) Then

            ' This is the number of dt1 columns. It assumes the grid columns
            ' match dt1 by index.
            Dim columnCount As Integer = dt1.Columns.Count
            Dim firstItem As Boolean = True
            Dim filterName As String = ""
            Dim filterExp As String = ""
            Dim filterValue As String = EscapeFilterValue(filterTextBox.Text)

            For i As Integer = 0 To columnCount - 1
                filterName = ResultsGridView.Columns(i).Name
                If firstItem Then
                    ' For text "ab" and columns id and name, the final expression is "id like
                    ' '%ab%' Or name like '%ab%'".
                    filterExp = filterName + String.Format(" like '%{0}%'", filterValue)
                    firstItem = False
                Else
                    filterExp = filterExp + " Or " + filterName + String.Format(" like '%{0}%'", filterValue)
                End If
            Next

            If (mds_batch.Tables.Count > 0) Then

                Dim dv As New DataView(mds_batch.Tables(0))
                If (filterTextBox.TextLength > 0) Then
                    dv.RowFilter = filterExp
                End If
                ResultsGridView.DataSource = dv

            End If

        End If
    End Sub

    ' escapes quotes and wildcard characters so the text is matched literally in a LIKE filter
    Private Shared Function EscapeFilterValue(sValue As String) As String
        ' "O'Neil" becomes "O''Neil" and "50%" becomes "50[%]", so neither breaks the expression
        ' or acts as a wildcard.
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In sValue
            Select Case ch
                Case "'"c
                    sb.Append("''")
                Case "["c, "]"c, "*"c, "%"c
                    sb.Append("[").Append(ch).Append("]")
                Case Else
                    sb.Append(ch)
            End Select
        Next
        Return sb.ToString()
    End Function

    Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyUp
        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            If e.KeyCode = Keys.V Then
                ' The whole box is replaced with the clipboard text, so after Ctrl+V it holds only
                ' what was copied, with nothing kept from before.
                TextBox1.Text = Clipboard.GetText(TextDataFormat.UnicodeText)
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds one identifier name and its entered values for a single submit or Next action.
    ''' </summary>
    Public Class IdentifierLookupObject
        ' identifier is a series key
        Public Sub New()
            sIdentifier = ""
            ' Defaults are empty rather than Nothing, so callers can enumerate the values before
            ' assigning them.
            sIdentifierValues = New String() {}
        End Sub
        Public sIdentifier As String
        Public sIdentifierValues() As String

    End Class

End Class
