''' <summary>
''' Form for entering the BEA API key; its controls and layout come from the designer file.
''' </summary>
Public Class frmPreferences
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
End Class
