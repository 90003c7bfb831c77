Imports System.Runtime.InteropServices

Namespace EViewsAllatia
''' <summary>
''' The host creates a manager by its ProgId, asks for its attributes and preferences, and opens
''' databases through it.
''' </summary>
<ComVisible(True)> _
Public Interface IDatabaseManager
    Sub AdjustSearchNamePattern(ByRef objectIdPattern As String)
    Sub Close()
    ''' <summary>
    ''' prefs is output only. DBnomicsDbMgr returns False without assigning it.
    ''' </summary>
    Function ConfigurePreferences(server As String, username As String, password As String, <Out()> ByRef prefs As String) As Boolean
    Function CopyDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String, overwrite As Boolean) As Boolean
    Function DeleteDb(databaseId As String, server As String, username As String, password As String) As Boolean
    ''' <summary>
    ''' DBnomicsDbMgr splits clientInfo into name and version, build date and options. It returns a
    ''' comma-separated attribute string as this Object.
    ''' </summary>
    Function GetAttributes(clientInfo As String) As Object
    Function GetDatabaseIds(server As String, username As String, password As String) As Object
    ''' <summary>
    ''' DBnomicsDbMgr replaces an empty server with its default URL before opening the database.
    ''' </summary>
    Function OpenDb(databaseId As String, oc_mode As OpenCreateMode, rw_mode As ReadWriteMode, server As String, username As String, password As String) As IDatabase
    ''' <summary>
    ''' objectId is ByRef, so the manager can hand back a changed name.
    ''' </summary>
    Function ProposeName(ByRef objectId As String, destFormat As DbFormat, destFreqInfo As String) As Boolean
    Function RenameDb(srcDatabaseId As String, destDatabaseId As String, server As String, username As String, password As String) As Boolean
    Sub SetPreferences(prefs As String)
End Interface
End Namespace
