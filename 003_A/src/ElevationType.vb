''' <summary>
''' No member equals 0, so an ElevationType left at its default holds an unnamed value.
''' </summary>
Public Enum ElevationType

    A = &H1
    B = 2
    C = 3

End Enum
