' Exposes a COM-visible database manager that the host uses to describe, configure and open the
' NOAA source. GetAttributes parses the host's client string, applies any proxy options to the
' process-wide default web proxy, and returns a fixed descriptor. ConfigurePreferences collects an
' API key through a dialog and returns it as an "ApiKey:<key>" string, which SetPreferences parses
' back into the same NOAAPrefs object. OpenDb refuses to open until that key is set, then returns
' a NOAADatabase that shares those preferences.
Imports System.Runtime.InteropServices
Imports System.Net

<ProgId("ZallaTor.DatabaseManager"), ClassInterface(ClassInterfaceType.None), ComVisible(True)>
Public Class NOAADatabaseMgr
	Implements EViewsAllatia.IDatabaseManager


	Public Const DEFAULT_SERVER_URL As String = "https://www.ncdc.noaa.gov/cdo-web/api/v2"

	Public Const myProgId As String = "ZallaTor.DatabaseManager"

	''' <summary>
	''' There is one preference object per manager, and OpenDb passes this same instance to every
	''' database it creates.
	''' </summary>
	Public mPrefs As New NOAAPrefs()

	Public Class NOAAPrefs
		Public ServerURL As String = DEFAULT_SERVER_URL
		Public APIKey As String = ""
		Public LastDatasetID As String = ""
	End Class

	Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements EViewsAllatia.IDatabaseManager.AdjustSearchNamePattern

	End Sub

	Sub Close() Implements EViewsAllatia.IDatabaseManager.Close

	End Sub

	''' <summary>
	''' The server argument overwrites ServerURL even if the dialog is cancelled. Only OK updates
	''' the key and fills prefs; a cancel returns False and leaves prefs as it was.
	''' </summary>
	Function ConfigurePreferences(server As String, username As String, password As String, ByRef prefs As String) As Boolean Implements EViewsAllatia.IDatabaseManager.ConfigurePreferences
		mPrefs.ServerURL = server
		Using f As New frmPreferences()
		f.ApiKeyTextBox.Text = mPrefs.APIKey
		If f.ShowDialog() = DialogResult.OK Then
			mPrefs.APIKey = f.ApiKeyTextBox.Text
			' SetPreferences parses this format back; note that the key is trimmed here but stored
			' untrimmed in mPrefs.
			prefs = "ApiKey:" & Trim(mPrefs.APIKey)
		Else
			Return False
		End If
		End Using
		Return True
	End Function
	Function GetAPIKey() As String
		Return mPrefs.APIKey
	End Function

	Function CopyDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String, overwrite As Boolean) As Boolean Implements EViewsAllatia.IDatabaseManager.CopyDb
		Return False
	End Function

	Function DeleteDb(databaseId As String, server As String, username As String, password As String) As Boolean Implements EViewsAllatia.IDatabaseManager.DeleteDb
		Return False
	End Function

	Function GetAttributes(clientInfo As String) As Object Implements EViewsAllatia.IDatabaseManager.GetAttributes
		Dim appName As String = Nothing
		Dim appVersion As Double
		Dim buildDate As Date
		Dim opts As Hashtable = Nothing
		ParseClientInfo(appName, appVersion, buildDate, opts, clientInfo)

		Const dbName = "NOAA"
		Const dbDescription = "National Oceanic And Atmospheric Administration"

		' Because useSSL is False here, only the proxyserver option can take effect, never
		' proxyserverssl.
		SetProxyServer(opts, False)

		Const dbServer = DEFAULT_SERVER_URL

		' Returns a fixed comma-separated list of name=value entries and bare flags; nothing in it
		' depends on clientInfo.
		Return "name=" & dbName & ", description=" & dbDescription & ", type=NOAA, login=server, server=" & dbServer & ",dbid=NOAA,nocreate, features=0x80000000, sig=3398HEHCX1CXXDUYT0TJT3TK3, readonly, dbids, search=browser, dotnet=46,minver=100"
	End Function

	Shared Sub ParseClientInfo(ByRef appName As String, ByRef appVersion As Double, ByRef buildDate As Date, ByRef opts As Hashtable, clientInfo As String)

		' clientInfo is split on spaces into name plus version, build date and a parenthesised
		' option list. The option list therefore must contain no spaces, or it will not arrive
		' whole in parts(2) and will be skipped.
		Dim parts() As String = clientInfo.Split(" ")
		If parts.Count >= 1 Then
			Dim p0 As String = parts(0)
			Dim charCount As Integer = Len(p0)
			appVersion = -1
			' Tests every suffix from shortest to longest and keeps the last numeric one, so the
			' longest numeric tail wins. For App12, the suffix 2 gives App1 and 2, then 12 gives
			' App and 12, and p12 is not numeric, leaving App and 12. With no numeric suffix,
			' appName is not assigned and appVersion stays -1.
			While charCount > 0
				Dim veinfo As String = p0.Substring(charCount - 1)
				If IsNumeric(veinfo) Then
					appName = Left(p0, charCount - 1)
					appVersion = CDbl(veinfo)
				End If
				charCount -= 1
			End While
		Else
			appName = Nothing
			appVersion = -1
		End If

		If parts.Count >= 2 Then
			' CDate throws if the second word cannot be read as a date.
			buildDate = CDate(parts(1))
		Else
			buildDate = Nothing
		End If

		opts = New Hashtable
		If parts.Count >= 3 Then
			Dim p2 As String = parts(2)
			' Only a value wrapped in parentheses and longer than two characters is parsed; the
			' parentheses are stripped before splitting on commas.
			If p2.Length > 2 And Left(p2, 1) = "(" And Right(p2, 1) = ")" Then
				p2 = Mid(p2, 2, Len(p2) - 2)

				Dim bits() As String = p2.Split(",")
				For Each s As String In bits
					s = Trim(s)
					Dim pos As Integer = s.IndexOf("=")
					Dim tag As String, val As String
					If pos >= 0 Then
						tag = Trim(Left(s, pos))
						' IndexOf is zero-based and Mid is one-based, hence pos + 2. In
						' proxyuser=jo, pos is 9 and Mid starts at character 11, which is the j.
						val = Trim(Mid(s, pos + 2))
					Else
						tag = s
						val = Nothing
					End If
					' A tag without = maps to Nothing, and a repeated tag makes Hashtable.Add
					' throw.
					opts.Add(tag, val)
				Next
			End If
		End If
	End Sub


	''' <summary>
	''' Replaces WebRequest.DefaultWebProxy, which affects every later request in the process that
	''' relies on the default proxy.
	''' </summary>
	Public Function SetProxyServer(ByRef opts As Hashtable, useSSL As Boolean) As Object
		If opts("proxyserver") IsNot Nothing Then
			Dim u As String = opts("proxyuser")
			Dim p As String = opts("proxypwd")
			Dim server As String
			Dim prot As String
			Dim defaultport As Integer
			' Uses plain http on port 80 with proxyserver, unless SSL is requested and
			' proxyserverssl is given, in which case it uses https on port 443.
			If Not useSSL Or opts("proxyserverssl") Is Nothing Then
				prot = "http"
				defaultport = 80
				server = opts("proxyserver")
			Else
				prot = "https"
				defaultport = 443
				server = opts("proxyserverssl")
			End If

			If Not server.Contains(":") Then
				' Any colon counts as a port being present; for example, proxy.local becomes
				' proxy.local:80.
				server &= ":" & defaultport
			End If

			Dim cr As NetworkCredential = Nothing
			If u IsNot Nothing Then
				If Not u.Contains("\") Then
					cr = New NetworkCredential(u, p)
				Else
					' A domain-qualified user is split at the first backslash. For corp\jo, i is
					' 4, so the domain is corp, and Mid from position 6 gives jo.
					Dim i As Integer = u.IndexOf("\"c)
					Dim dom As String = Left(u, i)
					u = Mid(u, i + 2)
					cr = New NetworkCredential(u, p, dom)
				End If
			End If

			Dim proxyStr As String = prot & "://" & server & "/"
			If Not cr Is Nothing Then
				WebRequest.DefaultWebProxy = New WebProxy(proxyStr, False, Nothing, cr)
			Else
				' With no user given, the proxy authenticates with the current process
				' credentials.
				WebRequest.DefaultWebProxy = New WebProxy(proxyStr, False, Nothing, CredentialCache.DefaultCredentials)
			End If
			Return True
		Else
			' With no proxy option, the existing default proxy is kept and only its credentials
			' are set to the process defaults.
			WebRequest.DefaultWebProxy.Credentials = CredentialCache.DefaultCredentials
			Return False
		End If
	End Function

	Function GetDatabaseIds(server As String, username As String, password As String) As Object Implements EViewsAllatia.IDatabaseManager.GetDatabaseIds
		' this is for returning versions, can be garbage
		Return Nothing
	End Function

	Function OpenDb(databaseId As String, oc_mode As EViewsAllatia.OpenCreateMode, rw_mode As EViewsAllatia.ReadWriteMode, server As String, username As String, password As String) As EViewsAllatia.IDatabase Implements EViewsAllatia.IDatabaseManager.OpenDb
		' databaseId is either:
		'	<id>:<server>:<prefs>
		'	<id>::<prefs>
		'	<id>

		'  server: we accept any server (mirrors), or no server.

		' prefs
		If clsUtil.myCStr(server).Length > 0 Then
			mPrefs.ServerURL = server
		End If

		' Acts as an If, because the body throws on the first pass. Opening fails with a
		' COMException until an API key has been set by ConfigurePreferences or SetPreferences.
		While Len(mPrefs.APIKey) = 0
			Throw New System.Runtime.InteropServices.COMException("", -2147219380)
		End While

		' The database receives this manager and the same mPrefs instance, so both see later
		' preference changes.
		Return New NOAADatabase(Me, mPrefs)

	End Function

	Function ProposeName(ByRef objectId As String, destFormat As EViewsAllatia.DbFormat, destFreqInfo As String) As Boolean Implements EViewsAllatia.IDatabaseManager.ProposeName
		Return False
	End Function

	Function RenameDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String) As Boolean Implements EViewsAllatia.IDatabaseManager.RenameDb
		Return False
	End Function

	Sub SetPreferences(prefs As String) Implements EViewsAllatia.IDatabaseManager.SetPreferences
		' prefs is a semicolon-separated list of tag:value entries. InStr is one-based, so for
		' "ApiKey: abc" the colon is at position 7, the tag is the first six characters, and the
		' trimmed value is abc.
		Dim parts() As String = prefs.Split(";"c)
		For Each e As String In parts
			e = Trim(e)
			Dim pos As Integer = InStr(e, ":")
			Dim tag As String, val As String
			If pos > 0 Then
				tag = Trim(Left(e, pos - 1))
				val = Trim(Mid(e, pos + 1))
			Else
				tag = e
				val = Nothing
			End If
			' Tags are compared case-insensitively and only apikey is used; other tags are
			' ignored. A value containing more colons keeps everything after the first one.
			Select Case LCase(clsUtil.myCStr(tag)).Trim
				Case "apikey"
					mPrefs.APIKey = clsUtil.myCStr(val)
			End Select
		Next
	End Sub

End Class
