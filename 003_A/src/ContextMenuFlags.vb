<Flags()> Public Enum ContextMenuFlags

    A = &H0
    B = &H1
    C = &H2

    D = &H4
    E = &H8

    F = &H10
    G = &H20

    ''' <summary>
    ''' Any reference to H produces an Obsolete compiler warning, but the value &amp;H40 can still
    ''' appear inside combined flags.
    ''' </summary>
    <Obsolete()> H = &H40

    I = &H80
    J = &H100
    K = &H200

    ''' <summary>
    ''' L is &amp;HFFFF0000 (Integer -65536) and covers the high 16 bits, so And with L isolates
    ''' them.
    ''' </summary>
    L = &HFFFF0000

End Enum
