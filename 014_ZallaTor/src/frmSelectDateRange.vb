''' <summary>
''' Asks for the date window of the selection, bounded by the dataset's mindate and maxdate. The end
''' date is used only when CheckBox1 is ticked; otherwise the series run to the dataset's latest date.
''' </summary>
Public Class frmSelectDateRange
    Public Sub New(datasetAttributes As Hashtable)
        InitializeComponent()
        Dim minDate As Date = Date.Parse(datasetAttributes("mindate"))
        Dim maxDate As Date = Date.Parse(datasetAttributes("maxdate"))
        For Each picker In {StartDatePicker, EndDatePicker}
            picker.MinDate = minDate
            picker.MaxDate = maxDate
        Next
        ' The default window is the last yrsPerQuery years of the dataset.
        Dim years As Integer = CInt(datasetAttributes("yrsPerQuery"))
        StartDatePicker.Value = If(maxDate.AddYears(-years) > minDate, maxDate.AddYears(-years), minDate)
        EndDatePicker.Value = maxDate
        Label1.Text = "Dataset dates: " & minDate.ToString("yyyy-MM-dd") & " to " & maxDate.ToString("yyyy-MM-dd")
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        EndDatePicker.Enabled = CheckBox1.Checked
    End Sub
End Class
