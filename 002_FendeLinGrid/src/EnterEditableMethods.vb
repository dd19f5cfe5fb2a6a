''' <summary>
''' Three ways to enter editing, numbered 0 to 2: focus, double-click, or double-click and direct.
''' </summary>
Public Enum EnterEditableMethods
  EnterEditableByFocus = 0
  EnterEditableByDoubleClick = 1
  EnterEditableByDoubleClickAndDirect = 2
End Enum
