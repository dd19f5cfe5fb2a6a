''' <summary>
''' Two grid frame looks: Flat is 0 and Sunken is 1.
''' </summary>
Public Enum GridFrameAppearance
  Flat = 0
  Sunken = 1
End Enum
