<Flags()> Public Enum ShellItemAttributes

    CanCopy = &H1
    CanMove = &H2

    CanLink = &H4

    Storage = &H8
    CanRename = &H10
    CanDelete = &H20
    HasPropSheet = &H40

    DropTarget = &H100

    CapabilityMask = &H177

    Encrypted = &H2000
    IsSlow = &H4000
    Ghosted = &H8000
    Link = &H10000
    Share = &H20000
    [ReadOnly] = &H40000
    Hidden = &H80000

    ''' <summary>
    ''' DisplayAttrMask is &amp;HFC000, which equals IsSlow Or Ghosted Or Link Or Share Or ReadOnly
    ''' Or Hidden.
    ''' </summary>
    DisplayAttrMask = &HFC000

    FileSysAncestor = &H10000000
    Folder = &H20000000
    FileSystem = &H40000000

    HasSubfolder = &H80000000
    ContentsMask = &H80000000

    Validate = &H1000000
    Removable = &H2000000
    Compressed = &H4000000
    Browsable = &H8000000

    NonEnumerated = &H100000
    NewContent = &H200000
    CanMoniker = &H400000
    HasStorage = &H400000
    Stream = &H400000
    StorageAncestor = &H800000

    ''' <summary>
    ''' StorageCapMask is &amp;H70C50008, which equals FileSysAncestor Or Folder Or FileSystem Or
    ''' StorageAncestor Or CanMoniker Or Link Or ReadOnly Or Storage.
    ''' </summary>
    StorageCapMask = &H70C50008

End Enum
