' Line endpoints like those in LinePoints, plus a draw flag and a line colour.
Imports System.Drawing

Namespace Infrastructure
Friend Structure ShadowLinePoints
  Friend x1 As Single
  Friend y1 As Single
  Friend x2 As Single
  Friend y2 As Single
  Friend IsDraw As Boolean
  Friend LineColor As Color
End Structure
End Namespace
