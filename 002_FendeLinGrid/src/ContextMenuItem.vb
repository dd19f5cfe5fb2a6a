' Data for one menu entry: a name, caption text, an image and the colour treated as transparent in
' that image.
Imports System.Drawing

Public Structure ContextMenuItem
  Public Name As String

  Public Text As String

  Public BitMap As Image

  Public ImageTransparentColor As Color
End Structure
