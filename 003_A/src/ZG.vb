''' <summary>
''' The FOF_* flags of a JO. Based on UShort, the 16-bit field the structure holds.
''' </summary>
<Flags()> Public Enum ZG As UShort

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
    L = &H800
    M = &H1000
    N = &H2000
    O = &H4000
    P = &H8000

End Enum
