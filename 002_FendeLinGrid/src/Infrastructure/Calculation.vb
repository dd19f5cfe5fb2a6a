' Evaluates the grid's formula cells and caches their results as values. CalculateAll takes a
' snapshot of every cell expression and clears the cached values of those cells. It then evaluates
' each cell whose value is still empty through a Calc instance. A Calc parses a call such as
' sum(...) or cell(...), evaluates each argument with a further Calc, and reads referenced cells
' through Cell, which evaluates and caches a dependent formula on demand. Every Calc construction
' increments the shared NestWarning counter, so a chain of references that loops back ends in an
' exception instead of endless recursion.
Option Strict On
Option Explicit On

Namespace Infrastructure
    Partial Class Calculation
        ''' <summary>
        ''' Owner that supplies the value and expression dictionaries, the grid size and the
        ''' localized error messages.
        ''' </summary>
        Private ReadOnly CKG As RaltaLia
        ''' <summary>
        ''' Helper used to split argument lists, decode dictionary keys and evaluate plain
        ''' expressions.
        ''' </summary>
        Private ReadOnly CkgKsFunc As KsFunction

        Partial Private Class Calc
            ''' <summary>
            ''' Set by the constructor; each Calc shares the owner references and holds the
            ''' expression text and the cell it belongs to.
            ''' </summary>
            Private CKG As RaltaLia
            Private CkgKsFunc As KsFunction
            Private ExpStrC As String
            Private rowA As Integer
            Private colA As Integer

            ''' <summary>
            ''' Expects ExpStr in the form name(args) ending with ")": the name is everything before
            ''' the first "(" with spaces removed, and the final character is dropped as the closing
            ''' parenthesis. It checks the argument count and ranges, evaluates the arguments and
            ''' then dispatches by name.
            ''' </summary>
            Private Function CalcFunction(ByVal ExpStr As String, ByVal row As Integer, ByVal col As Integer, ByVal isVBS As Boolean) As Double
                Dim CnTx(4) As String
                Dim Prm(3) As Double
                Dim FuncName As String
                Dim CellArray(,) As String = New String(1, -1) {}
                Dim strC As String = ""
                Dim ch As String = ""

                FuncName = ExpStr.Substring(0, ExpStr.IndexOf("(")).Replace(" ", "")
                ExpStr = ExpStr.Substring(ExpStr.IndexOf("(") + 1)
                ExpStr = ExpStr.Substring(0, ExpStr.Length - 1)
                ' -1 means no parenthesis has been seen yet; a comma counts as top-level whenever
                ' nested is not positive.
                Dim nested As Integer = -1

                ' Commas inside nested calls become tab characters so the split below sees only
                ' top-level commas. For example, "cell(0,1),2,3,4" becomes "cell(0" & tab &
                ' "1),2,3,4", which splits into four arguments.
                For i As Integer = 0 To ExpStr.Length - 1
                    ch = ExpStr.Substring(i, 1)
                    If ch = "(" Then
                        If nested = -1 Then nested = 1 Else nested += 1
                    ElseIf ch = ")" Then
                        nested -= 1
                    End If
                    If ch = "," Then
                        If nested > 0 Then
                            strC += Chr(9)
                        Else
                            strC += ch
                        End If
                    Else
                        strC += ch
                    End If
                Next

                ' Five slots are read so a non-empty fifth element exposes too many arguments; the
                ' checks below treat an empty element as a missing argument.
                For i As Integer = 0 To 4
                    CnTx(i) = CkgKsFunc.GetElement(strC, ",", i)
                    CnTx(i) = CnTx(i).Replace(Chr(9), ",")
                Next

                Select Case FuncName
                    Case "abs", "acos", "asin", "atan", "ceiling", "cos", "cosh", "exp", "floor", "log", "log10", "round", "sin", "sinh", "sqrt", "tan", "tanh", "truncate"
                        ' One-argument functions need exactly the first element.
                        If CnTx(0) = "" OrElse CnTx(1) <> "" OrElse CnTx(2) <> "" OrElse CnTx(3) <> "" OrElse CnTx(4) <> "" Then
                            Throw New InvalidAccessException(CKG.ResMan.GetString("Err53") & "Row: " & row.ToString & " Col: " & col.ToString)
                        Else
                            ' Each argument is evaluated as its own expression through a new Calc
                            ' for the same cell, which also counts toward the nesting limit.
                            CnTx(0) = CnTx(0).Replace("M", "mod")
                            With New Calc(CnTx(0), row, col, CKG)
                                Prm(0) = .CalcExp
                            End With
                        End If
                    Case "atan2", "bigmul", "ieeeremainder", "pow"
                        If CnTx(0) = "" OrElse CnTx(1) = "" OrElse CnTx(2) <> "" OrElse CnTx(3) <> "" OrElse CnTx(4) <> "" Then
                            Throw New InvalidAccessException(CKG.ResMan.GetString("Err53") & "Row: " & row.ToString & " Col: " & col.ToString & ": " & FuncName)
                        Else
                            For i As Integer = 0 To 1
                                CnTx(i) = CnTx(i).Replace("M", "mod")
                                With New Calc(CnTx(i), row, col, CKG)
                                    Prm(i) = .CalcExp
                                End With
                            Next
                        End If
                    Case "cell"
                        ' cell takes a row and a column, in that order.
                        If CnTx(0) = "" OrElse CnTx(1) = "" OrElse CnTx(2) <> "" OrElse CnTx(3) <> "" OrElse CnTx(4) <> "" Then
                            Throw New InvalidAccessException(CKG.ResMan.GetString("Err53") & "Row: " & row.ToString & " Col: " & col.ToString & ": " & FuncName)
                        Else
                            For i As Integer = 0 To 1
                                CnTx(i) = CnTx(i).Replace("M", "mod")
                                With New Calc(CnTx(i), row, col, CKG)
                                    ' Indices are rounded with Math.Round's default to-even rule,
                                    ' so 2.5 becomes 2 and 3.5 becomes 4.
                                    Prm(i) = Math.Round(.CalcExp)
                                End With
                            Next
                        End If
                        ' A reference to the calling cell raises Err048; an index outside 0 to
                        ' Rows-1 or 0 to Cols-1 raises Err54.
                        If Prm(0) = row AndAlso Prm(1) = col Then
                            Throw New InvalidAccessException(CKG.ResMan.GetString("Err048") & " Row: " & row.ToString & " Col: " & col.ToString & ": " & FuncName)
                        ElseIf Prm(0) >= CKG.Rows OrElse Prm(1) >= CKG.Cols OrElse Prm(0) < 0 OrElse Prm(1) < 0 Then
                            Throw New InvalidAccessException(CKG.ResMan.GetString("Err54") & "Row: " & row.ToString & " Col: " & col.ToString & ": " & FuncName)
                        End If
                    Case "sum", "max", "min", "average", "stdiv", "count"
                        ' Range functions take exactly four arguments: row1, col1, row2, col2.
                        If CnTx(0) = "" OrElse CnTx(1) = "" OrElse CnTx(2) = "" OrElse CnTx(3) = "" OrElse CnTx(4) <> "" Then
                            Throw New InvalidAccessException(CKG.ResMan.GetString("Err53") & "Row: " & row.ToString & " Col: " & col.ToString & ": " & FuncName)
                        Else
                            For i As Integer = 0 To 3
                                CnTx(i) = CnTx(i).Replace("M", "mod")
                                With New Calc(CnTx(i), row, col, CKG)
                                    Prm(i) = Math.Round(.CalcExp)
                                End With
                            Next
                            ' AndAlso binds tighter than OrElse, so this throws when either corner
                            ' equals the calling cell.
                            If Prm(0) = row AndAlso Prm(1) = col OrElse Prm(2) = row AndAlso Prm(3) = col Then
                                Throw New InvalidAccessException(CKG.ResMan.GetString("Err048") & " Row: " & row.ToString & " Col: " & col.ToString & ": " & FuncName)
                            ElseIf Prm(0) >= CKG.Rows OrElse Prm(1) >= CKG.Cols OrElse Prm(2) >= CKG.Rows OrElse Prm(3) >= CKG.Cols OrElse Prm(0) < 0 OrElse Prm(1) < 0 OrElse Prm(2) < 0 OrElse Prm(3) < 0 Then
                                Throw New InvalidAccessException(CKG.ResMan.GetString("Err54") & "Row: " & row.ToString & " Col: " & col.ToString & ": " & FuncName)
                            End If
                        End If
                    ' Any name outside the lists above raises Err55, which includes names that
                    ' differ only in letter case.
                    Case Else
                        Throw New InvalidAccessException(CKG.ResMan.GetString("Err55") & "Row: " & row.ToString & " Col: " & col.ToString & ": " & FuncName)
                End Select

                ' The arguments have been validated by now, so each name accepted above reaches a
                ' case here.
                Select Case FuncName
                    Case "abs", "acos", "asin", "atan", "ceiling", "cos", "cosh", "exp", "floor", "log", "log10", "round", "sin", "sinh", "sqrt", "tan", "tanh", "truncate"
                        Return MathCalc(FuncName, Prm(0))
                    Case "atan2", "bigmul", "ieeeremainder", "pow"
                        Return MathCalc(FuncName, Prm(0), Prm(1))
                    Case "cell"
                        Return Cell(CInt(Prm(0)), CInt(Prm(1)), False)
                    Case "sum"
                        Return Sum(CInt(Prm(0)), CInt(Prm(1)), CInt(Prm(2)), CInt(Prm(3)))
                    Case "average"
                        Return Average(CInt(Prm(0)), CInt(Prm(1)), CInt(Prm(2)), CInt(Prm(3)))
                    Case "max"
                        Return Max(CInt(Prm(0)), CInt(Prm(1)), CInt(Prm(2)), CInt(Prm(3)))
                    Case "min"
                        Return Min(CInt(Prm(0)), CInt(Prm(1)), CInt(Prm(2)), CInt(Prm(3)))
                    Case "stdiv"
                        Return StDiv(CInt(Prm(0)), CInt(Prm(1)), CInt(Prm(2)), CInt(Prm(3)))
                    Case "count"
                        Return Count(CInt(Prm(0)), CInt(Prm(1)), CInt(Prm(2)), CInt(Prm(3)))
                    Case Else
                        Throw New InvalidOperationException("An unexpected error has occured.")
                End Select

            End Function

            Private Function MathCalc(ByVal FunctionName As String, ByVal value As Double) As Double
                Select Case FunctionName
                    Case "abs" : Return Math.Abs(value)
                    Case "acos" : Return Math.Acos(value)
                    Case "asin" : Return Math.Asin(value)
                    Case "atan" : Return Math.Atan(value)
                    Case "ceiling" : Return Math.Ceiling(value)
                    Case "cos" : Return Math.Cos(value)
                    Case "cosh" : Return Math.Cosh(value)
                    Case "exp" : Return Math.Exp(value)
                    Case "floor" : Return Math.Floor(value)
                    Case "log" : Return Math.Log(value)
                    Case "log10" : Return Math.Log10(value)
                    Case "round" : Return Math.Round(value)
                    Case "sin" : Return Math.Sin(value)
                    Case "sinh" : Return Math.Sinh(value)
                    Case "sqrt" : Return Math.Sqrt(value)
                    Case "tan" : Return Math.Tan(value)
                    Case "tanh" : Return Math.Tanh(value)
                    Case "truncate" : Return Math.Truncate(value)
                    Case Else
                        Throw New InvalidOperationException("An unexpected error has occured.")
                End Select
            End Function

            Private Function MathCalc(ByVal FunctionName As String, ByVal value1 As Double, ByVal value2 As Double) As Double
                Select Case FunctionName
                    Case "atan2" : Return Math.Atan2(value1, value2)
                    ' CInt rounds to even and throws OverflowException outside the Integer range.
                    ' BigMul returns the full Long product, which is then converted to Double.
                    Case "bigmul" : Return CDbl(Math.BigMul(CInt(value1), CInt(value2)))
                    Case "ieeeremainder" : Return Math.IEEERemainder(value1, value2)
                    Case "pow" : Return Math.Pow(value1, value2)
                    Case Else
                        Throw New InvalidOperationException("An unexpected error has occured.")
                End Select
            End Function

            ''' <summary>
            ''' Counts the cells in the range whose value IsNumeric accepts; text and empty cells
            ''' are skipped.
            ''' </summary>
            Private Function Count(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As Double
                Dim IsNum As Boolean
                Count = 0
                ' The loops only step upward, so if row1 > row2 or col1 > col2 no cell is visited.
                ' This holds for every range function here.
                For r As Integer = row1 To row2
                    For c As Integer = col1 To col2
                        Cell(r, c, IsNum)
                        If IsNum Then Count += 1
                    Next
                Next
            End Function

            ''' <summary>
            ''' Computes the sample standard deviation over the numeric cells. For values 2, 4 and
            ''' 6: the average is 4, the squared deviations sum to 8, 8 / (3 - 1) = 4, and the
            ''' result is 2.
            ''' </summary>
            Private Function StDiv(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As Double
                Dim dblA As Double
                Dim Ave As Double
                Dim IsNum As Boolean

                StDiv = 0
                dblA = Count(row1, col1, row2, col2)
                ' Average reads the whole range again, so each cell is read three times; only the
                ' first read can trigger a formula evaluation, because Cell caches the result.
                Ave = Average(row1, col1, row2, col2)
                For r As Integer = row1 To row2
                    Dim d As Double
                    For c As Integer = col1 To col2
                        d = Cell(r, c, IsNum)
                        If IsNum Then StDiv += Math.Pow(d - Ave, 2)
                    Next
                Next

                ' With exactly one numeric cell the divisor is zero and the Double result is NaN;
                ' with none, the average is already NaN.
                StDiv = Math.Sqrt(StDiv / (dblA - 1))
            End Function

            ''' <summary>
            ''' The First flag lets the first numeric cell seed the maximum, so a range holding -3
            ''' and -7 returns -3. A range with no numeric cell returns 0.
            ''' </summary>
            Private Function Max(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As Double
                Dim TmpM As Double = 0
                Dim TmpD As Double = 0
                Dim IsNum As Boolean
                Dim First As Boolean = True

                For r As Integer = row1 To row2
                    For c As Integer = col1 To col2
                        TmpD = Cell(r, c, IsNum)
                        If IsNum AndAlso (First OrElse TmpM < TmpD) Then
                            TmpM = TmpD
                            First = False
                        End If
                    Next
                Next
                Return TmpM
            End Function

            ''' <summary>
            ''' Mirror of Max: the first numeric cell seeds the minimum, and 0 is returned when no
            ''' cell is numeric.
            ''' </summary>
            Private Function Min(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As Double
                Dim TmpM As Double = 0
                Dim TmpD As Double = 0
                Dim IsNum As Boolean
                Dim First As Boolean = True

                For r As Integer = row1 To row2
                    For c As Integer = col1 To col2
                        TmpD = Cell(r, c, IsNum)
                        If IsNum AndAlso (First OrElse TmpM > TmpD) Then
                            TmpM = TmpD
                            First = False
                        End If
                    Next
                Next
                Return TmpM
            End Function

            ''' <summary>
            ''' Non-numeric cells add 0 to Sum and are not counted. Cells holding 3, text and 5 give
            ''' 8 / 2 = 4. A range with no numeric cell gives 0 / 0, which is NaN.
            ''' </summary>
            Private Function Average(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As Double
                Average = Sum(row1, col1, row2, col2) / Count(row1, col1, row2, col2)
            End Function

            Private Function Sum(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As Double
                Dim IsNum As Boolean
                Sum = 0
                For r As Integer = row1 To row2
                    For c As Integer = col1 To col2
                        Sum += Cell(r, c, IsNum)
                    Next
                Next
            End Function

            ''' <summary>
            ''' Returns a cell's numeric value and reports through IsNum whether the value was
            ''' numeric. A cell with no cached value but with an expression is evaluated first, by a
            ''' Calc for that cell.
            ''' </summary>
            Private Function Cell(ByVal row1 As Integer, ByVal col1 As Integer, ByRef IsNum As Boolean) As Double
                Dim strTmpV As String

                strTmpV = CKG.DicValue.GetValue(row1, col1)
                If strTmpV = "" Then
                    Dim strTmpC As String = CKG.DicValExpression.GetValue(row1, col1)
                    If strTmpC <> "" Then
                        With New Calc(strTmpC, row1, col1, CKG)
                            strTmpV = CStr(.CalcExp)
                        End With
                    End If
                    ' The result is cached even when it is empty, so a formula cell read here
                    ' counts as already computed when CalculateAll reaches it.
                    CKG.DicValue.Edit(row1, col1, strTmpV.ToString)
                End If

                ' IsNumeric and CDbl follow the current culture's number format.
                If IsNumeric(strTmpV) Then
                    IsNum = True
                    Cell = CDbl(strTmpV)
                Else
                    IsNum = False
                    Cell = 0
                End If
            End Function

            ''' <summary>
            ''' Evaluates either through the VBScript engine of the script control COM component,
            ''' bound late through reflection, or through KsFunction.EvalCalc.
            ''' </summary>
            Private Function Eval(ByVal Expression As String, ByVal isVBS As Boolean) As Double
                If isVBS Then
                    Expression = Expression.Replace("M", "mod")
                    Dim ms_scriptControlType As Type = Type.GetTypeFromProgID("MSScriptControl.ScriptControl")
                    Dim sc As Object = Activator.CreateInstance(ms_scriptControlType)
                    ' The language must be set before Eval is invoked on the control.
                    ms_scriptControlType.InvokeMember("Language", System.Reflection.BindingFlags.SetProperty, Nothing, sc, New Object() {"vbscript"})
                    Return CDbl(ms_scriptControlType.InvokeMember("Eval", System.Reflection.BindingFlags.InvokeMethod, Nothing, sc, New Object() {Expression}))
                Else
                    Return CkgKsFunc.EvalCalc(Expression)
                End If
            End Function

            ''' <summary>
            ''' Every construction increments the counter on the owner's Calculation instance. This
            ''' includes argument evaluation and dependent cell evaluation, so the counter tracks
            ''' total work since the last reset.
            ''' </summary>
            Friend Sub New(ByVal Expression As String, ByVal row As Integer, ByVal col As Integer, ByVal RaltaLiaA As RaltaLia)
                CKG = RaltaLiaA
                CkgKsFunc = RaltaLiaA.KsFunction
                ExpStrC = Expression
                rowA = row
                colA = col
                CKG.DrawingA.CalculationA.NestWarning += 1

            End Sub

        End Class

        ''' <summary>
        ''' A copy of one formula cell's position and text, taken before cached values are deleted
        ''' and rewritten.
        ''' </summary>
        Private Structure ExpressionData
            Friend row As Integer
            Friend col As Integer
            Friend ExpressionStr As String
        End Structure

        Private NestWarningA As Integer
        ''' <summary>
        ''' The setter enforces the limit: a value above 1000 raises Err49, which aborts the current
        ''' top-level evaluation.
        ''' </summary>
        Private Property NestWarning() As Integer
            Get
                Return NestWarningA
            End Get
            Set(ByVal Value As Integer)
                NestWarningA = Value
                If NestWarningA > 1000 Then Throw New InvalidAccessException(CKG.ResMan.GetString("Err49"))
            End Set
        End Property

        ''' <summary>
        ''' Recalculates every formula cell, but only when values or expressions were edited since
        ''' the last run.
        ''' </summary>
        Friend Sub CalculateAll()
            Dim i As Integer
            Dim KeyValue(,) As Object
            Dim ExpData() As ExpressionData
            Dim row As Integer
            Dim col As Integer

            If CKG.DicValExpression.Count <> 0 Then
                If CKG.DicValue.IsEditedForCalc OrElse CKG.DicValExpression.IsEditedForCalc Then
                    ' The first index selects the field, with 0 for the encoded cell key and 1 for
                    ' the expression; the second index selects the entry.
                    KeyValue = CKG.DicValExpression.KeyValuePair
                    ReDim ExpData(KeyValue.GetUpperBound(1))
                    Dim CalcA As Calc
                    For i = 0 To KeyValue.GetUpperBound(1)
                        CkgKsFunc.FromKeyInt64(CLng(KeyValue(0, i)), row, col)
                        ExpData(i).row = row
                        ExpData(i).col = col
                        ExpData(i).ExpressionStr = KeyValue(1, i).ToString
                        ' Every cached formula result is cleared before any evaluation, so no
                        ' dependency read during the second loop returns a stale value.
                        CKG.DicValue.Delete(row, col)
                    Next
                    For i = 0 To ExpData.GetUpperBound(0)
                        ' Cells already computed as a dependency of an earlier formula are filled
                        ' by Cell and are skipped here.
                        If CKG.DicValue.GetValue(ExpData(i).row, ExpData(i).col) = String.Empty Then
                            ' The counter is reset per top-level cell, so the 1000 limit applies
                            ' to each cell's evaluation including its dependencies.
                            CKG.DrawingA.CalculationA.NestWarning = 0
                            CalcA = New Calc(ExpData(i).ExpressionStr, ExpData(i).row, ExpData(i).col, CKG)
                            CKG.DicValue.Edit(ExpData(i).row, ExpData(i).col, CStr(CalcA.CalcExp))
                        End If
                    Next
                    CalcA = Nothing
                    ' Both flags are cleared only after every formula is computed, so an exception
                    ' leaves them set and the next call recalculates.
                    CKG.DicValue.IsEditedForCalc = False
                    CKG.DicValExpression.IsEditedForCalc = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Only stores the owner and its helper; Calc instances reach this object again through the
        ''' owner.
        ''' </summary>
        Friend Sub New(ByVal RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
            CkgKsFunc = RaltaLiaA.KsFunction
        End Sub

    End Class
End Namespace
