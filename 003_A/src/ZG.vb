''' <summary>
''' The FOF_* flags of a JO. Based on UShort, the 16-bit field the structure holds.
''' </summary>
<Flags()> Public Enum ZG As UShort

    A = &H1

End Enum
