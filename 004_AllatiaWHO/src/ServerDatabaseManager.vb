' Connects a host application's database interface to the GHO web API. ServerDatabaseManager is
' the COM-visible entry point: it reports the source's descriptor, parses client options to set
' the process-wide web proxy, and opens WHOServerDb instances. WHOServerDb serves the category
' browser by turning category ids into GHO URLs, downloading JSON with FetchUrl and handing the
' bytes to a WHOParser, which holds the category tree and series data. Browsing runs
' GetCategoryInfo, then CacheCategoryInfo, then FetchUrl, then the parser; picked series come back
' through PrepareBrowserSelection followed by repeated SearchNext calls, and ReadObject fetches
' values for one id. Option Compare Text makes string = comparisons here case-insensitive.
Option Compare Text
Imports EViewsAllatia
Imports System.Collections.Hashtable
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Net
Imports System.Runtime.InteropServices

''' <summary>
''' One open database session; all category and series state lives in its own WHOParser, so separate
''' instances from OpenDb share no cache.
''' </summary>
Public Class WHOServerDb
    Implements IDatabase
    Implements CategoryBrowserControl.ICategorySource

    ''' <summary>
    ''' Kept from OpenDb but not read by any member shown here.
    ''' </summary>
    Dim manager As ServerDatabaseManager
    Dim serverUrl As String    ' In case of WHO db the server  is fixed

    ''' <summary>
    ''' Id the browser should open on; SaveStartupCategory sets it, and -1 makes CacheCategoryInfo
    ''' fall back to the root.
    ''' </summary>
    Dim browserStartupCategory As Integer = -1
    Dim parser As WHOParser
    Dim previousCategoryId As Integer = -1

    ''' <summary>
    ''' Set by PrepareBrowserSelection and consumed by SearchNext, so a selection must be prepared
    ''' before SearchNext is called.
    ''' </summary>
    Dim searchEnumerator As IDictionaryEnumerator = Nothing
    ''' <summary>
    ''' The server string becomes the prefix of every request URL, so it must already include the
    ''' host and API path.
    ''' </summary>
    Sub New(ByRef mgr As ServerDatabaseManager, server As String)
        manager = mgr
        serverUrl = server
        mCategoriesHT = New Hashtable
        parser = New WHOParser
    End Sub

    Public Sub Close() Implements IDatabase.Close
        ' Release the COM reference to the manager.  
        ' The manager will terminate if the ref count goes to 0.
        System.GC.Collect()
    End Sub

    Public Function GetAttributes() As Object Implements IDatabase.GetAttributes
        ' attributes dont apply to this database.
        Return Nothing
    End Function

    Public Sub SetAttributes(attr As Object) Implements IDatabase.SetAttributes
        Throw New NotImplementedException()
    End Sub

    Public Function SearchByBrowser(ByVal browserArgs As Object, ByRef attrNames As String) As Object Implements IDatabase.SearchByBrowser
        ' Hands the browser control this object as its category source, so the control drives
        ' later GetCategoryInfo and PrepareBrowserSelection calls.
        Return New CategoryBrowserControl(Me, browserStartupCategory)
    End Function

    Public Sub SearchByAttributes(ByVal searchExpression As String, ByVal attrNames As String) Implements IDatabase.SearchByAttributes
        Throw New NotImplementedException()
    End Sub

    Public Function SearchNext(ByRef objectId As String, ByRef attr As Object) As Boolean Implements IDatabase.SearchNext
        ' Each call yields one selected series until the enumerator runs out, and then clears it
        ' so a finished search is not resumed.
        If searchEnumerator.MoveNext Then

            ' The dictionary key is the object id later passed to ReadObject, in the form
            ' series__DIM:VALUE__DIM:VALUE.
            objectId = CType(searchEnumerator.Key, String)
            Dim si As GHOSeriesInfo = searchEnumerator.Value
            Const nAttrs As Integer = 5
            ' Builds a 5x2 array of name/value pairs: column 0 holds the attribute name and column
            ' 1 its value.
            attr = New Object(nAttrs - 1, 1) {}
            attr(0, 0) = "description"
            attr(0, 1) = si.description
            attr(1, 0) = "freq"
            attr(1, 1) = si.freq
            attr(2, 0) = "start"
            attr(2, 1) = si.startText
            attr(3, 0) = "end"
            attr(3, 1) = si.endText
            attr(4, 0) = "last_update"
            attr(4, 1) = si.lastUpdate

            Return True
        Else

            searchEnumerator = Nothing
            Return False
        End If
    End Function

    Public Sub SearchAbort() Implements IDatabase.SearchAbort
        searchEnumerator = Nothing
    End Sub

    Public Sub ReadObjectAttributes(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object) Implements IDatabase.ReadObjectAttributes
        Dim dimensions As Hashtable = New Hashtable
        Dim filterExpr As String
        ' Splits the id at the first "__". For "X__GEO:AFR__SEX:MLE", ghoSeriesId is "X" and
        ' filterExpr becomes "GEO:AFR;SEX:MLE". An id with no "__" makes the second Substring
        ' throw.
        filterExpr = objectId.Substring(objectId.IndexOf("__") + 2)
        Dim ghoSeriesId = objectId.Substring(0, objectId.IndexOf("__"))
        filterExpr = filterExpr.Replace("__", ";")
        ' The dimensions table is local, so the dimension data the parser puts in it is dropped
        ' when the method returns.
        Dim url As String = serverUrl & "/gho/" & ghoSeriesId & "?format=json&filter=" & filterExpr
        Dim data As Byte() = Nothing
        ' If the download fails, FetchUrl has already shown the message and attr is left as the
        ' caller passed it.
        If FetchUrl(url, data) = True Then
            If parser.ReadAttributesReply(data, attr, dimensions) = False Then
                Throw New COMException("Server returned no data.", -2147219387)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the same filtered URL as ReadObjectAttributes, but asks the parser for values and ids
    ''' as well as attributes.
    ''' </summary>
    Public Sub ReadObject(ByVal objectId As String, ByVal destFreqInfo As String, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements IDatabase.ReadObject
        Dim filterExpr As String
        filterExpr = objectId.Substring(objectId.IndexOf("__") + 2)
        Dim ghoSeriesId = objectId.Substring(0, objectId.IndexOf("__"))

        filterExpr = filterExpr.Replace("__", ";")
        Dim url As String = serverUrl & "/gho/" & ghoSeriesId & "?format=json&filter=" & filterExpr
        Dim data As Byte() = Nothing
        If FetchUrl(url, data) = True Then
            Dim ok As Boolean = parser.ReadDataReply(data, attr, vals, ids)
            If ok = False Then
                Throw New COMException("unexpected reply from server", -2147219387)
            End If

        End If

    End Sub

    Public Sub ReadObjects(objectIds As Object, destFreqInfo As Object, ByRef attr As Object, ByRef vals As Object, ByRef ids As Object) Implements IDatabase.ReadObjects
        Throw New NotImplementedException
    End Sub

    ''' <summary>
    ''' Every write, copy, rename and delete member throws, which matches the readonly and nocreate
    ''' flags in the manager's descriptor.
    ''' </summary>
    Public Sub WriteObject(ByRef objectId As String, attr As Object, vals As Object, ids As Object, overwriteMode As WriteType) Implements IDatabase.WriteObject
        Throw New NotImplementedException()
    End Sub

    Public Sub WriteObjects(ByRef errors As Object, ByRef objectIds As Object, attr As Object, vals As Object, ids As Object, overwriteMode As WriteType) Implements IDatabase.WriteObjects
        Throw New NotImplementedException()
    End Sub

    Public Sub DeleteObject(objectId As String) Implements IDatabase.DeleteObject
        Throw New NotImplementedException()
    End Sub

    Public Sub CopyObject(ByVal srcObjectId As String, ByRef destObjectId As String, Optional overwrite As Boolean = False) Implements IDatabase.CopyObject
        Throw New NotImplementedException()
    End Sub

    Public Sub RenameObject(srcObjectId As String, destObjectId As String) Implements IDatabase.RenameObject
        Throw New NotImplementedException()
    End Sub

    Public Sub ListObjectAttributes(ByRef attributeList As String, delim As String, ByRef scanForCustom As Boolean) Implements IDatabase.ListObjectAttributes
        Throw New NotImplementedException()
    End Sub

    Public Sub BeginWrite(label As String) Implements IDatabase.BeginWrite
        Throw New NotImplementedException()
    End Sub

    Public Sub EndWrite(reserved As Integer) Implements IDatabase.EndWrite
        Throw New NotImplementedException()
    End Sub

    Public Function GetCommandIds() As Object Implements IDatabase.GetCommandIds
        Throw New NotImplementedException
    End Function

    Public Function DoCommand(commandId As String, args As Object) As Object Implements IDatabase.DoCommand
        Throw New NotImplementedException
    End Function

    '+ =================== CategoryBrowserControl.ICategorySource Members

    Public Function CacheCategoryInfo(ByVal categoryId As Integer, ByVal searchText As String) As Integer
        ' Note: if caching a search result, searchText must be passed
        If parser.GetCategoryState(categoryId) > 0 And categoryId <> 300000000 Then
            ' Already-cached categories are returned without a request; 300000000 is excluded, so
            ' the search node is refetched on every call with the current search text.
            Return categoryId
        End If

        Dim baseurl As String = "https://" & serverUrl
        Dim url As String
        ' cache info about categories

        If categoryId < 0 Then
            ' Any negative id, such as the -1 startup default, is remapped to the root 900000000,
            ' and that remapped id is what the caller gets back.
            categoryId = 900000000

        End If

        If categoryId = 100000000 Then
            ' Categories
            If categoryId >= 0 Then
                ' Downloads the top-level indicator list; the parser fills mCategoriesHT from it,
                ' which is what GetAllGategories later returns.
                url = Me.serverUrl + "/gho?format=json"
            Else
                url = Me.serverUrl + "/gho?format=json"
            End If
            Dim data As Byte() = Nothing
            If FetchUrl(url, data) = True Then
                Dim ok As Boolean = parser.ReadGetCategoriesReply(data, categoryId, mCategoriesHT, searchText, Nothing)
                If ok = False Then
                    Throw New COMException("unexpected reply from server", -2147219387)
                Else
                    previousCategoryId = categoryId
                End If
            Else
                Throw New COMException("unable to fetch category information from server", -2147219387)
            End If
        ElseIf categoryId = 300000000 Then
            ' The search node is re-added, then the full indicator list is downloaded so the
            ' parser can match it against searchText.
            parser.AddCategory(categoryId, "Search By", -1)
            url = Me.serverUrl + "/gho?format=json"
            Dim data As Byte() = Nothing
            If FetchUrl(url, data) = True Then
                parser.GetSearchGhoIndicators(data, searchText)
            End If
        ElseIf (categoryId >= 100000000 And categoryId < 200000000) Or _
            (searchText.Length > 0 And categoryId > 300000000 And categoryId < 400000000) Then
            ' Second level, or a search hit when search text is given: the category's own label is
            ' used as the GHO indicator code in the path.
            Dim ghoCat As GHOCategoryInfo = parser.cachedCategoryInfo(categoryId)
            url = Me.serverUrl + "/gho/" + ghoCat.label + "?format=json"

            Dim data As Byte() = Nothing
            If FetchUrl(url, data) = True Then
                Dim ok As Boolean = parser.ReadGetCategoriesReply1( _
                                                             data, categoryId, ghoCat.parent, searchText)
                If ok = False Then

                    Throw New COMException("unexpected reply from server", -2147219387)
                End If
            Else
                Throw New COMException("unable to fetch category information from server", -2147219387)
            End If
        ElseIf (categoryId > 400000000 And categoryId < 500000000) Or (categoryId > 600000000 And categoryId < 900000000) Then
            ' Third level, walking up two parents. If the grandparent label is "X", the parent
            ' "GEO" and this category "AFR", the URL ends "/gho/X?format=json&filter=GEO:AFR".
            Dim ghoCat As GHOCategoryInfo = parser.cachedCategoryInfo(categoryId)
            Dim ghoCat1 As GHOCategoryInfo = parser.cachedCategoryInfo(ghoCat.parent)
            Dim ghoCat2 As GHOCategoryInfo = parser.cachedCategoryInfo(ghoCat1.parent)
            url = Me.serverUrl + "/gho/" + ghoCat2.label + "?format=json" + _
            "&filter=" + ghoCat1.label + ":" + ghoCat.label 'filter=GEO:AFR

            Dim data As Byte() = Nothing
            If FetchUrl(url, data) = True Then
                parser.ReadDataDimensionsReply1(categoryId, ghoCat2.label, data)

            Else
                Throw New COMException("unable to fetch category information from server", -2147219387)
            End If
        ElseIf categoryId = 900000000 Then
            ' The root needs no request: it is built locally with one child, 100000000, which the
            ' next lookup fetches.
            parser.AddCategory(categoryId, "World Health Organization", -1)
            parser.AddCategory(100000000, "Indicators", categoryId)
        End If

        ' Reached on every branch that does not throw; ids matching no branch, such as 250000000
        ' or exactly 400000000, just get their state reset here.
        parser.SetCategoryState(categoryId, 0)
        Return categoryId
    End Function
    Public Sub SaveStartupCategory(ByVal categoryId As Integer) Implements CategoryBrowserControl.ICategorySource.SaveStartupCategory
        Me.browserStartupCategory = categoryId
    End Sub

    Public Sub PrepareBrowserSelection(ByVal selectedSeriesNames As String()) Implements CategoryBrowserControl.ICategorySource.PrepareBrowserSelection
        searchEnumerator = parser.GetSelectedSeriesEnumerator(selectedSeriesNames)
    End Sub

    Public Sub DownloadCategoryContent(ByVal categoryId As Integer) Implements CategoryBrowserControl.ICategorySource.DownloadCategoryContent
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Returns True with the whole body in content. It returns False with content Nothing on a
    ''' WebException, and False with a partly filled buffer if the stream ends before the declared
    ''' length.
    ''' </summary>
    Private Function FetchUrl(url As String, ByRef content() As Byte, Optional requireJsonContentType As Boolean = True) As Boolean
        Dim response As WebResponse = Nothing
        Try
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)

            ' Get the response stream.
            response = request.GetResponse()
            Dim receiveStream As Stream = response.GetResponseStream()

            ' the response Content-Type and its encoding.
            Dim contentType = response.Headers

            ' the response Content-Length.
            Dim contentLength As Long = response.ContentLength

            Dim totalRead As Integer
            ' When the server declares a length, exactly that many bytes are read into a buffer of
            ' that size.
            If contentLength >= 0 Then
                ReDim content(contentLength - 1)
                totalRead = 0
                While totalRead < contentLength
                    Dim numRead = receiveStream.Read(content, totalRead, contentLength - totalRead)
                    If numRead = 0 Then
                        ' end of stream
                        Return False
                    Else
                        totalRead += numRead
                    End If
                End While
            Else
                ' No declared length: start at 4000 bytes and double whenever the buffer fills.
                ' For a 9000-byte body the buffer grows 4000, then 8000, then 16000, and is
                ' trimmed to 9000 at end of stream.
                contentLength = 4000
                ReDim content(contentLength - 1)
                totalRead = 0
                While totalRead < contentLength
                    Dim numRead = receiveStream.Read(content, totalRead, contentLength - totalRead)
                    If numRead = 0 Then
                        ' end of stream
                        Exit While
                    Else
                        totalRead += numRead
                        If totalRead = contentLength Then
                            ReDim Preserve content(contentLength * 2 - 1)
                            contentLength *= 2
                        End If
                    End If
                End While
                ' Trims to the bytes actually read; with nothing read this gives an empty array.
                ReDim Preserve content(totalRead - 1)
            End If
            ' Closing hands the connection back; the client keeps only two per server open.
            receiveStream.Close()
        Catch ex As System.Net.WebException
            ' Only WebException is caught; other exceptions propagate to the caller, and Finally
            ' still closes the response on both paths.
            MsgBox(ex.Message)
            GoTo error_rtn
        Finally
            ' Runs on success, on the GoTo and on an uncaught exception, so the response is
            ' released on every exit.
            If response IsNot Nothing Then response.Close()
        End Try
        Return True
