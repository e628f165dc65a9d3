' Declares two Uxtheme.dll functions as shared P/Invoke methods. VBByRefStr passes each String as
' a writable buffer and copies changes back, so each buffer string should already be as long as
' its matching max-chars count.
Imports System.Runtime.InteropServices

Public NotInheritable Class ThemeMethods

    ''' <summary>
    ''' Returns an Integer status, and SetLastError lets Marshal.GetLastWin32Error read the error.
    ''' </summary>
    <DllImport("Uxtheme.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetCurrentThemeName(
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszThemeFileName As String,
                ByVal dwMaxNameChars As Integer,
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszColorBuff As String,
                ByVal dwMaxColorChars As Integer,
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszSizeBuff As String,
                ByVal cchMaxSizeChars As Integer) As Integer
    End Function

    <DllImport("Uxtheme.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function SetWindowTheme(ByVal hwnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszSubAppName As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszSubIdList As String) As Integer
    End Function

End Class
