' Hosts a tab control in which each page gets one CommonPanel_Top, built the first time that page
' is selected and then reused. The Indicators page gets the indicator and country pickers. Every
' other page is treated as a market page, showing only the search controls. Each panel reports
' status text through an event that is marshalled onto the status strip. After any tab change, the
' status strip shows the row count of the page's grid.
Imports EViewsAllatia


Public Class ucTradingEconomics
    Inherits Windows.Forms.UserControl
    ''' <summary>
    ''' Shared with every panel this control creates.
    ''' </summary>
    Public mPrefs As TradingEconomicsPrefs
    Dim mfrmParent As BrowseControl
    Public jsonParser As jsonResponseReader
    Public Sub New(ByVal frmParent As Windows.Forms.UserControl, ByRef rPrefs As TradingEconomicsPrefs)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        mfrmParent = frmParent
        mPrefs = rPrefs
        jsonParser = mPrefs.parser
    End Sub

    ''' <summary>
    ''' Depth-first search that checks the container itself before its children and returns the
    ''' first case-sensitive name match, or Nothing.
    ''' </summary>
    Public Function FindControlRecursive(container As Windows.Forms.Control, name As String) As Windows.Forms.Control
        If container.Name.Equals(name) Then Return container
        For Each ctrl As Windows.Forms.Control In container.Controls
            Dim foundCtrl As Windows.Forms.Control = FindControlRecursive(ctrl, name)
            If foundCtrl IsNot Nothing Then Return foundCtrl
        Next
        Return Nothing
    End Function

    Private Sub SelectIndicatorsTabPage()
        Dim bExists As Boolean = False
        ' Expects a page named Indicators to exist; an empty page means no panel has been built
        ' yet.
        Dim vTabPage As TabPage = FindControlRecursive(TabControl1, "Indicators")

        If vTabPage.Controls.Count > 0 Then
            bExists = True
        End If

        ' A panel is built only when the page holds no controls yet.
        If Not bExists Then
            Dim CP_Top As CommonPanel_Top
            CP_Top = New CommonPanel_Top(mPrefs, mfrmParent, Me)
            AddHandler CP_Top.UpdateStatusBarEvent, AddressOf UpdateStatusLink

            ' The panel takes its page's name, which is how later lookups match a panel to its
            ' page.
            CP_Top.Name = "Indicators"
            CP_Top.Dock = DockStyle.Fill
            CP_Top.SearchTB.AutoSize = False
            CP_Top.SearchTB.Height = 28
            CP_Top.SelectionPickCB.SelectedIndex = 0

            CP_Top.SearchTypeCB.SelectedIndex = 0
            CP_Top.IndicatorsComboBox.SelectedIndex = -1
            CP_Top.CountriesComboBox.SelectedIndex = -1
            CP_Top.LinkLabel1.Text = "Browse Trading Economics " + CP_Top.Name
            Me.Indicators.Controls.Add(CP_Top)
        End If
    End Sub

    Private Sub UpdateStatusLink(statusMsg As String)
        ' Invoke runs ShowMessage synchronously on the status strip's thread when the event
        ' arrives from another thread.
        If ToolStripStatusLabel1.GetCurrentParent.InvokeRequired Then
            Dim d As New SafeCallUpdateStatusDelegate(AddressOf ShowMessage)
            ToolStripStatusLabel1.GetCurrentParent.Invoke(d, statusMsg)
        Else
            ShowMessage(statusMsg)
        End If
    End Sub
    Delegate Sub SafeCallUpdateStatusDelegate(statusMessage As String)
    Private Sub ShowMessage(statusMessage As String)
        ToolStripStatusLabel1.Text = statusMessage
    End Sub

    Private Sub SelectMarketsPage(ByVal vpage As TabPage)
        Dim vTabPage As TabPage

        Dim bExists As Boolean = False
        vTabPage = FindControlRecursive(TabControl1, vpage.Name)
        If vTabPage.Controls.Count > 0 Then
            bExists = True

            For Each ctrl As Windows.Forms.Control In vTabPage.Controls
                ' Only the panel named after its page is reloaded, and only when that panel has
                ' market search enabled.
                If ctrl.Name.Equals(vTabPage.Name) Then
                    Dim cp2 As CommonPanel_Top
                    cp2 = ctrl

                    If cp2.bMktSearch Then
                        cp2.LoadInitialMarketPages("", True)
                    End If
                End If
            Next
        End If

        If Not bExists Then
            ' TRADING ECONOMICS Markets
            Dim CP_Top As CommonPanel_Top
            CP_Top = New CommonPanel_Top(mPrefs, mfrmParent, Me)
            AddHandler CP_Top.UpdateStatusBarEvent, AddressOf UpdateStatusLink
            CP_Top.Dock = DockStyle.Fill

            CP_Top.Name = vpage.Name
            CP_Top.IndicatorsComboBox.Visible = False
            CP_Top.CountriesComboBox.Visible = False
            CP_Top.Visible = True
            CP_Top.SelectionPickCB.Visible = False
            CP_Top.SearchLbl.Visible = True
            CP_Top.SearchBtn.Visible = True
            CP_Top.SearchTB.Visible = True
            CP_Top.SearchTypeCB.Visible = True
            CP_Top.SearchTypeCB.SelectedIndex = 0

            CP_Top.SearchTB.Text = ""
            CP_Top.SearchTB.Select()

            Dim market As String = CP_Top.Name
            ' Replace removes every occurrence of Mkt, so a page named MktBonds is labelled Browse
            ' Trading Economics Bonds.
            market = market.Replace("Mkt", "")
            CP_Top.LinkLabel1.Text = "Browse Trading Economics " + market
            vTabPage.Controls.Add(CP_Top)
        End If
    End Sub

    Private Function GetAllControls(control As Windows.Forms.Control) As IEnumerable(Of Windows.Forms.Control)
        Dim controls As Object = control.Controls.Cast(Of Windows.Forms.Control)()
        ' Yields every child's descendants first, then the direct children, so the deepest
        ' controls come before their parents.
        Return controls.SelectMany(Function(ctrl As Object) GetAllControls(ctrl)).Concat(controls)
    End Function

    Private Sub TabControl1_Selected(sender As Object, e As TabControlEventArgs) Handles TabControl1.Selected
        ' Dispatches on the tab's caption rather than its Name.
        If e.TabPage.Text.Equals("Indicators") Then
            ' TRADING ECONOMICS Indicators
            SelectIndicatorsTabPage()
        Else
            ' TRADING ECONOMICS Markets 
            SelectMarketsPage(e.TabPage)
        End If

        ' Expects the page's panel to contain a grid named DD_DataGridView1.
        Dim searchGrid As DD_DataGridView = FindControlRecursive(e.TabPage, "DD_DataGridView1")
        ToolStripStatusLabel1.Text = "Total found: " & searchGrid.Rows.Count
    End Sub

    Private Sub ucTradingEconomics_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The Indicators panel is built directly here rather than relying on the Selected event.
        TabControl1.SelectedIndex = 0
        SelectIndicatorsTabPage()
    End Sub

End Class
