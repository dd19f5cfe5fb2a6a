''' <summary>
''' Thrown when a row, column, cell or position is used that the grid cannot reach at that moment.
''' </summary>
Public Class InvalidAccessException
  Inherits Exception

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
End Class
