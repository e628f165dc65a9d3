''' <summary>
''' G (&amp;HFF) fills the low byte. H (&amp;H1000) and I (&amp;H2000) lie above it, so And &amp;HFF
''' drops them.
''' </summary>
Public Enum LJ

    A = 0
    B = 1
    C = 2
    D = 3
    E = 5
    F = 6
    G = &HFF
    H = &H1000
    I = &H2000

End Enum
