''' <summary>
''' A Flags enum where A, &amp;H80000000, is the sign bit, so it is negative.
''' </summary>
<Flags()> Public Enum IK

    A = &H80000000
    B = &H1
    C = &H2
    D = &H10
    E = &H40000000

End Enum
