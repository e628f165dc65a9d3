''' <summary>
''' The file operation of a SHFILEOPSTRUCT (FO_MOVE, FO_COPY, FO_DELETE, FO_RENAME).
''' </summary>
Public Enum FileOperation As UInteger

    Move = 1

End Enum
