''' <summary>
''' An enum backed by UInteger, with consecutive values 1 through 5.
''' </summary>
Public Enum MG As UInteger

    A = 1
    B = 2
    C = 3
    D = 4
    E = 5

End Enum
