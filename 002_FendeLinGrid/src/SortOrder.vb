''' <summary>
''' Sort order: Ascending is 0 and Descending is 1.
''' </summary>
Public Enum SortOrder
  Ascending = 0
  Descending = 1
End Enum
