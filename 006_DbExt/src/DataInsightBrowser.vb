' DbBrowser passes messages to and from a COM client. Outgoing messages are raised as the
' BrowserEvent COM event, and whatever a handler writes into the ByRef Result is returned to the
' caller. Incoming EViewsEvent calls go to the Callback delegate when one is set. DbBrowserModel
' holds status and login text.
Imports EViewsAllatia
Imports System.Reflection.Emit
Imports System.Runtime.InteropServices

Public Class DbBrowserModel
    Public status As String
    Public login As String
End Class

<Guid("f4eeda69-3457-4785-ac2d-36a81aee88f0")> _
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.None)> _
<ComSourceInterfaces(GetType(IDatabaseBrowserEvents))> _
Public Class DbBrowser
    Implements IDatabaseBrowser

    Public Event BrowserEvent(ByVal commandId As MessageId, ByVal commandArgs As Object, ByRef Result As Object)

    Public Callback As EViewsEventCallback

    Public Delegate Function EViewsEventCallback(ByVal commandId As MessageId, ByVal commandArgs As Object) As Object

    Public Function SendMessage(commandId As MessageId, Optional commandArgs As Object = Nothing) As Object
        ' Result stays Nothing unless a handler assigns it, which includes the case where no
        ' client is subscribed.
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
        If (Not Callback Is Nothing) Then
            ' The callback's return value goes back to the caller unchanged. Without a callback,
            ' the reply is the fixed string OK.
            Return Callback(commandId, commandArgs)
        Else
            Return ("OK")
        End If
    End Function
End Class
