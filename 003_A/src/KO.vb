''' <summary>
''' Wraps one 64-bit Long field, A, which Dim makes public.
''' </summary>
Public Structure KO

    Dim A As Long

End Structure
