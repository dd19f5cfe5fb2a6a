''' <summary>
''' Sequential, not flags; All is its own value, 4.
''' </summary>
Public Enum Position
  Top = 0
  Left
  Right
  Bottom
  All
End Enum
