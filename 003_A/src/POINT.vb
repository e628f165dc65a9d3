''' <summary>
''' A point of two Integers (POINT), 8 bytes, X before Y.
''' </summary>
Public Structure POINT

    Public A As Integer
    Public B As Integer

End Structure
