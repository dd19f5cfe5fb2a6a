' A row and column position, with merge data and one OutOfRangePos state for each axis.
Namespace Infrastructure
Friend Structure PositionInfo
  Friend RowPos As Integer
  Friend ColPos As Integer
  Friend Merge As MergeInfo
  Friend OutOfRow As OutOfRangePos
  Friend OutOfCol As OutOfRangePos
End Structure
End Namespace
