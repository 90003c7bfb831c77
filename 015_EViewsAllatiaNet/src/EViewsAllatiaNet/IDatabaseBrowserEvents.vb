' Declares a COM-visible, IUnknown-based callback with one event method taking a MessageId code.
Imports System.Runtime.InteropServices

Namespace EViewsAllatiaNet
<Guid("DD5D56AE-A46A-44B4-BB04-68D87E30DBAD")> _
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
<ComVisible(True)> _
Public Interface IDatabaseBrowserEvents

    ''' <summary>
    ''' The caller can read back the ByRef result.
    ''' </summary>
    Sub BrowserEvent(id As EViewsAllatia.MessageId, commandArgs As Object, ByRef result As Object)

End Interface
End Namespace
