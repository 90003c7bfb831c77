Imports System.Net

''' <summary>
''' This class manages GARRALIN Caldera databases. It basically consists of a collection
''' of associated objects, and functions to create and return objects.
''' </summary>
''' 

<System.Runtime.InteropServices.ProgId(ObreNexDbMgr.myProgId),
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),
    System.Runtime.InteropServices.ComVisible(True)>
Public Class ObreNexDbMgr
    Implements EViewsAllatia.IDatabaseManager

    ''' <summary>
    ''' A pseudo-UUID for this database manager. This ID is saved in workfiles and
    ''' used to locate the manager when reloading the workfile.
    ''' </summary>
    Public Const myProgId = "AllatiaObreNex.DatabaseManager"

    ''' <summary>
    ''' Default ServerURL
    ''' </summary>
    Public Const DefaultServerUrl As String = "https://api-uat.obrenex.com"

    ' Local manager class, provides login capabilities
    Private obreNexDatabase As ObreNexDb

    Public Function HandleLoginErrorMessage(errmsg As String) As Object
        Return False
    End Function

    Public Sub Close() Implements EViewsAllatia.IDatabaseManager.Close
        ' Nothing to do yet
    End Sub

    ''' <summary>
    ''' Returns a string used in the Add Database dialog, containing the manager description
    ''' and the argument list. See the main IAllatiaDatabaseManager interface for details.
    ''' </summary>
    Public Function GetAttributes(ByVal clientInfo As String) As Object Implements EViewsAllatia.IDatabaseManager.GetAttributes
        Dim appName As String = Nothing
        Dim appVersion As Double
        Dim buildDate As DateTime
        Dim opts As Hashtable = Nothing


        ParseClientInfo(appName, appVersion, buildDate, opts, clientInfo)

        ' The host reads this comma-separated list. "nocreate" and "readonly" agree with DeleteDb,
        ' RenameDb and CopyDb always returning False. The three "login" fields are the ones that
        ' arrive as server, username and password in OpenDb.
        Dim attributes As String = "name=ObreNex, description=GARRALIN Caldera API, type=ObreNex, server=" &
               ObreNexDbMgr.DefaultServerUrl &
              ", login=server|user|pass" &
              ", nocreate" &
              ", readonly" &
              ", dbid=ObreNex" &
              ", dbids" &
              ", search=attr, search=browser" &
              ", database_case_sensitive" &
              ", dotnet=46" &
              ",sig=YOUR_SIGNATURE"
        Return attributes
    End Function

    Public Sub SetPreferences(prefs As String) Implements EViewsAllatia.IDatabaseManager.SetPreferences
        Throw New NotImplementedException()
    End Sub

    Public Function ConfigurePreferences(server As String, username As String, password As String, ByRef prefs As String) As Boolean Implements EViewsAllatia.IDatabaseManager.ConfigurePreferences
        Throw New NotImplementedException()
    End Function

    Public Function GetDatabaseIds(server As String, username As String, password As String) As Object Implements EViewsAllatia.IDatabaseManager.GetDatabaseIds
        Throw New NotImplementedException()
    End Function

    Public Function OpenDb(ByVal databaseId As String, ByVal oc_mode As EViewsAllatia.OpenCreateMode, ByVal rw_mode As EViewsAllatia.ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String) As EViewsAllatia.IDatabase Implements EViewsAllatia.IDatabaseManager.OpenDb
        ' Each call builds a new database that signs in at once. A failed sign-in throws out of
        ' here. The manager keeps only the most recently opened database.
        obreNexDatabase = New ObreNexDb(Me, databaseId, server, username, password)
        Return obreNexDatabase
    End Function

    Public Function DeleteDb(ByVal databaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements EViewsAllatia.IDatabaseManager.DeleteDb
        Return False
    End Function

    Public Function RenameDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements EViewsAllatia.IDatabaseManager.RenameDb
        Return False
    End Function

    Public Function CopyDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String, ByVal overwrite As Boolean) As Boolean Implements EViewsAllatia.IDatabaseManager.CopyDb
        Return False
    End Function

    Public Function ProposeName(ByRef objectId As String, ByVal destFormat As EViewsAllatia.DbFormat, ByVal destFreqInfo As String) As Boolean Implements EViewsAllatia.IDatabaseManager.ProposeName
        Return False
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements EViewsAllatia.IDatabaseManager.AdjustSearchNamePattern
        ' No need to do anything
    End Sub

    ''' <summary>
    ''' Parse the incoming clientInfo string specified by EViews. It consists of a list of
    ''' whitespace-separated words. The first word is the EViews application name and version
    ''' number, which can be split by the caller using SplitAppNameVersion(). The next word
    ''' is the application build date stamp, followed by a list of options. Our manager has
    ''' no options currently, but the basic file database has options for turning on or
    ''' off the attribute databases. The options region is delimited by parentheses and is
    ''' comma-delimited.
    ''' </summary>
    Public Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As DateTime, ByRef opts As Hashtable, clientInfo As String)
        ' Parse the environment string. It consists of a list of
        ' whitespace-separated words. The first word is the EViews application name
        ' and version number, which can be split by the caller using
        ' SplitAppNameVersion(). The next word is the application build date stamp.

        Dim parts() As String = clientInfo.Split(" "c)
        ' The appName and appVersion search needs a non-Nothing clientInfo, since Split throws on
        ' Nothing.
        If parts.Count >= 1 Then
            Dim majorver As String = parts(0)
            Dim i As Integer = Len(majorver)
            appVersion = -1
            ' This scans suffixes from the shortest to the longest and keeps the last numeric one,
            ' which is the longest numeric suffix. For "EViews12", "2" is kept first, then "12"
            ' wins, giving appName "EViews" and appVersion 12. With no numeric suffix, appName is
            ' left as passed in and appVersion stays -1.
            Do While i > 0
                Dim version As String = majorver.Substring(i - 1)
                If IsNumeric(version) Then
                    appName = Left(majorver, i - 1)
                    appVersion = CDbl(version)
                End If
                i -= 1
            Loop
        Else
            appName = Nothing
            appVersion = -1
        End If

        If parts.Count >= 2 Then
            ' CDate throws if the second word is not a readable date. Nothing gives
            ' DateTime.MinValue.
            buildDate = CDate(parts(1))
        Else
            buildDate = Nothing
        End If

        ' Init options to be empty:
        opts = New Hashtable()

        ' Note: The options are referred to as provdep by EViews. They consist of...
        '  the third word (if present) is list of options
        ' If present, the options region should look like a list of whitespace-separated
        ' words. The options are delimited by a single set of parentheses and are
        ' comma-separate. An individual option can have the format key = value, where
        '  value can be empty.
        '  
        ' Parentheses without the '=' (and values with them) are "flags"

        'Note, EViews sets opts to "null" by calling with a clientinfo string of "nothing"
        'In "nothing" case, opts will not be set should be set by user.
        If parts.Count >= 3 Then
            ' Only the third space-separated word is examined. The options must contain no spaces,
            ' or the closing parenthesis lands in a later word and nothing is parsed.
            Dim optstr As String = parts(2)
            ' "()" and shorter values are skipped, leaving opts empty.
            If optstr.Length > 2 And Left(optstr, 1) = "(" And Right(optstr, 1) = ")" Then
                optstr = Mid(optstr, 2, Len(optstr) - 2)
                Dim optparts() As String = optstr.Split(","c)
                For Each part As String In optparts
                    part = Trim(part)
                    Dim eqpos As Integer = part.IndexOf("=")
                    Dim key As String
                    Dim val As String
                    If eqpos >= 0 Then
                        key = Trim(Left(part, eqpos))
                        ' Mid is 1-based, so eqpos + 2 is the character after "=". For "a=b",
                        ' eqpos is 1 and val is "b". For "a=", val is "".
                        val = Trim(Mid(part, eqpos + 2))
                    Else
                        key = part
                        val = Nothing
                    End If
                    ' Hashtable.Add throws on a repeated key, so a duplicate option fails the
                    ' whole parse.
                    opts.Add(key, val)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Set proxy settings based on the API-specified options listed below. Values are set in the
    ''' static properties of the base WebRequest class, which will then apply to subsequent
    ''' HttpWebRequests. This is a somewhat odd way to do things, since it assumes that
    ''' different databases use the same proxy, but that's the way WebRequest is built.
    ''' Return true if we actually set the server, false if we set to "no proxy".
    ''' </summary>
    Public Function SetProxyServer(ByRef opts As Hashtable, useSSL As Boolean) As Object

        ' Note, client info opts is unset if not present

        If opts("proxyserver") IsNot Nothing Then

            ' Missing keys read as Nothing from a Hashtable. The opts argument itself must not be
            ' Nothing.
            Dim user As String = opts("proxyuser")
            Dim pwd As String = opts("proxypwd")
            Dim scheme As String
            Dim port As Integer
            Dim server As String

            ' The SSL proxy is used only when both useSSL is set and "proxyserverssl" is given.
            ' Otherwise this falls back to the plain proxy on port 80.
            If Not useSSL Or opts("proxyserverssl") Is Nothing Then
                scheme = "http"
                port = 80
                server = opts("proxyserver")
            Else
                scheme = "https"
                port = 443
                server = opts("proxyserverssl")
            End If
            ' A default port is appended only when none is written. For example, "proxy.local"
            ' becomes "proxy.local:80", or "proxy.local:443" for SSL.
            If Not server.Contains(":") Then
                server = server & ":"c & port
            End If

            Dim netCred As NetworkCredential = Nothing
            Dim userDomain As String = ""
            If user IsNot Nothing Then
                If Not (user.Contains("\")) Then
                    netCred = New NetworkCredential(user, pwd)
                Else
                    Dim backSlashLoc As Integer = user.IndexOf("\"c)
                    userDomain = Left(user, backSlashLoc)
                    user = Mid(user, backSlashLoc + 2)
                    netCred = New NetworkCredential(user, pwd, userDomain)

                End If
            End If

            ' DefaultWebProxy is process-wide. Setting it here changes every later WebRequest in
            ' the process, including those of other open databases.
            Dim uri As String = scheme & "://" & server & "/"
            If netCred IsNot Nothing Then
                WebRequest.DefaultWebProxy = New WebProxy(uri, False, Nothing, netCred)
            Else
                ' With no proxy user given, the current Windows credentials are sent to the proxy.
                WebRequest.DefaultWebProxy = New WebProxy(uri, False, Nothing, CredentialCache.DefaultCredentials)
            End If
            Return True
        Else
            ' No proxy server given.
            WebRequest.DefaultWebProxy.Credentials = CredentialCache.DefaultCredentials
            ' On this branch the existing default proxy is kept, and only its credentials are
            ' reset to the Windows defaults.
            Return False
        End If

    End Function


End Class
