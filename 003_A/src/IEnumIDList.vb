' Declares a COM enumerator interface by its IID. PreserveSig makes every method return its native
' status Integer instead of throwing, and Next hands items back through rgelt and pceltFetched.
Imports System.Runtime.InteropServices

<ComImport()> <Guid("000214F2-0000-0000-C000-000000000046")> <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> Public Interface IEnumIDList

    <PreserveSig()> Function [Next](ByVal Celt As Integer, ByRef rgelt As IntPtr, ByRef pceltFetched As Integer) As Integer
    <PreserveSig()> Function Skip(ByVal Celt As Integer) As Integer
    <PreserveSig()> Function Reset() As Integer
    <PreserveSig()> Function Clone(ByRef ppenum As IEnumIDList) As Integer

End Interface
