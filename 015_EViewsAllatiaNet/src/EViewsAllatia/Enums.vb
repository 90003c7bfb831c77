Namespace EViewsAllatia
Public Enum OpenCreateMode
    OC_OPEN
    OC_CREATE
    OC_OPENTMP
End Enum

Public Enum ReadWriteMode
    ''' <summary>
    ''' The brackets are needed because ReadOnly is a Visual Basic keyword.
    ''' </summary>
    [ReadOnly]
    ReadWrite
End Enum

Public Enum DbFormat
    EViewsWorkfile
    EViewsDatabase
    DbEViews3
    DbEViews5
    DbEViews7
End Enum

''' <summary>
''' This is the type of the overwriteMode argument of WriteObject and WriteObjects.
''' </summary>
Public Enum WriteType
    WriteOverwrite
    WriteMerge
End Enum
End Namespace
