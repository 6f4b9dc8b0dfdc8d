' Part of the stand-in for the grid-drawing library (see clsGridList.vb).
Public Enum TextAlign
    LeftTop
    RightBottom
End Enum
