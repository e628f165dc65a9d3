''' <summary>
''' Three consecutive values, 0, 1 and 2, written in hex.
''' </summary>
Public Enum NH

    A = &H0
    B = &H1
    C = &H2

End Enum
