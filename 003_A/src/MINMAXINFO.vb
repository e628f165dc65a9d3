''' <summary>
''' Layout is sequential, so moving any field changes the offset of every field after it.
''' </summary>
Public Structure MINMAXINFO

    Dim A As POINT
    Dim dp As SIZE
    Dim B As POINT
    Dim dq As SIZE
    Dim C As SIZE

End Structure
