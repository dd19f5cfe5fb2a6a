Option Explicit On
Option Strict On

Namespace Infrastructure
    Friend Class MyCheckBox
        Inherits CheckBox

        ''' <summary>
        ''' Arrow keys, alone or with Shift, are reported as input so the checkbox receives them
        ''' instead of the form using them for focus movement. Other modifiers are not.
        ''' </summary>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData
                Case Keys.Right, Keys.Left, Keys.Up, Keys.Down
                    Return True 'カーソルキーを有効にする
                Case Keys.Shift Or Keys.Right, Keys.Shift Or Keys.Left, Keys.Shift Or Keys.Up, Keys.Shift Or Keys.Down
                    Return True 'カーソルキーを有効にする
                Case Else
                    Return False
            End Select
        End Function

        Friend Sub New(ByVal Name As String)
            MyBase.Name = Name
        End Sub
    End Class
End Namespace
