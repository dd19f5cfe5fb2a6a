' Two corner positions, Row1/Col1 and Row2/Col2, that bound a block of cells.
Namespace Infrastructure
Friend Structure CellArea
  Friend Row1 As Integer
  Friend Col1 As Integer
  Friend Row2 As Integer
  Friend Col2 As Integer
End Structure
End Namespace
