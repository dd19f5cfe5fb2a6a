''' <summary>
''' Each value is the first part's index plus three times the second part's index (Near 0, Center 1,
''' Far 2), so CenterCenter is 1 + 3 = 4.
''' </summary>
Public Enum StringAlignmentHV
  NearNear = 0
  CenterNear
  FarNear
  NearCenter
  CenterCenter
  FarCenter
  NearFar
  CenterFar
  FarFar
End Enum
