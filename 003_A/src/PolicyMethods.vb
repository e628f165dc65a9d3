Imports System.Runtime.InteropServices

''' <summary>
''' ExactSpelling binds each method to the export with exactly its name, so renaming a method breaks
''' the lookup. Boolean marshals as a 4-byte BOOL, and SetLastError lets Marshal.GetLastWin32Error
''' read the error code after a False return.
''' </summary>
Public NotInheritable Class PolicyMethods

    ''' <summary>
    ''' Reapplies policy settings.
    ''' </summary>
    ''' <param name="bMachine">Indicates whether to refresh the machine policy or the user policy.</param>
    <DllImport("Userenv.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function RefreshPolicy(bMachine As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' Reapplies policy settings.
    ''' </summary>
    ''' <param name="bMachine">Indicates whether to refresh the machine policy or the user policy.</param>
    <DllImport("Userenv.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function RefreshPolicyEx(bMachine As Boolean, dwOptions As Integer) As Boolean
    End Function

End Class
