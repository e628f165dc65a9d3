''' <summary>
''' Every value is explicit, so the order of members does not matter. All members except
''' SetWindowTheme lie between 1025 and 1129, and some numbers are skipped, such as 1031-1032 and
''' 1117-1124.
''' </summary>
Public Enum ToolbarMessage

    ''' <summary>
    ''' A is 1025, which is 1024 plus 1. Every member before SetWindowTheme is 1024 plus an offset,
    ''' up to 1024 + 105 for GetPressedImageList.
    ''' </summary>
    A = 1025
    B = 1026
    C = 1027

    D = 1028
    E = 1029

    F = 1030

    ''' <summary>
    ''' 1031 and 1032 have no member, so F + 1 gives an unnamed value.
    ''' </summary>
    G = 1033
    H = 1034
    I = 1035
    J = 1036
    K = 1037
    L = 1038

    M = 1041
    N = 1042
    O = 1043
    P = 1044
    Q = 1045
    R = 1046
    S = 1047
    T = 1048
    U = 1049
    V = 1050
    ''' <summary>
    ''' W is 1100 and breaks the sequence; Z, OB and SC also break the ascending order.
    ''' </summary>
    W = 1100

    X = 1051
    Y = 1052
    Z = 1101
    AB = 1053
    BB = 1054

    CB = 1055
    DB = 1056
    EB = 1057
    ''' <summary>
    ''' 1058 has no member, and neither do 1062 and 1065 below.
    ''' </summary>
    FB = 1059
    GB = 1060
    HB = 1061
    IB = 1063
    JB = 1064
    KB = 1066
    LB = 1067
    MB = 1068
    NB = 1069
    OB = 1099

    PB = 1070
    QB = 1071
    RB = 1072
    SB = 1073
    TB = 1074
    UB = 1075
    VB = 1076
    WB = 1077

    XB = 1078
    YB = 1079
    ZB = 1080
    AC = 1081

    BC = 1082
    CC = 1083
    DC = 1084
    EC = 1085
    FC = 1086
    GC = 1087
    HC = 1088
    IC = 1089
    JC = 1090
    KC = 1091
    LC = 1092
    MC = 1093
    NC = 1094
    OC = 1095
    PC = 1096
    QC = 1097
    RC = 1098
    SC = 1102
    GetInsertMark = 1103
    SetInsertMark = 1104
    InsertMarkHitTest = 1105
    MoveButton = 1106
    GetMaxSize = 1107
    SetExtendedStyle = 1108
    GetExtendedStyle = 1109
    GetPadding = 1110
    SetPadding = 1111
    SetInsertMarkColor = 1112
    GetInsertMarkColor = 1113
    MapAcceleratorW = 1114
    GetStringW = 1115
    GetStringA = 1116
    GetMetrics = 1125
    SetMetrics = 1126
    SetPressedImageList = 1128
    GetPressedImageList = 1129
    ''' <summary>
    ''' 8203 is 8192 plus 11, which puts it outside the block based on 1024.
    ''' </summary>
    SetWindowTheme = 8203

End Enum
