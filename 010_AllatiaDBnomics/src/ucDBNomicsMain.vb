''' <summary>
''' The first screen of the browser: the DBnomics providers and a search box. A search opens the
''' datasets found for the text; a provider opens that provider's datasets. This screen only hides
''' itself, so Back on the datasets screen finds it again.
''' </summary>
Public Class ucDBNomicsMain

    Public mPrefs As DBNomicsPrefs
    Dim mfrmParent As BrowseControl
    Public jReader As jsonResponseReader
    Dim mProviders As Hashtable

    Sub New(frmParent As BrowseControl, ByRef rPrefs As DBNomicsPrefs)
        ' This call is required by the designer.
        InitializeComponent()

        mfrmParent = frmParent
        mPrefs = rPrefs
        jReader = mPrefs.parser
    End Sub

    Private Sub ucDBNomicsMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Size = mfrmParent.Size
        ' The providers are fetched from the timer, so Load returns before the web request runs.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False

        Dim response As String = jReader.GetDBNomicsProviders()
        If response Is Nothing Then Return
        mProviders = jReader.ParseDataProvidersResponse(response)

        Dim dt As New DataTable("Providers")
        dt.Columns.Add("Provider")
        dt.Columns.Add("Name")
        For Each kvp As DictionaryEntry In mProviders
            Dim provider As provider_object = kvp.Value
            dt.Rows.Add(provider.provider_code, provider.provider_name)
        Next
        ProvidersGridView.DataSource = dt
        ProvidersGridView.Sort(ProvidersGridView.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        ProvidersGridView.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        TotalFoundLabel.Text = mProviders.Count & " providers"
    End Sub

    ''' <summary>
    ''' Replaces any datasets or series screen left from an earlier search with a new datasets
    ''' screen, and hides this one.
    ''' </summary>
    Private Sub ShowDatasets(searchText As String, provider As provider_object)
        For Each ctl As Control In mfrmParent.Controls.Cast(Of Control).ToList
            If TypeOf ctl Is ucSearchDatasets Or TypeOf ctl Is ucSearchSeries Then
                mfrmParent.Controls.Remove(ctl)
                ctl.Dispose()
            End If
        Next

        Me.Hide()
        Dim ucSD As New ucSearchDatasets(mfrmParent, mPrefs, searchText, provider)
        ucSD.Size = mfrmParent.Size
        mfrmParent.Controls.Add(ucSD)
    End Sub

    Private Sub SearchDatasets()
        Dim searchText As String = SearchTB.Text.Trim
        If searchText.Length > 0 Then ShowDatasets(searchText, Nothing)
    End Sub

    Private Sub OpenProvider()
        If ProvidersGridView.CurrentRow Is Nothing Then Return
        Dim code As String = ProvidersGridView.CurrentRow.Cells(0).Value.ToString
        ShowDatasets("", mProviders(code))
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        SearchDatasets()
    End Sub

    Private Sub SearchTB_KeyPress(sender As Object, e As KeyPressEventArgs) Handles SearchTB.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            SearchDatasets()
        End If
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        OpenProvider()
    End Sub

    Private Sub ProvidersGridView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles ProvidersGridView.CellDoubleClick
        If e.RowIndex >= 0 Then OpenProvider()
    End Sub

End Class
