''' <summary>
''' Five wallpaper placements numbered 0 to 4, with Original first.
''' </summary>
Public Enum WallPaperPositions
  Original = 0
  Center
  CenterAdjust
  Stretch
  Tile
End Enum
