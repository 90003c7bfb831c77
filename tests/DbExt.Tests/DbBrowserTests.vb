Imports DbExt

Public Class DbBrowserTests
    <Fact>
    Public Sub HostEventGoesToTheCallbackAndItsAnswerComesBack()
        Dim browser As New DbBrowser()
        Dim seen As MessageId = MessageId.Exit
        ' The callback sees each host event's id and argument, and its return value becomes the
        ' answer to the host.
        browser.Callback = Function(id, args)
                               seen = id
                               Return "answered " & CStr(args)
                           End Function
        Dim asHost As IDatabaseBrowser = browser
        ' The host-facing event method passes "x" to the callback and returns "answered x"
        ' unchanged.
        Assert.Equal("answered x", asHost.EViewsEvent(MessageId.Activate, "x"))
        Assert.Equal(MessageId.Activate, seen)
    End Sub

    <Fact>
    Public Sub WithoutACallbackEveryHostEventIsAnsweredOK()
        Dim asHost As IDatabaseBrowser = New DbBrowser()
        ' With no callback set, the browser answers "OK" itself.
        Assert.Equal("OK", asHost.EViewsEvent(MessageId.CopySelected, Nothing))
    End Sub

    <Fact>
    Public Sub AddSelectedRaisesBrowserEventAndHandsBackTheHandlersAnswer()
        Dim browser As New DbBrowser()
        Dim messages As New List(Of String)
        AddHandler browser.BrowserEvent, Sub(id As MessageId, args As Object, ByRef result As Object)
                                             messages.Add(id.ToString() & ":" & CStr(args))
                                             result = "host reply"
                                         End Sub
        ' The browser raises BrowserEvent with AddSelected and the argument "OK".
        browser.SendAddSelectedMessage()
        Assert.Equal({"AddSelected:OK"}, messages)
        ' SendMessage returns whatever the handler put in the ByRef result.
        Assert.Equal("host reply", browser.SendMessage(MessageId.Exit))
    End Sub
End Class
