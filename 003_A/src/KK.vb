''' <summary>
''' No member equals 0, so a KK left at its default holds an unnamed value.
''' </summary>
Public Enum KK

    A = &H1
    B = 2
    C = 3

End Enum
