''' <summary>
''' Error numbers whose names are keys of the grid's message resources.
''' </summary>
Friend Enum RaltaLiaErrNum
  Err030 = 30
  Err031 = 31
End Enum
