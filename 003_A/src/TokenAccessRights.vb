Public Enum TokenAccessRights

    A = 2
    B = 8
    C = 128
    D = &H40
    E = 1
    F = 4
    G = &H10
    H = &H20
    I = 256

    ''' <summary>
    ''' J is &amp;HF0000 Or &amp;H1FF, where &amp;H1FF (511) is the sum of every other member.
    ''' </summary>
    J = &HF01FF

End Enum
