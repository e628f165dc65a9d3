''' <summary>
''' A is 0, meaning no bits are set, and B, C and D are single bits.
''' </summary>
<Flags()> Public Enum LG

    A = 0
    B = 2
    C = 4
    D = 8

End Enum
