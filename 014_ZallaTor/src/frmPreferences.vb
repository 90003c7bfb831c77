''' <summary>
''' The key dialog of ConfigurePreferences: the caller fills ApiKeyTextBox and reads it back on OK.
''' </summary>
Public Class frmPreferences
End Class
