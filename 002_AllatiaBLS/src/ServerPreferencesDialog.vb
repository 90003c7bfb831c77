Imports System.Windows.Forms
''' <summary>
''' Form for entering the BLS registration key; its controls and layout come from the designer file.
''' </summary>
Public Class ServerPreferencesDialog
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
