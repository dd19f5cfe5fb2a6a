''' <summary>
''' Orientation choice: Horizontal is 0 and Vertical is 1.
''' </summary>
Public Enum HV
  Horizontal = 0
  Vertical = 1
End Enum
