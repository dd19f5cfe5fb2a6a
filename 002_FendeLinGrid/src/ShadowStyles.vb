''' <summary>
''' Two shadow styles: Color is 0 and Mono is 1.
''' </summary>
Public Enum ShadowStyles
  Color = 0
  Mono = 1
End Enum
