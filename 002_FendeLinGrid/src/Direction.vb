''' <summary>
''' Two directions: Normal is 0 and Reverse is 1.
''' </summary>
Public Enum Direction
  Normal = 0
  Reverse = 1
End Enum
