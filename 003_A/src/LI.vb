''' <summary>
''' Has the Flags attribute, yet D is 3, the same value as B Or C.
''' </summary>
<Flags()> Public Enum LI

    A = 0
    B = 1
    C = 2
    D = 3
    E = 4

End Enum
