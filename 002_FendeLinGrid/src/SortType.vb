''' <summary>
''' Sort key: ByNumber is 0 and ByString is 1.
''' </summary>
Public Enum SortType
  ByNumber = 0
  ByString = 1
End Enum
