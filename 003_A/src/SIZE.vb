''' <summary>
''' A width and height of two Integers (SIZE), 8 bytes, width first.
''' </summary>
Public Structure SIZE

    Public A As Integer
    Public B As Integer

End Structure
