''' <summary>
''' The PlaySound flags (SND_*). Sync (0) plays synchronously.
''' </summary>
<Flags()> Public Enum SoundFlags

    Sync = &H0

End Enum
