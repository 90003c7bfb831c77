''' <summary>
''' While the list is dropped down, plain Escape counts as an input key and closes the list. Enter
''' and other keys use the base behaviour.
''' </summary>
Public Class ComboBoxEx
    Inherits System.Windows.Forms.ComboBox

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        Select Case keyData And (Keys.KeyCode Or Keys.Alt)
            Case Keys.Enter
            Case Keys.Escape
                If DroppedDown Then
                    DroppedDown = False
                    Return True
                End If
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

End Class
