''' <summary>
''' Three selection modes numbered 0 to 2, with NotUse as 0.
''' </summary>
Public Enum SelectionMethods
  NotUse = 0
  ByRowByColumn = 1
  WithSelectAll = 2
End Enum
