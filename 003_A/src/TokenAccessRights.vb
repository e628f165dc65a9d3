Public Enum TokenAccessRights

    Duplicate = 2
    Query = 8
    AdjustDefault = 128
    AdjustGroups = &H40
    AssignPrimary = 1
    Impersonate = 4
    QuerySource = &H10
    AdjustPrivileges = &H20
    AdjustSessionId = 256

    ''' <summary>
    ''' AllAccess is &amp;HF0000 Or &amp;H1FF, where &amp;H1FF (511) is the sum of every other member.
    ''' </summary>
    AllAccess = &HF01FF

End Enum
