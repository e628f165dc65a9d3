''' <summary>
''' Negative and non-negative members share this type, so a check for value &gt;= 0 would reject
''' ExStyle through WndProc.
''' </summary>
Public Enum WindowLongIndex

    ExStyle = -20
    HInstance = -6
    HwndParent = -8
    Id = -12
    Style = -16
    UserData = -21
    WndProc = -4

    DlgProc = 4
    MsgResult = 0
    User = 8

End Enum
