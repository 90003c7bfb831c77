Imports EViewsAllatia.Utility

''' <summary>
''' Class that manages the Display of the DatabaseBrowser 
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.ComSourceInterfaces(GetType(EViewsAllatiaNet.IDatabaseBrowserEvents)), System.Runtime.InteropServices.ComVisible(True)>
Public Class BrowseControl : Inherits UserControl : Implements EViewsAllatia.IDatabaseBrowser
    Public Interface ICategorySource
        Sub PrepareBrowserSelection(selectedSeries As Hashtable)
    End Interface
    ''' <summary>
    ''' Shared across all instances and set once the search panel has been added on load.
    ''' </summary>
    Public Shared sbDisplayed As Boolean = False
    Private mPrefs As ObreNexPrefs

    Private source As ICategorySource = Nothing  'the expectation is that this is a UCDBProviders object
    ''CategorySelected for the Mac UI
    Public Event BrowserEvent(commandId As EViewsAllatia.MessageId, commandArgs As Object, ByRef Result As Object)

    ''' <summary>
    ''' Answers every host message with Nothing, whatever the id.
    ''' </summary>
    Public Function EViewsEvent(id As EViewsAllatia.MessageId, commandArgs As Object) As Object Implements EViewsAllatia.IDatabaseBrowser.EViewsEvent
        Return Nothing
    End Function

    Public Sub New(ByVal dataSource As ICategorySource, ByRef rPrefs As ObreNexPrefs)
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        '  initialize Prefs
        mPrefs = rPrefs
        ' Add any initialization after the InitializeComponent() call.
        source = dataSource
    End Sub

    Private Sub BrowseControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The host's database window is hidden before this control adds its search panel.
        Me.SendMessage(EViewsAllatia.MessageId.HideDbWin)
        Dim c = New ucSearchDatasets(Me, mPrefs)
        sbDisplayed = True
        Me.Controls.Add(c)
        ' Sent as "WxH", so a 951 by 790 control sends "951x790". If no size change was recorded
        ' before load, this sends "0x0".
        Me.SendMessage(EViewsAllatia.MessageId.UserControlSize, mInitialWidth.ToString() + "x" + mInitialHeight.ToString())

    End Sub
    '
    '	/// <summary>
    '	/// MessageId.PreviewSelected is not actually a message, it is sent from the UCDBProviders so that the action happens when the tree is fully setup 
    '	/// </summary>
    '	/// <remarks>
    '	/// we might consider changing the name sent to EViews to something more accurate, but for now it works to get the expected action
    '	/// </remarks>
    Public Sub NotifyTheSelection()
        Me.SendMessage(EViewsAllatia.MessageId.PreviewSelected)
    End Sub

    ''' <summary>
    ''' Select to display ucSelectSeries under the ucDBProviders for the db selected in ucDBProviders
    ''' </summary>
    Public Sub NotifySelected()
        Me.SendMessage(EViewsAllatia.MessageId.CopySelected)

    End Sub

    Public Sub HideDBWindow()
        Controls.Clear()

    End Sub

    Public Sub NotifyDrag(commandId As EViewsAllatia.MessageId)
        Me.SendMessage(commandId)
    End Sub

    ''
    ''	 <summary>
    ''	 This will tell EViews when to update it's storage from the value we return from GetSize().  
    ''	 </summary
    Public Sub NotifySizeChange(vsSize As String)
        ' Uses the same "WxH" format as the size sent on load.
        Me.SendMessage(EViewsAllatia.MessageId.UserControlSize, vsSize)
    End Sub


    Public Function PrepareCurrentSelection(ByRef SelectedSeries As Hashtable) As Boolean
        ' The source fills the table it is handed. The result is True only when the table is not
        ' Nothing and holds at least one entry.
        Me.source.PrepareBrowserSelection(SelectedSeries)
        Return SelectedSeries IsNot Nothing AndAlso SelectedSeries.Count > 0
    End Function

    ''' <summary>
    ''' Send a command message to the EViews hosting DLL.
    ''' </summary>
    ''' <param name="commandId">A EViews Platfrom API command code <see cref="MessageId"/></param>
    ''' <param name="commandArgs">When needed the parameter for <paramref name="commandId"/>; otherwise <c>null</c>.</param>
    ''' <returns>A result code, most commands do not return a value and will return <c>null</c>.</returns>

    Public Function SendMessage(commandId As EViewsAllatia.MessageId, Optional commandArgs As Object = Nothing) As Object

        ' Handlers may set Result through the ByRef argument. With no subscriber, Nothing comes
        ' back, and with several, the last one to write wins.
        Dim Result As Object = Nothing
        RaiseEvent BrowserEvent(commandId, commandArgs, Result)
        Return Result

    End Function

    ''Do not allow the user to change the size
    Private mInitialWidth As Integer = 0
    Private mInitialHeight As Integer = 0

    Private Sub BrowseControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Zero means nothing has been captured yet. A first width of 0 keeps this open for the
        ' next size change.
        If mInitialWidth = 0 Then
            mInitialWidth = Width
            mInitialHeight = Height
        End If
        ' Only the four known panel types are stretched to fill the control. Other children keep
        ' their size.
        For Each ctl As Control In Me.Controls
            Dim c As Control = Nothing

            If TypeOf ctl Is ucSearchDatasets Then
                c = DirectCast(ctl, ucSearchDatasets)
            ElseIf TypeOf ctl Is ucSelectTimeSeries Then
                c = DirectCast(ctl, ucSelectTimeSeries)
            ElseIf TypeOf ctl Is ucSelectBatch Then
                c = DirectCast(ctl, ucSelectBatch)
            ElseIf TypeOf ctl Is ucSelectVariables Then
                c = DirectCast(ctl, ucSelectVariables)
            End If
            If c IsNot Nothing Then
                c.Size = Me.Size
            End If

        Next

    End Sub

    Private Sub BrowseControl_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        ' WinForms also destroys the handle when it recreates it, so Exit is sent then too.
        Me.SendMessage(EViewsAllatia.MessageId.Exit)

    End Sub
End Class
