''' <summary>
''' Six cell kinds numbered 0 to 5 in order, with None last at 5.
''' </summary>
Public Enum CellTypes
  TextBox = 0
  CheckBox
  DropDown
  DropDownList
  ProgressBar
  None
End Enum
