''' <summary>
''' Lacks the Flags attribute, and A, D, G, H and O all equal zero, so they cannot be told apart.
''' </summary>
Public Enum FileAttributeFlags

    A = &H0
    Archive = &H20
    System = &H4
    D = &H0
    Compressed = &H800
    ReparsePoint = &H400

    G = &H0
    H = &H0
    Encrypted = &H4000
    [ReadOnly] = 1
    Normal = &H80
    Temporary = &H100
    M = &H8
    Hidden = 2
    O = &H0
    Directory = &H10
    NotContentIndexed = &H2000
    Offline = &H1000
    Device = &H40

End Enum
