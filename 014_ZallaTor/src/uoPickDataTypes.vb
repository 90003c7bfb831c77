' Lets the user choose which data types to request for one dataset and a set of locations, using
' two tabs: a shared list from a single datatypes query that covers every location, and a full
' list gathered by a download job run under a progress dialog. Load arms Timer1, so the first
' LoadDataTypes runs after the control is shown, and each tab change reloads the selected tab.
' Both paths fill mColl (data type id to dataTypeInfo) and a DataTable whose MyCheck column holds
' the selection. Timers 2 and 3 defer recounting of the checks. Next turns the checked rows into a
' new uoPickStationDataTypes on the parent, while Back and load failures re-show the previous
' control.
Imports ZallaTor.NOAADatabaseMgr
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Environment
Imports Newtonsoft.Json.Linq
Imports System.Runtime.InteropServices.ComTypes
Imports System.CodeDom
Imports System.ComponentModel

Public Class uoPickDataTypes


    ''' <summary>
    ''' Supplies ServerURL for the shared query and is passed on to the download job and the next
    ''' control.
    ''' </summary>
    Dim mPrefs As NOAAPrefs
    Public datasetId As String
    ''' <summary>
    ''' Copy of the dataset id taken at construction; LoadCommonDataTypes resets datasetId from it
    ''' on every call.
    ''' </summary>
    Public mOrigDataSetId As String
    Private datasetName As String
    Public locationCategoryId As String
    Private locationCategoryName As String
    Private parser As clsJsonResponseReader
    ''' <summary>
    ''' Page size written into the datatypes query as "limit=1000".
    ''' </summary>
    Private Const Limit As Integer = 1000
    Private mfrmParent As Form
    ''' <summary>
    ''' View over the shared table in mds1, sorted by DataTypeId; mdv2 is the same for the full
    ''' table in mds2.
    ''' </summary>
    Dim mdv1 As DataView
    Dim mdv2 As DataView
    Dim allSelected As Boolean = False

    ''' <summary>
    ''' Entries are query fragments such as "stationid=ABC": they are joined with "&amp;" into the
    ''' URL, and the prefix is stripped for display.
    ''' </summary>
    Public mlocationsList As New List(Of String) 'all locations or list of selected stations
    Public mlocationNames As New List(Of String)
    Dim miWorkUnits As Integer = 1 'will get number of stations as workunits
    ''' <summary>
    ''' Data type id to dataTypeInfo, filled by the download job for the full list or by
    ''' LoadCommonDataTypes for the shared list; btnNext reads whichever tab filled it last.
    ''' </summary>
    Dim mColl As New Hashtable
    Dim dataTypesHT As New Hashtable 'holds the datatypes to request for when we make obs requests
    ''' <summary>
    ''' Rows that were selected when the mouse went down on the check column, keyed by row index as
    ''' a string; CellBeginEdit uses them to toggle a multi-row selection together.
    ''' </summary>
    Dim mSelectedRows As New Collection
    ''' <summary>
    ''' Built by btnNext as (data type id, data type name) pairs and passed to the next control.
    ''' </summary>
    Public mdataTypesSelectedList As List(Of KeyValuePair(Of String, String))
    ''' <summary>
    ''' mds1 holds the shared table and mds2 the full table; each DataSet takes its table only once.
    ''' </summary>
    Dim mds1 As New DataSet
    Dim mds2 As New DataSet
    ''' <summary>
    ''' Character cap for the location summary on the crumb label; longer summaries show only the
    ''' first five entries followed by "...".
    ''' </summary>
    Dim maxInfoLength As Integer = 160
    Dim mdatasetAttributes As Hashtable
    ''' <summary>
    ''' Raised while code sets a select-all box, so that its CheckedChanged handler does not push
    ''' the value onto every row.
    ''' </summary>
    Dim mbSkipCheckChange As Boolean

    ''' <summary>
    ''' datasetAttributes must hold a "name" entry. The location lists are kept by reference rather
    ''' than copied, and an empty name list means the ids are shown instead.
    ''' </summary>
    Public Sub New(frmParent As Form, vparser As clsJsonResponseReader, ByRef rPrefs As NOAAPrefs, vDatasetId As String, datasetAttributes As Hashtable, vLocationIds As List(Of String), locationNames As List(Of String), vLocationCategoryId As String, vLocationCategoryName As String)
        InitializeComponent()

        parser = vparser
        mPrefs = rPrefs
        datasetId = vDatasetId
        locationCategoryId = vLocationCategoryId
        locationCategoryName = vLocationCategoryName
        datasetName = datasetAttributes.Item("name")
        mdatasetAttributes = datasetAttributes
        mfrmParent = frmParent
        mlocationsList = vLocationIds
        mlocationNames = locationNames
        mOrigDataSetId = datasetId
        mbSkipCheckChange = False
    End Sub

    ''' <summary>
    ''' Timer1 is armed so the network load starts on its first tick, after Load returns and the
    ''' control has been drawn.
    ''' </summary>
    Private Sub FilterDataTypes_Frm2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Timer1.Enabled = True 'pause before loading 
        Dim mytexttodisplay As String = ""
        Dim mytext As New List(Of String)
        ' Without names, the ids are shown with their prefix removed; for example "stationid=ABC"
        ' becomes "ABC".
        If mlocationNames.Count = 0 Then
            For Each loc As String In mlocationsList
                loc = loc.Replace("stationid=", "")
                loc = loc.Replace("locationid=", "")
                mytext.Add(loc)
            Next
            mytexttodisplay = "Stations: " & String.Join(", ", mytext.ToArray)
            ' If the joined text exceeds 160 characters, it is rebuilt from the first five entries
            ' and "..." is added.
            If mytexttodisplay.Length > maxInfoLength Then
                mytexttodisplay = "Stations: " & String.Join(", ", mytext.ToArray.Take(5)) & "..."
            End If
        Else
            mytexttodisplay = clsUtil.MakePluralLocationCategoryName(locationCategoryName) & ": " & String.Join(", ", mlocationNames.ToArray)
            If mytexttodisplay.Length > maxInfoLength Then
                mytexttodisplay = clsUtil.MakePluralLocationCategoryName(locationCategoryName) & ": " & String.Join(", ", mlocationNames.ToArray.Take(5)) & "..."
            End If
        End If


        ' mytext is empty whenever names exist, so this test means one location or none; for a
        ' single location the shared list is already the full list, so the All tab is removed.
        If (mytext.Count <= 1) And (mlocationNames.Count <= 1) Then
            DataTypesTabControl.TabPages.Remove(AllTab)
            CommonTab.Text = "All Available"
            DescLabel.Text = "Showing all available data types for the specified " & LCase(locationCategoryName) & "."
        End If
        CrumbLabel.Text = "Select Data Types:" & vbNewLine & vbNewLine & "Dataset: " & datasetName & " (" & datasetId & ")" & vbNewLine & mytexttodisplay
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' Disabled first so the timer acts as a one-shot delay.
        Timer1.Enabled = False 'needed to pause the tiemr of the first call 
        LoadDataTypes() 'Must load alldatatypes first so mColl gets populated, so we can use that info later in LoadCommonDataTypes

    End Sub


    ''' <summary>
    ''' The job receives mColl and fills it with one dataTypeInfo per data type; PerformAction runs
    ''' the job and builds the grid.
    ''' </summary>
    Private Sub LoadAllDataTypes()
        Dim iStations As Integer = 0

        Dim mydownloadjob As IJob = New jobDownloadStationDataTypes(mColl, mlocationNames.Count, "Getting data type results", locationCategoryId, parser, mPrefs, datasetId, mlocationsList, parser.GetRegistrationKey)
        iStations = PerformAction(mydownloadjob)

    End Sub
    ''' <summary>
    ''' Runs the job modally, then turns mColl into the full table with an AvailableFor column. It
    ''' returns True only when data types were found and the dialog was cancelled, and False
    ''' otherwise, including when none were found.
    ''' </summary>
    Function PerformAction(ByRef rJob As Object) As Boolean
        Dim dt As DataTable = New DataTable("DataTypes")
        Dim col As DataColumn
        col = dt.Columns.Add("MyCheck", GetType(Boolean))
        dt.Columns.Add("DataTypeId")
        col = dt.Columns.Add("DataTypeName")
        col = dt.Columns.Add("AvailableFor")
        Dim frmProg As New FrmJobProgress(rJob)
        frmProg.StartPosition = FormStartPosition.CenterParent
        Dim rDialogResult As Windows.Forms.DialogResult = frmProg.ShowDialog(Me)
        frmProg.Dispose()
        Desc2Label.Text = "Showing all available data types for the specified " & LCase(clsUtil.MakePluralLocationCategoryName(locationCategoryName)) & "."

        Me.Text = "Filter Data Types (Total Count= " & mColl.Count & " )"
        Dim iTotalLocationsCount As Integer = 0
        ' The number of locations that counts as "all": the name count when names were given,
        ' otherwise the id count.
        If mlocationNames.Count = 0 Then
            iTotalLocationsCount = mlocationsList.Count
        Else
            iTotalLocationsCount = mlocationNames.Count
        End If

        If mColl.Count = 0 Then
            MsgBox("There are no available datatypes for " & datasetName & ". Select a different Dataset.")
            GoToPreviousScreen()
            Return False
        Else
            For Each itemHT As DictionaryEntry In mColl
                Dim rowId As String = itemHT.Key
                Dim oInfo = DirectCast(itemHT.Value, dataTypeInfo)
                Dim datatypeName As String = oInfo.datatypeName
                Dim availFor = String.Join(", ", oInfo.datatypeNotes.ToArray)
                ' Long lists are cut to five entries. For example, 8 notes that join to 70
                ' characters show only the first five. Lists of five or fewer are never cut.
                If (availFor.Length > 50) And (oInfo.datatypeNotes.Count > 5) Then
                    availFor = String.Join(", ", oInfo.datatypeNotes.ToArray.Take(5))
                End If
                ' Overrides any cut. For example, with 3 stations and 3 notes the cell reads
                ' "<All>".
                If iTotalLocationsCount = oInfo.datatypeNotes.Count Then
                    availFor = "<All>"
                End If

                Dim row As DataRow = dt.NewRow()
                row("MyCheck") = 0
                row("DataTypeId") = rowId
                row("DataTypeName") = datatypeName
                row("AvailableFor") = availFor
                dt.Rows.Add(row)
            Next
            ' On later calls dt is built but not added, so the grid and every reader of
            ' mds2.Tables(0) keep the first table.
            If mds2.Tables.Count = 0 Then
                mds2.Tables.Add(dt)
                mdv2 = New DataView(mds2.Tables(0))
                mdv2.Sort = "DataTypeId"
            End If
            DataGridViewAll.DataSource = mdv2
            ' Only the check column can be edited.
            DataGridViewAll.Columns(0).ReadOnly = False
            DataGridViewAll.Columns(1).ReadOnly = True
            DataGridViewAll.Columns(2).ReadOnly = True
            DataGridViewAll.Columns(3).ReadOnly = True
            Dim allString3 As String = ""


            ' The check column loses its header text and is frozen so it stays visible when
            ' scrolling sideways.
            For Each c As DataGridViewColumn In DataGridViewAll.Columns
                allString3 = allString3 & c.Name & vbCrLf
                If c.Name = "MyCheck" Then
                    c.HeaderText = "  "
                    c.Frozen = True

                End If
            Next
            DataGridViewAll.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            DataGridViewAll.Columns(3).MinimumWidth = 300
            ' Reached only when data types exist.
            If rDialogResult = Windows.Forms.DialogResult.Cancel Then
                Return True
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Loads the shared list. mColl is cleared so that it ends up holding only shared types, each
    ''' noted as available at every location. It returns False on cancel, error or an empty result,
    ''' which sends LoadDataTypes back to the previous screen.
    ''' </summary>
    Private Function LoadCommonDataTypes() As Boolean
        datasetId = mOrigDataSetId
        mColl.Clear() 'reset to empty

        Dim baseURL As String = mPrefs.ServerURL
        Dim jString As String = ""
        Dim errMsg As String = ""
        Dim statusMsg As String = ""

        Dim htAllDataTypes As New Hashtable 'hashtable for holding info about data types

        Dim datasetIdTxt As String = datasetId

        Dim iIndex As Integer = datasetIdTxt.LastIndexOf("-")
        Dim mydl As String = datasetIdTxt

        Dim dt As DataTable = New DataTable("DataTypes")
        Dim col As DataColumn
        col = dt.Columns.Add("MyCheck", GetType(Boolean))
        col = dt.Columns.Add("DataTypeId")
        col = dt.Columns.Add("DataTypeName")
        Dim mystations As String = String.Join("&", mlocationsList.ToArray)
        ' For two stations the URL reads ServerURL &
        ' "/datatypes?limit=1000&sortfield=name&sortorder=asc&stationid=A&stationid=B", and
        ' "&datasetid=" with the id is added below when one is set.
        baseURL = baseURL & "/datatypes?limit=" & Limit.ToString & "&sortfield=name&sortorder=asc&" & mystations

        If mydl <> "" Then
            baseURL = baseURL & "&datasetid=" & mydl
        End If

        ' A cancel comes back as the text "User cancelled" rather than through errMsg, so it is
        ' checked first.
        jString = parser.DownloadData(mfrmParent, baseURL, errMsg, "DataTypes", statusMsg)
        If jString.Equals("User cancelled") Then
            Return False
        End If
        If errMsg.Length > 0 Then
            MsgBox(errMsg, MsgBoxStyle.Critical, "NOAA Database Error")
            Return False
        Else
            ' Prefix-free location ids. Every dataTypeInfo below shares this one list as its
            ' notes, because a shared type is available at all of them.
            Dim mylocs As New List(Of String)
            For Each loc As String In mlocationsList
                loc = loc.Replace("stationid=", "")
                loc = loc.Replace("locationid=", "")
                mylocs.Add((loc))
            Next

            'Now parse json and return dictionary of input.  


            If jString.Length > 0 And Not jString.Equals("{}") Then

                ' Returns a Hashtable of data type id to name; the value is read as a String
                ' below.
                htAllDataTypes = parser.ParseResultsArrayResponse(jString, Nothing)
                ' Only when both tabs exist is the list a true intersection worth labelling as
                ' shared.
                If DataTypesTabControl.TabPages.Count = 2 Then
                    DescLabel.Text = "Showing data types that are shared between all specified " & LCase(clsUtil.MakePluralLocationCategoryName(locationCategoryName)) & "."
                End If
                Me.Text = "Filter Data Types (Total Count= " & htAllDataTypes.Count & " )"
                For Each item As DictionaryEntry In htAllDataTypes
                    Dim rowId As String = item.Key
                    Dim datatypeName As String = item.Value
                    Dim row As DataRow = dt.NewRow()
                    row("MyCheck") = 0
                    row("DataTypeId") = rowId
                    row("DataTypeName") = datatypeName
                    Dim oInfo As New dataTypeInfo()
                    oInfo.datatypeName = datatypeName
                    oInfo.datatypeNotes = mylocs
                    ' Keys come from a Hashtable and mColl was cleared above, so Add never meets a
                    ' duplicate key here.
                    mColl.Add(rowId, oInfo)
                    dt.Rows.Add(row)
                Next
                ' As with mds2, only the first table built is ever attached.
                If mds1.Tables.Count = 0 Then
                    mds1.Tables.Add(dt)
                    mdv1 = New DataView(mds1.Tables(0))
                    mdv1.Sort = "DataTypeId"
                End If
                DataGridViewCommon.DataSource = mdv1
                DataGridViewCommon.Columns(0).ReadOnly = False
                DataGridViewCommon.Columns(1).ReadOnly = True
                DataGridViewCommon.Columns(2).ReadOnly = True
                Dim allString3 As String = ""
                For Each c As DataGridViewColumn In DataGridViewCommon.Columns
                    allString3 = allString3 & c.Name & vbCrLf
                    If c.Name = "MyCheck" Then
                        c.HeaderText = "  "
                        c.Frozen = True
                    End If
                Next
                DataGridViewCommon.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                DataGridViewCommon.Columns(1).MinimumWidth = 150

            Else
                MsgBox("There are no shared datatypes for " & datasetName & ". You can select a different Dataset on previous screen.")
                Return False

            End If
            Return True


        End If
    End Function

    ''' <summary>
    ''' Loads the list for whichever tab is selected. A failed shared load returns to the previous
    ''' screen; otherwise the selection count label is refreshed.
    ''' </summary>
    Private Sub LoadDataTypes()
        Dim goodToGo As Boolean
        If DataTypesTabControl.SelectedTab Is AllTab Then
            LoadAllDataTypes()
            UpdateLabel()
        ElseIf DataTypesTabControl.SelectedTab Is CommonTab Then
            goodToGo = LoadCommonDataTypes()
            If goodToGo = False Then
                GoToPreviousScreen()
            Else
                UpdateLabel()
            End If
        End If

    End Sub


    ''' <summary>
    ''' The recount timer for the new tab is armed before the reload; it ticks only after this
    ''' handler returns, so it counts the reloaded grid.
    ''' </summary>
    Private Sub DataTypesTabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DataTypesTabControl.SelectedIndexChanged
        If DataTypesTabControl.SelectedTab Is AllTab Then
            Timer3.Enabled = True
        ElseIf DataTypesTabControl.SelectedTab Is CommonTab Then
            Timer2.Enabled = True
        End If
        LoadDataTypes()

    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        GoToPreviousScreen()
    End Sub


    ''' <summary>
    ''' Hides this control and shows the first matching sibling on the parent: the dataset picker
    ''' for stations, or the location picker for the same category otherwise.
    ''' </summary>
    Private Sub GoToPreviousScreen()
        Me.Hide()
        For Each child As Control In mfrmParent.Controls
            If locationCategoryId.Equals("stations") Then
                If TypeOf (child) Is uoPickDataset Then
                    child.Show()
                    Exit For
                End If
            Else
                If TypeOf (child) Is uoPickLocations Then
                    Dim x1 As uoPickLocations = DirectCast(child, uoPickLocations)
                    If x1.locationCategoryId.Equals(locationCategoryId) Then
                        child.Show()
                        Exit For
                    End If
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Ignored while RestoreSelectAllCB sets the box; a click by the user writes the box's state
    ''' into every visible row.
    ''' </summary>
    Private Sub AlllstCB_CheckedChanged(sender As Object, e As EventArgs) Handles AlllstCB.CheckedChanged
        If mbSkipCheckChange Then Exit Sub
        For Each datatypeid As DataGridViewRow In DataGridViewAll.Rows
            datatypeid.Cells(0).Value = AlllstCB.Checked
        Next
        UpdateLabel()
    End Sub
    Private Sub SharedlstCB_CheckedChanged(sender As Object, e As EventArgs) Handles SharedlstCB.CheckedChanged
        If mbSkipCheckChange Then Exit Sub
        For Each datatypeid As DataGridViewRow In DataGridViewCommon.Rows
            datatypeid.Cells(0).Value = SharedlstCB.Checked
        Next
        UpdateLabel()
    End Sub

    ''' <summary>
    ''' Counts checked rows in the grid, which with a filter means only visible rows. For example,
    ''' 12 of 12 checked ticks the box and shows "12 / 12 item(s) selected."; an empty grid always
    ''' leaves the box unticked.
    ''' </summary>
    Private Sub RestoreSelectAllCommonCB()
        Dim allSelected As Boolean = False
        Dim iCheckedCount As Integer = 0
        For Each row As DataGridViewRow In DataGridViewCommon.Rows
            If row.Cells(0).Value = "1" Then
                iCheckedCount += 1
            End If
        Next
        If (DataGridViewCommon.RowCount = iCheckedCount) AndAlso (DataGridViewCommon.RowCount > 0) Then
            allSelected = True
        End If
        '   just set it, don't call the checkedchanged event
        mbSkipCheckChange = True
        SharedlstCB.Checked = allSelected
        mbSkipCheckChange = False
        SelectionsLabel.Text = iCheckedCount & " / " & DataGridViewCommon.RowCount & " item(s) selected."


    End Sub
    ''' <summary>
    ''' Same as RestoreSelectAllCommonCB, for the full-list grid and its box.
    ''' </summary>
    Private Sub RestoreSelectAllCB()
        Dim allSelected As Boolean = False
        Dim iCheckedCount As Integer = 0
        For Each row As DataGridViewRow In DataGridViewAll.Rows
            If row.Cells(0).Value = "1" Then
                iCheckedCount += 1
            End If
        Next
        If (DataGridViewAll.RowCount = iCheckedCount) AndAlso (DataGridViewAll.RowCount > 0) Then
            allSelected = True
        End If
        ' just set it, don't call the checkedchanged event
        mbSkipCheckChange = True
        AlllstCB.Checked = allSelected
        mbSkipCheckChange = False
        SelectionsLabel.Text = iCheckedCount & " / " & DataGridViewAll.RowCount & " item(s) selected."


    End Sub

    ''' <summary>
    ''' Makes user text literal inside a DataView LIKE filter. Wildcards and brackets are wrapped in
    ''' brackets, and quotes are doubled to stay inside the string literal; for example "50%"
    ''' becomes "50[%]" and "O'Hare" becomes "O''Hare".
    ''' </summary>
    Private Function EscapeLikeValue(value As String) As String
        Dim sb As New System.Text.StringBuilder()
        For Each ch As Char In value
            Select Case ch
                Case "["c, "]"c, "%"c, "*"c
                    sb.Append("[").Append(ch).Append("]")
                Case "'"c
                    sb.Append("''")
                Case Else
                    sb.Append(ch)
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Binds a fresh, unsorted view of the full table, filtered on all three text columns, or
    ''' unfiltered when the box is empty. Timer3 then recounts the checks for the rows now shown.
    ''' </summary>
    Private Sub FilterAllByText()
        Dim gridRows As DataGridViewRowCollection = DataGridViewAll.Rows
        Dim dv As New DataView(mds2.Tables(0))
        If FindTextBox.TextLength > 0 Then
            Dim searchString As String = "DataTypeId like '%{0}%' Or DataTypeName like '%{0}%' " &
                    " Or AvailableFor like '%{0}%'"
            searchString = String.Format(searchString, EscapeLikeValue(FindTextBox.Text))
            dv.RowFilter = searchString
        End If
        DataGridViewAll.DataSource = dv
        If FindTextBox.TextLength > 0 Then
            TotalFoundLabel.Text = DataGridViewAll.RowCount & " item(s) found"
        Else
            TotalFoundLabel.Text = ""
        End If
        Timer3.Enabled = True

    End Sub

    ''' <summary>
    ''' Same as FilterAllByText for the shared table, which has no AvailableFor column to search.
    ''' </summary>
    Private Sub FilterCommonByText()
        Dim gridRows As DataGridViewRowCollection = DataGridViewCommon.Rows
        Dim dv As New DataView(mds1.Tables(0))
        If FindSharedTextBox.TextLength > 0 Then
            Dim searchString As String = "DataTypeId like '%{0}%' Or DataTypeName like '%{0}%'"
            searchString = String.Format(searchString, EscapeLikeValue(FindSharedTextBox.Text))
            dv.RowFilter = searchString
        End If
        DataGridViewCommon.DataSource = dv
        If FindSharedTextBox.TextLength > 0 Then
            TotalFoundLabel.Text = DataGridViewCommon.RowCount & " item(s) found"
        Else
            TotalFoundLabel.Text = ""
        End If
        Timer2.Enabled = True
    End Sub
    Private Sub btnFilterCommon_Click(sender As Object, e As EventArgs) Handles btnFilterCommon.Click
        FilterCommonByText()
    End Sub
    Private Sub btnFilterAll_Click(sender As Object, e As EventArgs) Handles btnFilterAll.Click
        FilterAllByText()
    End Sub
    ''' <summary>
    ''' Reads checks from the DataTable rather than the grid, so rows hidden by a filter still
    ''' count. The full list is marked grouped, and shared picks are all paired with "&lt;All&gt;".
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        Dim mList As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))()
        mdataTypesSelectedList = New List(Of KeyValuePair(Of String, String))()
        Dim isGrouped As Boolean
        'Using the current selection from the gridview, populate the hashtable with the datatypeids to request for
        If DataTypesTabControl.SelectedTab Is AllTab Then
            isGrouped = True
            For Each dr As DataRow In mds2.Tables(0).Rows
                Dim IsChecked As Boolean = CBool(dr("MyCheck"))
                If IsChecked Then
                    Dim myKVP = New KeyValuePair(Of String, String)(CStr(dr("DataTypeId")), CStr(dr("AvailableFor")))
                    mList.Add(myKVP)
                End If
            Next
        ElseIf DataTypesTabControl.SelectedTab Is CommonTab Then
            isGrouped = False
            For Each dr As DataRow In mds1.Tables(0).Rows
                Dim IsChecked As Boolean = CBool(dr("MyCheck"))
                If IsChecked Then
                    Dim myKVP = New KeyValuePair(Of String, String)(CStr(dr("DataTypeId")), "<All>")
                    mList.Add(myKVP)
                End If
            Next
        End If

        ' With nothing checked the user stays on this screen.
        If mList.Count = 0 Then
            MsgBox("You must select at least one Data Type.", MsgBoxStyle.Critical)

            Exit Sub
        Else
            Dim dataTypeHT As New Hashtable

            ' Only ids known to mColl are carried on; the selected list gets (id, name) pairs and
            ' dataTypeHT gets the dataTypeInfo objects, each id once.
            If mColl.Count > 0 Then
                For Each item In mList
                    Dim datatypeId As String = item.Key
                    If mColl.Contains(datatypeId) Then
                        Dim di As New dataTypeInfo
                        di = mColl(datatypeId)
                        mdataTypesSelectedList.Add(New KeyValuePair(Of String, String)(datatypeId, di.datatypeName))
                        If Not dataTypeHT.Contains(datatypeId) Then
                            dataTypeHT.Add(datatypeId, di)
                        End If
                    End If
                Next
            End If
            Me.Hide()
            Dim newfrm As uoPickStationDataTypes
            Dim foundSame As Boolean = False
            ' A previous next-screen control for the same category, dataset, locations and
            ' selection is removed and disposed. Lists are compared as joined text, so order
            ' matters. A fresh control is then always added.
            For Each child As Control In mfrmParent.Controls
                If TypeOf (child) Is uoPickStationDataTypes Then
                    Dim chChild As uoPickStationDataTypes = DirectCast(child, uoPickStationDataTypes)
                    If chChild.mlocationCategoryId.Equals(locationCategoryId) And chChild.datasetId.Equals(datasetId) And String.Join(",", mlocationsList.ToArray).Equals(String.Join(",", chChild.locationIdsList.ToArray)) And String.Join(",", mdataTypesSelectedList.ToArray).Equals(String.Join(",", chChild.dataTypeIdslist.ToArray)) Then
                        mfrmParent.Controls.Remove(child)
                        child.Dispose()
                        Exit For
                    End If
                End If
            Next
            newfrm = New uoPickStationDataTypes(mfrmParent, parser, mPrefs, datasetId, mdatasetAttributes, mlocationsList, mdataTypesSelectedList, locationCategoryId, locationCategoryName, mlocationNames, isGrouped, dataTypeHT)
            mfrmParent.Controls.Add(newfrm)
        End If

    End Sub

    ''' <summary>
    ''' One-shot tick that recounts shared checks after the grid has taken the new value.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        RestoreSelectAllCommonCB()
    End Sub
    ''' <summary>
    ''' One-shot tick that recounts full-list checks.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        RestoreSelectAllCB()
    End Sub
    ''' <summary>
    ''' Clicking a check cell would otherwise reduce the selection to that row. If the row was part
    ''' of the selection snapshot taken at mouse-down, the selection is restored and every other
    ''' selected row gets the opposite of the clicked row's current value. For example, with three
    ''' rows selected and the clicked row unchecked, all three end up checked.
    ''' </summary>
    Private Sub DataGridViewAll_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridViewAll.CellBeginEdit
        ' Header clicks have no row to edit.
        If e.RowIndex = -1 Then Exit Sub

        If mSelectedRows.Contains(CStr(e.RowIndex)) Then
            For Each oRow As DataGridViewRow In mSelectedRows
                oRow.Selected = True
            Next
            Dim vbNewState As Boolean = Not DataGridViewAll.Rows(e.RowIndex).Cells(0).Value
            ToggleAllGridViewCheckbox(vbNewState, e.RowIndex)
        End If

    End Sub

    ''' <summary>
    ''' Without an immediate commit a check box change stays pending until the cell is left, so
    ''' CellValueChanged and the recount would lag.
    ''' </summary>
    Private Sub DataGridViewAll_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewAll.CellContentClick
        'Commit the check value immediately for the vb NET 2008 version of datagrid view
        DataGridViewAll.CommitEdit(DataGridViewDataErrorContexts.Commit)

    End Sub
    ''' <summary>
    ''' Only a left click on the check column takes a new snapshot of the selected rows for
    ''' CellBeginEdit.
    ''' </summary>
    Private Sub DataGridViewAll_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridViewAll.CellMouseDown
        Dim info As DataGridView.HitTestInfo = DataGridViewAll.HitTest(e.X, e.Y)
        If e.Button <> MouseButtons.Left Then
            Return
        End If
        If info.ColumnIndex <> 0 Then
            Return
        End If
        mSelectedRows.Clear()
        For Each oRow As DataGridViewRow In DataGridViewAll.SelectedRows
            mSelectedRows.Add(oRow, CStr(oRow.Index))
        Next
    End Sub

    ''' <summary>
    ''' Deferred so the count runs after the change has been committed.
    ''' </summary>
    Private Sub DataGridViewAll_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewAll.CellValueChanged
        Timer3.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes one state into every selected row except viRowToSkip, which is left to the grid's own
    ''' edit.
    ''' </summary>
    Private Sub ToggleAllGridViewCheckbox(vbChecked As Boolean, Optional viRowToSkip As Integer = -1)
        If DataGridViewAll.SelectedRows.Count = 0 Then
            Return
        End If

        For Each row As DataGridViewRow In Me.DataGridViewAll.SelectedRows
            If row.Index = viRowToSkip Then Continue For
            row.Cells(0).Value = vbChecked
        Next
    End Sub
    ''' <summary>
    ''' Space sets every selected row to the opposite of the first selected row's state; with no
    ''' selection nothing changes.
    ''' </summary>
    Private Sub DataGridViewAll_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DataGridViewAll.KeyPress
        If Not e.KeyChar = " " Then Exit Sub
        Dim vbChecked As Boolean = False
        If DataGridViewAll.SelectedRows.Count > 0 Then
            vbChecked = Not DataGridViewAll.SelectedRows(0).Cells(0).Value
        End If
        ToggleAllGridViewCheckbox(vbChecked)

    End Sub


    ''' <summary>
    ''' Counts checks from the underlying table, so filtered-out rows are included, unlike the grid
    ''' counts in the Restore methods.
    ''' </summary>
    Private Sub UpdateLabel()
        Dim iSelectedItems As Integer
        If DataTypesTabControl.SelectedTab Is AllTab Then
            iSelectedItems = 0
            For Each dr As DataRow In mds2.Tables(0).Rows
                Dim IsChecked As Boolean = CBool(dr("MyCheck"))
                If IsChecked Then
                    iSelectedItems = iSelectedItems + 1
                End If
            Next
            SelectionsLabel.Text = iSelectedItems & " / " & mds2.Tables(0).Rows.Count & " item(s) selected."
        ElseIf DataTypesTabControl.SelectedTab Is CommonTab Then
            iSelectedItems = 0
            For Each dr As DataRow In mds1.Tables(0).Rows
                Dim IsChecked As Boolean = CBool(dr("MyCheck"))
                If IsChecked Then
                    iSelectedItems = iSelectedItems + 1
                End If
            Next
            SelectionsLabel.Text = iSelectedItems & " / " & mds1.Tables(0).Rows.Count & " item(s) selected."
        End If
    End Sub

    ''' <summary>
    ''' Same as DataGridViewAll_CellBeginEdit, for the shared grid.
    ''' </summary>
    Private Sub DataGridViewCommon_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridViewCommon.CellBeginEdit
        If e.RowIndex = -1 Then Exit Sub

        If mSelectedRows.Contains(CStr(e.RowIndex)) Then
            For Each oRow As DataGridViewRow In mSelectedRows
                oRow.Selected = True
            Next
            Dim vbNewState As Boolean = Not DataGridViewCommon.Rows(e.RowIndex).Cells(0).Value
            ToggleCommonGridViewCheckbox(vbNewState, e.RowIndex)
        End If

    End Sub

    Private Sub DataGridViewCommon_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewCommon.CellContentClick
        'Commit the check value immediately for the vb NET 2008 version of datagrid view
        DataGridViewCommon.CommitEdit(DataGridViewDataErrorContexts.Commit)

    End Sub
    ''' <summary>
    ''' Snapshots the shared grid's selection; both grids share mSelectedRows.
    ''' </summary>
    Private Sub DataGridViewCommon_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridViewCommon.CellMouseDown
        Dim info As DataGridView.HitTestInfo = DataGridViewCommon.HitTest(e.X, e.Y)
        If e.Button <> MouseButtons.Left Then
            Return
        End If
        If info.ColumnIndex <> 0 Then
            Return
        End If
        mSelectedRows.Clear()
        For Each oRow As DataGridViewRow In DataGridViewCommon.SelectedRows
            mSelectedRows.Add(oRow, CStr(oRow.Index))
        Next
    End Sub

    ''' <summary>
    ''' Deferred recount of the shared grid.
    ''' </summary>
    Private Sub DataGridViewCommon_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewCommon.CellValueChanged
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Shared-grid version of ToggleAllGridViewCheckbox.
    ''' </summary>
    Private Sub ToggleCommonGridViewCheckbox(vbChecked As Boolean, Optional viRowToSkip As Integer = -1)
        If DataGridViewCommon.SelectedRows.Count = 0 Then
            Return
        End If

        For Each row As DataGridViewRow In Me.DataGridViewCommon.SelectedRows
            If row.Index = viRowToSkip Then Continue For
            row.Cells(0).Value = vbChecked
        Next
    End Sub
    ''' <summary>
    ''' Space toggles the selected shared rows, as DataGridViewAll_KeyPress does.
    ''' </summary>
    Private Sub DataGridViewCommon_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DataGridViewCommon.KeyPress
        If Not e.KeyChar = " " Then Exit Sub
        Dim vbChecked As Boolean = False
        If DataGridViewCommon.SelectedRows.Count > 0 Then
            vbChecked = Not DataGridViewCommon.SelectedRows(0).Cells(0).Value
        End If
        ToggleCommonGridViewCheckbox(vbChecked)

    End Sub

End Class
