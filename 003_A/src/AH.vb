''' <summary>
''' The file operation of a JO (FO_MOVE, FO_COPY, FO_DELETE, FO_RENAME).
''' </summary>
Public Enum AH As UInteger

    A = 1
    B = 2
    C = 3
    D = 4

End Enum
