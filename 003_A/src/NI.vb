''' <summary>
''' A Flags enum of three single bits, so setting all of them gives 7.
''' </summary>
<Flags()> Public Enum NI

    A = 1
    B = 2

    C = 4

End Enum
