''' <summary>
''' The window messages an owner-drawn context menu forwards to HL and GL (WM_DRAWITEM,
''' WM_MEASUREITEM, WM_INITMENUPOPUP, WM_MENUCHAR).
''' </summary>
Public Enum YK As UInteger

    A = &H2B

End Enum
