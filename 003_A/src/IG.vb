''' <summary>
''' A Flags enum in which many values repeat: D, G, K and IC are 2; F, AC, JC and LC are 1; H, I, U
''' and FC are 8. ToString therefore cannot tell these members apart.
''' </summary>
<Flags()> Public Enum IG

    A = &H0
    B = 1024
    C = 512
    D = 2
    E = 3
    F = 1
    G = 2
    H = 8
    I = 8
    J = 256
    K = 2

    L = &H11
    M = 5
    N = 64
    O = &H20
    P = &H82
    Q = &H8E
    R = &H83
    S = &H81
    T = &H100
    U = &H8
    V = &H10
    W = &H20
    X = 14
    Y = &H4000
    Z = &H10000

    AB = 768
    ''' <summary>
    ''' BB is 1023, every bit from 1 through 512, so And BB keeps the ten low bits.
    ''' </summary>
    BB = 1023
    CB = &HF
    DB = &H80
    EB = 64

    FB = 19
    GB = &H2000
    HB = &H10
    IB = &H11
    JB = 3
    KB = 22

    LB = &H80000
    MB = &H800
    NB = 2048
    OB = &H800000
    PB = 4096
    QB = &H200000
    RB = &H100000
    SB = &H1000000
    TB = 0
    UB = 7
    VB = &H80
    WB = 9
    XB = 10
    YB = &H200
    ZB = &H2FF
    AC = 1
    BC = 11
    CC = &H20000
    DC = 1024

    EC = &H10
    FC = 8
    GC = &H400000
    HC = 4
    IC = 2
    JC = 1
    KC = 4
    LC = 1
    MC = 6
    NC = 20
    OC = &H40000
    PC = 13
    QC = 128
    RC = 12
    SC = &H8000

End Enum
