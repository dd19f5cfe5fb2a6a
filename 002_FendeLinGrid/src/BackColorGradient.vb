''' <summary>
''' Edge flags 1, 2, 4 and 8 are separate bits, and All is their sum, 15.
''' </summary>
Public Enum BackColorGradient
  None = 0
  Top = 1
  Left = 2
  Right = 4
  Bottom = 8
  All = 15
End Enum
