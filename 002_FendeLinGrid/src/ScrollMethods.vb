''' <summary>
''' Scroll modes; the year calendar chooses None, which is 3.
''' </summary>
Public Enum ScrollMethods
  Horizontal = 0
  Vertical = 1
  Both = 2
  None = 3
End Enum
