''' <summary>
''' A point of two Integers (POINT), 8 bytes, X before Y.
''' </summary>
Public Structure POINT

    Public x As Integer
    Public y As Integer

End Structure
