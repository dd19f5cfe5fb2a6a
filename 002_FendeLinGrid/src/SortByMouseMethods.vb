''' <summary>
''' Four mouse sort modes numbered 0 to 3, with a lowercase none last.
''' </summary>
Public Enum SortByMouseMethods
  Horizontal = 0
  Vertical = 1
  Both = 2
  none = 3
End Enum
