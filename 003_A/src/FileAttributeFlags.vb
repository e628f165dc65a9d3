''' <summary>
''' A, D, G, H and O are all 0, so they compare equal and ToString may return any of them.
''' </summary>
Public Enum FileAttributeFlags

    A = &H0
    B = &H20
    C = &H4
    D = &H0
    E = &H800
    F = &H400

    G = &H0
    H = &H0
    I = &H4000
    J = 1
    K = &H80
    L = &H100
    M = &H8
    N = 2
    O = &H0
    P = &H10
    Q = &H2000
    R = &H1000
    S = &H40

End Enum
