''' <summary>
''' C and E are both 0, and B and D are negative.
''' </summary>
Public Enum SpecialWindowHandle

    A = 1
    B = -2
    C = 0
    D = -1
    E = 0

End Enum
