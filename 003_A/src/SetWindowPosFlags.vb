''' <summary>
''' The window-position flags of a WINDOWPOS (SWP_*); each is a single bit.
''' </summary>
<Flags()> Public Enum SetWindowPosFlags

    A = &H1

End Enum
