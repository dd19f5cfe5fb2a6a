Option Strict On
Option Explicit On

Namespace Infrastructure
    Partial Class Calculation
        Partial Private Class Calc
            ''' <summary>
            ''' Evaluates ExpStrC for the cell at rowA, colA. "mod" becomes the operator M. Each
            ''' function call, innermost (last opened) first, is replaced by its CalcFunction result,
            ''' and the remaining arithmetic goes to Eval. Example: "sum(0,1,0,2)*2" with cells 3 and
            ''' 4 gives "7*2", so 14.
            ''' </summary>
            Friend Function CalcExp() As Double
                Dim exp As String = ExpStrC.Replace("mod", "M")
                Dim open, start, close, depth As Integer
                Dim value As Double
                Dim valueStr As String
                Do
                    open = -1
                    For i As Integer = exp.Length - 1 To 0 Step -1
                        If exp(i) = "("c Then
                            ' A function name is a run of letters and digits (not the operator M)
                            ' that starts with a letter, just before the "(", spaces allowed.
                            Dim j As Integer = i - 1
                            While j >= 0 AndAlso exp(j) = " "c : j -= 1 : End While
                            Dim k As Integer = j
                            While k >= 0 AndAlso Char.IsLetterOrDigit(exp(k)) AndAlso exp(k) <> "M"c : k -= 1 : End While
                            k += 1
                            While k <= j AndAlso Char.IsDigit(exp(k)) : k += 1 : End While
                            If k <= j Then
                                open = i
                                start = k
                                Exit For
                            End If
                        End If
                    Next
                    If open < 0 Then Exit Do

                    close = -1
                    depth = 0
                    For i As Integer = open To exp.Length - 1
                        If exp(i) = "("c Then
                            depth += 1
                        ElseIf exp(i) = ")"c Then
                            depth -= 1
                            If depth = 0 Then
                                close = i
                                Exit For
                            End If
                        End If
                    Next
                    If close < 0 Then
                        Throw New InvalidAccessException(CKG.ResMan.GetString("Err53") & "Row: " & rowA.ToString & " Col: " & colA.ToString)
                    End If

                    value = CalcFunction(exp.Substring(start, close - start + 1), rowA, colA, False)
                    ' A negative result is bracketed so that "3-" & "-2" stays a subtraction.
                    valueStr = CStr(value)
                    If value < 0 Then valueStr = "(" & valueStr & ")"
                    exp = exp.Substring(0, start) & valueStr & exp.Substring(close + 1)
                Loop
                Return Eval(exp, False)
            End Function
        End Class
    End Class
End Namespace
