Imports System.Windows.Forms

''' <summary>
''' The browse dialog of the BLS database: the user enters BLS series ids (separated by
''' spaces, commas or new lines) whose catalog the database then fetches.
''' </summary>
Public Class frmEnterSeriesIds
    Inherits Form

    Friend WithEvents Label1 As New Label With {.Text = "BLS series ids (one per line):", .AutoSize = True, .Location = New Drawing.Point(12, 12)}
    Friend WithEvents SeriesIdsTextBox As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Location = New Drawing.Point(12, 36), .Size = New Drawing.Size(360, 160)}
    Friend WithEvents OKButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Drawing.Point(196, 210)}
    Friend WithEvents MyCancelButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Drawing.Point(286, 210)}

    Public Sub New()
        Text = "Select BLS Series"
        ClientSize = New Drawing.Size(384, 248)
        Controls.AddRange({Label1, SeriesIdsTextBox, OKButton, MyCancelButton})
        AcceptButton = OKButton
        CancelButton = MyCancelButton
    End Sub

    Public ReadOnly Property SeriesIds As List(Of String)
        Get
            Return SeriesIdsTextBox.Text.ToUpper().Split({" "c, ","c, ";"c, vbCr, vbLf, vbTab}, StringSplitOptions.RemoveEmptyEntries).Distinct().ToList()
        End Get
    End Property
End Class
