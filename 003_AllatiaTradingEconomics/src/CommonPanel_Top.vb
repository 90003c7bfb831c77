''' <summary>
''' The search panel on each tab of ucTradingEconomics; its Name is its tab's name. On "Indicators"
''' it searches indicators by text, lists them by country or by indicator category; on a market tab
''' (MktCurrencies, MktStocks, MktCommodities, MktBonds) it lists that market or searches the markets
''' in a chosen category. Rows chosen in the grid go to the browse control as the host's selection.
''' </summary>
Public Class CommonPanel_Top
    Public Event UpdateStatusBarEvent(statusMsg As String)

    ''' <summary>True while a market tab shows a search's result instead of its market list.</summary>
    Public bMktSearch As Boolean = False

    Private mPrefs As TradingEconomicsPrefs
    Private mBrowse As BrowseControl
    Private mOwner As ucTradingEconomics
    ''' <summary>The listed entries by id: indicatorInfo or marketInfo.</summary>
    Private mEntries As New Hashtable

    Public Sub New(prefs As TradingEconomicsPrefs, browse As BrowseControl, owner As ucTradingEconomics)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mPrefs = prefs
        mBrowse = browse
        mOwner = owner
    End Sub

    Private ReadOnly Property IsMarket As Boolean
        Get
            Return Name.StartsWith("Mkt")
        End Get
    End Property

    Private Sub CommonPanel_Top_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not IsMarket Then Return
        ' The market search categories follow "All", which searches every market.
        Dim sErrorMsg As String = ""
        For Each category As String In mOwner.jsonParser.ParseSearchCategoriesResponse(mOwner.jsonParser.GetSearchCategories(sErrorMsg))
            SearchTypeCB.Items.Add(category)
        Next
        LoadInitialMarketPages("", False)
    End Sub

    ''' <summary>
    ''' Lists the tab's market, or with a search text the markets that match it in the chosen
    ''' category. reload also clears the search box, as when the tab is shown again after a search.
    ''' </summary>
    Public Sub LoadInitialMarketPages(searchText As String, reload As Boolean)
        Dim parser As jsonResponseReader = mOwner.jsonParser
        Dim market As String = Name.Replace("Mkt", "")
        Dim sErrorMsg As String = ""
        Dim response As String
        If reload Then SearchTB.Text = ""
        If searchText.Length > 0 Then
            Dim category As String = If(SearchTypeCB.SelectedIndex > 0, CStr(SearchTypeCB.SelectedItem), "")
            response = parser.marketsSearch(searchText, category, sErrorMsg)
        Else
            ' The list getters report their own errors.
            Select Case Name
                Case "MktCurrencies" : response = parser.GetCurrencies(sErrorMsg)
                Case "MktStocks" : response = parser.GetStocks(sErrorMsg)
                Case "MktCommodities" : response = parser.GetCommodities(sErrorMsg)
                Case Else : response = parser.GetBonds(sErrorMsg)
            End Select
            sErrorMsg = ""
        End If
        bMktSearch = searchText.Length > 0
        ShowEntries(parser.ParseMarketsResponse(response, market), sErrorMsg)
    End Sub

    ''' <summary>
    ''' Fills the grid with one row an entry, sorted by id, and reports the count.
    ''' </summary>
    Private Sub ShowEntries(entries As Hashtable, sErrorMsg As String)
        If sErrorMsg.Length > 0 AndAlso Not sErrorMsg.Equals("User cancelled") Then
            MsgBox(sErrorMsg, MsgBoxStyle.Critical, "Trading Economics Database Error")
        End If
        mEntries = entries
        Dim table As New DataTable()
        Dim columns As String() = If(IsMarket, {"Symbol", "Name", "Country", "Group", "Frequency", "Data", "Unit"},
                                     {"Symbol", "Title", "Country", "Category", "Frequency", "Data", "Source"})
        For Each column As String In columns
            table.Columns.Add(column)
        Next
        For Each entry As DictionaryEntry In entries
            If TypeOf entry.Value Is marketInfo Then
                Dim mkt As marketInfo = entry.Value
                table.Rows.Add(entry.Key, mkt.mktName, mkt.mktCountry, mkt.mktGroup, mkt.mktFrequency, mkt.mktData, mkt.mktUnit)
            Else
                Dim ind As indicatorInfo = entry.Value
                table.Rows.Add(entry.Key, ind.Title, ind.Country, ind.Category, ind.Frequency, ind.ObsDataType, ind.Source)
            End If
        Next
        table.DefaultView.Sort = "Symbol"
        DD_DataGridView1.DataSource = table
        DD_DataGridView1.AutoResizeColumns()
        RaiseEvent UpdateStatusBarEvent("Total found: " & table.Rows.Count)
    End Sub

    Private Sub SelectionPickCB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SelectionPickCB.SelectedIndexChanged
        ' 0 searches by text, 1 lists a country's indicators, 2 lists one indicator in all countries.
        Dim pick As Integer = SelectionPickCB.SelectedIndex
        SearchLbl.Visible = (pick = 0)
        SearchTB.Visible = (pick = 0)
        SearchBtn.Visible = (pick = 0)
        CountriesComboBox.Visible = (pick = 1)
        IndicatorsComboBox.Visible = (pick = 2)

        Dim parser As jsonResponseReader = mOwner.jsonParser
        Dim sErrorMsg As String = ""
        If pick = 1 AndAlso CountriesComboBox.Items.Count = 0 Then
            CountriesComboBox.Items.AddRange(parser.ParseCountriesResponse(parser.GetCountries(sErrorMsg)).ToArray)
        ElseIf pick = 2 AndAlso IndicatorsComboBox.Items.Count = 0 Then
            For Each category As KeyValuePair(Of String, String) In parser.ParseIndicatorsCategoryResponse(parser.GetIndicators(sErrorMsg))
                IndicatorsComboBox.Items.Add(category.Key)
            Next
        End If
        If sErrorMsg.Length > 0 AndAlso Not sErrorMsg.Equals("User cancelled") Then
            MsgBox(sErrorMsg, MsgBoxStyle.Critical, "Trading Economics Database Error")
        End If
    End Sub

    Private Sub CountriesComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CountriesComboBox.SelectedIndexChanged
        If CountriesComboBox.SelectedIndex < 0 Then Return
        Dim sErrorMsg As String = ""
        Dim response As String = mOwner.jsonParser.GetIndicatorsByCountry(CStr(CountriesComboBox.SelectedItem), sErrorMsg)
        ShowEntries(mOwner.jsonParser.ParseIndicatorsResponse(response), sErrorMsg)
    End Sub

    Private Sub IndicatorsComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles IndicatorsComboBox.SelectedIndexChanged
        If IndicatorsComboBox.SelectedIndex < 0 Then Return
        Dim sErrorMsg As String = ""
        Dim response As String = mOwner.jsonParser.GetIndicatorAllCountries(CStr(IndicatorsComboBox.SelectedItem), sErrorMsg)
        ShowEntries(mOwner.jsonParser.ParseIndicatorsResponse(response), sErrorMsg)
    End Sub

    Private Sub SearchBtn_Click(sender As Object, e As EventArgs) Handles SearchBtn.Click
        Dim searchText As String = Trim(SearchTB.Text)
        If IsMarket Then
            LoadInitialMarketPages(searchText, searchText.Length = 0)
        ElseIf searchText.Length > 0 Then
            Dim sErrorMsg As String = ""
            Dim response As String = mOwner.jsonParser.Search(searchText, sErrorMsg)
            Dim entries As Hashtable = mOwner.jsonParser.ParseSearchResponse(response, sErrorMsg)
            ShowEntries(entries, sErrorMsg)
        End If
    End Sub

    Private Sub SearchTB_KeyDown(sender As Object, e As KeyEventArgs) Handles SearchTB.KeyDown
        If e.KeyCode = Keys.Enter Then SearchBtn.PerformClick()
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' "Browse Trading Economics Bonds" opens the site's bonds page.
        System.Diagnostics.Process.Start("https://tradingeconomics.com/" & LinkLabel1.Text.Replace("Browse Trading Economics ", "").ToLower)
    End Sub

    ''' <summary>
    ''' The selected rows by id, each with the description, freq, start and end that the database's
    ''' SearchNext hands to the host. Only an indicator's history has start and end here.
    ''' </summary>
    Private Function SelectedSeries() As Hashtable
        Dim selection As New Hashtable
        For Each row As DataGridViewRow In DD_DataGridView1.SelectedRows
            Dim id As String = CStr(row.Cells("Symbol").Value)
            Dim item As New Hashtable
            If TypeOf mEntries(id) Is marketInfo Then
                Dim mkt As marketInfo = mEntries(id)
                item("description") = mkt.mktName
                item("freq") = mkt.mktFrequency
            Else
                Dim ind As indicatorInfo = mEntries(id)
                item("description") = ind.Title
                item("freq") = ind.Frequency
                If ind.ObsDataType = "Historical" Then
                    item("start") = ind.CreateDate
                    item("end") = ind.LatestValueDate
                End If
            End If
            selection(id) = item
        Next
        Return selection
    End Function

    Private Sub SelectSeries(message As MessageId)
        Dim selection As Hashtable = SelectedSeries()
        If selection.Count = 0 Then
            MsgBox("No series selected.")
        ElseIf mBrowse.PrepareCurrentSelection(selection) Then
            If message = MessageId.PreviewSelected Then
                mBrowse.NotifyTheSelection()
            Else
                mBrowse.NotifySelected()
            End If
        End If
    End Sub

    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        SelectSeries(MessageId.PreviewSelected)
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        SelectSeries(MessageId.CopySelected)
    End Sub

    Private Sub DD_DataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DD_DataGridView1.CellDoubleClick
        If e.RowIndex >= 0 Then SelectSeries(MessageId.PreviewSelected)
    End Sub

    Private Sub DD_DataGridView1_MouseMove(sender As Object, e As MouseEventArgs) Handles DD_DataGridView1.MouseMove
        If Not DD_DataGridView1.AllowMultiRowDrag Then Return
        If mBrowse.PrepareCurrentSelection(SelectedSeries()) Then
            ' A left-button drag copies the series; any other button drags them as a link.
            Dim message As MessageId = If(e.Button = MouseButtons.Left, MessageId.DragSelected, MessageId.DragSelectedAsLink)
            Dim dropBytesArr As Object = mBrowse.SendMessage(message, Nothing)
            ' Nothing means the host produced no drag payload, so no drag starts.
            If dropBytesArr IsNot Nothing Then
                Dim dataObj As New DataObject()
                dataObj.SetData("EViewsAllatiaBrowserSelection", New System.IO.MemoryStream(CType(dropBytesArr, Byte())))
                DD_DataGridView1.DoDragDrop(dataObj, DragDropEffects.Copy)
            End If
        End If
    End Sub
End Class