error_rtn:
        content = Nothing
        Return False
    End Function
    Public Function GetCategoryInfo(ByVal categoryId As Integer, ByRef parentId As Integer, _
    ByRef description As String, ByRef categoryPath As String, ByRef childIds As Integer(), _
    ByRef childDescriptions As String(), ByRef childSeriesNames As String(), _
    ByRef childSeriesDescriptions As String(), ByVal searchText As String) As Integer Implements CategoryBrowserControl.ICategorySource.GetCategoryInfo
        ' Caching comes first so the parser holds the node before it is queried, and the possibly
        ' remapped id (for example -1 becomes 900000000) is returned so the browser tracks the
        ' real node.
        categoryId = CacheCategoryInfo(categoryId, searchText)
        parser.GetCategoryInfo(categoryId, parentId, description, categoryPath, childIds, childDescriptions, _
                                childSeriesNames, childSeriesDescriptions)
        Return categoryId

    End Function
    Public Function GetCategoryDescription(ByVal categoryId As Integer, ByRef parentId As Integer) As String Implements CategoryBrowserControl.ICategorySource.GetCategoryDescription

        Return parser.GetCategoryDescription(categoryId, parentId)
    End Function

    '' <summary>
    '' Hashtable (ids/description) to return all categories for the imports (global search)
    '' </summary>
    Private mCategoriesHT As Hashtable

    ''' <summary>
    ''' This table is filled only by the top-level fetch for 100000000, so it stays empty until that
    ''' category has been browsed.
    ''' </summary>
    Private Function CategoryBrowserControl_ICategorySource_GetAllGategories() As System.Collections.Hashtable Implements CategoryBrowserControl.ICategorySource.GetAllGategories
        Return mCategoriesHT
    End Function

    '' <summary>
    '' Get the parent id  of a category. Use by the global option to load a category and to get its tree.
    '' </summary>
    Public Function GetCategoryParentId(ByVal categoryId As Integer) As Integer Implements CategoryBrowserControl.ICategorySource.GetCategoryParentId
        Return parser.GetCategoryParentId(categoryId)
    End Function

    Public Sub ClearSearchResults() Implements CategoryBrowserControl.ICategorySource.ClearSearchResults
        parser.ClearSearchResults()
    End Sub
