''' <summary>
''' Groups file data in a fixed field order: attributes, three FILETIME stamps, then six Integers.
''' Fields declared with Dim are public, as in any Structure.
''' </summary>
Public Structure BY_HANDLE_FILE_INFORMATION

    Dim dwFileAttributes As FileAttributeFlags
    Public ftCreationTime As System.Runtime.InteropServices.ComTypes.FILETIME
    Public ftLastAccessTime As System.Runtime.InteropServices.ComTypes.FILETIME
    Public ftLastWriteTime As System.Runtime.InteropServices.ComTypes.FILETIME
    Dim dwVolumeSerialNumber As Integer
    Dim nFileSizeHigh As Integer
    Dim nFileSizeLow As Integer
    Dim nNumberOfLinks As Integer
    Dim nFileIndexHigh As Integer
    Dim nFileIndexLow As Integer

End Structure
