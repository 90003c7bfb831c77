''' <summary>
''' The step after the dataset list: lists the dataset's parameters, lets the user pick values for
''' each in frmParameteroptions, then asks the service for every combination of the picked values
''' and hands the series found, with description, freq, start and end, to frmMain.
''' </summary>
Public Class frmPickDatasetParameters
    Private mfrmParent As frmMain
    Private mPrefs As BEADatabaseMgr.BEAPrefs
    Private mdsInfo As DataSetInfo
    Private parser As clsJsonResponseReader
    Private mParams As SortedList
    Private mparamInfoHT As New Hashtable

    Public Sub New(frmParent As frmMain, ByRef rPrefs As BEADatabaseMgr.BEAPrefs, ByRef rdsInfo As DataSetInfo)
        ' This call is required by the designer.
        InitializeComponent()

        mfrmParent = frmParent
        mPrefs = rPrefs
        mdsInfo = rdsInfo
        parser = mPrefs.parser
    End Sub

    Private Sub frmPickDatasetParameters_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.CenterToParent()
        CrumbLabel.Text = "Select Dataset > " & mdsInfo.dsName & " > Select Parameters"
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs once, after the form is shown: reads the parameter list, then every parameter's values.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        mParams = parser.GetDataSetParameters(mdsInfo.dsName)
        If mParams Is Nothing Then Exit Sub

        Dim job As New jobDownloadOptions(mparamInfoHT, "Getting parameter values", mParams, parser, mPrefs, mdsInfo)
        If New FrmJobProgress(job).ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        If job.GetErrorMsg.Length > 0 Then MsgBox(job.GetErrorMsg, MsgBoxStyle.Critical, "BEA Database Error")

        ParametersGridView.Columns.Add("Parameter", "Parameter")
        ParametersGridView.Columns.Add("Description", "Description")
        ParametersGridView.Columns.Add("Required", "Required")
        ParametersGridView.Columns.Add("Selection", "Selection")
        ParametersGridView.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        For Each param As DatasetParameter In mParams.Values
            ParametersGridView.Rows.Add(param.parameterName, param.parameterDescription,
                                        If(param.parameterIsRequiredFlag = "1", "Yes", "No"), param.parameterDefaultValue)
        Next
    End Sub

    ''' <summary>
    ''' The values already picked for the other parameters, in query-string form, so the options
    ''' list only offers values that go with them.
    ''' </summary>
    Private Function GetFilters(vsExcept As String) As String
        Dim filters As New List(Of String)
        For Each param As DatasetParameter In mParams.Values
            If param.parameterName <> vsExcept AndAlso param.parameterDefaultValue.Length > 0 Then
                filters.Add(param.parameterName & "=" & param.parameterDefaultValue)
            End If
        Next
        Return String.Join("&", filters)
    End Function

    Private Sub ShowOptions()
        If ParametersGridView.CurrentRow Is Nothing Then Exit Sub
        Dim param As DatasetParameter = mParams(CStr(ParametersGridView.CurrentRow.Cells(0).Value).ToUpper)
        Dim frm As New frmParameteroptions(Me, param, mPrefs, mdsInfo, mparamInfoHT, GetFilters(param.parameterName))
        If frm.ShowDialog(Me) = DialogResult.OK Then
            mparamInfoHT = frm.GetParamInfoHT
            ParametersGridView.CurrentRow.Cells(3).Value = frm.GetVals
        End If
    End Sub

    Private Sub btnOptions_Click(sender As Object, e As EventArgs) Handles btnOptions.Click
        ShowOptions()
    End Sub

    Private Sub ParametersGridView_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles ParametersGridView.CellDoubleClick
        If e.RowIndex >= 0 Then ShowOptions()
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        mfrmParent.frmDict("frmPickDataset").Show()
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' frmParameteroptions keeps each choice as the parameter's default, so the defaults are the
    ''' current choices. One GetData request is made for each combination of them.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        If mParams Is Nothing Then Exit Sub
        Dim names As New List(Of String)
        Dim choices As New List(Of String())
        For Each param As DatasetParameter In mParams.Values
            If param.parameterDefaultValue.Length > 0 Then
                names.Add(param.parameterName)
                choices.Add(param.parameterDefaultValue.Split(","c))
            ElseIf param.parameterIsRequiredFlag = "1" Then
                MsgBox("Select a value for " & param.parameterName & ".", MsgBoxStyle.Exclamation, "BEA Database")
                Exit Sub
            End If
        Next

        Dim selected As New Hashtable
        For Each combination As String() In New BuildSeriesList().Combine(choices.ToArray())
            Dim url As String = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey & "&method=GetData&datasetname=" & Uri.EscapeDataString(mdsInfo.dsName)
            For i As Integer = 0 To names.Count - 1
                url &= "&" & Uri.EscapeDataString(names(i)) & "=" & combination(i)
            Next
            url &= "&Year=ALL&resultformat=json"

            Dim results As New Hashtable
            Dim job As New jobDownloadData(results, 1, "Getting series", url, parser)
            If New FrmJobProgress(job).ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            If job.GetErrorMsg.Length > 0 Then
                MsgBox(job.GetErrorMsg, MsgBoxStyle.Critical, "BEA Database Error")
                Exit Sub
            End If
            If Not AddSeries(clsUtil.myCStr(results(url)), names, selected) Then Exit Sub
        Next

        If selected.Count = 0 Then
            MsgBox("No data exist for the selected values.", MsgBoxStyle.Exclamation, "BEA Database")
            Exit Sub
        End If
        mfrmParent.PrepareCurrentSelection(selected)
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Adds one entry per series in a GetData reply, keyed by the id that ReadSeries takes. The
    ''' dimensions that are fields of the data rows pick each series' rows for its attributes.
    ''' </summary>
    Private Function AddSeries(vsJson As String, names As List(Of String), selected As Hashtable) As Boolean
        Dim errInfo As APIErrorInfo = Nothing
        Dim dimens As List(Of String) = Nothing
        Dim ids As List(Of String) = parser.ParseDataForParams(vsJson, dimens, Nothing, names, errInfo)
        If errInfo IsNot Nothing Then
            ' A combination without data is skipped; any other error stops the selection.
            If errInfo.errorCode = "204" Then Return True
            MsgBox(errInfo.errorDescription, MsgBoxStyle.Critical, "BEA Database Error")
            Return False
        End If
        If ids Is Nothing Then Return True

        Dim fields As List(Of String) = parser.GetDataDimensions(vsJson, errInfo)
        For Each s As String In ids
            Dim filters As New List(Of String)
            For Each pair As String In s.Split("."c)
                If fields.Contains(pair.Split("="c)(0).ToUpper) Then filters.Add(pair)
            Next
            Dim attrs As Hashtable = parser.ParseDataAttributes(vsJson, errInfo, filters)
            If attrs Is Nothing Then Continue For

            Dim descr As New List(Of String)
            For Each de As DictionaryEntry In attrs
                If CStr(de.Key).IndexOf("descr", StringComparison.OrdinalIgnoreCase) >= 0 Then descr.Add(CStr(de.Value))
            Next
            attrs("description") = If(descr.Count > 0, String.Join("; ", descr), mdsInfo.dsDescription)
            selected(mdsInfo.dsName & "__" & s) = attrs
        Next
        Return True
    End Function
End Class
