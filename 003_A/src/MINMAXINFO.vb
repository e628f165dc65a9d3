''' <summary>
''' Holds five fields of POINT and SIZE types in fixed order, and Dim makes each one public.
''' </summary>
Public Structure MINMAXINFO

    Dim ptReserved As POINT
    Dim ptMaxSize As SIZE
    Dim ptMaxPosition As POINT
    Dim ptMinTrackSize As SIZE
    Dim ptMaxTrackSize As SIZE

End Structure
