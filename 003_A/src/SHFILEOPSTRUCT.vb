Imports System.Runtime.InteropServices

''' <summary>
''' This struct is not blittable. On NT-based Windows each LPTStr field marshals as a pointer to a
''' UTF-16 string, and gs marshals as a 4-byte BOOL.
''' </summary>
Public Structure SHFILEOPSTRUCT

    Dim A As IntPtr
    Dim gp As FileOperation
    <MarshalAs(UnmanagedType.LPTStr)> Public gq As String
    <MarshalAs(UnmanagedType.LPTStr)> Public B As String
    Public gr As FileOperationFlags
    <MarshalAs(UnmanagedType.Bool)> Public gs As Boolean
    Public gt As IntPtr
    <MarshalAs(UnmanagedType.LPTStr)> Public C As String

End Structure
