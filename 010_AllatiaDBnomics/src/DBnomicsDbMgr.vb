Imports System.Net

''' <summary>
''' This class manages DBnomics databases: it describes the database type to the host and opens
''' databases against the DBnomics web API.
''' </summary>
<System.Runtime.InteropServices.ProgId(DBnomicsDbMgr.myProgId),
    System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),
    System.Runtime.InteropServices.ComVisible(True)>
Public Class DBnomicsDbMgr
    Implements EViewsAllatia.IDatabaseManager

    ''' <summary>
    ''' A pseudo-UUID for this database manager. This ID is saved in workfiles and
    ''' used to locate the manager when reloading the workfile.
    ''' </summary>
    Public Const myProgId As String = "AllatiaDBnomics.DatabaseManager"

    ''' <summary>
    ''' Default ServerURL: the API root the reader appends "/providers", "/series/..." etc. to.
    ''' </summary>
    Public Const DefaultServerUrl As String = "https://api.db.nomics.world/v22"

    Private dbnomicsDatabase As DBnomicsDb

    Public Sub Close() Implements EViewsAllatia.IDatabaseManager.Close
    End Sub

    ''' <summary>
    ''' Returns a string used in the Add Database dialog, containing the manager description
    ''' and the argument list.
    ''' </summary>
    Public Function GetAttributes(ByVal clientInfo As String) As Object Implements EViewsAllatia.IDatabaseManager.GetAttributes
        Dim appName As String = Nothing
        Dim appVersion As Double
        Dim buildDate As DateTime
        Dim opts As Hashtable = Nothing

        ParseClientInfo(appName, appVersion, buildDate, opts, clientInfo)
        SetProxyServer(opts, False)

        Return "name=DBnomics, description=DBnomics, type=DBnomics, login=server, server=" &
               DBnomicsDbMgr.DefaultServerUrl &
               ", dbid=DBnomics" &
               ", nocreate" &
               ", readonly" &
               ", search=browser" &
               ", dotnet=46"
    End Function

    Public Sub SetPreferences(prefs As String) Implements EViewsAllatia.IDatabaseManager.SetPreferences
        ' There are no preferences to keep.
    End Sub

    Public Function ConfigurePreferences(server As String, username As String, password As String, ByRef prefs As String) As Boolean Implements EViewsAllatia.IDatabaseManager.ConfigurePreferences
        Return False
    End Function

    Public Function GetDatabaseIds(server As String, username As String, password As String) As Object Implements EViewsAllatia.IDatabaseManager.GetDatabaseIds
        Return Nothing
    End Function

    Public Function OpenDb(ByVal databaseId As String, ByVal oc_mode As EViewsAllatia.OpenCreateMode, ByVal rw_mode As EViewsAllatia.ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String) As EViewsAllatia.IDatabase Implements EViewsAllatia.IDatabaseManager.OpenDb
        If String.IsNullOrEmpty(server) Then server = DBnomicsDbMgr.DefaultServerUrl
        dbnomicsDatabase = New DBnomicsDb(Me, databaseId, server)
        Return dbnomicsDatabase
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
    End Sub

    ''' <summary>
    ''' Parse the clientInfo string: the application name and version as one word, then the build
    ''' date, then an optional "(key=value,flag,...)" options word.
    ''' </summary>
    Public Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As DateTime, ByRef opts As Hashtable, clientInfo As String)
        Dim parts() As String = clientInfo.Split(" "c)
        If parts.Count >= 1 Then
            Dim majorver As String = parts(0)
            Dim i As Integer = Len(majorver)
            appVersion = -1
            ' The longest numeric suffix is the version: "EViews13" gives "EViews" and 13.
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
            buildDate = CDate(parts(1))
        Else
            buildDate = Nothing
        End If

        opts = New Hashtable()

        If parts.Count >= 3 Then
            Dim optstr As String = parts(2)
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
                        val = Trim(Mid(part, eqpos + 2))
                    Else
                        key = part
                        val = Nothing
                    End If
                    opts.Add(key, val)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Set the process-wide web proxy from the client options proxyserver / proxyserverssl,
    ''' proxyuser ("domain\user" allowed) and proxypwd. Returns True when a proxy was set, False
    ''' when only the default credentials were applied.
    ''' </summary>
    Public Function SetProxyServer(ByRef opts As Hashtable, useSSL As Boolean) As Object

        If opts("proxyserver") IsNot Nothing Then

            Dim user As String = opts("proxyuser")
            Dim pwd As String = opts("proxypwd")
            Dim scheme As String
            Dim port As Integer
            Dim server As String

            If Not useSSL Or opts("proxyserverssl") Is Nothing Then
                scheme = "http"
                port = 80
                server = opts("proxyserver")
            Else
                scheme = "https"
                port = 443
                server = opts("proxyserverssl")
            End If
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

            Dim uri As String = scheme & "://" & server & "/"
            If netCred IsNot Nothing Then
                WebRequest.DefaultWebProxy = New WebProxy(uri, False, Nothing, netCred)
            Else
                WebRequest.DefaultWebProxy = New WebProxy(uri, False, Nothing, CredentialCache.DefaultCredentials)
            End If
            Return True
        Else
            WebRequest.DefaultWebProxy.Credentials = CredentialCache.DefaultCredentials
            Return False
        End If

    End Function

End Class
