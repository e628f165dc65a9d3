Imports System.Runtime.InteropServices

''' <summary>
''' This Guid must match the native interface ID, or casting a COM object to IContextMenu3 fails.
''' </summary>
<Guid("BCFCE0A0-EC17-11d0-8D10-00A0C90F2719"), ComImport()> Public Interface IContextMenu3
    Inherits IContextMenu2
    ''' <summary>
    ''' PreserveSig returns the HRESULT as an Integer instead of throwing. The message result comes
    ''' back through plResult.
    ''' </summary>
    <PreserveSig()> Overloads Function HandleMenuMsg2(ByVal uMsg As WindowMessage, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef plResult As IntPtr) As Integer
End Interface
