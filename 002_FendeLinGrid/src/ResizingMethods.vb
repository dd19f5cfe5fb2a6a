''' <summary>
''' Resize modes; the year calendar sets None, which is 3, on its default cell.
''' </summary>
Public Enum ResizingMethods
  Both = 0
  Rows
  Columns
  None
End Enum
