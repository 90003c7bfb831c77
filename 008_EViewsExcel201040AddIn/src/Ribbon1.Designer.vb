Partial Class Ribbon1
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer.
    Private components As System.ComponentModel.IContainer

    'NOTE: the Component Designer requires the following procedure.
    'It can be modified using the Component Designer.  Do not modify
    'the contents of this procedure using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.EViewsGroup = Me.Factory.CreateRibbonGroup
        Me.btnGetData = Me.Factory.CreateRibbonButton
        Me.btnManage = Me.Factory.CreateRibbonButton
        Me.btnRefreshAll = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.EViewsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.EViewsGroup)
        Me.Tab1.Label = "TabAddIns"
        Me.Tab1.Name = "Tab1"
        '
        'EViewsGroup
        '
        Me.EViewsGroup.Items.Add(Me.btnGetData)
        Me.EViewsGroup.Items.Add(Me.btnManage)
        Me.EViewsGroup.Items.Add(Me.btnRefreshAll)
        Me.EViewsGroup.Label = "EViews"
        Me.EViewsGroup.Name = "EViewsGroup"
        '
        'btnGetData
        '
        Me.btnGetData.Image = My.Resources.Resources.evappdn
        Me.btnGetData.Label = "Get Data"
        Me.btnGetData.Name = "btnGetData"
        Me.btnGetData.ShowImage = True
        '
        'btnManage
        '
        Me.btnManage.Image = My.Resources.Resources.wf1
        Me.btnManage.Label = "Manage"
        Me.btnManage.Name = "btnManage"
        Me.btnManage.ShowImage = True
        '
        'btnRefreshAll
        '
        Me.btnRefreshAll.Image = My.Resources.Resources.gtk_refresh
        Me.btnRefreshAll.Label = "Refresh All"
        Me.btnRefreshAll.Name = "btnRefreshAll"
        Me.btnRefreshAll.ShowImage = True
        '
        'Ribbon1
        '
        Me.Name = "Ribbon1"
        Me.RibbonType = "Microsoft.Excel.Workbook"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.EViewsGroup.ResumeLayout(False)
        Me.EViewsGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents EViewsGroup As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents btnGetData As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnManage As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents btnRefreshAll As Microsoft.Office.Tools.Ribbon.RibbonButton
End Class

<System.Diagnostics.DebuggerNonUserCode()> _
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property Ribbon1() As Ribbon1
        Get
            Return Me.GetRibbon(Of Ribbon1)()
        End Get
    End Property

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
