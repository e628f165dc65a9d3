''' <summary>
''' C and E are both 0, and NoTopMost and TopMost are negative.
''' </summary>
Public Enum SpecialWindowHandle

    Bottom = 1
    NoTopMost = -2
    C = 0
    TopMost = -1
    E = 0

End Enum
