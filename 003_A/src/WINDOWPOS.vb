''' <summary>
''' Layout is sequential. hwnd and hwndInsertAfter take 4 bytes each in a 32-bit process and 8 in a
''' 64-bit one, which moves x from offset 8 to offset 16.
''' </summary>
Public Structure WINDOWPOS

    Dim hwnd As IntPtr
    Dim hwndInsertAfter As IntPtr

    Dim x As Integer
    Dim y As Integer

    Dim cx As Integer
    Dim cy As Integer

    Public flags As SetWindowPosFlags

End Structure
