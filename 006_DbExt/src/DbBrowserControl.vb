' DbBrowserControl sends the same three messages as DbBrowser through its BrowserEvent COM event
' and returns whatever a handler writes into Result. Incoming EViewsEvent calls ignore their
' arguments, tint the control AliceBlue and reply with a fixed string. UpdateFromModel copies a
' model's status and login into two labels.
Imports EViewsAllatia
Imports System.Runtime.InteropServices

<Guid("4744F789-81F9-4FDE-A7C5-B0D9B370AF27")> _
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.None)> _
<ComSourceInterfaces(GetType(IDatabaseBrowserEvents))> _
Public Class DbBrowserControl
Implements IDatabaseBrowser


Public Event BrowserEvent(ByVal commandId As MessageId, ByVal commandArgs As Object, ByRef Result As Object)


Public Function SendMessage(commandId As MessageId, Optional commandArgs As Object = Nothing) As Object
    ' Nothing is returned when no handler sets Result.
    Dim Test = Nothing

    RaiseEvent BrowserEvent(commandId, commandArgs, Test)

    Return Test
End Function

Public Sub SendActivateMessage()
    Me.SendMessage(MessageId.Activate)
End Sub

Public Sub SendExitMessage()
    Me.SendMessage(MessageId.Exit)
End Sub

Public Sub SendAddSelectedMessage()
    Me.SendMessage(MessageId.AddSelected, "OK")
End Sub

Public Function EViewsEvent(commandId As MessageId, commandArgs As Object) As Object Implements IDatabaseBrowser.EViewsEvent
    Me.BackColor = Color.AliceBlue
    Return ("ok!")
End Function

Public Sub UpdateFromModel(ByVal model As DbBrowserModel)
    lblConnect.Text = model.status
    lblUser.Text = model.login
End Sub
End Class
