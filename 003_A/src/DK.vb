''' <summary>
''' The window-position flags of a WINDOWPOS (SWP_*); each is a single bit.
''' </summary>
<Flags()> Public Enum DK

    A = &H1
    B = &H2
    C = &H4
    D = &H8
    E = &H10
    F = &H20
    G = &H40
    H = &H80
    I = &H100
    J = &H200
    K = &H400
    L = &H2000
    M = &H4000

End Enum
