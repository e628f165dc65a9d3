''' <summary>
''' Has no Flags attribute, though each member is a single bit.
''' </summary>
Public Enum KG

    A = &H20
    B = &H4000
    C = &H10000000
    D = &H40000000

End Enum
