''' <summary>
''' Bit numbers of the per-cell value dictionaries. They share one Long bit mask with enmProperty,
''' so the numbers never overlap; 0 belongs to DicMerge.
''' </summary>
Friend Enum enmVal
  Comment = 1
  Expression
  Data
  Icon
  CellToolTip
End Enum
