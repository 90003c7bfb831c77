Imports System.Runtime.InteropServices
Imports EViewsAllatia

''' <summary>
''' COM entry point that the host creates by ProgId. It holds the API key from the preferences and
''' opens a ServerDatabase with it.
''' </summary>
<ProgId("AllatiaFred.ServerDatabaseManager")>
<ClassInterface(ClassInterfaceType.None)>
<ComVisible(True)>
Public Class ServerDatabaseManager
    Implements IDatabaseManager

    Public Const myProgId = "AllatiaFred.ServerDatabaseManager"

    ''' <summary>
    ''' Used when the host passes no server. ServerDatabase puts "https://" in front of it.
    ''' </summary>
    Private defaultServerUrl As String = "api.stlouisfed.org/fred"
    Private defaultApiKey As String = Nothing

    Public Sub Close() Implements IDatabaseManager.Close
    End Sub

    Public Function GetAttributes(ByVal clientInfo As String) As Object Implements IDatabaseManager.GetAttributes
        Return "name=FRED, description=FRED economic data, type=FRED, " &
            "login=server, server=" & defaultServerUrl & ", " &
            "dbid=FRED, nocreate, copyright, readonly, search=attr|browser, searchattr=name|description, dotnet=46"
    End Function

    ''' <summary>
    ''' Expects "name:value;name:value". Only ApiKey is used; a later ApiKey entry overrides an
    ''' earlier one.
    ''' </summary>
    Public Sub SetPreferences(ByVal prefs As String) Implements IDatabaseManager.SetPreferences
        For Each opt As String In prefs.Split(";"c)
            opt = Trim(opt)
            Dim ix = InStr(opt, ":")
            If ix > 0 AndAlso Trim(Left(opt, ix - 1)) = "ApiKey" Then
                defaultApiKey = Trim(Mid(opt, ix + 1))
            End If
        Next
    End Sub

    Public Function ConfigurePreferences(ByVal server As String, ByVal username As String, ByVal password As String, ByRef prefs As String) As Boolean Implements IDatabaseManager.ConfigurePreferences
        Using dialog As New ServerPreferencesDialog()
        dialog.ApiKeyTextBox.Text = defaultApiKey
        If dialog.ShowDialog() = DialogResult.OK Then
            defaultApiKey = Trim(dialog.ApiKeyTextBox.Text)
            prefs = "ApiKey:" & defaultApiKey
            Return True
        Else
            Return False
        End If
        End Using
    End Function

    ''' <summary>
    ''' The key goes in the user argument, where ServerDatabase reads it. No key is required to
    ''' open: the server refuses the first request without one.
    ''' </summary>
    Public Function OpenDb(ByVal databaseId As String, ByVal oc_mode As OpenCreateMode, ByVal rw_mode As ReadWriteMode, ByVal server As String, ByVal username As String, ByVal password As String) As IDatabase Implements IDatabaseManager.OpenDb
        If Len(server) = 0 Then server = defaultServerUrl
        Return New ServerDatabase(databaseId, server, defaultApiKey, password)
    End Function

    Public Function GetDatabaseIds(ByVal server As String, ByVal username As String, ByVal password As String) As Object Implements IDatabaseManager.GetDatabaseIds
        Return Nothing
    End Function

    Public Function RenameDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements IDatabaseManager.RenameDb
        Return False
    End Function

    Public Function CopyDb(ByVal srcDatabaseId As String, ByVal destDatabaseId As String, ByVal server As String, ByVal username As String, ByVal password As String, ByVal overwrite As Boolean) As Boolean Implements IDatabaseManager.CopyDb
        Return False
    End Function

    Public Function DeleteDb(ByVal databaseId As String, ByVal server As String, ByVal username As String, ByVal password As String) As Boolean Implements IDatabaseManager.DeleteDb
        Return False
    End Function

    Public Function ProposeName(ByRef objectId As String, ByVal destFormat As DbFormat, ByVal destFreqInfo As String) As Boolean Implements IDatabaseManager.ProposeName
        Return False
    End Function

    Public Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements IDatabaseManager.AdjustSearchNamePattern
    End Sub
End Class
