Option Explicit On
Option Strict On

Namespace Infrastructure

    Partial Friend Class KsFunction

        ''' <summary>
        ''' Infix to comma-separated reverse Polish for CalcRPN. Operators are ^ * / m (Mod; "mod"
        ''' and M are read as m) + -, all left-associative, ranked by IsStrong. A + or - where an
        ''' operand is expected is the number's sign, and -( is read as -1*(. Example: "(1+2)*3"
        ''' gives "1,2,+,3,*"; "2*-3" gives "2,-3,*".
        ''' </summary>
        Friend Function CnvRPN(ByVal Expression As String) As String
            Dim output As New List(Of String)
            Dim stack As New Stack(Of String)
            Dim num As String = ""
            Dim expectOperand As Boolean = True
            Dim exp As String = Expression.Replace("mod", "m").Replace("M", "m")

            For Each ch As Char In exp
                Dim c As String = ch.ToString
                If Char.IsWhiteSpace(ch) Then Continue For
                Select Case c
                    Case "("
                        If num = "-" Then
                            ' "-(" is "-1*(": that * binds only what follows, so nothing is popped.
                            output.Add("-1")
                            num = ""
                            stack.Push("*")
                        ElseIf num <> "" Then
                            output.Add(num)
                            num = ""
                        End If
                        stack.Push(c)
                        expectOperand = True
                    Case ")"
                        If num <> "" Then output.Add(num)
                        num = ""
                        While stack.Count > 0 AndAlso stack.Peek <> "("
                            output.Add(stack.Pop)
                        End While
                        If stack.Count > 0 Then stack.Pop()
                        expectOperand = False
                    Case "+", "-", "*", "/", "^", "m"
                        If (c = "+" OrElse c = "-") AndAlso num.Length >= 2 AndAlso
                           (num.EndsWith("E") OrElse num.EndsWith("e")) AndAlso Char.IsDigit(num(num.Length - 2)) Then
                            ' Exponent sign, as in 1E+20.
                            num &= c
                        ElseIf (c = "+" OrElse c = "-") AndAlso expectOperand AndAlso num = "" Then
                            If c = "-" Then num = c
                        Else
                            PushOperator(c, num, output, stack)
                            expectOperand = True
                        End If
                    Case Else
                        num &= c
                        expectOperand = False
                End Select
            Next
            If num <> "" Then output.Add(num)
            While stack.Count > 0
                If stack.Peek <> "(" Then output.Add(stack.Peek)
                stack.Pop()
            End While
            Return String.Join(",", output)
        End Function

        ''' <summary>
        ''' Moves the pending number to the output, then every stacked operator that binds at least
        ''' as tightly as oper, and stacks oper.
        ''' </summary>
        Private Sub PushOperator(ByVal oper As String, ByRef num As String, ByVal output As List(Of String), ByVal stack As Stack(Of String))
            If num <> "" Then output.Add(num)
            num = ""
            While stack.Count > 0 AndAlso Not IsStrong(oper, stack.Peek)
                output.Add(stack.Pop)
            End While
            stack.Push(oper)
        End Sub

    End Class

End Namespace
