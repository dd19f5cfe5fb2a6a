' Four kinds numbered 0 to 3: row, column, cell and default cell.
Namespace Infrastructure
Friend Enum CellKind
  Row = 0
  Column
  Cell
  DefaultCell
End Enum
End Namespace
