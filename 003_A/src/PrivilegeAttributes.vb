<Flags()> Public Enum PrivilegeAttributes

    EnabledByDefault = 1
    Enabled = 2

    Removed = 4

    ''' <summary>
    ''' In VB, &amp;H80000000 is the Integer -2147483648, so UsedForAccess is the sign bit.
    ''' </summary>
    UsedForAccess = &H80000000

End Enum
