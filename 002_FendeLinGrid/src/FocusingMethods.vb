''' <summary>
''' Seven focus modes numbered 0 to 6; the year calendar picks ByAlone.
''' </summary>
Public Enum FocusingMethods
  None = 0
  ByAlone = 1
  ByRange = 2
  ByRow = 3
  ByCol = 4
  ByRowAlone = 5
  ByColAlone = 6
End Enum
