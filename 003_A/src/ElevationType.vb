''' <summary>
''' No member equals 0, so an ElevationType left at its default holds an unnamed value.
''' </summary>
Public Enum ElevationType

    [Default] = &H1
    Full = 2
    Limited = 3

End Enum
