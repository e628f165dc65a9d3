''' <summary>
''' The PlaySound flags (SND_*). A (0) plays synchronously; J is ALIAS Or &amp;H100000.
''' </summary>
<Flags()> Public Enum QI

    A = &H0
    B = &H1
    C = &H2
    D = &H4
    E = &H8
    F = &H10
    G = &H40
    H = &H80
    I = &H10000
    J = &H110000
    K = &H20000
    L = &H40004
    M = &H2000

End Enum
