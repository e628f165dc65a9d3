''' <summary>
''' The window-position flags of a WINDOWPOS (SWP_*); each is a single bit.
''' </summary>
<Flags()> Public Enum SetWindowPosFlags

    NoSize = &H1

End Enum
