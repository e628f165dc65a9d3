''' <summary>
''' A plain enum whose members A through D hold the values 0 through 3.
''' </summary>
Public Enum JI

    A = 0
    B = 1
    C = 2
    D = 3

End Enum
