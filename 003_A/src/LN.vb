''' <summary>
''' Layout is sequential, so moving any field changes the offset of every field after it.
''' </summary>
Public Structure LN

    Dim A As DP
    Dim dp As EP
    Dim B As DP
    Dim dq As EP
    Dim C As EP

End Structure
