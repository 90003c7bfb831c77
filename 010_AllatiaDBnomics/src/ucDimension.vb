Public Class ucDimension

    Public Sub New(ByRef rDimensionObject As jsonResponseReader.dimension_Object, ByRef rdimValues As Hashtable)

        ' This call is required by the designer.
        InitializeComponent()

        Me.mDimensionValuesHT = rdimValues ' store the dimension values in local hashtable   
        Me.DimensionLabel.Text = rDimensionObject.dimension_label & " [" & rDimensionObject.dimension_name & "]"    ' set user control label to dimension name
        Me.mDimension = rDimensionObject ' keep a copy of the provider object                

    End Sub

    ' public properties of this user control
    Public mDimensionValuesHT As Hashtable
    Public Event SelectDimensionEvent(dimLabel As String, dimValue As String)
    Public Event SelectDimensionsEvent(dimLabel As String, dimValues As String())
    Public mDimension As jsonResponseReader.dimension_Object


    Private Sub ucDimensionLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Timer1.Enabled = True
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is switched off before filling, so the list is built only once.
        Timer1.Enabled = False
        For Each kvp As DictionaryEntry In mDimensionValuesHT
            Dim s As String = kvp.Key.ToString & " - " & kvp.Value.ToString
            DimensionCheckedCombobox.CheckedComboboxItems.Add(s)
        Next
        ' The first item is selected only when values exist; index 0 on an empty list would throw.
        If mDimensionValuesHT.Count > 0 Then
            DimensionCheckedCombobox.SelectedIndex = 0
        End If

    End Sub
    ' --------------------------------------------------------
    ' Resize Dimension value list based on longest item 14/11/2019
    Private Sub DimensionCheckedCombobox_DropDown(sender As Object, e As EventArgs) Handles DimensionCheckedCombobox.DropDown
        Dim senderComboBox = DirectCast(sender, CheckedCombobox)

        Dim width As Integer = senderComboBox.DropDownWidth
        Dim g As Graphics = senderComboBox.CreateGraphics()
        Dim font As Font = senderComboBox.Font

        Dim newWidth As Integer
        For Each s As String In senderComboBox.Items
            newWidth = CInt(g.MeasureString(s, font).Width)
            If width < newWidth Then
                ' Adds 20 pixels of padding. Example: a 180-pixel item against a 150-pixel width
                ' gives 200.
                width = newWidth + 20
            End If
        Next
        g.Dispose()
        senderComboBox.DropDownWidth = width
    End Sub
    ' --------------------------------------------------------


    ' --------------------------------------------------------
    ' Dimension checkeditems combobox - selected items changed 13/11/2019
    Private Sub DimensionCheckedCombobox_TextChanged(sender As Object, e As EventArgs) Handles DimensionCheckedCombobox.TextChanged

        Dim lListString As String() = DimensionCheckedCombobox.checkedItems.Cast(Of String).ToArray() ' list the items in the checkeditems list
        Dim lFullDimensionString As String = DimensionLabel.Text ' get DImension full value
        ' The code is read back from the label text, taking what lies between the first "[" and
        ' the next "]", so dimension_label must not contain "[". Example: "Country [FR]" gives
        ' "FR".
        Dim lDimensionString As String = lFullDimensionString.Substring(lFullDimensionString.IndexOf("[") + 1, lFullDimensionString.IndexOf("]", lFullDimensionString.IndexOf("[")) - lFullDimensionString.IndexOf("[") - 1) ' get dimension code in square brackets                              
        Dim lListStringCodeOnly As New List(Of String)
        ' purge the list of checkedcombobox - keep only the code
        For Each nextstring As String In lListString
            ' Items are stored as "code - label", so the code is everything before the first " - "
            ' separator, with trailing spaces trimmed.
            lListStringCodeOnly.Add(nextstring.Split({" - "}, StringSplitOptions.None)(0).TrimEnd)
        Next

        RaiseEvent SelectDimensionsEvent(lDimensionString, lListStringCodeOnly.ToArray) ' set the new selected item in the checkeditems combobox of the parent dimension to force update of filtered items
    End Sub
    ' --------------------------------------------------------

End Class
