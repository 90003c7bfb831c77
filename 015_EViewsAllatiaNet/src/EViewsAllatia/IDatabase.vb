Imports System.Runtime.InteropServices

Namespace EViewsAllatia
''' <summary>
''' An open database: the host searches it (by attributes or through a browser), walks the
''' selection with SearchNext and reads series with ReadObject(s).
''' </summary>
<ComVisible(True)> _
Public Interface IDatabase
    Sub BeginWrite(label As String)
    Sub Close()
    ''' <summary>
    ''' In Visual Basic, an implementing method must repeat this optional parameter with the same
    ''' default, as DBnomicsDb.CopyObject does.
    ''' </summary>
    Sub CopyObject(srcObjectId As String, ByRef destObjectId As String, Optional overwrite As Boolean = False)
    Sub DeleteObject(objectId As String)
    Function DoCommand(commandId As String, args As Object) As Object
    Sub EndWrite(reserved As Integer)
    Function GetAttributes() As Object
    Function GetCommandIds() As Object
    Sub ListObjectAttributes(ByRef attributeList As String, delim As String, ByRef scanForCustom As Boolean)
    ''' <summary>
    ''' The Out attribute marks attr, vals and ids as output for COM callers, so the implementer
    ''' must assign them. DBnomicsDb fills them from the reader's ReadSeries.
    ''' </summary>
    Sub ReadObject(objectId As String, destFreqInfo As String, <Out()> ByRef attr As Object, <Out()> ByRef vals As Object, <Out()> ByRef ids As Object)
    Sub ReadObjectAttributes(objectId As String, destFreqInfo As String, <Out()> ByRef attr As Object)
    Sub ReadObjects(objectIds As Object, destFreqInfo As Object, <Out()> ByRef attr As Object, <Out()> ByRef vals As Object, <Out()> ByRef ids As Object)
    Sub RenameObject(srcObjectId As String, destObjectId As String)
    Sub SearchAbort()
    Sub SearchByAttributes(searchExpression As String, attrNames As String)
    ''' <summary>
    ''' The returned Object is the browser the host shows. DBnomicsDb returns a BrowseControl here.
    ''' </summary>
    Function SearchByBrowser(browserArgs As Object, <Out()> ByRef attrNames As String) As Object
    ''' <summary>
    ''' This returns False when no selection is left. Otherwise it sets objectId and attr;
    ''' DBnomicsDb fills attr as a 5-by-2 name/value array.
    ''' </summary>
    Function SearchNext(<Out()> ByRef objectId As String, <Out()> ByRef attr As Object) As Boolean
    Sub SetAttributes(attr As Object)
    Sub WriteObject(ByRef objectId As String, attr As Object, vals As Object, ids As Object, overwriteMode As WriteType)
    ''' <summary>
    ''' errors is output only, while objectIds is plain ByRef, so the ids can be read in and changed
    ''' on return.
    ''' </summary>
    Sub WriteObjects(<Out()> ByRef errors As Object, ByRef objectIds As Object, attr As Object, vals As Object, ids As Object, overwriteMode As WriteType)
End Interface
End Namespace
