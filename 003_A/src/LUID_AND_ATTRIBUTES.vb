''' <summary>
''' LowPart and HighPart come before the Attributes flags, and the Dim fields are public.
''' </summary>
Public Structure LUID_AND_ATTRIBUTES

    Dim LowPart As Integer
    Dim HighPart As Integer

    Public Attributes As PrivilegeAttributes

End Structure
