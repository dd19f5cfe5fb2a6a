' One Boolean for each side: the top, bottom, left and right frame edges.
Namespace Infrastructure
Friend Structure FrameShow
  Friend FTop As Boolean
  Friend FBottom As Boolean
  Friend FLeft As Boolean
  Friend FRight As Boolean
End Structure
End Namespace
