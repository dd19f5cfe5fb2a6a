' The start and end coordinates of one line, held as Single x/y pairs.
Namespace Infrastructure
Friend Structure LinePoints
  Friend x1 As Single
  Friend y1 As Single
  Friend x2 As Single
  Friend y2 As Single
End Structure
End Namespace
