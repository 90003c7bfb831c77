' A COM-visible database manager that the host drives through IDatabaseManager to reach the
' Trading Economics web API. GetAttributes parses the host's client info and applies any proxy
' options, then returns a fixed description string. ConfigurePreferences and SetPreferences store
' the API key, and OpenDb requires that key before it creates a TradingEconomicsServerDb. The
' manager keeps the last opened database so that a key changed later is pushed to it. It also
' shares mPrefs with that database and its browser.
Imports System.Net
Imports EViewsAllatia

<System.Runtime.InteropServices.ProgId(TradingEconomicsDbMgr.myProgId)>
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None), Runtime.InteropServices.ComVisible(True)>
Public Class TradingEconomicsDbMgr
    Implements IDatabaseManager

    ''' <summary>
    ''' ProgId under which COM clients create this manager; the ProgId attribute on the class uses
    ''' the same constant.
    ''' </summary>
    Public Const myProgId As String = "AllatiaTradingEconomics.DatabaseManager"
    Public Const DEFAULT_SERVER_UR As String = "https://api.tradingeconomics.com"

    ''' <summary>
    ''' Key in its "client "-prefixed form, as set by SetPreferences or ConfigurePreferences; OpenDb
    ''' refuses to open while it is Nothing or empty.
    ''' </summary>
    Private defaultApiKey As String = Nothing
    ''' <summary>
    ''' Last database returned by OpenDb, kept so that ConfigurePreferences can push a new key into
    ''' its reader; it is Nothing until a database is opened.
    ''' </summary>
    Private tradingeconomicsDatabase As TradingEconomicsServerDb

    ''' <summary>
    ''' Shared with each TradingEconomicsServerDb, which overwrites its key, reader and server URL,
    ''' and handed on to the browser control.
    ''' </summary>
    Public mPrefs As New TradingEconomicsPrefs

    Public Sub Close() Implements IDatabaseManager.Close
    End Sub

    Public Function GetAttributes(clientInfo As String) As Object Implements IDatabaseManager.GetAttributes
        Dim appName As String = Nothing
        Dim appVersions As Double
        Dim buildDate As Date
        Dim options As Hashtable = Nothing
        ' The client info is split into a name, a version, a build date and an options table; only
        ' the options are used here.
        ParseClientInfo(appName, appVersions, buildDate, options, clientInfo)
        ' Proxy options from the host go into the process-wide default web proxy before any
        ' request; SSL is off, so proxyserverssl is never picked from here.
        SetProxyServer(options, False)

        ' Returned to the host as a comma-separated list of key=value pairs and bare flags;
        ' readonly and nocreate match the database's empty write members.
        Return "name=Trading Economics, description=Trading Economics, type=TradingEconomics, login=server, server=" & DEFAULT_SERVER_UR & ",dbid=Trading Economics,dbids, nocreate, sig=" _
