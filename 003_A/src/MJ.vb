''' <summary>
''' C is 3, which is A Or B, and D is 15, which covers the four low bits.
''' </summary>
<Flags()> Public Enum MJ

    A = 1

    B = 2

    C = 3

    D = 15

    E = 16
    F = &H20
    G = &H40
    H = &H80
    I = 256
    J = 512

End Enum
