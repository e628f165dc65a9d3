<Flags()> Public Enum ContextMenuFlags

    Normal = &H0
    DefaultOnly = &H1
    VerbsOnly = &H2

    Explore = &H4
    NoVerbs = &H8

    CanRename = &H10
    NoDefault = &H20

    ''' <summary>
    ''' Any reference to IncludeStatic produces an Obsolete compiler warning, but the value
    ''' &amp;H40 can still appear inside combined flags.
    ''' </summary>
    <Obsolete()> IncludeStatic = &H40

    ItemMenu = &H80
    ExtendedVerbs = &H100
    DisabledVerbs = &H200

    ''' <summary>
    ''' Reserved is &amp;HFFFF0000 (Integer -65536) and covers the high 16 bits, so And with
    ''' Reserved isolates them.
    ''' </summary>
    Reserved = &HFFFF0000

End Enum
