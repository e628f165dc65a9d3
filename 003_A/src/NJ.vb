''' <summary>
''' A is 0, and B through H are single bits from 32 up to 2048.
''' </summary>
<Flags()> Public Enum NJ

    A = 0
    B = 32
    C = 64
    D = 128
    E = 256
    F = 512
    G = 1024
    H = 2048

End Enum
