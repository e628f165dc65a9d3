''' <summary>
''' A width and height of two Integers (SIZE), 8 bytes, width first.
''' </summary>
Public Structure EP

    Public A As Integer
    Public B As Integer

End Structure
