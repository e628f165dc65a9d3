' Lays out four bytes sequentially, so the struct takes exactly four bytes.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential)> Public Structure LM

    Public A As Byte
    Public B As Byte
    Public C As Byte
    Public D As Byte

End Structure
