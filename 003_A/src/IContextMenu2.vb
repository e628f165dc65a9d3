Imports System.Runtime.InteropServices

''' <summary>
''' The shell context-menu interface that IContextMenu3 extends. Methods keep the native vtable order.
''' </summary>
<ComImport()> <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> <Guid("000214f4-0000-0000-c000-000000000046")> Public Interface IContextMenu2

    ''' <summary>
    ''' uFlags is UInteger, so ContextMenuFlags values must be converted before passing them.
    ''' </summary>
    <PreserveSig()> Function QueryContextMenu(ByVal hmenu As IntPtr, ByVal indexMenu As UInteger, ByVal idCmdFirst As UInteger, ByVal idCmdLast As UInteger, ByVal uFlags As UInteger) As Integer
    ''' <summary>
    ''' pici is a raw pointer, so the caller marshals the invoke structure itself and keeps that
    ''' memory alive until the call returns.
    ''' </summary>
    <PreserveSig()> Function InvokeCommand(ByVal pici As IntPtr) As Integer
    ''' <summary>
    ''' idCmd is pointer-sized, 4 bytes in a 32-bit process and 8 in a 64-bit one.
    ''' </summary>
    <PreserveSig()> Function GetCommandString(ByVal idCmd As UIntPtr, ByVal uFlags As UInteger, ByVal pReserved As IntPtr, ByVal pszName As IntPtr, ByVal cchMax As UInteger) As Integer
    ''' <summary>
    ''' WindowMessage is based on UInteger, which matches the 32-bit native message argument.
    ''' </summary>
    <PreserveSig()> Function HandleMenuMsg(ByVal uMsg As WindowMessage, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

End Interface
