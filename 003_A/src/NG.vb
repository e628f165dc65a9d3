''' <summary>
''' The values jump from 2 to 5, so 3 and 4 have no name.
''' </summary>
Public Enum NG

    A = 0
    B = 1
    C = 2

    D = 5
    E = 6

End Enum
