<Flags()> Public Enum ShellItemAttributes

    A = &H1
    B = &H2

    C = &H4

    D = &H8
    E = &H10
    F = &H20
    G = &H40

    H = &H100

    I = &H177

    J = &H2000
    K = &H4000
    L = &H8000
    M = &H10000
    N = &H20000
    O = &H40000
    P = &H80000

    ''' <summary>
    ''' Q is &amp;HFC000, which equals K Or L Or M Or N Or O Or P.
    ''' </summary>
    Q = &HFC000

    R = &H10000000
    S = &H20000000
    T = &H40000000

    U = &H80000000
    V = &H80000000

    W = &H1000000
    X = &H2000000
    Y = &H4000000
    Z = &H8000000

    AB = &H100000
    BB = &H200000
    CB = &H400000
    DB = &H400000
    EB = &H400000
    FB = &H800000

    ''' <summary>
    ''' GB is &amp;H70C50008, which equals R Or S Or T Or FB Or CB Or M Or O Or D.
    ''' </summary>
    GB = &H70C50008

End Enum
