Imports System.Runtime.InteropServices
Public NotInheritable Class ProcessStatusMethods
    'Retrieve the Process or Module Name by this handle
    Public Declare Auto Function GetModuleBaseName Lib "Psapi.dll" (hProcess As IntPtr, hModule As IntPtr, <MarshalAs(UnmanagedType.LPTStr)> lpName As [String], nSize As Integer) As Integer
    'Retrieve the file address by this handle
    Public Declare Auto Function GetModuleFileNameEx Lib "Psapi.dll" (hProcess As IntPtr, hModule As IntPtr, <MarshalAs(UnmanagedType.LPTStr)> lpName As [String], nSize As Integer) As Integer
    ''' <summary>
    ''' Returns a device path, not a drive-letter path.
    ''' </summary>
    Public Declare Auto Function GetProcessImageFileName Lib "Psapi.dll" (hProcess As IntPtr, <MarshalAs(UnmanagedType.LPTStr)> lpName As [String], nSize As Integer) As Integer

End Class
