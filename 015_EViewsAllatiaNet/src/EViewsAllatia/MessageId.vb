' Numeric command codes for the browser, with a fixed COM GUID on the enum.
Imports System.Runtime.InteropServices

Namespace EViewsAllatia
<Guid("51BC508A-F2DB-4131-8206-9B3B5423EADF")> _
Public Enum MessageId
    [Exit]
    AddSelected
    CopySelected
    DragSelected
    ''' <summary>
    ''' Exit through DragSelected take 0 to 3, so codes 4 to 9 are skipped.
    ''' </summary>
    Activate = 10
    PreviewSelected = 11
    HideDbWin = 12
    RestoreDbWin = 13
    UserControlSize = 14
    ExportToWorkfile = 15
    DragSelectedAsLink = 16
End Enum
End Namespace
