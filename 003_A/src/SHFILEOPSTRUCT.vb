Imports System.Runtime.InteropServices

''' <summary>
''' This struct is not blittable. On NT-based Windows each LPTStr field marshals as a pointer to a
''' UTF-16 string, and fAnyOperationsAborted marshals as a 4-byte BOOL.
''' </summary>
Public Structure SHFILEOPSTRUCT

    Dim hwnd As IntPtr
    Dim wFunc As FileOperation
    <MarshalAs(UnmanagedType.LPTStr)> Public pFrom As String
    <MarshalAs(UnmanagedType.LPTStr)> Public pTo As String
    Public fFlags As FileOperationFlags
    <MarshalAs(UnmanagedType.Bool)> Public fAnyOperationsAborted As Boolean
    Public hNameMappings As IntPtr
    <MarshalAs(UnmanagedType.LPTStr)> Public lpszProgressTitle As String

End Structure
