' Declares a COM icon-extraction interface by its IID, with nested flag enums for what callers
' pass in and what the object reports back. PreserveSig makes both methods return the native
' result as an IntPtr instead of throwing, so callers must test it. Extract takes a file name and
' index of the kind GetIconLocation reports.
Imports System.Runtime.InteropServices

<ComImport()> <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> <Guid("000214fa-0000-0000-c000-000000000046")> Public Interface IExtractIcon

    ''' <summary>
    ''' The StringBuilder receives the icon path, and cchMax must not exceed its capacity.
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

        OpenIcon = &H1
        ForShell = &H2
        Async = &H20
        DefaultIcon = &H40
        ForShortcut = &H80
        CheckShield = &H200

    End Enum

    <Flags()> Enum OutFlags

        SimulateDoc = &H1
        PerInstance = &H2
        PerClass = &H4
        NotFilename = &H8
        DontCache = &H10
        Shield = &H200
        ForceNoShield = &H400

    End Enum

#End Region

End Interface
