''' <summary>
''' A Flags enum of two single bits, so combined values reach at most 3.
''' </summary>
<Flags()> Public Enum MI

    A = 1
    B = 2

End Enum
