''' <summary>
''' Pairs a pointer-sized IntPtr with an Integer, so its size depends on process bitness.
''' </summary>
Public Structure KM

    Dim A As IntPtr
    Dim u As Integer

End Structure
