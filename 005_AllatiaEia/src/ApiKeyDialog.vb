''' <summary>
''' Form with the API key and proxy server text boxes; the controls are laid out in the designer
''' file.
''' </summary>
Public Class ApiKeyDialog
End Class
