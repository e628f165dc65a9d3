''' <summary>
''' The file operation of a JO (FO_MOVE, FO_COPY, FO_DELETE, FO_RENAME).
''' </summary>
Public Enum AH As UInteger

    A = 1

End Enum
