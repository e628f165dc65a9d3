Imports System.Runtime.InteropServices

Public NotInheritable Class SoundMethods

    <DllImport("Winmm.dll", CharSet:=CharSet.Auto, SetLastError:=True)> Public Shared Function PlaySound(pszSound As IntPtr, hmod As IntPtr, fdwSound As SoundFlags) As Boolean
    End Function

    ''' <summary>
    ''' The private constructor prevents SoundMethods from being instantiated, so its Shared members are the
    ''' only way to use it.
    ''' </summary>
    Private Sub New()
    End Sub

End Class
