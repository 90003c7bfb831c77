Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports EViewsAllatia

''' <summary>
''' The short example that plays the statistics host program's part for a database extension:
''' it creates the manager by ProgId and runs one command against it, printing what came back.
''' It is not the host program; it does only what the extensions need from one.
''' </summary>
Module Program
    Private Const Usage As String =
        "usage: AllatiaHost <ProgId> [--server S] [--prefs P] [--user U] [--password W] [--client C] [--db ID] [--freq F] <command>" & vbLf &
        "commands: attributes | prefs | read <id>... | attrs <id>... | readmany <id>... | propose <id>... | list [<name>...] |" & vbLf &
        "          search <pattern> | browse"

    ''' <summary>
    ''' Option values keyed by the name without its dashes. A repeated option keeps its last value.
    ''' </summary>
    Private opts As New Dictionary(Of String, String)
    ''' <summary>
    ''' Set by OpenDb in Run. Browse, WalkSelection and ReadAndPrint all read through it, so they
    ''' work only after a database is open.
    ''' </summary>
    Private db As IDatabase
    ''' <summary>
    ''' The browser's window while it runs. OnBrowserEvent clears it on the first Exit, so the
    ''' window is closed only once.
    ''' </summary>
    Private hostWindow As Form
    Private Const SelectionFormat As String = "EViewsAllatiaBrowserSelection"

    ''' <summary>
    ''' Windows Forms windows, drag and drop, and the COM objects made here need a single-threaded
    ''' apartment.
    ''' </summary>
    <STAThread()>
    Function Main(args() As String) As Integer
        Dim words As New List(Of String)
        Dim i = 0
        While i < args.Length
            ' A "--name" argument takes the next argument as its value, and both are consumed. For
            ' example, X.Mgr --freq Q read id1 gives opts("freq") = "Q" and the words X.Mgr, read,
            ' id1. A trailing "--name" with nothing after it is kept as a word.
            If args(i).StartsWith("--") AndAlso i + 1 < args.Length Then
                opts(args(i).Substring(2)) = args(i + 1)
                i += 1
            Else
                words.Add(args(i))
            End If
            i += 1
        End While
        ' A ProgId and a command are both needed. No arguments at all counts as asking for help
        ' (exit 0); anything else too short is bad usage (exit 2).
        If words.Count < 2 Then
            Console.WriteLine(Usage)
            Return If(args.Length = 0, 0, 2)
        End If

        ' Extensions sit beside the host: load them so that CreateObject finds their ProgIds.
        For Each dll In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            ' Files that are not loadable .NET assemblies throw here and are skipped, so native
            ' DLLs beside the host don't stop start-up.
            Try
                Assembly.LoadFrom(dll)
            Catch ex As Exception
            End Try
        Next

        ' Only COM errors become exit code 1 with their HRESULT printed; any other exception
        ' propagates.
        Try
            Return Run(words(0), words(1), words.GetRange(2, words.Count - 2))
        Catch ex As COMException
            Console.WriteLine("COMException: {0} (HRESULT 0x{1:X8})", ex.Message, ex.ErrorCode)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' A missing option reads as an empty string unless a default is given.
    ''' </summary>
    Private Function Opt(name As String, Optional defaultValue As String = "") As String
        Return If(opts.ContainsKey(name), opts(name), defaultValue)
    End Function

    Private Function Run(progId As String, command As String, rest As List(Of String)) As Integer
        Dim mgr As IDatabaseManager = CreateObject(progId)
        ' GetAttributes is the first call made on the manager. Its result is kept for the readmany
        ' check below.
        Dim attributes = mgr.GetAttributes(Opt("client", "EViews13 2024-01-15"))
        ' A --prefs value is applied before any command, so prefs, propose and OpenDb all run with
        ' it.
        If opts.ContainsKey("prefs") Then mgr.SetPreferences(Opt("prefs"))

        ' These commands need only the manager, so they return before any database is opened.
        Select Case command
            Case "attributes"
                Console.WriteLine(attributes)
                Return 0
            Case "prefs"
                Dim prefs As String = Opt("prefs")
                Dim ok = mgr.ConfigurePreferences(Opt("server"), Opt("user"), Opt("password"), prefs)
                Console.WriteLine("ConfigurePreferences: {0}", ok)
                Console.WriteLine("prefs: {0}", prefs)
                Return 0
            Case "propose"
                For Each id In rest
                    ' The name variable is read only after ProposeName returns, so the text after
                    ' the arrow shows it as the call left it.
                    Dim name = id
                    Console.WriteLine("ProposeName: {0} {1} -> {2}", mgr.ProposeName(name, DbFormat.EViewsWorkfile, Opt("freq")), id, name)
                Next
                Return 0
        End Select

        ' The database is opened read-only with the --db id and the same server, user and password
        ' options.
        db = mgr.OpenDb(Opt("db"), OpenCreateMode.OC_OPEN, ReadWriteMode.ReadOnly, Opt("server"), Opt("user"), Opt("password"))
        Select Case command
            Case "read"
                For Each id In rest
                    ReadAndPrint(id)
                Next
            Case "attrs"
                For Each id In rest
                    Dim attr As Object = Nothing
                    db.ReadObjectAttributes(id, Opt("freq"), attr)
                    Console.WriteLine("attributes: {0}", id)
                    PrintAttributes(attr)
                Next
            Case "readmany"
                ' Only a manager whose attributes give a readblocksize takes a batch; the host reads the others one at a time.
                If Not Text.RegularExpressions.Regex.IsMatch(CStr(attributes), "readblocksize\s*=") Then
                    rest.ForEach(AddressOf ReadAndPrint)
                Else
                    Dim attrs As Object = Nothing, vals As Object = Nothing, dates As Object = Nothing
                    ' Every id gets the same --freq. The results are read back by index k, one
                    ' entry per id in the order given.
                    db.ReadObjects(rest.ToArray(), rest.Select(Function(id) Opt("freq")).ToArray(), attrs, vals, dates)
                    For k = 0 To rest.Count - 1
                        ' A series that failed comes back in attrs as an ErrorWrapper holding its
                        ' HRESULT instead of an attribute table. The other ids still print.
                        Dim failed = TryCast(attrs(k), ErrorWrapper)
                        If failed IsNot Nothing Then
                            Console.WriteLine("series: {0}{1}  error (HRESULT 0x{2:X8})", rest(k), vbLf, failed.ErrorCode)
                        Else
                            PrintSeries(rest(k), attrs(k), vals(k), If(dates Is Nothing, Nothing, dates(k)))
                        End If
                    Next
                End If
            Case "list"
                ' names is "" when no names are given. Both names and scanForCustom are printed
                ' after the call, as ListObjectAttributes left them.
                Dim names = String.Join(",", rest), scanForCustom = True
                db.ListObjectAttributes(names, ",", scanForCustom)
                Console.WriteLine("attribute names: {0} (scanForCustom {1})", names, scanForCustom)
            Case "search"
                ' Searches for "*" when no pattern is given. The hits are listed with these four
                ' attributes but are not read.
                db.SearchByAttributes(If(rest.Count > 0, rest(0), "*"), "description,freq,start,end")
                WalkSelection(False)
            Case "browse"
                Browse()
            Case Else
                Console.WriteLine(Usage)
                Return 2
        End Select
        db.Close()
        mgr.Close()
        Return 0
    End Function

    Private Sub Browse()
        Dim attrNames As String = Nothing
        ' A non-Nothing result is a browser that the host has to place in a window and serve
        ' through its BrowserEvent.
        Dim browser = db.SearchByBrowser(Nothing, attrNames)
        If browser Is Nothing Then
            ' The extension ran its own dialog: its selection is ready.
            WalkSelection(True)
            Return
        End If

        ' The event is found by name through reflection. Any browser type is hooked this way if
        ' its BrowserEvent delegate matches OnBrowserEvent's signature.
        Dim ev = browser.GetType().GetEvent("BrowserEvent")
        ' OnBrowserEvent is a private module member, which makes it Shared; hence the NonPublic
        ' and Static flags.
        ev.AddEventHandler(browser, [Delegate].CreateDelegate(ev.EventHandlerType, GetType(Program).GetMethod("OnBrowserEvent", BindingFlags.NonPublic Or BindingFlags.Static)))

        hostWindow = New Form With {.Text = "Database browser", .Width = 900, .Height = 650}
        ' A browser that is a Control fills the window. Any other browser is sent Activate once
        ' the empty window is shown, and its reply is printed.
        If TypeOf browser Is Control Then
            Dim c = DirectCast(browser, Control)
            c.Dock = DockStyle.Fill
            hostWindow.Controls.Add(c)
        Else
            AddHandler hostWindow.Shown, Sub() Console.WriteLine("Activate -> {0}", DirectCast(browser, IDatabaseBrowser).EViewsEvent(MessageId.Activate, Nothing))
        End If
        ' The workfile: a drop of the browser's selection walks it and reads each series, as Copy does.
        Dim workfile As New Form With {.Text = "Workfile", .Width = 300, .Height = 200, .AllowDrop = True, .StartPosition = FormStartPosition.Manual}
        ' Only data in SelectionFormat allows a copy; anything else shows the no-drop cursor.
        AddHandler workfile.DragEnter, Sub(s, e) e.Effect = If(e.Data.GetDataPresent(SelectionFormat), DragDropEffects.Copy, DragDropEffects.None)
        AddHandler workfile.DragDrop, Sub(s, e)
                                          ' The drag data is the four bytes OnBrowserEvent
                                          ' returned for the drag. Read back as an Int32, they
                                          ' give the message that started it, such as
                                          ' DragSelected.
                                          Console.WriteLine("drop: {0}", CType(BitConverter.ToInt32(CType(e.Data.GetData(SelectionFormat), MemoryStream).ToArray(), 0), MessageId))
                                          WalkSelection(True)
                                      End Sub
        AddHandler hostWindow.Shown, Sub()
                                         ' Once shown, the browser has its final bounds, so the
                                         ' workfile window is placed flush to its right. It is
                                         ' owned by the browser window and closes with it.
                                         workfile.Location = New Drawing.Point(hostWindow.Right, hostWindow.Top)
                                         workfile.Show(hostWindow)
                                     End Sub
        ' This call blocks until the browser window closes, which OnBrowserEvent does on Exit. Run
        ' then closes the db and the manager.
        Application.Run(hostWindow)
    End Sub

    ''' <summary>
    ''' The signature must match the browser's BrowserEvent delegate. result is ByRef so the host
    ''' can hand a value back.
    ''' </summary>
    Private Sub OnBrowserEvent(id As MessageId, args As Object, ByRef result As Object)
        Console.WriteLine("message: {0} {1}", id, args)
        Select Case id
            ' Each of these messages acts on the browser's current selection, so the host walks it
            ' and reads every series.
            Case MessageId.CopySelected, MessageId.AddSelected, MessageId.PreviewSelected, MessageId.ExportToWorkfile
                WalkSelection(True)
            Case MessageId.DragSelected, MessageId.DragSelectedAsLink
                ' The bytes the browser offers as its drag data; the drop on the workfile reads them back.
                result = BitConverter.GetBytes(CInt(id))
            Case MessageId.Exit
                ' Closing destroys the browser's handle, which sends Exit again: close only once.
                Dim window = hostWindow
                hostWindow = Nothing
                If window IsNot Nothing Then window.Close()
        End Select
    End Sub

    Private Sub WalkSelection(readEach As Boolean)
        Dim ids As New List(Of String)
        Dim id As String = Nothing
        Dim attr As Object = Nothing
        ' SearchNext gives one selected id and its attributes per call and returns False when none
        ' are left. Reading happens after the walk, not during it.
        While db.SearchNext(id, attr)
            Console.WriteLine("selected: {0}", id)
            PrintAttributes(attr)
            ids.Add(id)
        End While
        Console.WriteLine("{0} selected", ids.Count)
        If readEach Then ids.ForEach(AddressOf ReadAndPrint)
    End Sub

    Private Sub ReadAndPrint(id As String)
        Dim attr As Object = Nothing, vals As Object = Nothing, dates As Object = Nothing
        db.ReadObject(id, Opt("freq"), attr, vals, dates)
        PrintSeries(id, attr, vals, dates)
    End Sub

    Private Sub PrintSeries(id As String, attr As Object, vals As Object, dates As Object)
        Console.WriteLine("series: {0}", id)
        PrintAttributes(attr)
        If vals Is Nothing Then Return
        ' Without dates the values run one a period from the start attribute: their index is printed.
        For k = 0 To If(dates Is Nothing, UBound(vals), Math.Min(UBound(vals), UBound(dates)))
            Console.WriteLine("  {0}  {1}", If(dates Is Nothing, k, dates(k)), vals(k))
        Next
    End Sub

    Private Sub PrintAttributes(attr As Object)
        Dim table = TryCast(attr, Array)
        ' The first column is taken as the name and the last as the value, whatever the bounds, so
        ' 0-based and 1-based tables both print. Any other non-null value is printed whole.
        If table IsNot Nothing AndAlso table.Rank = 2 Then
            For r = table.GetLowerBound(0) To table.GetUpperBound(0)
                Console.WriteLine("  {0} = {1}", table.GetValue(r, table.GetLowerBound(1)), table.GetValue(r, table.GetUpperBound(1)))
            Next
        ElseIf attr IsNot Nothing Then
            Console.WriteLine("  {0}", attr)
        End If
    End Sub
End Module
