Imports System.Runtime.InteropServices

Namespace EViewsAllatia
''' <summary>
''' The browser a database hands back from SearchByBrowser. The host calls EViewsEvent; the
''' browser reports to the host through its BrowserEvent (see IDatabaseBrowserEvents).
''' </summary>
<ComVisible(True)> _
Public Interface IDatabaseBrowser
    Function EViewsEvent(commandId As MessageId, commandArgs As Object) As Object
End Interface
End Namespace
