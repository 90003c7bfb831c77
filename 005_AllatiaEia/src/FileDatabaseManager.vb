' Registers the bulk-file format with the host through COM under a fixed ProgId and opens files of
' that format. GetAttributes checks the client before it describes the format. OpenDb turns a file
' path into a FileDatabase. ProposeName rewrites series ids for workfile and database
' destinations, and the other management members do nothing.
Imports EViewsAllatia

<Runtime.InteropServices.ProgId(FileDatabaseManager.myProgId)> <Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> <Runtime.InteropServices.ComVisible(True)>
Public Class FileDatabaseManager
    Implements IDatabaseManager

    Public Const myProgId As String = "AllatiaEia.FileDatabaseManager"

    Sub Close() Implements IDatabaseManager.Close
    End Sub

    Function GetAttributes(ByVal clientInfo As String) As Object Implements IDatabaseManager.GetAttributes
        Dim clientType As String
        Dim clientProgramVersion As Double
        Dim clientDbProtocolVersion As Date
        Dim clientPrefs As Collections.Hashtable
        ' Fills the four locals from the clientInfo text through ByRef arguments; the checks below
        ' read three of them.
        ServerDatabaseManager.ParseClientInfo(clientType, clientProgramVersion, clientDbProtocolVersion, clientPrefs, clientInfo)
        ' Or evaluates both sides; a different client type or a program version below 8 shows a
        ' message and aborts with a COMException.
        If (clientType <> "EViews") Or (clientProgramVersion < 8) Then
            MsgBox("The EIA Database Extension requires version 8.1 of EViews.", MsgBoxStyle.Information)
            Throw New Runtime.InteropServices.COMException("Unable to initialize the EIA Database Extension", -2147219389)
        End If
        ' A client whose protocol date falls before the fixed cutoff is refused in the same way.
        If clientDbProtocolVersion < CDate("2014-09-15") Then
            MsgBox("The EIA Database Extension requires a newer build of EViews. Please use Help/EViews Update from your EViews menus to update to the latest build.", MsgBoxStyle.Information)
            Throw New Runtime.InteropServices.COMException("Unable to initialize the EIA Database Extension", -2147219389)
        End If

        ' Comma-separated settings, some of them bare flags such as readonly, that give the
        ' format's file extensions eia or txt, all three search modes, and name as the search
        ' attribute.
        Return "name=EIA, description=EIA Bulk File - U.S. Energy Information Administration" _
            & ", type=eiabulk, nocreate, readonly, copyright" _
            & ", ext = EIA,extlist = eia|txt,search=all|attr|browser, searchattr=name,dotnet=46"
    End Function

    ' open an existing EIA database
    Function OpenDb(databaseId As String, oc_mode As OpenCreateMode, rw_mode As ReadWriteMode, server As String, username As String, password As String) As IDatabase Implements IDatabaseManager.OpenDb
        ' databaseId is the path to the file

        If Not IO.File.Exists(databaseId) Then
            ' Checking first gives a FileNotFoundException that names the path, instead of leaving
            ' the failure to the FileDatabase constructor.
            Throw New IO.FileNotFoundException("Invalid file path: " & databaseId)
        End If

        ' The open modes, server and credentials are not used; each open builds a new
        ' FileDatabase, which scans the whole file.
        Return New FileDatabase(databaseId)
    End Function

    Function ConfigurePreferences(server As String, username As String, password As String, ByRef prefs As String) As Boolean Implements IDatabaseManager.ConfigurePreferences
        ' no-op
        Return False
    End Function

    Sub SetPreferences(prefs As String) Implements IDatabaseManager.SetPreferences
        ' no-op
    End Sub

    Function GetDatabaseIds(server As String, username As String, password As String) As Object Implements IDatabaseManager.GetDatabaseIds
        ' no-op
        Return Nothing
    End Function

    Function RenameDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.RenameDb
        ' no-op
        Return False
    End Function

    Function CopyDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String, overwrite As Boolean) As Boolean Implements IDatabaseManager.CopyDb
        ' no-op
        Return False
    End Function

    Function DeleteDb(databaseId As String, server As String, username As String, password As String) As Boolean Implements IDatabaseManager.DeleteDb
        ' no-op
        Return False
    End Function

    Function ProposeName(ByRef objectId As String, destFormat As DbFormat, destFreqInfo As String) As Boolean Implements IDatabaseManager.ProposeName
        If (destFormat = DbFormat.EViewsWorkfile) Or (destFormat = DbFormat.EViewsDatabase) Then
            ' The first space-separated token of destFreqInfo is the frequency suffix to strip.
            Dim srcFreqs = Split(destFreqInfo, " ")
            Dim srcFreq = srcFreqs(0)
            ' Example: id AB.CD-EF.M with frequency M loses .M and becomes AB.CD-EF, and the
            ' replacements below turn that into AB_CD$EF.
            If objectId.EndsWith("." & srcFreq) Then
                objectId = Left(objectId, Len(objectId) - Len(srcFreq) - 1)
            End If
            objectId = objectId.Replace("."c, "_"c)
            objectId = objectId.Replace("-"c, "$"c)
            ' Both branches return False; only ids bound for workfile or database destinations are
            ' rewritten.
            Return False
        Else
            Return False
        End If
    End Function

    Sub AdjustSearchNamePattern(ByRef objectIdPattern As String) Implements IDatabaseManager.AdjustSearchNamePattern
        ' no-op
    End Sub


End Class
