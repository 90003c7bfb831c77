' Each ribbon button click writes a trace entry with its handler name and then calls one
' parameterless routine (EV_GetData, EV_Manage or EV_RefreshAll), while the load and close events
' only trace.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon


Partial Public Class Ribbon1


    Private Sub btnGetData_Click(sender As System.Object, e As RibbonControlEventArgs) Handles btnGetData.Click
        modEV_Utils.Trace("btnGetData_Click")

        ' Neither sender nor event arguments are passed on, so the routine works without knowing
        ' which control fired.
        EV_GetData()

    End Sub

    Private Sub btnManage_Click(sender As System.Object, e As RibbonControlEventArgs) Handles btnManage.Click
        modEV_Utils.Trace("btnManage_Click")

        EV_Manage()

    End Sub

    Private Sub btnRefreshAll_Click(sender As System.Object, e As RibbonControlEventArgs) Handles btnRefreshAll.Click
        modEV_Utils.Trace("btnRefreshAll_Click")

        EV_RefreshAll()

    End Sub


    Private Sub Ribbon1_Close(sender As System.Object, e As EventArgs) Handles Me.Close
        modEV_Utils.Trace("Ribbon1_Close")

    End Sub

    ''' <summary>
    ''' Only traces; no ribbon setup happens on load.
    ''' </summary>
    Private Sub Ribbon1_Load(sender As System.Object, e As RibbonUIEventArgs) Handles MyBase.Load
        modEV_Utils.Trace("Ribbon1_Load")


    End Sub

   
End Class
