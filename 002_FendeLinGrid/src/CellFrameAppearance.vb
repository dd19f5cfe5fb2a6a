''' <summary>
''' Cell frame looks numbered 0 to 2; the year calendar sets its default cells to Flat.
''' </summary>
Public Enum CellFrameAppearance
  Flat = 0
  Sunken = 1
  Rise = 2
End Enum
