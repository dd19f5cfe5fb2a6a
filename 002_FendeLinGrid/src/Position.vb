' Four sides numbered 0 to 3, plus All as 4; the enum is Public although it lives in
' Infrastructure.
Namespace Infrastructure
Public Enum Position
  Top = 0
  Left
  Right
  Bottom
  All
End Enum
End Namespace
