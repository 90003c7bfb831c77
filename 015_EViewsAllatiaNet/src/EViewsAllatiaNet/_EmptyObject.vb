Imports System.Runtime.InteropServices

Namespace EViewsAllatiaNet
''' <summary>
''' AutoDispatch exposes only late-bound IDispatch, so clients cannot bind early.
''' </summary>
<Guid("D091649D-ADC7-42B8-9E3C-6BE103822A7A")> _
<ClassInterface(ClassInterfaceType.AutoDispatch)> _
<ComVisible(True)> _
Public Class _EmptyObject
    Public Sub _Test()
    End Sub

End Class
End Namespace
