''' <summary>
''' Each FILETIME holds two Integers, so it is 8 bytes with 4-byte alignment. Keep the field order,
''' because the layout is sequential.
''' </summary>
Public Structure BY_HANDLE_FILE_INFORMATION

    Dim A As FileAttributeFlags
    Public v As System.Runtime.InteropServices.ComTypes.FILETIME
    Public B As System.Runtime.InteropServices.ComTypes.FILETIME
    Public C As System.Runtime.InteropServices.ComTypes.FILETIME
    Dim w As Integer
    Dim x As Integer
    Dim y As Integer
    Dim D As Integer
    Dim E As Integer
    Dim F As Integer

End Structure
