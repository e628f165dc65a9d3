''' <summary>
''' A Flags enum of six single bits, &amp;H1 through &amp;H20, that combine freely.
''' </summary>
<Flags()> Public Enum II

    A = &H1
    B = &H2
    C = &H4
    D = &H8
    E = &H10
    F = &H20

End Enum
