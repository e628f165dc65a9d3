<Flags()> Public Enum PrivilegeAttributes

    A = 1
    B = 2

    C = 4

    ''' <summary>
    ''' In VB, &amp;H80000000 is the Integer -2147483648, so D is the sign bit.
    ''' </summary>
    D = &H80000000

End Enum