& "YOUR_ALLATIA_SIGNATURE" _
& ", readonly, search=browser, dotnet=46,minver=100"

    End Function
    Public Sub SetPreferences(prefs As String) Implements IDatabaseManager.SetPreferences
        ' Stored as is; ConfigurePreferences strips a leading "client " only when it shows the
        ' key.
        mPrefs.APIKey = prefs
        defaultApiKey = prefs
    End Sub

    Public Function ConfigurePreferences(server As String, username As String, password As String, ByRef prefs As String) As Boolean Implements IDatabaseManager.ConfigurePreferences
        mPrefs.ServerURL = server
        Using optionsDialog As New ServerPreferencesDialog()
        ' The stored key carries a seven-character "client " prefix, which is cut off before the
        ' key is shown; a key without the prefix, or Nothing, is shown unchanged.
        optionsDialog.ApiKeyTextBox.Text = If(defaultApiKey IsNot Nothing AndAlso defaultApiKey.StartsWith("client ", StringComparison.Ordinal), defaultApiKey.Substring(7), defaultApiKey)
        If (optionsDialog.ShowDialog() = DialogResult.OK) Then
            defaultApiKey = optionsDialog.ApiKeyTextBox.Text
            ' Rebuilds the prefixed form, so a typed key abc becomes "client abc"; this is
            ' returned to the host through prefs and kept as the new default.
            prefs = "client " + Trim(defaultApiKey)
            defaultApiKey = prefs
            ' An already open database gets the new key at once; otherwise the key takes effect at
            ' the next OpenDb.
            If (tradingeconomicsDatabase IsNot Nothing) Then tradingeconomicsDatabase.UpdateRegistrationKey(defaultApiKey)
            Return True
        End If
        End Using
        ' Cancel leaves the stored key untouched.
        Return False
    End Function

    Public Function GetDatabaseIds(server As String, username As String, password As String) As Object Implements IDatabaseManager.GetDatabaseIds
        Throw New NotImplementedException()

    End Function

    Public Function OpenDb(databaseId As String, oc_mode As OpenCreateMode, rw_mode As ReadWriteMode, server As String, username As String, password As String) As EViewsAllatia.IDatabase Implements IDatabaseManager.OpenDb
        ' Len of Nothing is 0, so a missing or empty key raises the COM error on the first check
        ' rather than looping.
        While Len(defaultApiKey) = 0
            Throw New Runtime.InteropServices.COMException("", -2147219380)
        End While
        ' The stored key replaces the caller's username and becomes the key that the new
        ' database's reader sends.
        username = defaultApiKey
        tradingeconomicsDatabase = New TradingEconomicsServerDb(Me, databaseId, server, username, password)
        Return tradingeconomicsDatabase
    End Function

    Public Function DeleteDb(databaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.DeleteDb
        Throw New NotImplementedException()
    End Function

    Public Function RenameDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.RenameDb
        Throw New NotImplementedException()
    End Function

    Public Function CopyDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String, overwrite As Boolean) As Boolean Implements IDatabaseManager.CopyDb
        Throw New NotImplementedException()
    End Function

    Public Function ProposeName(ByRef objectId As String, destFormat As DbFormat, destFreqInfo As String) As Boolean Implements IDatabaseManager.ProposeName
        Return False
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements IDatabaseManager.AdjustSearchNamePattern
        Throw New NotImplementedException()

    End Sub

    ''' <summary>
    ''' Client info is separated by spaces: an application token ending in its version, a build
    ''' date, and an optional option list in parentheses with no spaces inside.
    ''' </summary>
    Public Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As Date, ByRef opts As Hashtable, _
                     ByVal clientInfo As String)
        Dim items As String() = clientInfo.Split(" "c)
        If items.Length >= 1 Then
            Dim n As String = items(0)
            Dim charCount As Integer = Len(n)
            appVersion = -1.0
            ' Walks suffixes from shortest to longest and keeps the last numeric one. For "App12"
            ' it first gives App1 and 2, then App and 12; "p12" is not numeric, so the result is
            ' name App and version 12. Without a numeric suffix the version stays -1 and appName
            ' keeps its passed value.
            Do While charCount > 0
                Dim str As String = n.Substring(charCount - 1)
                If IsNumeric(str) Then
                    appName = Left(n, charCount - 1)
                    appVersion = CDbl(str)
                End If
                charCount -= 1
            Loop
        Else
            appName = Nothing
            appVersion = -1
        End If

        If items.Count >= 2 Then
            ' The second token is converted implicitly to Date, so it must be a date the current
            ' culture can parse, or the conversion throws.
            buildDate = items(1)
        Else : buildDate = Nothing
        End If

        ' Always a new table, so SetProxyServer gets a non-null table even when there are no
        ' options.
        opts = New Hashtable()
        If items.Count >= 3 Then
            Dim s As String = items(2)
            ' Only a token wrapped in parentheses with something inside is read; Mid strips the
            ' brackets.
            If (s.Length > 2) And Left(s, 1) = "(" And Right(s, 1) = ")" Then
                s = Mid(s, 2, Len(s) - 2)
                Dim list As String() = s.Split(","c)
                For Each item As String In list
                    Dim nam, val As String
                    item = Trim(item)
                    Dim ii As Object = item.IndexOf("=")
                    If ii >= 0 Then
                        nam = Trim(Left(item, ii))
                        ' Mid is 1-based, so ii + 2 starts just after the equals sign:
                        ' "proxyserver=h:8080" gives ii 11, name "proxyserver" and value "h:8080".
                        val = Trim(Mid(item, ii + 2))
                    Else
                        ' An entry without an equals sign becomes a flag with a Nothing value.
                        nam = item
                        val = Nothing
                    End If
                    ' Hashtable.Add throws on a repeated option name.
                    opts.Add(nam, val)
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Missing keys read from the Hashtable as Nothing, so absent options simply skip their
    ''' branches.
    ''' </summary>
    Public Function SetProxyServer(ByRef opts As Hashtable, useSSL As Boolean) As Object
        If opts("proxyserver") IsNot Nothing Then
            Dim ProxyServerUser As String = opts("proxyuser")
            Dim ProxyServerPwd As String = opts("proxypwd")
            Dim scheme As String
            Dim defPort As Integer
            Dim server As String
            ' The SSL proxy is used only when SSL is requested and proxyserverssl is set;
            ' otherwise the plain proxy is used with a default port of 80.
            If (Not useSSL) Or opts("proxyserverssl") Is Nothing Then
                scheme = "http"
                defPort = 80
                server = opts("proxyserver")
            Else
                scheme = "https"
                defPort = 443
                server = opts("proxyserverssl")
            End If
            If Not server.Contains(":") Then
                ' A host without a colon gets the scheme's default port, so "proxy" becomes
                ' "proxy:80".
                server = server & ":" & defPort
            End If

            Dim cred As NetworkCredential = Nothing
            Dim domain As String = ""
            If Not ProxyServerUser Is Nothing Then
                If Not ProxyServerUser.Contains("\") Then
                    cred = New NetworkCredential(ProxyServerUser, ProxyServerPwd)
                Else
                    Dim ii As Object = ProxyServerUser.IndexOf("\"c)
                    domain = Left(ProxyServerUser, ii)
                    ProxyServerUser = Mid(ProxyServerUser, ii + 2)
                    cred = New NetworkCredential(ProxyServerUser, ProxyServerPwd, domain)
                End If
            End If

            Dim uri As String = scheme & "://" & server & "/"
            If cred IsNot Nothing Then
                ' Replaces the process-wide default proxy, so every later WebRequest without its
                ' own proxy goes through it; local addresses are not bypassed.
                WebRequest.DefaultWebProxy = New WebProxy(uri, False, Nothing, cred)
            Else
                WebRequest.DefaultWebProxy = New WebProxy(uri, False, Nothing, CredentialCache.DefaultCredentials)
            End If
            Return True
        Else
            ' With no proxy option, the existing default proxy is kept and only given the current
            ' user's credentials.
            WebRequest.DefaultWebProxy.Credentials = CredentialCache.DefaultCredentials
            Return False
        End If
    End Function

End Class
