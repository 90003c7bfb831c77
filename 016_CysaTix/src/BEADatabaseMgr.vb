Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports EViewsAllatia

''' <summary>
''' The ProgId must stay equal to myProgId, because the host registers and creates the manager by
''' that string. ClassInterfaceType.None exposes only IDatabaseManager to COM.
''' </summary>
<System.Runtime.InteropServices.ProgId("CysaTix.DatabaseManager")> <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> <System.Runtime.InteropServices.ComVisible(True)> Public Class BEADatabaseMgr
    Implements EViewsAllatia.IDatabaseManager

    Public Const DEFAULT_SERVER_URL As String = "https://apps.bea.gov/api/data"

    ' this text will appear in the EViews user-interface
    ' (use "Database | Preferences" to configure EViews,
    ' and "Registry Options" to Manage Database Types")
    Public Const myProgId As String = "CysaTix.DatabaseManager"

    Public mPrefs As BEAPrefs

    Public Sub New()
        mPrefs = New BEAPrefs()
    End Sub

    ' CONVENTION: Adjust the search pattern.  This method can be used
    ' to enforce any restrictions on wildcard patterns such as
    ' enforcing case-insensitivity.  This adjustment could be done
    ' in EViews, or it could be passed down to this Allatia method. 
    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements EViewsAllatia.IDatabaseManager.AdjustSearchNamePattern
    End Sub

    Public Sub Close() Implements EViewsAllatia.IDatabaseManager.Close
    End Sub

    ' This is the Manager which implements methods for all
    ' of the Databases that it can open.
    ' Probably provides access to the server (for web databases)
    ' or particular directory (for a Directory-type db)
    '
    ' CONVENTION:
    ' Offer a dialog box allowing the user to change general database
    ' preferences, possibly including things like a default directory or URL,
    ' any default login/password information.
    Public Function ConfigurePreferences(ByVal server As String, ByVal username As String, ByVal password As String, ByRef prefs As String) As Boolean Implements EViewsAllatia.IDatabaseManager.ConfigurePreferences
        ' The server is stored before the dialog, so it is kept even if the user cancels.
        mPrefs.ServerURL = server

        Using apiDlg As frmPreferences = New frmPreferences
        apiDlg.ApiKeyTextBox.Text = mPrefs.APIKey

        If apiDlg.ShowDialog() = DialogResult.OK Then
            mPrefs.APIKey = apiDlg.ApiKeyTextBox.Text
            ' The host keeps this string and hands it back through SetPreferences, which parses
            ' the same "name:value" form. The key is trimmed here but left untrimmed in mPrefs.
            prefs = "ApiKey:" & Trim(mPrefs.APIKey)
            Return True
        Else
            Return False
        End If
        End Using
    End Function

    Public Function GetAPIKey() As String
        Return mPrefs.APIKey
    End Function

    ' CONVENTION:
    ' Copy a database
    Public Function CopyDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String, ByVal overwrite As Boolean) As Boolean Implements EViewsAllatia.IDatabaseManager.CopyDb
        Return False
    End Function

    ' CONVENTION:
    ' Remove the database with the specified name.
    Public Function DeleteDb(ByVal databaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements EViewsAllatia.IDatabaseManager.DeleteDb
        Return False
    End Function

    ' CONVENTION:
    ' Return property information about the specified database.
    Public Function GetAttributes(ByVal clientInfo As String) As Object Implements EViewsAllatia.IDatabaseManager.GetAttributes
        Dim strAppName As String = Nothing
        Dim dAppVersion As Double = Nothing
        Dim tmBuildDate As Date = Nothing
        Dim htOptions As Hashtable = Nothing

        ' clientInfo is parsed on every call, so proxy options changed in the host take effect
        ' without a restart.
        ParseClientInfo(strAppName, dAppVersion, tmBuildDate, htOptions, clientInfo)
        ' reload proxy settings e.g after Preferences dialog
        SetProxyServer(htOptions)

        Return "name=BEA, description=Bureau of Economic Analysis, type=BEA, login=server, server=https://apps.bea.gov/api/data,dbid=BEA,nocreate, features=0x80000000, sig=YOUR_EVIEWS_SIGNATURE, readonly, dbids, search=browser, dotnet=46,minver=100"
    End Function

    Public Function GetDatabaseIds(ByVal server As String, ByVal username As String, ByVal password As String) As Object Implements EViewsAllatia.IDatabaseManager.GetDatabaseIds
        Return Nothing
    End Function

    Public Function OpenDb(ByVal databaseId As String, ByVal oc_mode As OpenCreateMode, ByVal rw_mode As ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String) As IDatabase Implements EViewsAllatia.IDatabaseManager.OpenDb
        ' An empty or missing server argument keeps the previous URL.
        If clsUtil.myCStr(server).Length > 0 Then mPrefs.ServerURL = server
        'a BEA api key is required to open a database
        'if it was not passed in, throw a LOGIN_REQUIRED error
        If Len(mPrefs.APIKey) = 0 Then GoTo LOGIN
        Return New BEADatabase(Me, mPrefs)
LOGIN:
        'Throw LOGIN_REQUIRED if there was an error, or 
        'if user did not check the "Remember this password" checkbox
        'When EViews handles LOGIN_REQUIRED, it will prompt the user 
        'for another password and reissue the OpenDb call.
        Throw New COMException("", -2147219380)
    End Function

    ' CONVENTION:
    ' This method will be called when EViews is interested in suggesting a
    ' proposed default name when saving a file.  This method would only
    ' be called with IDatabaseManagers with providesNames=yes.
    ' This method can be used to either permit or prohibit this as well
    ' as to suggest a proposed default name.  If you wish to prevent the 
    ' name from being suggested, then simply return false here.  If you 
    ' wish to permit a name to be suggested, return true here and assign 
    ' a suggestion to the objectId when The manager-level method has 
    ' completed.
    Public Function ProposeName(ByRef objectId As String, ByVal destFormat As DbFormat, ByVal destFreqInfo As String) As Boolean Implements EViewsAllatia.IDatabaseManager.ProposeName
        Return False
    End Function

    Public Function RenameDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements EViewsAllatia.IDatabaseManager.RenameDb
        Return False
    End Function

    ' get preference variables
    Public Sub SetPreferences(ByVal prefs As String) Implements EViewsAllatia.IDatabaseManager.SetPreferences
        Dim i As Integer
        Dim pref As String
        ' Entries are separated by ";" and split at the first ":", so a value may itself contain
        ' colons. Names are matched case-insensitively. An entry without ":" gets no value.
        ' Unknown names are ignored.
        Dim sPrefs() As String = prefs.Split(";")
        For i = 0 To sPrefs.Length - 1
            pref = sPrefs(i)
            pref = Trim(pref)
            Dim idx As Integer = InStr(pref, ":")

            Dim prefname, prefvalue As String
            If idx > 0 Then
                prefname = Trim(Left(pref, idx - 1))
                prefvalue = Trim(Mid(pref, idx + 1))
            Else
                prefname = pref
                prefvalue = vbNullString
            End If

            Select Case LCase(clsUtil.myCStr(prefname)).Trim()
                Case "apikey"
                    mPrefs.APIKey = clsUtil.myCStr(prefvalue)
                Case Else
                    ' Unrecognized preference
            End Select
        Next
    End Sub


    ' details of a client host app
    ' <param name="appName">Name of the Host App.  Parses from the start of clientInfo until we encounter the first whitespace or digit.  Returns vbNullString if not found.</param>
    ' <param name="appVersion">Version number of the Host App.  Parses the remainder of the first token after Name.  Returns -1 if not found</param>
    ' <param name="buildDate">Date the host app binary was built. Returns vbDateZero if not found.</param>
    ' <param name="opts">List of Key=Value pairs.  Stored as a hash table of Key=prop name, Value=prop Value.  Empty hash if n/a.</param>
    ' <param name="clientInfo">Input parameter containing a 3-token string of the form Name-Version Date (OptionString)</param>
    Public Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As Date, ByRef opts As Hashtable, ByVal clientInfo As String)
        ' if cInfo has 3 tokens, tokenize first two and parse contents of third as a hash table
        ' else, just return null-filled opt and options hash
        Dim rgCInfo() As String = clientInfo.Split(" ")

        If rgCInfo.Count >= 1 Then
            ' first look for numeric version number to see where app-name ends
            Dim sToken = rgCInfo(0)
            Dim nLoc As Integer = Len(sToken)

            appVersion = -1
            ' The loop walks the start position leftward and overwrites the result each time a
            ' suffix is numeric, so the longest numeric suffix wins. Example: "EViews13" gives
            ' name "EViews" and version 13. If no suffix is numeric, appName is left unassigned.
            While nLoc > 0
                Dim sTemp As String
                sTemp = sToken.Substring(nLoc - 1)
                If IsNumeric(sTemp) Then
                    appName = Left(sToken, nLoc - 1)
                    appVersion = CDbl(sTemp)
                End If
                nLoc = nLoc - 1
            End While
        Else
            appName = vbNullString
            appVersion = -1
        End If

        If rgCInfo.Count >= 2 Then
            ' the second token is the build date
            buildDate = CType(rgCInfo(1), Date)
        Else
            buildDate = Date.MinValue
        End If
        ' init opts hash table for all other cases, so that null-checking is unnecessary
        opts = New Hashtable()

        If rgCInfo.Count >= 3 Then
            'If opts exist (in form ("opt1=value","opt2 = value")), cast them to a hash table
            Dim sOpts As String = rgCInfo(2)

            ' The options token is used only if it is wrapped in parentheses and holds more than
            ' "()". Otherwise opts stays empty.
            If sOpts.Length > 2 And Left(sOpts, 1) = "(" And Right(sOpts, 1) = ")" Then
                sOpts = Mid(sOpts, 2, Len(sOpts) - 2)
                Dim sPairs As String() = sOpts.Split(",")

                For Each pair In sPairs
                    pair = Trim(pair)
                    Dim idx As Integer = pair.IndexOf("=")

                    Dim key, value As String
                    If idx >= 0 Then
                        key = Trim(Left(pair, idx))
                        ' IndexOf is zero-based and Mid is one-based, so idx + 2 starts just after
                        ' "=". Example: "a=b" gives idx 1, key "a", value "b".
                        value = Trim(Mid(pair, idx + 2))
                    Else
                        key = pair
                        value = vbNullString
                    End If
                    ' Hashtable.Add throws if the same key appears twice.
                    opts.Add(key, value)
                Next
            End If
        End If
    End Sub

    ' configure firewall/proxy credentials if available in options
    Public Function SetProxyServer(ByRef opts As System.Collections.Hashtable, Optional ByVal useSSL As Boolean = False)
        ' Without "proxyserver" the default proxy's credentials go back to the logged-on user's,
        ' undoing any earlier proxy login.
        If opts("proxyserver") Is Nothing Then
            ' reset to default credentials in case proxy params were set previously
            WebRequest.DefaultWebProxy.Credentials = CredentialCache.DefaultCredentials
            Return False
        End If
        Dim sUser, sPwd, sServer As String
        sUser = opts("proxyuser") ' allow null user/pwd
        sPwd = opts("proxypwd")

        Dim sProtocol As String
        Dim nPort As Integer
        ' The SSL proxy on port 443 is used only when useSSL is True and "proxyserverssl" is
        ' present. Otherwise the plain proxy on port 80 is used.
        If Not useSSL Or opts("proxyserverssl") Is Nothing Then
            sProtocol = "http"
            nPort = 80
            sServer = opts("proxyserver")
        Else
            sProtocol = "https"
            nPort = 443
            sServer = opts("proxyserverssl")
        End If
        ' supply default port if none provided
        If Not sServer.Contains(":") Then sServer = sServer & ":" & nPort

        Dim cred As NetworkCredential = Nothing
        If sUser IsNot Nothing Then
            ' 2nd line of defense: network creds
            ' networkcredential constructor uses 3 args for domain\username
            ' else returns an empty httpcredential class
            If Not sUser.Contains("\") Then
                cred = New NetworkCredential(sUser, sPwd)
            Else
                Dim idx As Integer = sUser.IndexOf("\"c)
                Dim sDomain As String = Left(sUser, idx)
                sUser = Mid(sUser, idx + 2)
                cred = New NetworkCredential(sUser, sPwd, sDomain)
            End If
        End If

        Dim sAddress As String = sProtocol & "://" & sServer & "/"
        If cred IsNot Nothing Then
            ' This replaces the process-wide default proxy, so every later WebRequest in the host
            ' process uses it. False means local addresses are not bypassed.
            WebRequest.DefaultWebProxy = New WebProxy(sAddress, False, Nothing, cred)
        Else ' 3rd line of defense: try the DefaultCredentials of the NetAuth tgt
            WebRequest.DefaultWebProxy = New WebProxy(sAddress, False, Nothing, CredentialCache.DefaultCredentials)
        End If
        Return True
    End Function

    Public Class BEAPrefs
        Public ServerURL As String = DEFAULT_SERVER_URL
        Public APIKey As String = ""
        Public LastDatasetID As String = ""
        Public parser As clsJsonResponseReader
    End Class

End Class
