Imports System.IO
Imports System.Text
Imports Microsoft.Office.Tools.Excel
Imports EViews_Excel2010_40_AddIn

''' <summary>
''' The short example that plays Excel's part for the EViews add-in (008) as the Office runtime would: it gives the
''' add-in its factory and an Excel Application holding an in-memory workbook (the stand-in in stubs/Office), raises
''' Startup, builds the ribbon and raises its Load, then shows the ribbon's buttons in a plain window. After each
''' button's job it prints the active sheet's cells. It is not Excel; it does only what the add-in needs from Excel.
''' Steps given on the command line are played as a user would play them, answering the dialogs the jobs open.
''' </summary>
Public Module Program
    ''' <summary>
    ''' Step words are separated by colons. For example, manage:row2:Remove:Yes moves to grid row 2,
    ''' clicks Remove and answers Yes to the Confirm box.
    ''' </summary>
    Private Const Usage As String =
        "usage: ExcelHost [--workfile F] [--stay] [step...]   (without steps, or with --stay, the window waits for clicks)" & vbLf &
        "steps: getdata:<object>[:link]   manage[:row<N>|:<button>|:Remove:Yes|No|Cancel]...   refreshall"

    ''' <summary>
    ''' Set once by Start. SheetText reads its active sheet after every button press.
    ''' </summary>
    Public XlApp As Excel.Application
    ''' <summary>
    ''' Built by Start. Its tabs supply the window's buttons, and its named buttons are what the
    ''' steps press.
    ''' </summary>
    Public Ribbon As Ribbon1
    Private sheetView As TextBox

    ''' <summary>
    ''' Loads the add-in once per process, as Excel does (the add-in takes its factory and its add-in object once).
    ''' </summary>
    Public Function Start() As Excel.Application
        ' Globals.ThisAddIn marks the add-in as loaded, so a later call returns the same
        ' Application. The factory and Application are in place before OnStartup runs, and the
        ' ribbon is loaded only after startup.
        If Globals.ThisAddIn Is Nothing Then
            Globals.Factory = New ApplicationFactory()
            Dim addIn As New ThisAddIn()
            Globals.ThisAddIn = addIn
            XlApp = New Excel.Application()
            XlApp.ActiveWorkbook = New Excel.Workbook("Sheet1", "Sheet2")
            addIn.Application = XlApp
            addIn.OnStartup()
            Ribbon = New Ribbon1()
            Ribbon.OnLoad()
        End If
        Return XlApp
    End Function

    <STAThread()>
    Function Main(args() As String) As Integer
        ' Defaults to sample.wf1 beside the executable. A --workfile path is made absolute against
        ' the current directory.
        Dim workfile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.wf1")
        Dim steps As New List(Of String)
        Dim stay As Boolean = False
        Dim i As Integer = 0
        While i < args.Length
            If args(i) = "--workfile" AndAlso i + 1 < args.Length Then
                workfile = Path.GetFullPath(args(i + 1))
                i += 1
            ElseIf args(i) = "--stay" Then
                stay = True
            ElseIf args(i).StartsWith("-") Then
                Console.WriteLine(Usage)
                Return 2
            Else
                steps.Add(args(i))
            End If
            i += 1
        End While

        Start()
        Dim window As New Form With {.Text = "Excel (host example) - EViews add-in", .ClientSize = New Drawing.Size(640, 420)}
        sheetView = New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both,
                                      .Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 9)}
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 84}
        ' The text box is added before the bar, so the bar is docked first and takes the top 84
        ' pixels while the text box fills the rest. Swapping the two Adds would let the text box
        ' cover the bar.
        window.Controls.Add(sheetView)
        window.Controls.Add(bar)
        For Each rtab In Ribbon.Tabs
            For Each rgroup In rtab.Groups
                bar.Controls.Add(New Label With {.Text = rtab.Label & " / " & rgroup.Label, .AutoSize = True, .Padding = New Padding(0, 30, 0, 0)})
                For Each item In rgroup.Items
                    ' Each handler captures its own rb, so each button presses its own ribbon
                    ' button.
                    Dim rb = item
                    Dim b As New Button With {.Text = rb.Label, .Image = rb.Image, .Size = New Drawing.Size(90, 70),
                                              .TextImageRelation = TextImageRelation.ImageAboveText}
                    AddHandler b.Click, Sub() Act(rb)
                    bar.Controls.Add(b)
                Next
            Next
        Next
        ' Printing the sheet before any click records its starting contents.
        ShowSheet()

        If steps.Count > 0 Then
            ' BeginInvoke runs the steps only once the message loop is pumping, after Shown
            ' returns, so the dialogs the jobs open have a shown owner. Without --stay, closing
            ' the window ends Application.Run.
            AddHandler window.Shown, Sub() window.BeginInvoke(New MethodInvoker(
                Sub()
                    For Each s In steps
                        Console.WriteLine("> " & s)
                        PlayStep(s, workfile)
                    Next
                    If Not stay Then window.Close()
                End Sub))
        End If
        Windows.Forms.Application.Run(window)
        ' Once the loop ends, the ribbon is closed before the add-in shuts down.
        Ribbon.OnClose()
        Globals.ThisAddIn.OnShutdown()
        Return 0
    End Function

    ''' <summary>
    ''' Every press, whether a click or a step, is followed by printing the sheet.
    ''' </summary>
    Private Sub Act(rb As Microsoft.Office.Tools.Ribbon.RibbonButton)
        rb.PerformClick()
        ShowSheet()
    End Sub

    Private Sub ShowSheet()
        Dim text As String = SheetText()
        Console.Write(text)
        sheetView.Text = text.Replace(vbLf, vbCrLf)
    End Sub

    ''' <summary>The active sheet's used block, one row a line, tab-separated.</summary>
    Public Function SheetText() As String
        Dim ws As Excel.Worksheet = XlApp.ActiveSheet
        Dim used As Excel.Range = ws.UsedRange
        Dim sb As New StringBuilder(ws.Name & "!" & used.Address() & vbLf)
        Dim v As Object = used.Value2
        ' An Object(,) is printed row by row. Any other non-null Value2 is printed as one line,
        ' and Nothing adds no rows.
        If TypeOf v Is Object(,) Then
            For r = 0 To v.GetLength(0) - 1
                Dim cells As New List(Of String)
                For c = 0 To v.GetLength(1) - 1
                    cells.Add(CStr(v(r, c)))
                Next
                ' Empty trailing cells are trimmed away. For example, cells "A", "B", Nothing join
                ' to "A<tab>B<tab>" and print as "A<tab>B".
                sb.Append(String.Join(vbTab, cells).TrimEnd() & vbLf)
            Next
        ElseIf v IsNot Nothing Then
            sb.Append(CStr(v) & vbLf)
        End If
        Return sb.ToString()
    End Function

    Private Sub PlayStep(s As String, workfile As String)
        ' The first word names the step and the rest are its arguments. For example,
        ' getdata:x:link gives the object x and the link flag.
        Dim words = s.Split(":"c)
        Select Case words(0).ToLowerInvariant()
            Case "getdata"
                ' The dialog handlers are registered before the button is pressed, so they are in
                ' place when the job opens each dialog.
                User.WhenShown("Open EViews Workfile", Sub(f) User.PickFile(f, workfile))
                User.WhenShown("EViews Excel Add-In Warning", Sub(f)
                                                                  Console.WriteLine("(duplicate warning: OK)")
                                                                  User.Click(f, "OK")
                                                              End Sub)
                User.WhenShown("Get EViews Data", Sub(f)
                                                      For Each row As DataGridViewRow In User.Find(Of DataGridView)(f).Rows
                                                          Console.WriteLine(String.Join(" | ", row.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))))
                                                      Next
                                                      ' After the grid rows are printed, the row named by
                                                      ' the step is picked. A third word "link" presses
                                                      ' Link instead of Fetch.
                                                      User.SelectRow(f, words(1))
                                                      User.Click(f, If(words.Length > 2 AndAlso words(2) = "link", "Link", "Fetch"))
                                                  End Sub)
                Act(Ribbon.btnGetData)
            Case "manage"
                User.WhenShown("Manage EViews Connections", Sub(f) PlayManage(f, words.Skip(1).ToList()))
                Act(Ribbon.btnManage)
            Case "refreshall"
                Act(Ribbon.btnRefreshAll)
            Case Else
                Console.WriteLine(Usage)
        End Select
        ' Handlers whose dialog never opened are dropped, so they can't answer a dialog in a later
        ' step.
        User.ForgetPending()
    End Sub

    Private Sub PlayManage(f As Form, words As List(Of String))
        Dim grid As DataGridView = User.Find(Of DataGridView)(f)
        For k = 0 To words.Count - 1
            ' A rowN word makes row N (0-based) current. For example, row2 selects the third row.
            If words(k).StartsWith("row") Then
                grid.CurrentCell = grid.Rows(CInt(words(k).Substring(3))).Cells(0)
            ElseIf words(k) = "Remove" AndAlso k + 1 < words.Count Then
                Dim answer As String = words(k + 1)
                ' Remove's answer is registered for the Confirm box before Remove is clicked. The
                ' answer word is then skipped by the increment below.
                User.WhenShown("Confirm", Sub(box) User.Click(box, answer))
                User.Click(f, "Remove")
                k += 1
            Else
                ' Any other word clicks the dialog's button with that text.
                User.Click(f, words(k))
            End If
        Next
        For Each row As DataGridViewRow In grid.Rows
            Console.WriteLine(String.Join(" | ", row.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value))))
        Next
        ' Close is clicked only after the final grid has been printed.
        User.Click(f, "Close")
    End Sub
End Module
