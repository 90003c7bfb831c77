' Exposes the BLS source to the host as a COM-visible database manager. It reports the source's
' attributes, keeps the API key the user enters, and opens a BLSWebServerDb that carries that key.
' The key travels as a preference string of the form ApiKey:value. ConfigurePreferences writes
' that string and SetPreferences reads it back, and OpenDb refuses to open anything until a key is
' set. GetAttributes parses the client info string with ParseClientInfo and hands its options to
' SetProxyServer, which can replace the process-wide default web proxy used by later web requests.
' Copy, delete, rename, name proposal and database listing do no work and return False or Nothing.
Imports System
Imports System.Net
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports EViewsAllatia

'//////////////////////////////////////////////////////////////////////////////////////
'// Summary:
'//     Interface to the database that gets called for data reads and writes
<ProgId(BlsServerDbMgr.myProgId)>
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
Public Class BlsServerDbMgr
    Implements IDatabaseManager

    ''' <summary>
    ''' Starts as Nothing, so OpenDb throws until SetPreferences or ConfigurePreferences supplies a
    ''' key.
    ''' </summary>
    Private defaultApiKey As String = Nothing
    ''' <summary>
    ''' Used only in the server= entry of the GetAttributes string.
    ''' </summary>
    Private defaultServerUrl As String = "api.bls.gov"

    ''' <summary>
    ''' Referenced by the ProgId attribute on the class, so COM clients create this class by this
    ''' name.
    ''' </summary>
    Public Const myProgId As String = "AllatiaBLS.DatabaseManager"

    ''' <summary>
    ''' Holds only the most recently opened database and stays Nothing until OpenDb runs;
    ''' ConfigurePreferences pushes a new key into it.
    ''' </summary>
    Private blsDatabase As BLSWebServerDb

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements IDatabaseManager.AdjustSearchNamePattern
        'no need to adjust id's.
    End Sub

    Public Sub Close() Implements IDatabaseManager.Close
        'nothing to close
    End Sub

    ''' <summary>
    ''' Shows the dialog prefilled with the current key. On OK the field keeps the text as typed,
    ''' while prefs gets it trimmed in the ApiKey:value form that SetPreferences parses. Cancel
    ''' returns False and leaves both the key and prefs untouched. The server, username and password
    ''' arguments are not used.
    ''' </summary>
    Public Function ConfigurePreferences(server As String, username As String, password As String, ByRef prefs As String) As Boolean Implements IDatabaseManager.ConfigurePreferences
        Using dlg As New ServerPreferencesDialog

        dlg.ApiKeyTextBox.Text = defaultApiKey

        If (dlg.ShowDialog() = DialogResult.OK) Then
            defaultApiKey = dlg.ApiKeyTextBox.Text()
            prefs = "ApiKey:" & Trim(defaultApiKey)
            ' An already open database gets the new key at once; otherwise the key takes effect at
            ' the next OpenDb.
            If (blsDatabase IsNot Nothing) Then
                blsDatabase.UpdateRegistrationKey(defaultApiKey)
            End If
            Return True
        Else
            Return False
        End If
        End Using
    End Function

    ''' <summary>
    ''' Returns False without touching any database; DeleteDb, RenameDb and ProposeName do the same.
    ''' </summary>
    Public Function CopyDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String, overwrite As Boolean) As Boolean Implements IDatabaseManager.CopyDb
        Return False
    End Function

    Public Function DeleteDb(databaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.DeleteDb
        Return False
    End Function

    Public Function GetAttributes(clientInfo As String) As Object Implements IDatabaseManager.GetAttributes
        Dim appName As String = Nothing
        Dim appVersion As Double
        Dim buildDate As Date
        Dim opts As Hashtable = Nothing
        ' Only the options table is used here. A second token that is not a date makes CDate
        ' throw, and so does a repeated option name in Hashtable.Add; either one stops the
        ' attributes from being returned.
        ParseClientInfo(appName, appVersion, buildDate, opts, clientInfo)

        ' Passing False selects the plain http proxy entry even when proxyserverssl is given.
        SetProxyServer(opts, False)

        ' Comma-separated name=value entries and bare flags that describe the source to the host;
        ' the server entry reflects defaultServerUrl.
        Return "name=BLS, description=Bureau Of Labor Statistics, " & _
               "type=BLS, login=server, server=" & defaultServerUrl & ",dbid=BLS," & _
               "nocreate, " & "features=0x80000000, " & "sig=358C9DURPC770H25TKTMKPR0R, " & "readonly, " & "dbids, " & _
               "search=browser, " & _
               "dotnet=46," & _
               "minver=100"
    End Function

    ''' <summary>
    ''' Returns Nothing, so the host gets no list of database ids.
    ''' </summary>
    Public Function GetDatabaseIds(server As String, username As String, password As String) As Object Implements IDatabaseManager.GetDatabaseIds
        Return Nothing
    End Function

    Public Function OpenDb( _
            ByVal databaseId As String, _
            ByVal oc_mode As OpenCreateMode, _
            ByVal rw_mode As ReadWriteMode, _
            ByVal server As String, _
            ByVal username As String, _
            ByVal password As String) As IDatabase Implements IDatabaseManager.OpenDb

        ' Len treats Nothing and an empty string alike, so both raise the COMException.
        If Len(defaultApiKey) = 0 Then
            Throw New COMException("", -2147219380)
        End If

        ' The key replaces whatever username the caller passed, so BLSWebServerDb receives the key
        ' in that slot.
        username = defaultApiKey
        blsDatabase = New BLSWebServerDb(Me, databaseId, server, username, password)
        Return blsDatabase

    End Function

    Public Function ProposeName(ByRef objectId As String, destFormat As DbFormat, destFreqInfo As String) As Boolean Implements IDatabaseManager.ProposeName
        Return False
    End Function

    Public Function RenameDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.RenameDb
        Return False
    End Function

    Public Sub SetPreferences(prefs As String) Implements IDatabaseManager.SetPreferences
        ' Entries are separated by ";" and split at their first colon, so " ApiKey : abc ; other"
        ' sets the key to abc and ignores other. A bare ApiKey with no colon sets the key to
        ' Nothing, and unknown names are skipped.
        Dim values = prefs.Split(";")
        For Each val As String In values
            val = Trim(val)
            Dim pos As Integer
            pos = InStr(val, ":")

            Dim optName As String
            Dim optValue As String
            If (pos > 0) Then
                optName = Trim(Left(val, pos - 1))
                optValue = Trim(Mid(val, pos + 1))
            Else
                optName = val
                optValue = Nothing
            End If

            Select Case (optName)

                Case ("ApiKey")
                    defaultApiKey = optValue

            End Select

        Next
    End Sub

    '/////////////////////////////////////////////////////////////////////////////////////////////
    '// subroutine to parse the client info into its parts, put into reference arguments
    '//    app name (e.g. EViewsVB)
    '//    version number (e.g. 1000)
    '//    build date
    '// parses the options in parentheses into a hashtable
    Public Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As Date, ByRef opts As Hashtable, clientInfo As String)
        ' The string is split on single spaces: the first token holds name and version, the second
        ' the build date, and the third the parenthesised options.
        Dim vals = clientInfo.Split(" ")
        If (vals.Count < 1) Then
            appName = Nothing
            appVersion = -1
        Else
            Dim fullversion As String
            fullversion = vals(0)
            Dim ix As Integer
            Dim lenv = Len(fullversion)
            appVersion = -1
            ' Walks suffixes from shortest to longest and keeps the last numeric one, which is the
            ' longest. For EViews13 the suffix 3 is replaced by 13, giving name EViews and version
            ' 13, and then s13 fails the test. With no numeric suffix, appName is left as passed
            ' in and the version stays -1.
            For ix = lenv To 1 Step -1
                Dim ver = fullversion.Substring(ix - 1)
                If (IsNumeric(ver)) Then
                    appName = Left(fullversion, ix - 1)
                    appVersion = CDbl(ver)
                End If
            Next
        End If

        'BuildDate
        If (vals.Count < 2) Then
            buildDate = Nothing
        Else
            buildDate = CDate(vals(1))
        End If

        'opts
        opts = New Hashtable()  'jic
        ' opts is a fresh empty table on every return from here on, so callers can index it
        ' without a null check.
        If (vals.Count < 3) Then
            Return
        End If

        'parse them into a collection
        Dim options As String
        options = vals(2)
        ' The options must be one token wrapped in parentheses with something inside. (a=1,b=2)
        ' qualifies, while () or a=1 leaves the table empty. Because the string was split on
        ' spaces, a list containing spaces fails the closing-parenthesis check.
        If (options.Length <= 2 Or Not Left(options, 1) = "(" Or Not Right(options, 1) = ")") Then
            Return
        End If

        'take off the starting and final paren
        options = Mid(options, 2, Len(options) - 2)

        Dim optionList = options.Split(",")
        For Each optPair In optionList
            optPair = Trim(optPair)
            Dim pos As Integer
            pos = optPair.IndexOf("=")

            Dim optName As String
            Dim optValue As String
            ' IndexOf is zero-based and Mid one-based, so Mid at pos + 2 starts just after the
            ' "=". For proxyserver=host:8080, pos is 11, which gives name proxyserver and value
            ' host:8080. A pair without "=" stores its name with a Nothing value.
            If (pos >= 0) Then
                optName = Trim(Left(optPair, pos))
                optValue = Trim(Mid(optPair, pos + 2))
            Else
                optName = optPair
                optValue = Nothing
            End If
            ' Hashtable.Add throws on a repeated option name.
            opts.Add(optName, optValue)
        Next
    End Sub

    '///////////////////////////////////////////////////////////////////////////////////////////
    '// Set/Reset the default web proxy server for HttpWebRequest connections
    Public Function SetProxyServer(ByRef opts As Hashtable, ByVal useSSL As Boolean) As Object
        ' Without proxyserver, the existing default proxy is kept and only its credentials are set
        ' to the current user's. With proxyserver, a new WebProxy replaces
        ' WebRequest.DefaultWebProxy for the whole process.
        If (opts("proxyserver") IsNot Nothing) Then
            Dim user As String = CType(opts("proxyuser"), String)
            Dim pw As String = CType(opts("proxypwd"), String)

            Dim prefix As String
            Dim port As Integer
            Dim serverName As String
            ' The https entry and port 443 are used only when the caller asks for SSL and
            ' proxyserverssl exists; otherwise the http entry and port 80 apply.
            If (useSSL = False Or opts("proxyserverssl") Is Nothing) Then
                prefix = "http"
                port = 80
                serverName = CType(opts("proxyserver"), String)
            Else
                prefix = "https"
                port = 443
                serverName = CType(opts("proxyserverssl"), String)
            End If

            ' A server that already carries :port keeps it; a bare host becomes host:80 or
            ' host:443.
            If Not serverName.Contains(":") Then
                serverName += ":" & port
            End If

            Dim credential As System.Net.NetworkCredential = Nothing
            Dim domain As String = ""

            ' A proxyuser written DOMAIN\name is split at the first backslash into domain and
            ' name. Without proxyuser, the proxy authenticates with the current user's default
            ' credentials.
            If user IsNot Nothing Then
                If Not user.Contains("\") Then
                    credential = New System.Net.NetworkCredential(user, pw)
                Else
                    Dim ix As Integer
                    ix = user.IndexOf("\"c)
                    domain = Left(user, ix)
                    user = Mid(user, ix + 2)
                    credential = New System.Net.NetworkCredential(user, pw, domain)
                End If
            End If
            Dim uriString = prefix & "://" & serverName & "/"

            If (credential IsNot Nothing) Then
                ' The False and Nothing arguments send local addresses through the proxy too and
                ' set no bypass list.
                System.Net.WebRequest.DefaultWebProxy = New System.Net.WebProxy(uriString, False, Nothing, credential)
            Else
                System.Net.WebRequest.DefaultWebProxy = New System.Net.WebProxy(uriString, False, Nothing, System.Net.CredentialCache.DefaultCredentials)
            End If

            Return True
        Else
            ' Just use our default logic instead
            System.Net.WebRequest.DefaultWebProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
            Return False
        End If
    End Function

End Class
