''' <summary>
''' Seven moves numbered 0 to 6: none first, then Right and Down, each in plain, Cr and CrLf forms.
''' </summary>
Public Enum MovingDirectionFocus
  none = 0
  Right = 1
  RightCr = 2
  RightCrLf = 3
  Down = 4
  DownCr = 5
  DownCrLf = 6
End Enum
