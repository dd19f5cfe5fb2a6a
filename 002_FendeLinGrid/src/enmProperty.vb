''' <summary>
''' Bit numbers of the per-cell property dictionaries, following enmVal (1 to 5). 2 ^ value must
''' fit in a Long, so the last value may be at most 62.
''' </summary>
Friend Enum enmProperty
  CanFocus = 6
  Editable
  ComboItem
  Font
  BackColor
  Visible
  Height
  Width
  Appearance
  BackColorGradient
  ForeColor
  StringFormat
  Format
  Resizing
  WallPaper
  WallPaperMethod
  CellType
  IconSize
  ImeMode
  MultiLine
  FrameTopColor
  FrameLeftColor
  FrameBottomColor
  FrameRightColor
  FrameTopWidth
  FrameLeftWidth
  FrameBottomWidth
  FrameRightWidth
  FrameTopCompoundArray
  FrameLeftCompoundArray
  FrameBottomCompoundArray
  FrameRightCompoundArray
End Enum
