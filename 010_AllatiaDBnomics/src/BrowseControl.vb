' Hosts the DBnomics browsing views inside a COM-visible user control and relays every outward
' request to the host through BrowserEvent. On load it hides the database window, adds a
' ucDBNomicsMain view and reports the recorded initial size. All outgoing calls funnel through
' SendMessage, whose handlers return a value through a ByRef argument. Incoming host calls through
' EViewsEvent are answered with Nothing. Destroying the handle sends Exit.
Imports System.Windows.Forms
Imports EViewsAllatia.MessageId
Imports EViewsAllatia


<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(EViewsAllatiaNet.IDatabaseBrowserEvents))>
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class BrowseControl : Inherits System.Windows.Forms.UserControl : Implements IDatabaseBrowser

    Public mPrefs As DBNomicsPrefs
    Public mSelectedSeries As System.Collections.Hashtable

    ''' <summary>
    ''' Source of the current selection -- prepares the series that are
    ''' selected before a download can occur
    ''' </summary>
    Public Interface ICategorySource
        Sub PrepareBrowserSelection(ByVal selectedSeries As System.Collections.Hashtable)
    End Interface

    Private source As ICategorySource = Nothing
    Private mInitialWidth As Integer = 0
    Private mInitialHeight As Integer = 0
    ''' <summary>
    ''' Shared across all instances and set to True when any control finishes loading; nothing here
    ''' resets it.
    ''' </summary>
    Public Shared sbDisplayed As Boolean = False


    Public Event BrowserEvent(ByVal commandId As EViewsAllatia.MessageId, ByVal commandArgs As Object, ByRef Result As Object)
    ''' <summary>
    ''' Constructor for the BrowseControl
    ''' </summary>
    ''' <param name="dataSource">the source that prepares the selected series
    ''' before downloads occur
    ''' </param>
    ''' <remarks></remarks>
    Public Sub New(ByVal dataSource As ICategorySource, ByRef rPrefs As DBNomicsPrefs)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mPrefs = rPrefs

        Me.source = dataSource

    End Sub

    Private Sub BrowseControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SendMessage(EViewsAllatia.MessageId.HideDbWin)
        Dim dbMain = New ucDBNomicsMain(Me, mPrefs)
        sbDisplayed = True
        Controls.Add(dbMain)
        ' Sent as "WIDTHxHEIGHT", such as "640x480"; it reads "0x0" if no resize has been recorded
        ' before load.
        SendMessage(EViewsAllatia.MessageId.UserControlSize, mInitialWidth.ToString & "x" & mInitialHeight.ToString)
    End Sub

    Private Sub BrowseControl_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        SendMessage(EViewsAllatia.MessageId.Exit)
    End Sub

    Public Sub NotifyTheSelection()
        SendMessage(EViewsAllatia.MessageId.PreviewSelected)
        ' The preview notice is sent before disposal because the control cannot raise events once
        ' it is gone.
        Me.Dispose()
    End Sub
    Public Sub NotifySelected()
        SendMessage(EViewsAllatia.MessageId.CopySelected)
        SendMessage(EViewsAllatia.MessageId.RestoreDbWin)
    End Sub
    Public Sub HideDBWindow()
        ' Clear removes the child views, which are then disposed.
        Dim children(Me.Controls.Count - 1) As Control
        ' The children are copied first because Clear empties the collection, and the copy still
        ' holds each child to dispose.
        Me.Controls.CopyTo(children, 0)
        Me.Controls.Clear()
        For Each child As Control In children
            child.Dispose()
        Next
    End Sub

    Public Function PrepareCurrentSelection(ByRef SelectedSeries As System.Collections.Hashtable) As Boolean
        source.PrepareBrowserSelection(SelectedSeries)
        ' The source gets the table by value, so it can fill it but not replace it; a null or
        ' empty table yields False.
        Return SelectedSeries IsNot Nothing AndAlso SelectedSeries.Count > 0
    End Function

    Public Function SendMessage(ByVal commandId As EViewsAllatia.MessageId, Optional ByVal commandArgs As Object = Nothing) As Object
        Dim result As Object = Nothing
        ' Handlers set result through the ByRef argument; with no handler attached, Nothing is
        ' returned.
        RaiseEvent BrowserEvent(commandId, commandArgs, result)
        Return result
    End Function

    Public Function EViewsEvent(ByVal id As EViewsAllatia.MessageId, ByVal commandArgs As Object) As Object Implements EViewsAllatia.IDatabaseBrowser.EViewsEvent
        Return Nothing
    End Function

    Private Sub BrowseControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Zero means no size has been recorded yet, so only the first size is kept.
        If mInitialWidth = 0 Then
            mInitialWidth = Me.Width
            mInitialHeight = Me.Height
        End If

        For Each c As Control In Me.Controls

            ' Only the three known view types are stretched to fill the control.
            If TypeOf (c) Is ucDBNomicsMain Or TypeOf (c) Is ucSearchDatasets Or TypeOf (c) Is ucSearchSeries Then
                c.Size = Me.Size
            End If
        Next
    End Sub

End Class
