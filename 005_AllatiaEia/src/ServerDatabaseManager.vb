' Acts as the COM-registered manager the host application creates by ProgId. It checks the host's
' name, version and build date, sets the process-wide default web proxy and keeps the API key.
' GetAttributes parses the client info string, rejects hosts that fail the version checks and
' applies proxy options taken from that string. SetPreferences and ConfigurePreferences read and
' write the key in the "ApiKey:value" form. OpenDb refuses to open without a key and passes the
' manager itself to each ServerDatabase, which reads the key back through GetApiKey on every
' request. ProposeName turns remote series ids into local object names.
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.IO
Imports System
Imports System.Collections
Imports EViewsAllatia
Imports System.Windows.Forms

<ProgId("AllatiaEia.ServerDatabaseManager")> _
<ClassInterface(ClassInterfaceType.None)> _
<ComVisible(True)> _
Public Class ServerDatabaseManager
    Implements IDatabaseManager

    ''' <summary>
    ''' Repeats the ProgId string given in the class attribute; the two must stay identical.
    ''' </summary>
    Public Const myProgId = "AllatiaEia.ServerDatabaseManager"

    ''' <summary>
    ''' Reported to the host as the server in the attribute string built by GetAttributes.
    ''' </summary>
    Private defaultServerUrl As String = "api.eia.gov"
    Private defaultApiKey As String = Nothing
    ''' <summary>
    ''' Set by SetProxyServer to the proxy URL or PAC location it applied; stays Nothing when no
    ''' proxy option was given.
    ''' </summary>
    Public defaultProxyHost As String=Nothing

    Public Sub Close() Implements EViewsAllatia.IDatabaseManager.Close
        '	end of session ...
    End Sub

    ''' <summary>
    ''' Entries are separated by ";" and split at their first colon, so a value may itself contain
    ''' colons. Only "ApiKey" is used: "ApiKey: k1 ; x:y" sets the key to "k1". A bare "ApiKey" with
    ''' no colon clears the key.
    ''' </summary>
    Public Sub SetPreferences(ByVal prefs As String) Implements EViewsAllatia.IDatabaseManager.SetPreferences
        Dim options() As String = prefs.Split(";")
        For Each opt As String In options
            opt = Trim(opt)
            Dim ix = InStr(opt, ":")
            Dim name, value As String
            If ix > 0 Then
                name = Trim(Left(opt, ix - 1))
                value = Trim(Mid(opt, ix + 1))
            Else
                name = opt
                value = Nothing
            End If
            If name = "ApiKey" Then
                defaultApiKey = value
            End If
        Next
    End Sub

    ''' <summary>
    ''' The saved prefs string uses the same "ApiKey:" form that SetPreferences parses, so the key
    ''' round-trips. The prefs copy is trimmed, but the field keeps the text exactly as typed.
    ''' </summary>
    Public Function ConfigurePreferences(ByVal server As String, ByVal username As String, ByVal password As String, ByRef prefs As String) As Boolean Implements IDatabaseManager.ConfigurePreferences
        Using dialog As ServerPreferencesDialog = New ServerPreferencesDialog()
        dialog.ApiKeyTextBox.Text = defaultApiKey
        If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            defaultApiKey = dialog.ApiKeyTextBox.Text
            prefs = "ApiKey:" + Trim(defaultApiKey)
            Return True
        Else
            Return False
        End If
        End Using
    End Function

    Public Function GetAttributes(ByVal clientInfo As String) As Object Implements EViewsAllatia.IDatabaseManager.GetAttributes

        '	Get EViews version, build date, and other attributes from
        '	the clientInfo parameter.

        Dim appName As String = Nothing
        ' Initial values are placeholders; ParseClientInfo overwrites all four outputs.
        Dim appVersion As Double = Nothing
        Dim buildDate As Date = Nothing
        Dim opts As Hashtable = Nothing

        ' With no numeric suffix, appName stays Nothing and appVersion becomes -1, and both fail
        ' the check below.
        ParseClientInfo(appName, appVersion, buildDate, opts, clientInfo)

        ' check EViews version and build date
        If (appName <> "EViews") Or (appVersion < 8.0) Then
            MsgBox("The EIA Database Extension requires version 8.1 of EViews.", vbInformation)
            Throw New COMException("Unable to initialize the EIA Database Extension", -2147219389)
        End If

        ' A missing build date leaves the minimum Date value, which is earlier than the threshold,
        ' so the host is rejected.
        If buildDate < CDate("2014-09-15") Then
            MsgBox("The EIA Database Extension requires a newer build of EViews. Please use Help/EViews Update from your EViews menus to update to the latest build.", vbInformation)
            Throw New COMException("Unable to initialize the EIA Database Extension", -2147219389)
        End If

        ' Allow access to proxy servers.
        SetProxyServer(opts, False, False)

        ' return database attributes
        Return "name=EIA, description=EIA - U.S. Energy Information Administration, " + _
            "type=EIA, " + _
            "login=server, server=" + defaultServerUrl + "," + _
            "dbid=EIA,nocreate, copyright, readonly, search=browser, searchattr=name,dotnet=46"
    End Function

    Public Function OpenDb(ByVal databaseId As String, ByVal oc_mode As EViewsAllatia.OpenCreateMode, ByVal rw_mode As EViewsAllatia.ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String) As EViewsAllatia.IDatabase Implements EViewsAllatia.IDatabaseManager.OpenDb
        ' Len of Nothing is 0, so a key that was never set also stops the open here.
        If Len(defaultApiKey) = 0 Then
            Throw New COMException("", -2147219380)
        End If

        ' Overwriting username has no effect downstream, because ServerDatabase's constructor does
        ' not store it.
        username = defaultApiKey
        Return New ServerDatabase(Me, databaseId, server, username, password)
    End Function

    Public Function GetDatabaseIds(ByVal server As String, ByVal username As String, ByVal password As String) As Object Implements EViewsAllatia.IDatabaseManager.GetDatabaseIds
        Return Nothing
    End Function

    Public Function RenameDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements EViewsAllatia.IDatabaseManager.RenameDb
        Return False
    End Function

    Public Function CopyDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String, ByVal overwrite As Boolean) As Boolean Implements EViewsAllatia.IDatabaseManager.CopyDb
        Return False
    End Function

    Public Function DeleteDb(ByVal databaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements EViewsAllatia.IDatabaseManager.DeleteDb
        Return False
    End Function

    ''' <summary>
    ''' Only for workfile and database targets: a trailing ".freq" is removed when it matches the
    ''' first word of destFreqInfo, then "." becomes "_" and "-" becomes "$". "A.B-1.M" with freq
    ''' "M" becomes "A_B$1". Both branches return False.
    ''' </summary>
    Public Function ProposeName(ByRef objectId As String, ByVal destFormat As EViewsAllatia.DbFormat, ByVal destFreqInfo As String) As Boolean Implements EViewsAllatia.IDatabaseManager.ProposeName
        If (destFormat = DbFormat.EViewsWorkfile Or destFormat = DbFormat.EViewsDatabase) Then
            Dim freq = Split(destFreqInfo, " ")(0)
            If objectId.EndsWith("." + freq) Then
                objectId = Left(objectId, Len(objectId) - Len(freq) - 1)
            End If
            objectId = objectId.Replace("."c, "_"c)
            objectId = objectId.Replace("-"c, "$"c)
            Return False
        End If
        Return False
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements EViewsAllatia.IDatabaseManager.AdjustSearchNamePattern
    End Sub

    ''' <summary>
    ''' Because clientInfo is split on single spaces, the option group in the third item must
    ''' contain no spaces. Items past the third are ignored.
    ''' </summary>
    Public Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As Date, ByRef opts As Hashtable, ByVal clientInfo As String)

        '	Parse the clientInfo string to extract:
        '	   - application name
        '	   - application version
        '	   - build date (in the form "yyyy-mm-dd") 
        '	   - options, in the form 
        '			"(option1 = value1, option2 = value2, ...)"

        Dim infoItems As String() = clientInfo.Split(" ")
        If infoItems.Count >= 1 Then
            Dim appAndVersion As String = infoItems(0)
            Dim n As Integer = Len(appAndVersion)
            Dim versionString As String

            appVersion = -1
            ' Every suffix is tried from the shortest up, and each numeric one overwrites the
            ' last, so the longest numeric tail wins. For "App10", "0" gives ("App1", 0), then
            ' "10" gives ("App", 10), and "p10" is rejected.
            Do While n > 0
                versionString = appAndVersion.Substring(n - 1)
                If IsNumeric(versionString) Then
                    appName = Left(appAndVersion, n - 1)
                    appVersion = versionString
                End If
                n = n - 1
            Loop
        Else
            appName = Nothing
            appVersion = -1
        End If

        If infoItems.Count >= 2 Then
            ' The second item is converted to a Date by implicit conversion; text that is not a
            ' date throws.
            buildDate = infoItems(1)
        Else
            buildDate = Nothing
        End If

        opts = New Hashtable()
        If infoItems.Count >= 3 Then
            Dim optString As String = infoItems(2)
            ' The group is read only if it is wrapped in parentheses and holds more than the two
            ' brackets.
            If (optString.Length > 2) And (Left(optString, 1) = "(") And (Right(optString, 1) = ")") Then
                optString = Mid(optString, 2, Len(optString) - 2)
                Dim options() As String = optString.Split(",")
                For Each opt As String In options
                    opt = Trim(opt)
                    Dim ndx = opt.IndexOf("=")
                    Dim name As String
                    Dim value As String
                    ' IndexOf is 0-based and Mid is 1-based, so Mid at ndx+2 starts just past "=":
                    ' "a=1" gives name "a" and value "1". A repeated name makes Hashtable.Add
                    ' throw.
                    If ndx >= 0 Then
                        name = Trim(Left(opt, ndx))
                        value = Trim(Mid(opt, ndx + 2))
                    Else
                        name = opt
                        value = Nothing
                    End If
                    opts.Add(name, value)
                Next
            End If
        End If
    End Sub

    '	SetProxyServer()
    '
    '	Configure the default web proxy from the proxy options given 
    '	by the client (proxy auto-config file, proxy server and credentials).
    Public Function SetProxyServer(ByRef opts As Hashtable, ByVal useSSL As Boolean, ByVal ignoreProxyPac As Boolean)
        ' A PAC location takes priority over a plain proxy server. A missing Hashtable key reads
        ' as Nothing. Returns True only when a proxy was installed.
        Dim autoDetect As Boolean = False
        Dim pacFileLocation As String = If(ignoreProxyPac, Nothing, opts("proxypac"))
        If (pacFileLocation Is Nothing) = False Or (opts("proxyserver") Is Nothing) = False Then
            Dim proxyHost As String = Nothing
            If (pacFileLocation Is Nothing) = False Then
                proxyHost = pacFileLocation
                autoDetect = True
            Else
                Dim proxyprefix, proxyserver As String
                Dim proxyPort As Integer
                ' The SSL proxy entry is used only when useSSL is True and "proxyserverssl" is
                ' present; GetAttributes passes False, so it takes the plain entry.
                If (useSSL = False) Or (opts("proxyserverssl") Is Nothing) Then
                    proxyprefix = "http"
                    proxyPort = 80
                    proxyserver = opts("proxyserver")
                Else
                    proxyprefix = "https"
                    proxyPort = 443
                    proxyserver = opts("proxyserverssl")
                End If
                If proxyserver.Contains(":") = False Then
                    proxyserver = proxyserver & ":" & proxyPort
                End If
                proxyHost = proxyprefix + "://" + proxyserver + "/"
            End If

            Dim proxyUserName As String = opts("proxyuser")
            Dim proxyPassword As String = opts("proxypwd")

            Dim proxyCredential As System.Net.NetworkCredential = Nothing
            If (proxyUserName Is Nothing) = False Then
                If proxyUserName.Contains("\") = False Then
                    proxyCredential = New System.Net.NetworkCredential(proxyUserName, proxyPassword)
                Else
                    Dim ndx As Integer = proxyUserName.IndexOf("\"c)
                    Dim proxyDomain As String = Left(proxyUserName, ndx)
                    proxyUserName = Mid(proxyUserName, ndx + 2)
                    proxyCredential = New System.Net.NetworkCredential(proxyUserName, proxyPassword, proxyDomain)
                End If
            End If

            defaultProxyHost = proxyHost
            Try

                If proxyCredential Is Nothing = False Then
                    System.Net.WebRequest.DefaultWebProxy = New System.Net.WebProxy(proxyHost,
                                                                                False,
                                                                                Nothing,
                                                                                proxyCredential)
                Else
                    System.Net.WebRequest.DefaultWebProxy = New System.Net.WebProxy(proxyHost, False)
                End If
            Catch ex As Exception
                ' If building the proxy from a PAC location throws, one retry is made with the PAC
                ' ignored, falling back to the plain proxy server option.
                If autoDetect Then
                    Return SetProxyServer(opts, useSSL, True)
                End If
                Return False
            End Try
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Read by ServerDatabase at every request, so it always returns the key as last set by
    ''' SetPreferences or ConfigurePreferences.
    ''' </summary>
    Public Function GetApiKey()
        Return defaultApiKey
    End Function

End Class
