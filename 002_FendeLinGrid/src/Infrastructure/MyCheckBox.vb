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

        ' Windows clicks a check box on a Space key-up only after its key-down; Mono clicks on every
        ' Space key-up. A key-up whose key-down went elsewhere (the grid's, which opened this
        ' editor and toggled it) does not click.
        Private SpaceDownA As Boolean
        Private SkipClickA As Boolean

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            If e.KeyData = Keys.Space Then SpaceDownA = True
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            SkipClickA = e.KeyData = Keys.Space AndAlso Not SpaceDownA
            If e.KeyData = Keys.Space Then SpaceDownA = False
            MyBase.OnKeyUp(e)
            SkipClickA = False
        End Sub

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            If Not SkipClickA Then MyBase.OnClick(e)
        End Sub

        Friend Sub New(ByVal Name As String)
            MyBase.Name = Name
        End Sub
    End Class
End Namespace
