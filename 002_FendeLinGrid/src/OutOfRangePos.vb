''' <summary>
''' InRect is 0; PositionInfo keeps one of these values for each of the row and column axes.
''' </summary>
Public Enum OutOfRangePos
  InRect = 0
  TopOver
  LeftOver
  RightOver
  BottomOver
  Hidden
End Enum
