' Sixteen side combinations numbered 0 to 15; NoLine is 15, so a zero value means TopLeft.
Namespace Infrastructure
Friend Enum HasLineResult
  TopLeft = 0
  TopLeftRight
  TopLeftBottom
  Top
  TopRight
  TopBottom
  TopRightBottom
  Left
  LeftRight
  LeftBottom
  LeftRightBottom
  Right
  RightBottom
  Bottom
  All
  NoLine
End Enum
End Namespace
