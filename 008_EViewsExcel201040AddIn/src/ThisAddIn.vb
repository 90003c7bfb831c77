Imports Excel = Microsoft.Office.Interop.Excel

' The host that plays Excel's part, and the add-in's tests, start the add-in as the Office runtime would.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ExcelHost")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("EViewsExcel2010AddIn.Tests")>

''' <summary>
''' The add-in object that Excel creates on load. Excel hands it the Application that Globals.ThisAddIn.Application
''' gives to the modules and forms, then raises Startup; Shutdown comes when Excel unloads the add-in.
''' </summary>
Friend NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    Friend Application As Excel.Application

    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup
        Trace("ThisAddIn_Startup")
    End Sub

    Private Sub ThisAddIn_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        Trace("ThisAddIn_Shutdown")
    End Sub

End Class

Partial Friend NotInheritable Class Globals

    Private Shared _ThisAddIn As ThisAddIn
    Private Shared _ThisRibbonCollection As ThisRibbonCollection

End Class
