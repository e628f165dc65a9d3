''' <summary>
''' The window messages an owner-drawn context menu forwards to IContextMenu3 and IContextMenu2
''' (WM_DRAWITEM, WM_MEASUREITEM, WM_INITMENUPOPUP, WM_MENUCHAR).
''' </summary>
Public Enum WindowMessage As UInteger

    DrawItem = &H2B

End Enum
