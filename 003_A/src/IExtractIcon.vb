Imports System.Runtime.InteropServices

''' <summary>
''' The Guid selects the native interface, and the methods must be declared in the same order as its
''' vtable.
''' </summary>
<ComImport()> <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> <Guid("000214fa-0000-0000-c000-000000000046")> Public Interface IExtractIcon

    ''' <summary>
    ''' cchMax is the capacity of szIconFile in characters, and LPWStr marshals the string as UTF-16
    ''' regardless of CharSet.
    ''' </summary>
    <PreserveSig()> Function GetIconLocation(ByVal uFlags As IExtractIcon.InFlags,
                                             <MarshalAs(UnmanagedType.LPWStr)> ByVal szIconFile As System.Text.StringBuilder, ByVal cchMax As Integer, ByRef piIndex As Integer, ByRef pwFlags As IExtractIcon.OutFlags) As IntPtr
    <PreserveSig()> Function Extract(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFile As String,
                                     ByVal nIconIndex As Integer, ByRef phiconLarge As IntPtr, ByRef phiconSmall As IntPtr, ByVal nIconSize As Integer) As IntPtr

#Region "Enum"

    ''' <summary>
    ''' Nested enums are referred to from outside as IExtractIcon.InFlags and IExtractIcon.OutFlags.
    ''' </summary>
    <Flags()> Enum InFlags

        A = &H1
        B = &H2
        C = &H20
        D = &H40
        E = &H80
        F = &H200

    End Enum

    <Flags()> Enum OutFlags

        A = &H1
        B = &H2
        C = &H4
        D = &H8
        E = &H10
        F = &H200
        G = &H400

    End Enum

#End Region

End Interface
