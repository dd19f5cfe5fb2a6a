''' <summary>
''' Values 0 to 9 cover sizes up to 48, and the larger sizes follow from 10, so value order is not
''' size order.
''' </summary>
Public Enum IconSizes
  ResizeOriginSize = 0
  Resize16
  Resize24
  Resize32
  Resize48
  FixOriginSize
  Fix16
  Fix24
  Fix32
  Fix48
  Resize72
  Resize96
  Resize128
  Resize192
  Resize256
  Fix72
  Fix96
  Fix128
  Fix192
  Fix256
End Enum
