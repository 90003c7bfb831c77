' Embeds a ucTradingEconomics control and passes messages to the host through BrowserEvent. On
' Load it asks the host to hide its database window, adds the child, and reports the size captured
' at the first SizeChanged. SendMessage raises BrowserEvent and returns whatever a handler writes
' into the ByRef Result. PrepareCurrentSelection asks the supplied ICategorySource to fill the
' caller's table of selected series.
Imports EViewsAllatia

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<ComVisible(True), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces(GetType(EViewsAllatiaNet.IDatabaseBrowserEvents))>
Public Class BrowseControl
    Inherits UserControl
    Implements EViewsAllatia.IDatabaseBrowser

    Public mPrefs As TradingEconomicsPrefs
    Private source As ICategorySource = Nothing
    ''' <summary>
    ''' Shared across every instance of the control, and set to True once any instance has loaded.
    ''' </summary>
    Public Shared sbDisplayed As Boolean = False

    Public Event BrowserEvent(commandId As MessageId, commandArgs As Object, ByRef Result As Object)


    Public Interface ICategorySource
        Sub PrepareBrowserSelection(selectedSeries As Hashtable)
    End Interface


    'Required constructor parameters must be supplied by the client
    Public Sub New(dataSource As ICategorySource, ByRef rPrefs As TradingEconomicsPrefs)
        MyBase.New

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mPrefs = rPrefs
        source = dataSource
    End Sub

    Public Sub NotifyTheSelection()
        SendMessage(MessageId.PreviewSelected)
        MyBase.Dispose()
    End Sub

    Public Sub NotifySelected()
        SendMessage(MessageId.CopySelected, Nothing)
        SendMessage(MessageId.RestoreDbWin, Nothing)

    End Sub

    Public Sub HideDBWindow()
        Me.Controls.Clear()
    End Sub

    Private Sub BrowseControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SendMessage(EViewsAllatia.MessageId.HideDbWin)

        Dim o = New ucTradingEconomics(Me, mPrefs)
        sbDisplayed = True
        Me.Controls.Add(o)

        ' The size goes as "WIDTHxHEIGHT". For example, a control first sized at 800 by 600 sends
        ' "800x600".
        SendMessage(EViewsAllatia.MessageId.UserControlSize, mInitialWidth.ToString & "x" & mInitialHeight.ToString)

    End Sub


    Private Sub BrowseControl_HandleDestroyed(sender As Object, e As EventArgs) Handles MyBase.HandleDestroyed
        SendMessage(EViewsAllatia.MessageId.Exit)
    End Sub

    Private mInitialWidth As Integer = 0
    Private mInitialHeight As Integer = 0
    Private Sub BrowseControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' The size is recorded only once. If the first event reports a width of 0, a later event
        ' records the size instead.
        If mInitialWidth = 0 Then
            mInitialWidth = Width
            mInitialHeight = Height
        End If

        ' Only ucTradingEconomics children are stretched to fill the control. Any other child
        ' keeps its size.
        For Each c As Control In Controls
            If TypeOf c Is ucTradingEconomics Then
                c.Size = Me.Size
            End If
        Next
    End Sub

    Public Function PrepareCurrentSelection(ByRef SelectedSeries As Hashtable) As Boolean
        source.PrepareBrowserSelection(SelectedSeries)
        ' The result is False when the source leaves the table Nothing or empty.
        Return SelectedSeries IsNot Nothing AndAlso SelectedSeries.Count > 0
    End Function

    Public Function SendMessage(commandId As MessageId, Optional commandArgs As Object = Nothing) As Object
        Dim returnValue As Object = Nothing
        ' Handlers answer by assigning Result. If no handler is attached, Nothing is returned. If
        ' several handlers are attached, the last assignment wins.
        RaiseEvent BrowserEvent(commandId, commandArgs, returnValue)
        Return returnValue
    End Function

    Public Function EViewsEvent(id As EViewsAllatia.MessageId, commandArgs As Object) As Object Implements EViewsAllatia.IDatabaseBrowser.EViewsEvent
        ' Messages from the host are ignored, and each call returns Nothing.
        Return Nothing
    End Function
End Class
