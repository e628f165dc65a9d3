''' <summary>
''' A plain enum with values 0 through 3 for A through D.
''' </summary>
Public Enum NK

    A = 0
    B = 1
    C = 2
    D = 3

End Enum