End Class


''' <summary>
''' The ProgId must match myProgId, since this is the name COM clients use to create the manager.
''' </summary>
<ProgId("AllatiaWHO.ServerDatabaseManager")>
<ClassInterface(ClassInterfaceType.None)>
<ComVisible(True)>
Public Class ServerDatabaseManager
    Implements IDatabaseManager

    Public Const myProgId = "AllatiaWHO.ServerDatabaseManager"

    ''' <summary>
    ''' Reported in the GetAttributes descriptor only; OpenDb builds sessions from the server
    ''' argument it is given.
    ''' </summary>
    Dim defaultServerUrl As String = "https://apps.who.int/gho/athena/api"
    Dim defaultApiKey As String = Nothing
    Public defaultProxyHost As String = Nothing

    Public Sub Close() Implements IDatabaseManager.Close
    End Sub

    Public Function GetAttributes(clientInfo As String) As Object Implements IDatabaseManager.GetAttributes

        Dim progName As String = Nothing ' e.g. "EViews"
        Dim ver As Double
        Dim buildDate As DateTime
        Dim opts As Hashtable = Nothing
        ' Only the parsed options are used here, and with useSSL False only "proxyserver" decides
        ' the proxy.
        ParseClientInfo(progName, ver, buildDate, opts, clientInfo)
        SetProxyServer(opts, False)

        ' A comma-separated descriptor of name=value pairs and bare flags that tells the host this
        ' source is read-only and browsable only.
        Return "name=WHO, " & _
        "description=World Health Organization, type=WHO, server=" & defaultServerUrl & ",dbid=WHO," & _
            "nocreate, copyright, readonly, search=browser, dotnet=46"
    End Function
    Public Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As DateTime, _
                                 ByRef opts As Hashtable, ByVal clientInfo As String)
        ' Parses the clientInfo string passed to the preference methods.
        '
        ' Example: 
        ' "EViews 7 Aug 17 2009 (loadexpire=365, test, test2=value1)
        '  appname    appversion  builddate  (option1=value1, option2=value2, option3, ...)

        ' Split into tokens, delimited by spaces.
        Dim infoTokens() As String = clientInfo.Split(New Char() {" "c})

        ' The app name/version (you can assume these don't change)
        If infoTokens.Count >= 1 Then
            ' The first space-separated token carries name and version run together, e.g. "App7".
            Dim progNameVer As String = infoTokens(0)

            ' Break up app name and version. E.g. "EViews7"
            Dim idx As Integer = Len(progNameVer)

            appVersion = -1
            ' Search backwards for the longest numeric tail
            Do While (idx > 0)
                ' Scans leftward and overwrites on every numeric tail, so the longest one wins.
                ' For "App7", idx 4 gives "7", so appName is "App" and appVersion is 7; "p7" is
                ' not numeric and leaves them unchanged.
                Dim verText As String = progNameVer.Substring(idx - 1)

                If IsNumeric(verText) Then
                    ' The text in front is the app name
                    appName = Left(progNameVer, idx - 1)
                    ' Convert the numeric string to a version 
                    appVersion = CDbl(verText)
                End If

                idx = idx - 1
            Loop
        Else
            ' Invalid approach. This is only called from our dll.
            appName = Nothing
            appVersion = -1
        End If

        ' Date (you can probably assume this won't change either)
        If infoTokens.Count >= 2 Then
            ' CDate throws if the second token is not a valid date.
            buildDate = CDate(infoTokens(1))
        Else
            ' We mark this as invalid
            buildDate = Nothing
        End If

        ' This is where the preferences are stored that the database developer
        ' can modify. It's sequence of name/value pairs, of the form:
        '    "(log=true, loadexpire=365, test, test2 = value1)"
        ' Note that due to restrictions on stuff in the registry it might be 
        ' a good idea to xml encode this. 
        '
        opts = New Hashtable
        If infoTokens.Count >= 3 Then
            Dim optstr As String = infoTokens(2)

            ' Only the third space-separated token is read, and it must be wrapped in parentheses,
            ' so options are parsed only when they contain no spaces.
            If optstr.Length > 2 And Left(optstr, 1) = "(" And Right(optstr, 1) = ")" Then
                ' Strip the parens
                optstr = Mid(optstr, 2, Len(optstr) - 2)

                Dim toks() As String = optstr.Split(New Char() {","c})
                For Each tok As String In toks
                    tok = Trim(tok)

                    Dim eqi As Integer = tok.IndexOf("=")
                    Dim name As String, value As String
                    If eqi >= 0 Then
                        name = Trim(Left(tok, eqi))
                        ' eqi is 0-based and Mid is 1-based, so eqi + 2 starts just after the "=":
                        ' for "test2=value1", eqi is 5 and Mid(tok, 7) gives "value1".
                        value = Trim(Mid(tok, eqi + 2))
                    Else
                        name = tok
                        value = Nothing
                    End If
                    ' Hashtable.Add throws on a repeated option name, and its keys stay
                    ' case-sensitive despite Option Compare Text.
                    opts.Add(name, value)
                Next tok
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when a proxy was configured from the options, and False when the existing
    ''' default proxy only gets the current user's credentials.
    ''' </summary>
    Public Function SetProxyServer(ByRef opts As Hashtable, ByVal useSSL As Boolean)
        '================================================================
        ' SET PROXY SERVER INFO
        '================================================================
        If opts.Item("proxyserver") IsNot Nothing Then
            Dim proxyUser As String = opts.Item("proxyuser")
            Dim proxyPwd As String = opts.Item("proxypwd")
            Dim proxyAddr As String
            Dim proxyPort As Integer
            Dim proxyMethod As String
            If Not useSSL Or opts.Item("proxyserverssl") Is Nothing Then
                proxyMethod = "http"
                proxyPort = 80
                proxyAddr = opts.Item("proxyserver")
            Else
                proxyMethod = "https"
                proxyPort = 443
                proxyAddr = opts.Item("proxyserverssl")
            End If

            ' A bare host gets the scheme's default port: "proxy" becomes "proxy:80" for http.
            If Not proxyAddr.Contains(":") Then proxyAddr = proxyAddr & ":" & CStr(proxyPort)
            Dim cred As NetworkCredential = Nothing

            If proxyUser IsNot Nothing Then
                If Not proxyUser.Contains("\") Then
                    cred = New NetworkCredential(proxyUser, proxyPwd)
                Else
                    Dim slashIdx As Integer = proxyUser.IndexOf("\"c)
                    Dim proxyDomain As String = Left(proxyUser, slashIdx)
                    proxyUser = Mid(proxyUser, slashIdx + 2)
                    cred = New NetworkCredential(proxyUser, proxyPwd, proxyDomain)
                End If
            End If

            Dim webProxyAddr As String = proxyMethod + "://" & proxyAddr & "/"
            If cred IsNot Nothing Then
                ' This replaces the process-wide default proxy, so it affects every later
                ' WebRequest, including FetchUrl's.
                WebRequest.DefaultWebProxy = New WebProxy(webProxyAddr, False, Nothing, cred)
            Else
                ' In theory you could do the following:
                '   WebRequest.DefaultWebProxy.Credentials = CredentialCache.DefaultCredentials
                ' but only if opts.Item("proxyserver") is Nothing, since otherwise we've already set
                ' WebRequest.DefaultWebProxy
                WebRequest.DefaultWebProxy = New WebProxy(webProxyAddr, False, Nothing, CredentialCache.DefaultCredentials)
            End If
            ' Do this if WebRequest.DefaultWebProxy isn't defined (ideally would be)
        Else
            ' Here the existing default proxy is kept and only its credentials are set.
            WebRequest.DefaultWebProxy.Credentials = CredentialCache.DefaultCredentials
            Return False
        End If

        Return True
    End Function


    Public Sub SetPreferences(prefs As String) Implements IDatabaseManager.SetPreferences
        ' Preferences are semicolon-separated name:value pairs; InStr is 1-based, so "ApiKey: k1"
        ' gives colonidx 7, the name "ApiKey" and the value "k1".
        Dim tokens As String() = prefs.Split(";"c)

        For Each tok As String In tokens
            tok = Trim(tok)
            Dim colonidx As Integer = InStr(tok, ":")
            Dim name As String, value As String
            If colonidx > 0 Then
                name = Trim(Left(tok, colonidx - 1))
                value = Trim(Mid(tok, colonidx + 1))
            Else
                name = tok
                value = Nothing
            End If

            ' Case-insensitive under Option Compare Text; a later ApiKey entry overwrites an
            ' earlier one, and a bare "ApiKey" sets the key to Nothing.
            If name = "ApiKey" Then
                defaultApiKey = value
            End If
        Next tok


    End Sub

    Public Function ConfigurePreferences(server As String, username As String, password As String, ByRef prefs As String) As Boolean Implements IDatabaseManager.ConfigurePreferences
        ' Stubbed out for now.
        Return False
    End Function

    Public Function GetDatabaseIds(server As String, username As String, password As String) As Object Implements IDatabaseManager.GetDatabaseIds
        Throw New NotImplementedException()
    End Function

    Public Function OpenDb(databaseId As String, oc_mode As OpenCreateMode, rw_mode As ReadWriteMode, server As String, username As String, password As String) As IDatabase Implements IDatabaseManager.OpenDb
        ' Every call creates a new session with its own parser and cache; the ids and modes are
        ' ignored.
        Return New WHOServerDb(Me, server)
    End Function

    Public Function DeleteDb(databaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.DeleteDb
        Return False
    End Function

    Public Function RenameDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.RenameDb
        Return False
    End Function

    Public Function CopyDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String, overwrite As Boolean) As Boolean Implements IDatabaseManager.CopyDb
        Return False
    End Function

    Public Function ProposeName(ByRef objectId As String, destFormat As DbFormat, destFreqInfo As String) As Boolean Implements IDatabaseManager.ProposeName
        Return False
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements IDatabaseManager.AdjustSearchNamePattern
        ' Do nothing
    End Sub

    ''' <summary>
    ''' Returns the value most recently stored by SetPreferences, or Nothing if no ApiKey was given.
    ''' </summary>
    Function GetApiKey()
        Return defaultApiKey
    End Function
End Class
