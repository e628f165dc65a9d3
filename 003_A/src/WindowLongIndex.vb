''' <summary>
''' Negative and non-negative members share this type, so a check for value &gt;= 0 would reject A
''' through G.
''' </summary>
Public Enum WindowLongIndex

    A = -20
    B = -6
    C = -8
    D = -12
    E = -16
    F = -21
    G = -4

    H = 4
    I = 0
    J = 8

End Enum
