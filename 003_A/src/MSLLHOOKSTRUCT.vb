Imports System.Runtime.InteropServices

''' <summary>
''' This struct is 24 bytes in a 32-bit process. In a 64-bit process, 4 padding bytes come before
''' cz, so the size is 32.
''' </summary>
<StructLayout(LayoutKind.Sequential)> Public Structure MSLLHOOKSTRUCT

    Dim A As Integer
    Dim B As Integer
    Dim C As Integer
    Dim D As Integer
    Dim E As Integer
    Dim cz As IntPtr

End Structure
