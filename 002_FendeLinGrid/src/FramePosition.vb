''' <summary>
''' Frame sides numbered 1 to 4, with NotFrame as 0.
''' </summary>
Public Enum FramePosition
  NotFrame = 0
  Top = 1
  Left = 2
  Right = 3
  Bottom = 4
End Enum
