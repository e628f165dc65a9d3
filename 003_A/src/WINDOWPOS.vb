''' <summary>
''' Layout is sequential. A and B take 4 bytes each in a 32-bit process and 8 in a 64-bit one, which
''' moves jg from offset 8 to offset 16.
''' </summary>
Public Structure WINDOWPOS

    Dim A As IntPtr
    Dim B As IntPtr

    Dim jg As Integer
    Dim jh As Integer

    Dim C As Integer
    Dim D As Integer

    Public ji As SetWindowPosFlags

End Structure
