''' <summary>
''' The FOF_* flags of a SHFILEOPSTRUCT. Based on UShort, the 16-bit field the structure holds.
''' </summary>
<Flags()> Public Enum FileOperationFlags As UShort

    MultiDestFiles = &H1

End Enum
