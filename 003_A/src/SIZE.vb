''' <summary>
''' A width and height of two Integers (SIZE), 8 bytes, width first.
''' </summary>
Public Structure SIZE

    Public cx As Integer
    Public cy As Integer

End Structure
