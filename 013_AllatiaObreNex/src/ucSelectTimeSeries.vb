' Lets a user pick an entity of a dataset namespace, type one or more identifier values, and
' browse the variables available for those values. Entity names come from namespace metadata at
' load. Each entity switch reloads entity metadata on a BackgroundWorker while the UI thread pumps
' messages until it finishes, then rebuilds the identifier choices and the tab strip. Submitting
' identifiers fetches the latest variables and fills the grid, and a one-shot timer then charts a
' preview of the chosen numeric series. Selected rows become name-keyed hashtables that go to the
' parent BrowseControl for export, copy, preview or drag, and mCurrentFilter names the current
' entity in every server call and URL.
Imports Newtonsoft.Json.Linq
Imports EViewsAllatiaNet
Imports System.ComponentModel
Imports System.Threading
Imports System.Globalization
Imports System.IO

Partial Public Class ucSelectTimeSeries
    ''' <summary>
    ''' Used to re-enter the progress updaters on the status strip's thread when they are called
    ''' from another thread; the second delegate has the same signature and serves the second
    ''' updater.
    ''' </summary>
    Delegate Sub SetProgressCallback(ByVal iPercent As Integer)
    Delegate Sub SetProgressCallback1(ByVal iPercent As Integer)
    ''' <summary>
    ''' Preferences that hold the parser used for every server call, plus the server URL and API key
    ''' that go into browse links.
    ''' </summary>
    Dim mPrefs As ObreNexPrefs
    ''' <summary>
    ''' The hosting browse control. Its size becomes this control's size, and it receives every
    ''' prepared selection.
    ''' </summary>
    Dim mfrmParent As BrowseControl
    Dim mDataSetInfo As ObreNexDataset
    Dim dt1 As DataTable
    ''' <summary>
    ''' Entity names offered as tabs. GetNamespaceMetadata fills the list, and
    ''' PrepareComponentsLayout later sorts it in place.
    ''' </summary>
    Dim mEntitiesList As List(Of String)
    ''' <summary>
    ''' Name of the current entity, used in every parser call, status text and URL. The load step
    ''' replaces any value not found in the entity list with the first entity.
    ''' </summary>
    Dim mCurrentFilter As String = ""
    Dim BackgroundWorker1 As BackgroundWorker
    Dim BackgroundWorker2 As BackgroundWorker
    ''' <summary>
    ''' Wait-loop counters, each passed as the progress increment so later iterations step the bar
    ''' further. They keep growing across calls.
    ''' </summary>
    Dim miDotCnt As Integer = 0
    Dim miDotCnt1 As Integer = 0
    ''' <summary>
    ''' Entity metadata keyed by variable name, each value a string dictionary with keys such as
    ''' "type" and "description". The worker threads and Timer3 write it, and FillDataGrid reads it.
    ''' </summary>
    Dim mEntityMetaHT As Hashtable
    ''' <summary>
    ''' Filled as an out-parameter of GetEntityMetadata. Its keys are the candidate lookup fields
    ''' offered in identifierCB.
    ''' </summary>
    Dim mlookupFieldsHT As Hashtable
    ''' <summary>
    ''' Created once. PrepareComponentsLayout adds entity links to it only while it is empty, so
    ''' later reloads only re-highlight the current tab.
    ''' </summary>
    Dim EntitiesTabsLayoutPanel1 As TableLayoutPanel = New TableLayoutPanel()
    Dim mds_batch As DataSet = New DataSet("TimeSeriesDS")
    Dim mdv As DataView
    ''' <summary>
    ''' Latest variables: each variable name maps to a hashtable of sub-name lists, or to Nothing
    ''' for a plain variable. It is set to Nothing when the fetch worker fails, and FillDataGrid
    ''' then does nothing.
    ''' </summary>
    Dim mVarsList As Dictionary(Of String, Hashtable) = New Dictionary(Of String, System.Collections.Hashtable)
    ''' <summary>
    ''' Holds the current variable list as its single table. FillDataGrid replaces that table, and
    ''' filterResults builds views over table 0.
    ''' </summary>
    Dim mds As DataSet = New DataSet("Series")
    ''' <summary>
    ''' Guard that stops CheckAllCB_CheckedChanged from rewriting rows while RestoreCheckAllCB sets
    ''' the box.
    ''' </summary>
    Dim mbSkipCheckChange As Boolean
    ''' <summary>
    ''' Name and type of the variable to preview. PreviewVariable draws a chart only when the type
    ''' is "double" or "long".
    ''' </summary>
    Dim mCurrentPreviewVariable As String = ""
    Dim mCurrentPreviewVariableType As String = ""
    ''' <summary>
    ''' Identifier field and values captured on submit. BackgroundWorker2 reads them on its own
    ''' thread.
    ''' </summary>
    Dim mIdentifier As New IdentifierLookupObject
    ''' <summary>
    ''' URL opened by the browse link and the menu item. It is set by the metadata load and again by
    ''' each preview from its series file string.
    ''' </summary>
    Dim mUrlBrowse As String
    Dim mSelectedRows As Collection = New Collection
    ''' <summary>
    ''' Names of the selected rows, recorded on a Ctrl-click or after a key press, so the Sorted
    ''' handler can reselect them.
    ''' </summary>
    Dim mSelectedVariables As List(Of String) = New List(Of String)
    Private dragBoxFromMouseDown As Rectangle
    Private rowIndexFromMouseDown As Integer
    Private lastLeftMouseDownArgs As MouseEventArgs
    ''' <summary>
    ''' A lookup field name paired with the values typed in TextBox1. A series key is built from it
    ''' as field=value.
    ''' </summary>
    Public Class IdentifierLookupObject
        Public sIdentifier As String = ""
        Public sIdentifierValues As String() = New String() {}
    End Class


    ''' <summary>
    ''' frmParent is stored in a BrowseControl field, so it must be a BrowseControl or the
    ''' assignment throws an invalid cast. The chart stays hidden and empty until a numeric preview
    ''' is drawn.
    ''' </summary>
    Public Sub New(ByVal frmParent As UserControl, ByRef rPrefs As ObreNexPrefs, ByRef datasetObject As ObreNexDataset)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Chart1.Visible = False
        Chart1.Series.Clear()
        mfrmParent = frmParent   'The Browse control
        mPrefs = rPrefs         'JSON Preferences
        mDataSetInfo = datasetObject 'Data Set selected information namespace
    End Sub

    ''' <summary>
    ''' Runs entity discovery before the first metadata load. The order matters because
    ''' GetMetaInformation uses mCurrentFilter, which is chosen here from mEntitiesList.
    ''' </summary>
    Private Sub ucSelectTimeSeries_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Size = mfrmParent.Size ' Size of pannel that viewer needs

        ' mEntitiesList is passed ByRef and replaced with a fresh list built from the namespace
        ' metadata.
        Dim dicNamespaceMeta As Hashtable = GetNamespaceMetadata(mEntitiesList)

        'Existing Tabs (entities) if not available go to the first one on the list returned
        If mEntitiesList.Contains(mCurrentFilter) = False Then
            mCurrentFilter = mEntitiesList(0)
        End If

        ' A namespace with a "Batch" entry gets a table, which the submit and Timer3 paths clear
        ' before each lookup.
        If CType(dicNamespaceMeta("Batch"), Dictionary(Of String, String)) IsNot Nothing Then
            dt1 = New DataTable("TimeSeries")
        End If

        ' Clears the one-shot skip flag so the first preview after loading is not swallowed.
        mbSkipSelectChange = False
        'Get Entities from server and get meta information for them.
        GetMetaInformation()
        StatusLabel.Text = mDataSetInfo.dsnamespace + " / " + mCurrentFilter + " / " + "timeseries"
        StatusStrip1.Refresh()
        ' Selects the first lookup field that PrepareComponentsLayout has just put in the list.
        identifierCB.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Returns the full namespace metadata and builds the entity list from it. When both
    ''' "Timeseries" and "Observation" entries exist, "Observation" is the only entity. Otherwise
    ''' each entry's value is read as a string dictionary and kept when its "type" is "ENTITY" in
    ''' any letter case and its "timeseries" string converts to True. For example, name "Price",
    ''' type "entity" and timeseries "True" add "Price".
    ''' </summary>
    Private Function GetNamespaceMetadata(ByRef rEntitiesList As List(Of String)) As Hashtable
        Dim err As New ObreNexAPIError
        Dim sNamespace As String = mDataSetInfo.dsnamespace
        Dim hsh As Hashtable
        Dim ht As Dictionary(Of String, String)
        Dim dic1 As Dictionary(Of String, String)
        Dim dic2 As Dictionary(Of String, String)
        Dim id As Boolean
        Dim sName As String
        rEntitiesList = New List(Of String)
        hsh = mPrefs.parser.GetNamespaceMetadata(sNamespace, err)
        ' A missing key in a Hashtable yields Nothing rather than throwing, and the test below
        ' relies on that.
        dic1 = hsh("Timeseries")
        dic2 = hsh("Observation")

        If (dic1 IsNot Nothing) AndAlso (dic2 IsNot Nothing) Then
            rEntitiesList.Add("Observation")
        Else
            Dim hsh_E As IDictionaryEnumerator = hsh.GetEnumerator
            While hsh_E.MoveNext()
                Dim entity As DictionaryEntry = CType(hsh_E.Current, DictionaryEntry)
                ht = entity.Value
                id = CType(ht("timeseries"), Boolean)
                sName = ht("name")
                If ht("type").ToUpper.Equals("ENTITY") Then
                    If id Then rEntitiesList.Add(sName)
                End If
            End While
        End If
        Return hsh
    End Function

    ''' <summary>
    ''' Loads metadata for the current entity on a fresh worker thread and blocks here until it
    ''' finishes, then rebuilds the layout and the browse URL. The wait loop calls
    ''' Application.DoEvents, which keeps the window responsive and pumps the worker's completion.
    ''' PrepareComponentsLayout must come after the loop because it enumerates mlookupFieldsHT,
    ''' which the worker sets.
    ''' </summary>
    Private Sub GetMetaInformation()

        '  Create a BackgroundWorker object
        BackgroundWorker1 = New BackgroundWorker
        'Setup properties/events for BackgroundWorker1 object
        BackgroundWorker1.WorkerReportsProgress = True
        BackgroundWorker1.WorkerSupportsCancellation = True
        ' Sets up OnWork delegate to be executed by BackgroundWorker object
        AddHandler BackgroundWorker1.DoWork, AddressOf BackgroundWorker1_DoWork
        ' Sets up OnWorkCompleted delegate to be executed by BackgroundWorker object
        AddHandler BackgroundWorker1.RunWorkerCompleted, AddressOf BackgroundWorker1_RunWorkerCompleted
        ' Sets up OnWorkChanged delegate to be executed by BackgroundWorker object
        AddHandler BackgroundWorker1.ProgressChanged, AddressOf BackgroundWorker1_ProgressChanged
        Cursor = Cursors.WaitCursor
        ' Start BackgroundWorker
        BackgroundWorker1.RunWorkerAsync()
        ' Loop until worker thread activity stops
        While (BackgroundWorker1.IsBusy)
            ' Update status bar to let the user know that work is happening!
            UpdateStatusBarProgress(miDotCnt)
            Application.DoEvents()
            ' Increment counter
            miDotCnt += 1
        End While

        PrepareComponentsLayout()

        ' Resets the bar that the wait loop pushed toward its maximum.
        ToolStripProgressBar1.Value = 0
        Cursor = Cursors.Default
        StatusLabel.Text = mDataSetInfo.dsnamespace + " / " + mCurrentFilter + " / " + "timeseries"
        ' Builds server/namespace/entity/timeseries with format=HTML and the preference API key as
        ' query parameters. The browse link opens this page until a preview replaces it.
        mUrlBrowse = mPrefs.ServerURL + "/" + mDataSetInfo.dsnamespace + "/" + mCurrentFilter + "/" + "timeseries" + "?format=HTML" + "&apikey=" + mPrefs.apiKey
    End Sub

    ''' <summary>
    ''' Runs on a pool thread. mlookupFieldsHT is replaced before the call because GetEntityMetadata
    ''' fills the table it is given. The UI thread reads both fields only after IsBusy turns false.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim err As New ObreNexAPIError
        mlookupFieldsHT = New Hashtable
        mEntityMetaHT = mPrefs.parser.GetEntityMetadata(mDataSetInfo.dsnamespace, mCurrentFilter, err, mlookupFieldsHT)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Marshals to the status strip's thread when needed, then advances the bar by iperc.
    ''' ToolStripProgressBar.Increment stops at the maximum, so the growing loop counter fills the
    ''' bar quickly and then holds it full.
    ''' </summary>
    Private Sub UpdateStatusBarProgress(ByVal iperc As Integer)
        If StatusStrip1.InvokeRequired Then
            Dim d As New SetProgressCallback(AddressOf UpdateStatusBarProgress)
            StatusStrip1.Invoke(d, New Object() {iperc})
        Else
            ToolStripProgressBar1.Increment(iperc)
        End If
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        UpdateStatusBarProgress(e.ProgressPercentage)
    End Sub

    ''' <summary>
    ''' Rebuilds the identifier choices from mlookupFieldsHT and builds the entity tab strip on its
    ''' first call. Later calls only highlight the current tab.
    ''' </summary>
    Public Sub PrepareComponentsLayout()

        Dim lookupList As New List(Of String)
        Dim hsh_E As IDictionaryEnumerator = mlookupFieldsHT.GetEnumerator
        Dim lookupEntity As DictionaryEntry
        Dim strKey As String
        ' Keeps keys that are exactly "isin" or "cusip", or that contain "ID" once upper-cased. So
        ' "securityId" and also "valid" qualify, while "ticker" does not. The kept keys are sorted
        ' before they fill identifierCB.
        While hsh_E.MoveNext()
            lookupEntity = CType(hsh_E.Current, DictionaryEntry)
            strKey = lookupEntity.Key.ToString.ToUpper
            If lookupEntity.Key.ToString.Equals("isin") OrElse lookupEntity.Key.ToString.Equals("cusip") OrElse strKey.Contains("ID") Then
                lookupList.Add(lookupEntity.Key.ToString)
            End If
        End While
        lookupList.Sort()
        identifierCB.Items.Clear()
        For Each sLookupField As String In lookupList
            identifierCB.Items.Add(sLookupField)
        Next
        If identifierCB.Items.Count > 0 Then
            identifierCB.SelectedIndex = 0
        End If
        TextBox1.Visible = True
        TextBox1.Enabled = True

        ' Tabs are made only when there is more than one entity. With a single entity, no links
        ' are created.
        If mEntitiesList IsNot Nothing And mEntitiesList.Count > 1 Then

            EntitiesTabsLayoutPanel1.Visible = True

            If EntitiesTabsLayoutPanel1.Controls.Count = 0 Then

                EntitiesTabsLayoutPanel1.ColumnCount = mEntitiesList.Count
                EntitiesTabsLayoutPanel1.RowCount = 1

                ' Sorts the shared list in place, then moves "Price" to the front, so
                ' {"Volume","Price","Dividend"} gives tabs Price, Dividend, Volume. Each link's
                ' Name is its entity name, which Controls.Find relies on later.
                mEntitiesList.Sort()

                'Bring Price to first position
                If mEntitiesList.Contains("Price") Then
                    mEntitiesList.Remove("Price")
                    mEntitiesList.Insert(0, "Price")
                End If

                Dim icnt As Integer = 0

                For Each sEntity As String In mEntitiesList
                    Dim LE As New LinkLabel()


                    LE.AutoSize = True
                    LE.BackColor = System.Drawing.SystemColors.ButtonFace
                    LE.TextAlign = Drawing.ContentAlignment.MiddleCenter
                    LE.Dock = DockStyle.Top
                    LE.ForeColor = Drawing.SystemColors.ButtonHighlight
                    LE.LinkColor = Drawing.Color.Black
                    LE.Location = New Point(394, 0)
                    LE.Margin = New Padding(4, 0, 4, 0)
                    LE.Name = sEntity
                    LE.TabIndex = 1
                    LE.TabStop = True
                    If mEntitiesList.Count > 1 Then
                        LE.Text = sEntity
                    End If
                    LE.ActiveLinkColor = System.Drawing.Color.Black
                    LE.LinkBehavior = LinkBehavior.NeverUnderline
                    LE.TextAlign = Drawing.ContentAlignment.MiddleCenter

                    EntitiesTabsLayoutPanel1.Controls.Add(LE, icnt, 0)
                    ' Up to six entities split the width evenly as percentages: 3 entities give
                    ' CInt(33.3)=33 each, and 6 give CInt(16.67)=17. More entities get no column
                    ' styles and rely on AutoScroll.
                    If mEntitiesList.Count <= 6 Then
                        Dim ColumnStyle As New ColumnStyle()
                        ColumnStyle.SizeType = SizeType.Percent
                        ColumnStyle.Width = CInt(100 / EntitiesTabsLayoutPanel1.ColumnCount)
                        EntitiesTabsLayoutPanel1.ColumnStyles.Add(ColumnStyle)
                    End If

                    AddHandler LE.LinkClicked, AddressOf Me.LinkLabel1_LinkClicked

                    ' Highlights the tab of the current entity; every other tab keeps the default
                    ' colours.
                    If LE.Text.Equals(mCurrentFilter) Then
                        LE.BackColor = System.Drawing.SystemColors.ControlDarkDark
                        LE.LinkColor = Drawing.Color.GhostWhite
                        LE.ActiveLinkColor = Drawing.Color.GhostWhite
                    End If

                    icnt = icnt + 1
                Next
            Else
                ' On later calls, finds the current tab by control Name anywhere under this
                ' control and highlights it. EntityClick resets the others.
                Dim LEstep As LinkLabel = CType(Controls.Find(mCurrentFilter, True).GetValue(0), LinkLabel)
                LEstep.BackColor = System.Drawing.SystemColors.ControlDarkDark
                LEstep.LinkColor = Drawing.Color.GhostWhite
                LEstep.ActiveLinkColor = Drawing.Color.GhostWhite
            End If


            EntitiesTabsLayoutPanel1.Dock = DockStyle.Fill
            EntitiesTabsLayoutPanel1.AutoScroll = True

            ' Places the tab strip in the first cell of the designer's layout panel.
            EntitiesTableLayoutPanel1.Controls.Add(EntitiesTabsLayoutPanel1, 0, 0)
            ToolStripProgressBar1.Visible = False
        Else
            EntitiesTabsLayoutPanel1.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Finds the clicked link from its cell position, takes its Name as the new entity, highlights
    ''' it and reloads through EntityClick. The local mlookupFieldsHT hides the field, so this
    ''' handler leaves the lookup table itself untouched.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Dim err As New ObreNexAPIError

        Dim mlookupFieldsHT As New Hashtable
        Dim LE As LinkLabel
        Dim ibatch As Integer
        ibatch = EntitiesTabsLayoutPanel1.GetRow(sender)
        Dim imeasure = EntitiesTabsLayoutPanel1.GetColumn(sender)
        LE = EntitiesTabsLayoutPanel1.GetControlFromPosition(imeasure, ibatch)
        mCurrentFilter = LE.Name
        LE.BackColor = System.Drawing.SystemColors.ControlDarkDark
        LE.LinkColor = Drawing.Color.GhostWhite
        LE.ActiveLinkColor = Drawing.Color.GhostWhite
        EntityClick()
    End Sub

    ''' <summary>
    ''' Shows the new entity in the status bar and resets every other tab's colours by comparing
    ''' link text with mCurrentFilter. It then reloads metadata synchronously, clears TextBox1 and
    ''' starts Timer2.
    ''' </summary>
    Private Sub EntityClick()

        'Mark back all other tabs
        StatusLabel.Text = mDataSetInfo.dsnamespace + " / " + mCurrentFilter + " / " + "timeseries"
        StatusStrip1.Refresh()
        For Each sLink As LinkLabel In EntitiesTabsLayoutPanel1.Controls
            Dim sCurrentEntity As String = sLink.Text
            If mCurrentFilter.Equals(sCurrentEntity) = False Then
                sLink.BackColor = SystemColors.ButtonFace
                sLink.LinkColor = Drawing.Color.Black
                sLink.ActiveLinkColor = Drawing.Color.Black
            End If
        Next
        GetMetaInformation()

        TextBox1.Clear()

        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Hides this control and shows the first ucSearchDatasets among the parent's controls. If
    ''' there is none, nothing is shown.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        Me.Hide()

        For Each ctl As Control In mfrmParent.Controls
            If TypeOf ctl Is ucSearchDatasets Then
                ctl.Show()
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Re-selects an entity by name and runs EntityClick, which reloads metadata and clears
    ''' TextBox1. It does nothing when no tabs exist, as with a single entity.
    ''' </summary>
    Private Sub SelectEntity(ByVal sEntity As String)
        If EntitiesTabsLayoutPanel1.Controls.Count > 0 Then
            Dim LEstep As LinkLabel = CType(Controls.Find(sEntity, True).GetValue(0), LinkLabel)
            mCurrentFilter = LEstep.Name
            LEstep.BackColor = System.Drawing.SystemColors.ControlDarkDark
            LEstep.LinkColor = Drawing.Color.GhostWhite
            LEstep.ActiveLinkColor = Drawing.Color.GhostWhite
            EntityClick()
        End If
    End Sub

    ''' <summary>
    ''' One-shot flag. A Ctrl+left mouse down on the grid sets it, which makes the next
    ''' PreviewVariable return at once and clear the flag.
    ''' </summary>
    Private mbSkipSelectChange As Boolean
    ''' <summary>
    ''' Splits TextBox1 on spaces and commas and drops empty parts, so "A1, B2  C3" gives A1, B2 and
    ''' C3. Each value is checked with the server as field=value. For a valid key, BackgroundWorker2
    ''' fetches the variable list while this thread waits, then the grid is refilled and the preview
    ''' row selected. The worker always queries the first value, and each valid key rewrites the
    ''' status bar with that key.
    ''' </summary>
    Private Sub submitBtn_Click(sender As Object, e As EventArgs) Handles submitBtn.Click
        ToolStripProgressBar1.Visible = True
        Dim err As New ObreNexAPIError
        If TextBox1.Text.Length > 0 Then
            Application.DoEvents()
            btnNext.Enabled = True
            Dim sId_Values As String() = TextBox1.Text.Split(New String() {" ", ","}, StringSplitOptions.RemoveEmptyEntries)
            mIdentifier.sIdentifier = identifierCB.GetItemText(identifierCB.SelectedItem)
            mIdentifier.sIdentifierValues = sId_Values

            If dt1 IsNot Nothing Then
                dt1.Clear()
            End If

            For Each sKey As String In mIdentifier.sIdentifierValues

                Dim sKeyValue As String = mIdentifier.sIdentifier + "=" + sKey

                If mPrefs.parser.CheckSeriesKeyExist(mDataSetInfo.dsnamespace, mCurrentFilter, sKeyValue, err) Then
                    ' Replaced before the worker starts because GetEntityMetadata fills the table
                    ' passed to it.
                    mlookupFieldsHT = New Hashtable
                    '  Create a BackgroundWorker object
                    BackgroundWorker2 = New BackgroundWorker
                    'Setup properties/events for BackgroundWorker1 object
                    BackgroundWorker2.WorkerReportsProgress = True
                    BackgroundWorker2.WorkerSupportsCancellation = True
                    ' Sets up OnWork delegate to be executed by BackgroundWorker object
                    AddHandler BackgroundWorker2.DoWork, AddressOf BackgroundWorker2_DoWork
                    ' Sets up OnWorkCompleted delegate to be executed by BackgroundWorker object
                    AddHandler BackgroundWorker2.RunWorkerCompleted, AddressOf BackgroundWorker2_RunWorkerCompleted
                    ' Sets up OnWorkChanged delegate to be executed by BackgroundWorker object
                    AddHandler BackgroundWorker2.ProgressChanged, AddressOf BackgroundWorker2_ProgressChanged
                    Cursor = Cursors.WaitCursor
                    ' Start BackgroundWorker
                    BackgroundWorker2.RunWorkerAsync()
                    ' Loop until worker thread activity stops
                    While (BackgroundWorker2.IsBusy)
                        ' Update status bar to let the user know that work is happening!
                        UpdateStatusBarProgress1(miDotCnt1)
                        Application.DoEvents()
                        ' Increment counter
                        miDotCnt1 += 1
                    End While
                    Cursor = Cursors.Default
                    FillDataGrid()

                    For Each vRow As DataGridViewRow In VariablesDataGridView.Rows
                        ' FillDataGrid has just set mCurrentPreviewVariable to its auto-preview
                        ' choice, so this selects and scrolls to that row.
                        If vRow.Cells.Item("Name").Value.Equals(mCurrentPreviewVariable) Then
                            VariablesDataGridView.Rows(vRow.Index).Selected = True
                            VariablesDataGridView.FirstDisplayedScrollingRowIndex = vRow.Index
                            Exit For
                        End If
                    Next

                    ToolStripProgressBar1.Value = 0
                    ToolStripProgressBar1.Visible = False
                    StatusLabel.Text = mDataSetInfo.dsnamespace + " / " + mCurrentFilter + " / " + "timeseries " + sKeyValue
                Else
                    ' An unknown key is reported with a colon, e.g. "isin:A1 is not valid."
                    ' Re-selecting the entity clears TextBox1, and the loop goes on with the
                    ' remaining values.
                    sKeyValue = sKeyValue.Replace("=", ":")
                    MsgBox(sKeyValue + " is not valid.")
                    SelectEntity(mCurrentFilter)
                    TextBox1.Focus()
                End If
            Next
        Else
            MsgBox("Please enter a valid identification.")
        End If

    End Sub
    ''' <summary>
    ''' Divides the loop counter by 100, and the Double is rounded to an Integer for Increment using
    ''' banker's rounding. So counts up to 50 add nothing, 150 adds 2 and 250 adds 2. Every call
    ''' also sets the status text.
    ''' </summary>
    Private Sub UpdateStatusBarProgress1(ByVal iperc As Integer)
        If StatusStrip1.InvokeRequired Then
            Dim d As New SetProgressCallback1(AddressOf UpdateStatusBarProgress1)
            StatusStrip1.Invoke(d, New Object() {iperc})
        Else
            ToolStripProgressBar1.Increment(iperc / 100)
        End If
        StatusLabel.Text = "Getting variable names..."
    End Sub
    ''' <summary>
    ''' Uses mIdentifier as set before the worker started, and queries with the first identifier
    ''' value only. Both fields are read after the wait loop ends.
    ''' </summary>
    Private Sub BackgroundWorker2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim err As New ObreNexAPIError
        mVarsList = mPrefs.parser.GetLatestVariables(mDataSetInfo.dsnamespace, mCurrentFilter, mIdentifier.sIdentifier, mIdentifier.sIdentifierValues(0), "", err)
        mEntityMetaHT = mPrefs.parser.GetEntityMetadata(mDataSetInfo.dsnamespace, mCurrentFilter, err, mlookupFieldsHT)
    End Sub

    ''' <summary>
    ''' This runs inside a DoEvents call of the wait loop. A failure therefore clears mVarsList
    ''' before submitBtn_Click calls FillDataGrid, which then leaves the grid as it was.
    ''' </summary>
    Private Sub BackgroundWorker2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing Then
            mVarsList = Nothing
            MsgBox(e.Error.Message)
        End If
    End Sub

    Private Sub BackgroundWorker2_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        UpdateStatusBarProgress(e.ProgressPercentage)
    End Sub
    ''' <summary>
    ''' Builds a four-column table (icon bytes, Name, Type, Description) from mVarsList and binds
    ''' it. Identifier, batch and as-of variables are dropped, and each other variable becomes one
    ''' row. A variable with a sub-list hashtable becomes one row per sub-name instead, named
    ''' variable.key.sub, so "rating" with {"agency": ["score","outlook"]} gives rating.agency.score
    ''' and rating.agency.outlook.
    ''' </summary>
    Private Sub FillDataGrid()

        Dim err As New ObreNexAPIError
        If mVarsList Is Nothing Then
            Exit Sub
        End If
        Dim vdt As DataTable = New DataTable(mCurrentFilter)
        vdt.Columns.Add("SeriesIco", GetType(Byte()))
        vdt.Columns.Add("Name", GetType(String))
        vdt.Columns.Add("Type", GetType(String))
        vdt.Columns.Add("Description", GetType(String))
        Dim ds As DataRow
        For Each kvp As KeyValuePair(Of String, Hashtable) In mVarsList
            Dim vnamelist As List(Of String) = New List(Of String)
            Dim variable As String = kvp.Key
            Dim vht As Hashtable = kvp.Value
            Dim varTypeU As String = ""
            ' Names that are skipped: "asOf", "asOfDateTime", anything containing "batch", "isin",
            ' "cusip", and names ending in lower-case "id" by ordinal match. So "issuerid" is
            ' hidden, but "issuerID" stays.
            If variable.Equals("asOf") OrElse variable.Equals("asOfDateTime") OrElse variable.Contains("batch") OrElse variable.Equals("isin") OrElse variable.Equals("cusip") OrElse variable.EndsWith("id", StringComparison.Ordinal) Then
                Continue For
            End If
            Dim varDescriptionU As String = ""
            Dim varmetadata As Dictionary(Of String, String)
            varmetadata = mEntityMetaHT(variable)
            If varmetadata IsNot Nothing Then
                If varmetadata.ContainsKey("type") Then
                    varTypeU = varmetadata("type")
                End If
                If varmetadata.ContainsKey("description") Then
                    varDescriptionU = varmetadata("description")
                End If
            End If
            Dim imgArray As Byte()
            Dim imgConvert As New ImageConverter()
            ' Chooses the icon: double or long uses image 0, any type containing "date" uses image
            ' 2, and all others use image 1. The bytes go into the Byte() column.
            If varTypeU.Equals("double") OrElse varTypeU.Equals("long") Then
                imgArray = CType(imgConvert.ConvertTo(ImageList1.Images(0), GetType(Byte())), Byte())
            ElseIf varTypeU.Contains("date") Then
                imgArray = CType(imgConvert.ConvertTo(ImageList1.Images(2), GetType(Byte())), Byte())
            Else
                imgArray = CType(imgConvert.ConvertTo(ImageList1.Images(1), GetType(Byte())), Byte())
            End If
            If vht IsNot Nothing Then
                Dim entity_type As String = ""
                If varmetadata IsNot Nothing AndAlso varmetadata.ContainsKey("type") Then
                    entity_type = varmetadata("type")
                End If
                ' Fetched once per expanded variable. entity_type is the variable's "type" value,
                ' or empty when its metadata has none.
                Dim mVariableMetaHT As System.Collections.Hashtable = mPrefs.parser.GetVariableMetadata(mDataSetInfo.dsnamespace, entity_type, err)
                Dim hsh_E As IDictionaryEnumerator = vht.GetEnumerator
                While hsh_E.MoveNext()
                    Dim locVar As DictionaryEntry = CType(hsh_E.Current, DictionaryEntry)
                    Dim locVarsList As List(Of String) = locVar.Value
                    For Each locvarName As String In locVarsList
                        Dim locvarvarmetadata As Dictionary(Of String, String) = mVariableMetaHT(locvarName)
                        ds = vdt.NewRow
                        Dim Name As String = variable + "." + locVar.Key.ToString + "." + locvarName
                        vnamelist.Add(Name)
                        ds("SeriesIco") = imgArray
                        ds("Name") = Name
                        ' Missing sub-variable metadata leaves Type and Description empty instead
                        ' of failing.
                        ds("Type") = If(locvarvarmetadata Is Nothing, "", locvarvarmetadata("type"))
                        ds("Description") = If(locvarvarmetadata Is Nothing, "", locvarvarmetadata("description"))
                        vdt.Rows.Add(ds)
                    Next
                End While
            Else
                ds = vdt.NewRow
                ds("SeriesIco") = imgArray
                ds("Name") = variable
                ds("Type") = varTypeU
                ds("Description") = varDescriptionU
                vdt.Rows.Add(ds)
            End If
        Next
        ' Clearing first makes the new table index 0, which both mdv here and filterResults read.
        ' The Contains test then always passes.
        mds.Tables.Clear()
        If mds.Tables.Contains(mCurrentFilter) = False Then
            mds.Tables.Add(vdt)
        End If
        mdv = New DataView(mds.Tables(0))
        VariablesDataGridView.DataSource = mdv

        Dim columnHeaderStyle As DataGridViewCellStyle = VariablesDataGridView.ColumnHeadersDefaultCellStyle

        'Name
        VariablesDataGridView.Columns(1).MinimumWidth = 150

        ' Column indexes follow the table's column order: 0 icon, 1 Name, 2 Type, 3 Description.
        VariablesDataGridView.Columns(0).HeaderText = ""

        VariablesDataGridView.Columns(0).Width = 35
        VariablesDataGridView.Columns(0).Frozen = True
        VariablesDataGridView.Columns(1).ReadOnly = True

        VariablesDataGridView.Columns(2).ReadOnly = True
        VariablesDataGridView.Columns(3).ReadOnly = True

        ' Sorting by Name raises the Sorted handler, which reselects rows from mSelectedVariables
        ' or from the preview name.
        VariablesDataGridView.Sort(VariablesDataGridView.Columns(1), ListSortDirection.Ascending)
        VariablesDataGridView.ColumnHeadersHeight = 30
        VariablesDataGridView.DefaultCellStyle.SelectionBackColor = Color.LightGray
        VariablesDataGridView.DefaultCellStyle.SelectionForeColor = Color.Black

        VariablesDataGridView.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        SearchPanel.Visible = True
        filterTextBox.Visible = True
        ' Setting the placeholder raises TextChanged, and filterResults ignores text equal to
        ' grayedText, so the full list stays shown. grayedText is an instance field, initialised
        ' before the constructor body runs even though it is declared further down.
        filterTextBox.Text = grayedText
        filterTextBox.ForeColor = Color.Gray
        filterTextBox.Enabled = True
        OpenToolStripMenuItem.Enabled = True
        CopyStripMenuItem.Enabled = True
        OpenLinkToolStripMenuItem.Enabled = True

        'Auto Preview variable 
        If VariablesDataGridView.Rows.Count > 0 Then
            mCurrentPreviewVariable = CType(VariablesDataGridView.Rows(0).Cells(1).Value, String)
        End If
        ' The preview defaults to the first row, when there is one, and then moves to the first
        ' double or long row.
        For Each vRow As DataGridViewRow In VariablesDataGridView.Rows
            Dim sType As String = CType(vRow.Cells(2).Value, String)
            Dim sName As String = CType(vRow.Cells(1).Value, String)
            If sType.Equals("double") OrElse sType.Equals("long") Then
                mCurrentPreviewVariable = sName
                mCurrentPreviewVariableType = sType
                Exit For
            End If
        Next
        ' The preview runs on Timer1's next tick rather than here, after this method and its
        ' caller have returned.
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Serialises an icon to its file-format bytes through a memory stream.
    ''' </summary>
    Public Function GetByteArrayFromIcon(ByVal icoSource As Icon) As Byte()

        Dim ms As New IO.MemoryStream
        icoSource.Save(ms)

        Return ms.ToArray
    End Function

    ''' <summary>
    ''' Writes the check-all state into column 0 of every row, unless RestoreCheckAllCB is the one
    ''' setting the box.
    ''' </summary>
    Private Sub CheckAllCB_CheckedChanged(sender As Object, e As EventArgs) Handles CheckAllCB.CheckedChanged
        If mbSkipCheckChange = False Then
            Dim vRow As DataGridViewRow
            For Each vRow In VariablesDataGridView.Rows
                vRow.Cells(0).Value = CheckAllCB.Checked
            Next
        End If
    End Sub
    ''' <summary>
    ''' Commits any pending edit first so the clicked cell's value is stored. A header click (row
    ''' -1) is ignored. Otherwise the clicked row becomes the preview target, and Timer1 schedules
    ''' the preview.
    ''' </summary>
    Private Sub VariablesDataGridView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles VariablesDataGridView.CellContentClick
        VariablesDataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)

        If e.RowIndex > -1 Then
            mCurrentPreviewVariable = CType(VariablesDataGridView.Rows.Item(e.RowIndex).Cells(1).Value, String)
            mCurrentPreviewVariableType = CType(VariablesDataGridView.Rows.Item(e.RowIndex).Cells(2).Value, String)
            Timer1.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Counts rows whose column 0 equals "1" under loose comparison, and enables btnNext when any
    ''' is counted. The check-all box is ticked only when every row is counted and there is at least
    ''' one row, so an empty grid leaves it clear. The guard flag around the assignment keeps
    ''' CheckedChanged from rewriting the rows.
    ''' </summary>
    Private Sub RestoreCheckAllCB()

        Dim vbChecked As Boolean = False
        Dim iTotalChecked As Integer = 0
        Dim iRequiredRows As Integer = 0
        Dim vRow As DataGridViewRow
        For Each vRow In VariablesDataGridView.Rows
            If vRow.Cells(0).Value = "1" Then
                iTotalChecked += 1
            End If
        Next

        If iTotalChecked > 0 Then
            btnNext.Enabled = True
        Else
            btnNext.Enabled = False
        End If
        'Set Check All Box
        If VariablesDataGridView.RowCount = iTotalChecked Then
            If VariablesDataGridView.RowCount > 0 Then
                vbChecked = True
            End If
        End If
        mbSkipCheckChange = True
        CheckAllCB.Checked = vbChecked
        mbSkipCheckChange = False
    End Sub

    ''' <summary>
    ''' Charts the current preview variable for the first identifier value. The series name is
    ''' namespace__entity__field=value__variable, e.g. "ns__Price__isin=A1__close". ReadSeries fills
    ''' the ids, values, dates and a file string. Numeric types are charted, and other types get a
    ''' text message. Afterwards the file string, switched from JSON to HTML format, becomes the
    ''' browse URL, and the preview row's first cell is selected.
    ''' </summary>
    Private Sub PreviewVariable()

        If mbSkipSelectChange Then
            mbSkipSelectChange = False
            Exit Sub
        End If

        'Show preview of selected rows when multiple selection is made
        If VariablesDataGridView.SelectedRows.Count > 1 Then
            Chart1.Series.Clear()
            Chart1.Visible = False
            RichTextBox1.Visible = True
            RichTextBox1.Text = "No preview avaiable for multiple selections"
            Exit Sub
        End If

        Dim err As New ObreNexAPIError
        ' These locals shadow the class fields of the same names, so a preview never changes the
        ' tables that FillDataGrid and the entity code read.
        Dim mlookupFieldsHT As New Hashtable
        Dim mVariablesList As New List(Of String)
        Dim mEntityMetaHT As New Hashtable
        Dim mInvCulture As New CultureInfo("en-US")
        Dim tempFileName As String = ""

        Cursor = Cursors.WaitCursor
        Application.DoEvents()

        Dim mSeriesBatchName As String = mDataSetInfo.dsnamespace + "__" + mCurrentFilter + "__"

        Dim miId As New IdentifierLookupObject
        Dim sVariable As String = mCurrentPreviewVariable
        Dim sId_Values As String() = TextBox1.Text.Split(New String() {" ", ","}, StringSplitOptions.RemoveEmptyEntries)
        miId.sIdentifier = identifierCB.GetItemText(identifierCB.SelectedItem)
        miId.sIdentifierValues = sId_Values

        Dim mSeriesName As String = ""
        Dim mfile As String = ""
        Dim sKeyValue As String = miId.sIdentifier + "=" + miId.sIdentifierValues(0)

        mSeriesName = mSeriesBatchName + sKeyValue + "__" + sVariable
        Dim dataVals = New Object
        Dim timeVals = New Object
        Dim ids = New Object

        If mPrefs.parser.ReadSeries(mSeriesName, ids, dataVals, timeVals, err, mfile) Then
            If mCurrentPreviewVariableType.Equals("double") OrElse mCurrentPreviewVariableType.Equals("long") Then

                RichTextBox1.Visible = False
                Chart1.Series.Clear()
                Chart1.Visible = True

                Dim list As New List(Of Double)
                ' NaN values are left out only when finding the axis bounds; every value is still
                ' plotted below.
                For i As Double = 0 To dataVals.Length - 1
                    If Not Double.IsNaN(dataVals(i)) Then
                        list.Add(dataVals(i))
                    End If
                Next

                If list.Count > 0 Then
                    ' The Double extremes are widened outward to whole numbers, so the
                    ' axis bounds are integers. Values from 10.2 to 35.9 give a minimum of 10 and
                    ' a maximum of 36.
                    Dim iMax As Long = CLng(Math.Ceiling(list.Max()))
                    Dim iMin As Long = CLng(Math.Floor(list.Min()))
                    ' One fifth of the range, rounded to a whole Long: 10 to 36 gives 26/5=5.2, so
                    ' 5.
                    Dim iInterval As Long = (iMax - iMin) / 5
                    Try
                    'Get the first chart area.
                    With Chart1.ChartAreas(0)
                        'Set Y axis minimum value
                        .AxisY.Minimum = iMin
                        'Set Y axis maximum value
                        .AxisY.Maximum = iMax
                        'Set Y axis interval value
                        .AxisY.Interval = iInterval
                        ' Or single value/constant line 
                        If iMin = iMax Then
                            ' A flat series, say all 5, gives minimum 5, maximum 5 and interval 0.
                            ' The maximum becomes 6 with interval 1, so the axis has a span.
                            .AxisY.Maximum = iMax + 1
                            .AxisY.Interval = 1
                        End If
                    End With

                    Dim LineSeries As New DataVisualization.Charting.Series
                    LineSeries.ChartType = DataVisualization.Charting.SeriesChartType.Line
                    LineSeries.Name = sVariable

                    Chart1.Series.Add(LineSeries)

                    ' Each date is parsed with the invariant culture and written as yyyy-MM-dd
                    ' text, so points use string X values. A date that fails to parse keeps Date's
                    ' default and shows as 0001-01-01.
                    For intCount As Integer = 0 To timeVals.Length - 1
                        Dim dtLocalDate As Date
                        Date.TryParse(timeVals(intCount), CultureInfo.InvariantCulture, DateTimeStyles.None, dtLocalDate)
                        Dim sDate = dtLocalDate.ToString("yyyy-MM-dd")
                        LineSeries.Points.AddXY(sDate, dataVals(intCount))
                    Next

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


        mfile = mfile.Replace("format=json", "format=HTML")
        mUrlBrowse = mfile

        ' Selects the first cell of the previewed row, matched by Name.
        For Each vRow As DataGridViewRow In VariablesDataGridView.Rows
            If vRow.Cells.Item("Name").Value.Equals(mCurrentPreviewVariable) Then
                VariablesDataGridView.Rows(vRow.Index).Cells(0).Selected = True
                Exit For
            End If
        Next

        Cursor = Cursors.Default
    End Sub
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        SelectSeries(EViewsAllatia.MessageId.ExportToWorkfile)
    End Sub

    ''' <summary>
    ''' One-shot timer: disabling it first means several Timer1 starts between ticks produce a
    ''' single preview.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        PreviewVariable()
    End Sub

    ''' <summary>
    ''' Does the same lookup as submitBtn_Click, but on the UI thread and without a worker. Each
    ''' valid key fetches the variables for the first value and the metadata, then refills the grid,
    ''' and the status bar shows no key. Invalid keys are reported and the entity is re-selected.
    ''' Like Timer1, it runs once per start.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        Dim err As New ObreNexAPIError
        If TextBox1.Text.Length > 0 Then
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            Dim mId As New IdentifierLookupObject
            Dim sId_Values As String() = TextBox1.Text.Split(New String() {" ", ","}, StringSplitOptions.RemoveEmptyEntries)
            mId.sIdentifier = identifierCB.GetItemText(identifierCB.SelectedItem)
            mId.sIdentifierValues = sId_Values

            If dt1 IsNot Nothing Then
                dt1.Clear()
            End If

            For Each sKey As String In mId.sIdentifierValues

                Dim sKeyValue As String = mId.sIdentifier + "=" + sKey

                If mPrefs.parser.CheckSeriesKeyExist(mDataSetInfo.dsnamespace, mCurrentFilter, sKeyValue, err) Then
                    mlookupFieldsHT = New Hashtable
                    StatusLabel.Text = "Getting variable names..."
                    mVarsList = mPrefs.parser.GetLatestVariables(mDataSetInfo.dsnamespace, mCurrentFilter, mId.sIdentifier, mId.sIdentifierValues(0), "", err)
                    mEntityMetaHT = mPrefs.parser.GetEntityMetadata(mDataSetInfo.dsnamespace, mCurrentFilter, err, mlookupFieldsHT)
                    FillDataGrid()
                    ToolStripProgressBar1.Value = 0
                    ToolStripProgressBar1.Visible = False
                    StatusLabel.Text = mDataSetInfo.dsnamespace + " / " + mCurrentFilter + " / " + "timeseries "
                Else
                    sKeyValue = sKeyValue.Replace("=", ":")
                    MsgBox(sKeyValue + " is not valid.")
                    SelectEntity(mCurrentFilter)
                    TextBox1.Focus()
                End If
            Next
            Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+A selects only visible rows. After any key, the selected names are recorded for the
    ''' Sorted handler, and the current row becomes the preview target through Timer1.
    ''' </summary>
    Private Sub VariablesDataGridView_KeyUp(sender As Object, e As KeyEventArgs) Handles VariablesDataGridView.KeyUp
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.A Then
            For Each vRow As DataGridViewRow In VariablesDataGridView.Rows
                vRow.Selected = vRow.Visible
            Next
            e.Handled = True
            e.SuppressKeyPress = True
        End If
        mSelectedVariables.Clear()
        For Each vRow As DataGridViewRow In VariablesDataGridView.SelectedRows
            mSelectedVariables.Add(CType(vRow.Cells(1).Value, String))
        Next
        If VariablesDataGridView.CurrentCell.RowIndex > -1 Then
            mCurrentPreviewVariable = CType(VariablesDataGridView.Rows(VariablesDataGridView.CurrentCell.RowIndex).Cells(1).Value, String)
            mCurrentPreviewVariableType = CType(VariablesDataGridView.Rows(VariablesDataGridView.CurrentCell.RowIndex).Cells(2).Value, String)
            Timer1.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Opens mUrlBrowse with the system's default handler and marks the link visited.
    ''' </summary>
    Private Sub BrowseLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles BrowseLink.LinkClicked
        BrowseLink.LinkVisited = True
        System.Diagnostics.Process.Start(mUrlBrowse)
    End Sub

    ''' <summary>
    ''' Sets column 0 of every selected row to vbChecked, except the row at viRowToSkip. The default
    ''' -1 matches no row, so then all selected rows change.
    ''' </summary>
    Private Sub ToggleCheckbox(ByVal vbChecked As Boolean, Optional ByVal viRowToSkip As Integer = -1)

        If VariablesDataGridView.SelectedRows.Count = 0 Then
            Return
        End If

        For Each vRow As DataGridViewRow In VariablesDataGridView.SelectedRows
            If vRow.Index <> viRowToSkip Then ' Skip this row - we're leaving it as is (true or false)
                vRow.Cells(0).Value = vbChecked
            End If
        Next
    End Sub
    ''' <summary>
    ''' Sorting moves rows, so the selection is rebuilt by name. With at most one recorded name,
    ''' only the preview row is selected; otherwise every row whose name is in mSelectedVariables is
    ''' selected.
    ''' </summary>
    Private Sub VariablesDataGridView_Sorted(sender As Object, e As EventArgs) Handles VariablesDataGridView.Sorted
        If mSelectedVariables.Count <= 1 Then
            For Each vRow As DataGridViewRow In VariablesDataGridView.Rows
                If vRow.Cells(1).Value = mCurrentPreviewVariable Then
                    vRow.Selected = True
                Else
                    vRow.Selected = False
                End If
            Next
        Else
            For Each selectedRow As DataGridViewRow In VariablesDataGridView.Rows
                If mSelectedVariables.Contains(CType(selectedRow.Cells(1).Value, String)) Then
                    selectedRow.Selected = True
                Else
                    selectedRow.Selected = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs before the grid applies a Ctrl+left click, so the recorded names are the selection as
    ''' it was before the click. The skip flag makes the next PreviewVariable return without
    ''' drawing.
    ''' </summary>
    Private Sub VariablesDataGridView_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles VariablesDataGridView.CellMouseDown
        If e.Button = MouseButtons.Left AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            mbSkipSelectChange = True
            mSelectedVariables.Clear()
            For Each selectedRow As DataGridViewRow In VariablesDataGridView.SelectedRows
                mSelectedVariables.Add(CType(VariablesDataGridView.Rows(selectedRow.Index).Cells(1).Value, String))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Filters a fresh view of table 0 by the filter text and rebinds the grid. Empty text binds
    ''' the unfiltered view, and the placeholder text leaves the binding unchanged.
    ''' </summary>
    Private Sub filterResults()
        If Not filterTextBox.Text.Equals(grayedText) Then
            If mds.Tables.Count > 0 Then
                Dim vNamesDv As DataView = New DataView(mds.Tables(0))
                If filterTextBox.TextLength > 0 Then
                    Dim frf As String
                    ' These column names must match the ones FillDataGrid creates. The text is
                    ' matched anywhere in each of the three columns.
                    Dim _format As String = "Name like '%{0}%' Or Type like '%{0}%' Or Description like '%{0}%'"
                    frf = String.Format(_format, EscapeRowFilterValue(filterTextBox.Text))
                    vNamesDv.RowFilter = frf
                End If
                VariablesDataGridView.DataSource = vNamesDv
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes user text literal inside a LIKE pattern. [, ], * and % are wrapped in brackets and a
    ''' single quote is doubled, so "50%" becomes "50[%]" and "O'Neil" becomes "O''Neil". Nothing is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function EscapeRowFilterValue(ByVal sValue As String) As String
        If sValue Is Nothing Then Return sValue
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In sValue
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

    Private Sub filterTextBox_TextChanged(sender As Object, e As EventArgs) Handles filterTextBox.TextChanged
        filterResults()
    End Sub
    ''' <summary>
    ''' Placeholder text. The click handler stores the current text here before clearing the box,
    ''' and filterResults skips filtering while the box shows it.
    ''' </summary>
    Private grayedText As String = "Click here enter text"
    Private Sub filterTextBox_Click(sender As Object, e As EventArgs) Handles filterTextBox.Click
        ' While the placeholder is shown, a click clears the box.
        ' Clearing raises TextChanged, which shows all rows.
        If filterTextBox.ForeColor = Color.Gray Then
            grayedText = filterTextBox.Text
            filterTextBox.Text = ""
            filterTextBox.ForeColor = Color.Black
        End If
    End Sub
    ''' <summary>
    ''' Collects the selected rows into a hashtable keyed by full series name,
    ''' namespace__entity__field=value__Name, using only the first identifier value. Each entry maps
    ''' the grid's column names from column 1 onward to the cell values, leaving out the icon. With
    ''' no selection the user is told so. Otherwise the parent prepares the selection and receives
    ''' the message, preceded by AddSelected for an export.
    ''' </summary>
    Private Sub SelectSeries(ByVal Message As EViewsAllatia.MessageId)
        ' Save the list of active column indexes for all selected cells
        Dim iColCnt As Integer = VariablesDataGridView.ColumnCount
        Dim hshColInfo As Hashtable = New Hashtable

        Dim mSeriesBatchName As String = mDataSetInfo.dsnamespace + "__" + mCurrentFilter + "__"

        Dim mId As IdentifierLookupObject = New IdentifierLookupObject
        Dim sId_Values As String() = TextBox1.Text.Split(New String() {" ", ","}, StringSplitOptions.RemoveEmptyEntries)
        mId.sIdentifier = identifierCB.GetItemText(identifierCB.SelectedItem)
        mId.sIdentifierValues = sId_Values
        Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' Loop through rows and build list of ids and associated data.
        If VariablesDataGridView.SelectedRows.Count > 0 Then
            For Each currentSelectedCell As DataGridViewRow In VariablesDataGridView.SelectedRows
                Dim sName As String = ""
                Dim hshColValues As Hashtable = New Hashtable
                For ic As Integer = 1 To iColCnt - 1
                    Dim sColName As String = VariablesDataGridView.Columns(ic).Name
                    hshColValues.Add(sColName, VariablesDataGridView.Rows(currentSelectedCell.Index).Cells(ic).Value)
                Next
                Dim sSeriesVariable As String = mId.sIdentifier + "=" + mId.sIdentifierValues(0)

                sName = mSeriesBatchName + sSeriesVariable + "__" & VariablesDataGridView.Rows(currentSelectedCell.Index).Cells("Name").Value
                hshColInfo.Add(sName, hshColValues)
            Next

        End If

        Dim filecount As Integer = hshColInfo.Count
        If filecount = 0 Then
            MsgBox("No series selected.")
        Else
            Dim dsBrowseControl As BrowseControl = mfrmParent

            If dsBrowseControl.PrepareCurrentSelection(hshColInfo) Then
                If Message = EViewsAllatia.MessageId.ExportToWorkfile Then dsBrowseControl.SendMessage(EViewsAllatia.MessageId.AddSelected, Nothing)
                dsBrowseControl.SendMessage(Message, Nothing)
            End If
        End If
        Cursor = Cursors.Default
    End Sub
    Public Property AllowMultiRowDrag As Boolean = True

    ''' <summary>
    ''' Runs on every mouse move while any button is held. Unlike SelectSeries, it makes one entry
    ''' per selected row and per typed identifier value, so 2 rows and 3 values give 6 keys, and
    ''' each row's entries share one column-value table. The parent turns the selection into bytes,
    ''' which are placed on a DataObject as a memory stream under the
    ''' "EViewsAllatiaBrowserSelection" format and dragged as a copy.
    ''' </summary>
    Private Sub VariablesDataGridView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VariablesDataGridView.MouseMove

        Dim iColCnt As Integer = VariablesDataGridView.ColumnCount

        If VariablesDataGridView.AllowMultiRowDrag AndAlso e.Button <> MouseButtons.None Then
            Dim hshColInfo As Hashtable = New Hashtable

            Dim mSeriesBatchName As String = mDataSetInfo.dsnamespace + "__" + mCurrentFilter + "__"
            Dim mId As New IdentifierLookupObject
            Dim sId_Values As String() = TextBox1.Text.Split(New String() {" ", ","}, StringSplitOptions.RemoveEmptyEntries)
            mId.sIdentifier = identifierCB.GetItemText(identifierCB.SelectedItem)
            mId.sIdentifierValues = sId_Values

            ' Loop through rows and build list of ids and associated data.
            If VariablesDataGridView.SelectedRows.Count > 0 Then
                For Each currentSelectedCell As DataGridViewRow In VariablesDataGridView.SelectedRows
                    Dim sName As String = ""
                    Dim hshColValues As Hashtable = New Hashtable
                    For ic As Integer = 1 To iColCnt - 1
                        Dim sColName As String = VariablesDataGridView.Columns(ic).Name
                        hshColValues.Add(sColName, VariablesDataGridView.Rows(currentSelectedCell.Index).Cells(ic).Value)
                    Next
                    For Each sKey As String In mId.sIdentifierValues
                        Dim sSeriesVariable As String = mId.sIdentifier + "=" + sKey

                        sName = mSeriesBatchName + sSeriesVariable + "__" & VariablesDataGridView.Rows(currentSelectedCell.Index).Cells("Name").Value
                        hshColInfo.Add(sName, hshColValues)
                    Next
                Next

                Dim dsBrowseControl As BrowseControl = mfrmParent

                If dsBrowseControl.PrepareCurrentSelection(hshColInfo) Then
                    ' A left button gives a plain drag. Any other pressed button
                    ' gives a drag as link.
                    Dim vbResult As Object = dsBrowseControl.SendMessage(If(e.Button = MouseButtons.Left, EViewsAllatia.MessageId.DragSelected, EViewsAllatia.MessageId.DragSelectedAsLink), Nothing)
                    If vbResult IsNot Nothing Then
                        Dim buf As Byte() = CType(vbResult, Byte())
                        Dim data As DataObject = New DataObject()
                        data.SetData("EViewsAllatiaBrowserSelection", New IO.MemoryStream(buf))
                        VariablesDataGridView.DoDragDrop(data, DragDropEffects.Copy)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub CopyStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyStripMenuItem.Click
        SelectSeries(EViewsAllatia.MessageId.CopySelected)
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        SelectSeries(EViewsAllatia.MessageId.PreviewSelected)
    End Sub

    ''' <summary>
    ''' With several rows selected, the link opens the entity-level timeseries page. Otherwise it
    ''' opens whatever mUrlBrowse holds from the last preview or metadata load.
    ''' </summary>
    Private Sub OpenLinkToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenLinkToolStripMenuItem.Click
        BrowseLink.LinkVisited = True
        If VariablesDataGridView.SelectedRows.Count > 1 Then
            'Change mUrlBrowse to open from selection criteria 
            mUrlBrowse = mPrefs.ServerURL + "/" + mDataSetInfo.dsnamespace + "/" + mCurrentFilter + "/" + "timeseries" + "?format=HTML" + "&apikey=" + mPrefs.apiKey
        End If
        System.Diagnostics.Process.Start(mUrlBrowse)
    End Sub

    ''' <summary>
    ''' Ctrl+V replaces the whole box with the clipboard's Unicode text instead of inserting it at
    ''' the caret.
    ''' </summary>
    Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyUp
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.V Then
            TextBox1.Text = Clipboard.GetText(TextDataFormat.UnicodeText)
            e.Handled = True
        End If
    End Sub
End Class
