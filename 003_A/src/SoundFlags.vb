''' <summary>
''' The PlaySound flags (SND_*). A (0) plays synchronously.
''' </summary>
<Flags()> Public Enum SoundFlags

    A = &H0

End Enum
