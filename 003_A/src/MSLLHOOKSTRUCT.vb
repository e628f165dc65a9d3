Imports System.Runtime.InteropServices

''' <summary>
''' This struct is 24 bytes in a 32-bit process. In a 64-bit process, 4 padding bytes come before
''' dwExtraInfo, so the size is 32.
''' </summary>
<StructLayout(LayoutKind.Sequential)> Public Structure MSLLHOOKSTRUCT

    Dim x As Integer
    Dim y As Integer
    Dim mouseData As Integer
    Dim flags As Integer
    Dim time As Integer
    Dim dwExtraInfo As IntPtr

End Structure
