Imports System.ComponentModel
Public Class frmParameteroptions
    Private mfrmParent As Form
    Public mPrefs As BEADatabaseMgr.BEAPrefs
    Public parser As clsJsonResponseReader
    Private mdsInfo As DataSetInfo
    Private mParam As DatasetParameter
    Private mbAsterisk As Boolean
    Private msServerUrl As String = ""
    Private mbSkipCheckChange As Boolean
    Private mbSkipCheck As Boolean
    Private mselectedFiltersList As New List(Of String)
    Private mdimensionIds As String
    Private mdimensionValues As String
    ''' <summary>
    ''' Caps how many names each summary text lists.
    ''' </summary>
    Private mMaxFilters As Integer = 20
    Public mbReloadFrm As Boolean = True
    Private msDatasetName As String = ""
    Private mparamInfoHT As Hashtable
    Private mdefaultIdx As New List(Of Integer)
    Private mlastFilters As String = ""
    ''' <summary>
    ''' previousFilters is put into the query string unchanged, between "&amp;" and
    ''' "&amp;resultformat", so it must already be in query-string form.
    ''' </summary>
    Public Sub New(frmParent As Form, ByRef paramsinfo As DatasetParameter, ByRef rPrefs As BEADatabaseMgr.BEAPrefs, ByRef rdsInfo As DataSetInfo, ByRef paramInfoHT As Hashtable, ByRef previousFilters As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        mfrmParent = frmParent
        mPrefs = rPrefs
        mdsInfo = rdsInfo
        parser = mPrefs.parser
        msServerUrl = mPrefs.ServerURL
        mParam = paramsinfo
        mbSkipCheckChange = False
        mbSkipCheck = False
        msDatasetName = rdsInfo.dsName
        mparamInfoHT = paramInfoHT
        mlastFilters = previousFilters
    End Sub
    ''' <summary>
    ''' Empty until OK is pressed.
    ''' </summary>
    Public Function GetIDs() As String
        GetIDs = mdimensionIds
    End Function
    Public Function GetVals() As String
        GetVals = mdimensionValues
    End Function
    ''' <summary>
    ''' Returns the same hashtable passed in, now holding any list cached by FillOptions.
    ''' </summary>
    Public Function GetParamInfoHT() As Hashtable
        GetParamInfoHT = mparamInfoHT
    End Function

    Private Sub frmDimensionOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call CenterToParent()
        ' Only the literal "0" means single choice here. Any other flag value allows several
        ' choices, but select all only acts on "1".
        If mParam.multipleAcceptedFlag.Equals("0") Then
            Me.Text = "Select one item for: " & mParam.parameterName
            SelectAllCB.Visible = False         'only want to show when multiples allowed
        Else
            Me.Text = "Select one or more items for: " & mParam.parameterName
        End If
        ParameterOptionsCLB.Items.Clear()
        If mbReloadFrm Then FillOptions()
    End Sub
    Private Sub FillOptions()
        Dim idx As Integer = -1
        Dim sJson As String = ""
        Dim sErrText As String = ""
        Dim source As String = ""
        Dim dPair As KeyValuePair(Of String, String)
        Dim DictObj As New List(Of KeyValuePair(Of String, String))
        Dim APIErrInfo As APIErrorInfo
        Dim sURL As String = ""

        ''added 9/27/2018 to try out the get filtered parameter values instead of the entire parameter values list
        ''this should get just the dimension options though for the get everything one
        sURL = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey & "&method=GetParameterValuesFiltered" &
            "&datasetname=" & Uri.EscapeDataString(msDatasetName) & "&TargetParameter=" & Uri.EscapeDataString(mParam.parameterName) & "&" & mlastFilters & "&resultformat=json"
        sJson = parser.DownloadData(mfrmParent, sURL, sErrText, "Parameter Values", source)
        ' DownloadData signals a cancel by returning this exact text. Nothing is loaded then and
        ' the timer is not started.
        If Not sJson.Equals("User cancelled") Then
            If sErrText.Length > 0 Then
                MsgBox(sErrText, MsgBoxStyle.Critical, "BEA Database Error")
                Exit Sub
            End If

            APIErrInfo = Nothing
            DictObj = parser.ParseParameterValues(sJson, APIErrInfo, mParam.multipleAcceptedFlag)
            ''if we got here and APIErrInfo is not null then there were no filters that restrict this option selection list
            ''   so need to get all the parameters for this api
            If APIErrInfo IsNot Nothing Then
                sURL = mPrefs.ServerURL & "?UserID=" & mPrefs.APIKey & "&method=GetParameterValues" &
                "&datasetname=" & Uri.EscapeDataString(msDatasetName) & "&ParameterName=" & Uri.EscapeDataString(mParam.parameterName) & "&resultformat=json"
                sJson = parser.DownloadData(mfrmParent, sURL, sErrText, "Parameter Values", source)
                If sJson.Equals("User cancelled") Then
                    Exit Sub
                End If
                If sErrText.Length > 0 Then
                    MsgBox(sErrText, MsgBoxStyle.Critical, "BEA Database Error")
                    Exit Sub
                End If
                DictObj = parser.ParseParameterValues(sJson, APIErrInfo, mParam.multipleAcceptedFlag)
            End If
            ''add this list to ht to save for later. though if selection is made, and we get back here during the same
            ''Get call, then this next if may not be true and cached list will have all values
            ''   but, if selection change is made by user and we requery, then this might add a possibly updated list
            ''   then, if the user comes back to this same param during the same Get Data call, then will only have
            ''   access to the possibly restricted list. though during this call just now, the changed list returned
            ''   ALL params as available. maybe will get enough resl usage to really see how this goes. but at least
            ''   user will get the results they're expecting for now we think
            If mparamInfoHT(mParam.parameterName.ToUpper) Is Nothing Then
                mparamInfoHT.Add(mParam.parameterName.ToUpper(), DictObj)
            End If
            ''added this as the existing code didn't use the DictObj to fill the listbox
            If DictObj.Count > 0 Then
                For Each dPair In DictObj
                    Dim key = dPair.Key
                    Dim value = dPair.Value
                    ' An option with no description is shown by its code.
                    If value Is Nothing Then value = key
                    idx = ParameterOptionsCLB.Items.Add(New LI(key, value))
                    If Not mParam.multipleAcceptedFlag.Equals("0") Then
                        ParameterOptionsCLB.SetItemChecked(idx, True)
                    Else
                        ''mark the first item as checked for the single select only options list
                        If key.Equals(mParam.parameterDefaultValue) Then ParameterOptionsCLB.SetItemChecked(0, True)
                    End If
                Next
                ''added so all the default values are marked even if there are more than one passed
                Dim sDefaultVals() As String = mParam.parameterDefaultValue.Split(","c)
                If sDefaultVals.Count > 0 Then
                    For Each sDefaultVal As String In sDefaultVals
                        ' Defaults are matched against the cached list for this parameter, which
                        ' may be an earlier, fuller list than the one just shown.
                        Dim pInfo As Object = mparamInfoHT(mParam.parameterName.ToUpper)
                        If pInfo.Count > 0 Then
                            For Each dPair In pInfo
                                If dPair.Key = sDefaultVal Then
                                    ' The lookup is by display text and runs after all items are
                                    ' added. The list is Sorted, so indices returned by Add shift
                                    ' as later items are inserted. It finds the first item whose
                                    ' text matches.
                                    Dim resIdx As Integer = ParameterOptionsCLB.FindStringExact(dPair.Value)
                                    If resIdx >= 0 Then mdefaultIdx.Add(resIdx)
                                End If
                            Next
                        End If
                    Next
                End If
            End If
            ' The timer runs RestoreSelectAllCB and UpdateLabel after the list is filled.
            ' ItemCheck is raised before a check state changes, so check counts are only right a
            ' tick later.
            Timer1.Enabled = True
        End If
    End Sub
    Private Sub UpdateLabel()
        SelectionsLabel.Text = ParameterOptionsCLB.CheckedItems.Count & "/" & ParameterOptionsCLB.Items.Count & " selected."
        ''added 9/17/2018 to use the ticked box items to reflect on the selected items text box, trimmed to max 20 items for each resulting list
        Dim ridc As DescriptionInfo = GetCurrentFilterDescription()
        ' "*" comes from GetCurrentFilterDescription when Select All is ticked or nothing is
        ' ticked, so both show as "Filters: All".
        If ridc.GetNegDescr.Equals("*") Or ridc.GetPosDescr.Equals("*") Then
            SelectedItemsText.Text = "Filters: All"
            Exit Sub
        End If
        Dim sPosDescr As String = "Filters: " & ridc.GetPosDescr
        Dim sNegDescr As String = "Filters: All except " & ridc.GetNegDescr
        ' Each list holds at most mMaxFilters names, and the shorter text wins. With 45 of 50
        ' checked, the five unchecked names usually give the shorter "All except" text.
        If sPosDescr.Length > sNegDescr.Length Then
            SelectedItemsText.Text = sNegDescr
        Else
            SelectedItemsText.Text = sPosDescr
        End If
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        ' RestoreSelectAllCB must run first, because the description reads SelectAllCB's state.
        RestoreSelectAllCB()
        UpdateLabel()
    End Sub
    Private Sub RestoreSelectAllCB()
        Dim bDoSelAll As Boolean = False
        ''if not filtered, restore the selectAll check box to orig state
        If FindTextBox.TextLength <= 0 Then
            If ParameterOptionsCLB.Items.Count = ParameterOptionsCLB.CheckedItems.Count Then
                If ParameterOptionsCLB.Items.Count > 0 Then bDoSelAll = True
            End If
            ''we want to rework this selection so the dimensions defined by the params provided in
            ''  the return are marked as checked by default
            ''as PARAM_YEAR, PARAM_FREQ is the normal call, yr and freq will be selected regardless 4/4/2019
            If mdefaultIdx.Count > 0 Then
                SelectAllCB.CheckState = CheckState.Unchecked
                For i = 0 To ParameterOptionsCLB.Items.Count - 1
                    ParameterOptionsCLB.SetItemChecked(i, False)
                Next
                For Each idx As Integer In mdefaultIdx
                    bDoSelAll = False
                    ParameterOptionsCLB.SetSelected(idx, True)
                    ParameterOptionsCLB.SetItemChecked(idx, True)
                Next
                ' The SetItemChecked calls above re-enable the timer through ItemCheck. Disabling
                ' it here stops a second pass.
                Timer1.Enabled = False
                mbSkipCheckChange = True
                mdefaultIdx.Clear()
            End If
        End If
        ' The guard keeps this assignment from running SelectAllCB_CheckedChanged, which would
        ' check or uncheck every item.
        mbSkipCheckChange = True
        SelectAllCB.Checked = bDoSelAll
        mbSkipCheckChange = False
    End Sub

    Private Sub ParameterOptionsCLB_ItemCheck1(sender As Object, e As ItemCheckEventArgs) Handles ParameterOptionsCLB.ItemCheck
        Dim sName = mParam.parameterName
        Dim bFound As Boolean = False
        ' Swallows exactly one nested ItemCheck, the one raised by SetItemCheckState below. That
        ' nested event does no bookkeeping.
        If mbSkipCheck Then
            mbSkipCheck = False
            Exit Sub
        End If
        If mParam.multipleAcceptedFlag.Equals("0") Then
            ''this ensures only one item is ever checked (for the non-multiple accepted params)
            For i = 0 To ParameterOptionsCLB.Items.Count - 1
                ' Runs before the clicked item changes, so every other checked item is unchecked
                ' first. At most one stays checked.
                If ParameterOptionsCLB.GetItemCheckState(i) = CheckState.Checked And Not mbSkipCheck Then
                    mbSkipCheck = True
                    ParameterOptionsCLB.SetItemCheckState(i, CheckState.Unchecked)
                    If Not mbSkipCheckChange Then mselectedFiltersList.Remove(ParameterOptionsCLB.Items(i).ToString())
                End If
            Next
        End If
        ' ItemCheck fires before the change, so this is the old state. Checked here means the item
        ' is being unchecked and is dropped from mselectedFiltersList.
        Dim nCheckedState As CheckState = e.CurrentValue
        If Not mbSkipCheckChange Then
            Dim item As String = ParameterOptionsCLB.Items(e.Index).ToString()
            bFound = mselectedFiltersList.Contains(item)
            If nCheckedState = CheckState.Checked Then
                If bFound Then mselectedFiltersList.Remove(item)
            Else
                If Not bFound Then mselectedFiltersList.Add(item)
            End If
        End If
        If Not mbSkipCheckChange Then
            Timer1.Enabled = True
        Else
            Timer1.Enabled = False
        End If
    End Sub
    Private Sub SelectAllCB_CheckedChanged(sender As Object, e As EventArgs) Handles SelectAllCB.CheckedChanged
        If Not mbSkipCheckChange Then
            Dim sParmName = mParam.parameterName
            If mParam.multipleAcceptedFlag.Equals("1") Then
                For i = 0 To ParameterOptionsCLB.Items.Count - 1
                    ParameterOptionsCLB.SetItemChecked(i, SelectAllCB.CheckState = CheckState.Checked)
                Next
            Else
                SelectAllCB.CheckState = CheckState.Unchecked
            End If
            UpdateLabel()
        End If
    End Sub

    Private Sub btnFilter_Click(sender As Object, e As EventArgs) Handles btnFilter.Click
        Dim nNum As Integer = 0
        ' The guard keeps the Clear and re-check below from changing mselectedFiltersList or
        ' starting the timer.
        mbSkipCheckChange = True
        Dim sVarName = mParam.parameterName
        If FindTextBox.Text.Length = 0 Or FindTextBox.Text.Equals("") Then
            ParameterOptionsCLB.Items.Clear()
            FillOptions()
            SelectionsLabel.Visible = True
        End If
        Dim idx As Integer = -1
        ' The search narrows the current Items, not the full list. It matches display text as a
        ' case-insensitive substring.
        Dim filteredList As List(Of Object) = ParameterOptionsCLB.Items.Cast(Of Object)().Where(Function(it) it.ToString().IndexOf(FindTextBox.Text, StringComparison.CurrentCultureIgnoreCase) >= 0).ToList()
        ParameterOptionsCLB.BeginUpdate()
        ParameterOptionsCLB.Items.Clear()
        For Each obj In filteredList
            idx = ParameterOptionsCLB.Items.Add(obj)
            ' Clear drops check states, so they are restored by display text from
            ' mselectedFiltersList.
            If mselectedFiltersList.Contains(obj.ToString) Then ParameterOptionsCLB.SetItemChecked(idx, True)
        Next
        ParameterOptionsCLB.EndUpdate()
        nNum = ParameterOptionsCLB.Items.Count
        If FindTextBox.Text.Length > 0 Then
            ''show the total found label;hide the selected /total selected label
            SelectionsLabel.Visible = False
            TotalFoundLabel.Text = nNum & " item(s) found"
        Else
            TotalFoundLabel.Text = ""
            SelectionsLabel.Visible = True
            UpdateLabel()
        End If
        mbSkipCheckChange = False
    End Sub
    Public Sub GetSelected(ByRef rsIDs As String, ByRef rsValues As String)
        Dim listItem As LI
        Dim id As String
        Dim value As String
        rsIDs = ""
        rsValues = ""
        ''  if all are checked, but some are filtered out, then send the asterisk
        If ParameterOptionsCLB.CheckedItems.Count = ParameterOptionsCLB.Items.Count _
            And FindTextBox.Text.Length = 0 _
            And Not mParam.parameterName = "Frequency" Then
            ''  set values to ALL, irrespective of ids since there are too many selected
            If mParam.paramAllVal.Equals("") Then
                ' "ALL" is written back onto mParam, so it stays set for later calls.
                mParam.paramAllVal = "ALL"
            End If
            rsIDs = mParam.paramAllVal.ToUpper()
            rsValues = mParam.paramAllVal.ToUpper()
        Else
            For Each listItem In ParameterOptionsCLB.CheckedItems
                id = listItem.GetVal
                value = listItem.ToString
                ' Ids join with "," and descriptions with ", ", in sorted display order. For
                ' example, "A,B" and "x, y".
                If rsIDs.Length > 0 Then
                    rsIDs &= ","
                    rsValues &= ", "
                End If
                rsIDs &= id
                rsValues &= value
            Next
        End If
        Return
    End Sub
    Private Sub cmdGet_Click(sender As Object, e As EventArgs) Handles cmdGet.Click
        mdimensionIds = ""
        mdimensionValues = ""
        GetSelected(mdimensionIds, mdimensionValues)
        ' The choice becomes mParam's default, so reopening pre-checks these codes.
        mParam.parameterDefaultValue = mdimensionIds
        mParam.parameterDescription = mdimensionValues
        Me.DialogResult = DialogResult.OK
        ' The form is hidden rather than closed, so the caller can still read GetIDs and GetVals.
        Me.Hide()
    End Sub
    Private Class DescriptionInfo
        Private msDescrPos As String
        Private msDescrNeg As String
        ''added for new filters feature
        Public Sub New(vsPosStr As String, vsNegStr As String)
            msDescrPos = vsPosStr
            msDescrNeg = vsNegStr
        End Sub
        Public Function GetPosDescr() As String
            Return msDescrPos
        End Function
        Public Function GetNegDescr() As String
            Return msDescrNeg
        End Function
    End Class

    Private Function GetCurrentFilterDescription() As DescriptionInfo
        ' method to provide two descriptions 1: positive list 2: negative list
        '9/17/2018 to use the ticked box items to reflect on the selected items text box, trimmed to max 20 items for each resulting list

        Dim ridc As DescriptionInfo = Nothing
        Dim nNumToUse As Integer
        Dim sPosDescr As String
        Dim sNegDescr As String
        If SelectAllCB.CheckState = CheckState.Unchecked _
            AndAlso ParameterOptionsCLB.CheckedItems.Count > 0 _
            Then  'at least one has been selected and not all selected
            Dim allList As New List(Of String)
            Dim chkList As New List(Of String)
            For i = 0 To ParameterOptionsCLB.Items.Count - 1
                If Not ParameterOptionsCLB.GetItemChecked(i) Then
                    Dim listItem As LI = ParameterOptionsCLB.Items(i)
                    allList.Add(listItem.GetText())
                End If
            Next
            ' CheckedItems covers only visible items, so a narrowed list summarises just those.
            For i = 0 To mMaxFilters - 1
                If i < ParameterOptionsCLB.CheckedItems.Count Then
                    Dim listItem As LI = ParameterOptionsCLB.CheckedItems(i)
                    chkList.Add(listItem.GetText())
                End If
            Next
            nNumToUse = mMaxFilters
            sNegDescr = String.Join(", ", allList.ToArray.Take(nNumToUse))
            sPosDescr = String.Join(", ", chkList.ToArray.Take(nNumToUse))
            ridc = New DescriptionInfo(sPosDescr, sNegDescr)
        Else    'no filters are ticked or all are selected
            ridc = New DescriptionInfo("*", "*")
        End If
        Return ridc
    End Function
    ''' <summary>
    ''' ToString returns the description, so the list displays, sorts, searches and matches by
    ''' description. GetVal holds the code that is sent.
    ''' </summary>
    Private Class LI
        Private msValue As String
        Private msText As String
        Public Sub New(vsValue As String, vsText As String)
            msValue = vsValue
            msText = vsText
        End Sub
        Public Overrides Function ToString() As String
            Return GetText()
        End Function
        Public Function GetVal() As String
            Return msValue
        End Function
        Public Function GetText() As String
            Return msText
        End Function

    End Class

End Class
