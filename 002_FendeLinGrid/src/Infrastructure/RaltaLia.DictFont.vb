' Keeps Font settings for a grid at three levels: single cells in DictionaryA, whole rows or
' columns in DictionaryRC, and one template value used when neither applies. GetValue resolves a
' cell by taking its own entry first, then whichever of its row or column entry has the larger
' PriorityOrder, then the template. Edit stamps row and column entries with the owner's
' SeqPriorityOrder so that their PriorityOrder values can be compared. Editing or deleting a row,
' column or cell key also sets or clears this instance's single-bit mask on that key in the
' owner's DicGrid. Add and Remove renumber stored keys when rows or columns are inserted or
' removed, either by walking every grid position or by walking only the stored keys.
Imports System.Drawing

Imports FendeLin.Grid.Settings

Namespace Infrastructure
    Friend Class DictFont

        ''' <summary>
        ''' Row and column entries keep the order number taken when they were edited, so that
        ''' GetValue can choose between a cell's row setting and its column setting.
        ''' </summary>
        Private Structure RCValue
            Friend Value As Font
            Friend PriorityOrder As Integer
        End Structure

        ''' <summary>
        ''' Owner object that supplies DicGrid, SeqPriorityOrder, DeleteRatio and ResMan to the
        ''' methods below.
        ''' </summary>
        Private ReadOnly CKG As RaltaLia
        ''' <summary>
        ''' Builds Int64 keys from row, column and kind, and parses them back with FromKeyInt64.
        ''' </summary>
        Private ReadOnly CkgKsFunc As KsFunction

        ''' <summary>
        ''' Cell-level fonts, keyed by KeyInt64(row, col, CellKind.Cell).
        ''' </summary>
        Private ReadOnly DictionaryA As New Dictionary(Of Long, Font)
        ''' <summary>
        ''' Row and column fonts with their order numbers; the Try methods and the range Delete
        ''' build row keys with column -1 and column keys with row -1.
        ''' </summary>
        Private ReadOnly DictionaryRC As New Dictionary(Of Long, RCValue)
        Private ReadOnly BitFlgA As Long
        ''' <summary>
        ''' Fallback returned when no stored entry decides; it is Nothing until Edit is called with
        ''' CellKind.DefaultCell.
        ''' </summary>
        Private TemplateVal As Font = Nothing
        Private ReadOnly FramePosA As FramePosition

        Friend ReadOnly Property BitFlg() As Long
            Get
                Return BitFlgA
            End Get
        End Property

#Region "参照/編集"
        ''' <summary>
        ''' Reads only the row level and never falls back to the template; priorityOrder is returned
        ''' so that a caller can compare it with a column entry the way GetValue does. value and
        ''' priorityOrder are left unchanged when False is returned.
        ''' </summary>
        Friend Function TryGetRowValue(ByVal row As Integer,
                                       ByRef value As Font,
                                       ByRef priorityOrder As Integer) As Boolean

            Dim RC As New RCValue
            If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), RC) Then
                value = RC.Value
                priorityOrder = RC.PriorityOrder
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Column counterpart of TryGetRowValue, using row -1 in the key.
        ''' </summary>
        Friend Function TryGetColValue(ByVal Col As Integer,
                                       ByRef value As Font,
                                       ByRef priorityOrder As Integer) As Boolean
            Dim RC As New RCValue
            If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), RC) Then
                value = RC.Value
                priorityOrder = RC.PriorityOrder
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' データがCellに格納されている場合、値を取得する
        ''' </summary>
        Friend Function TryGetCellValue(ByVal row As Integer,
                                    ByVal col As Integer,
                                    ByRef value As Font) As Boolean
            ' Looks only at the cell level, so False does not mean no font applies: GetValue may
            ' still return a row, column or template value.
            Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
        End Function

        ''' <summary>
        ''' Resolves the font actually shown for a position. For Row and Column kinds it reads that
        ''' one entry or falls back to the template. For Cell kind it applies cell, then row or
        ''' column by order, then template.
        ''' </summary>
        Friend Function GetValue(ByVal row As Integer,
                                 ByVal col As Integer,
                                 ByVal cellTypeA As CellKind) As Font
            Select Case cellTypeA
                Case CellKind.Row, CellKind.Column
                    Dim RCValue As New RCValue
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA),
                                                RCValue) Then
                        Return RCValue.Value
                    Else
                        Return TemplateVal
                    End If
                Case CellKind.Cell
                    Dim Cell As Font = Nothing
                    ' A cell's own entry always outranks its row and column settings.
                    If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA),
                                               Cell) Then
                        Return Cell
                    Else
                        Dim ValueRow As New RCValue
                        Dim ValueCol As New RCValue
                        ' On a miss TryGetValue leaves the default structure, with order 0.
                        ' Setting -1 makes a missing side lose to any stored entry whose order is
                        ' zero or more, instead of tying with it.
                        If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), ValueRow) Then
                            ValueRow.PriorityOrder = -1
                        End If
                        If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), ValueCol) Then
                            ValueCol.PriorityOrder = -1
                        End If

                        ' Example: a row edited at order 5 and a column edited at order 7 give 7 >
                        ' 5, so the column font is returned. Equal orders, including both sides
                        ' missing at -1, give the template.
                        If ValueRow.PriorityOrder > ValueCol.PriorityOrder Then
                            Return ValueRow.Value
                        ElseIf ValueCol.PriorityOrder > ValueRow.PriorityOrder Then
                            Return ValueCol.Value
                        Else
                            Return TemplateVal
                        End If
                    End If
                ' The template is returned for DefaultCell and for any other kind.
                Case CellKind.DefaultCell
                    Return TemplateVal
                Case Else
                    Return TemplateVal
            End Select
        End Function
        ''' <summary>
        ''' Stores a font at the given level. Row and column edits also remove the cell entries of
        ''' that row or column, and the DefaultCell kind only replaces the template.
        ''' </summary>
        Friend Sub Edit(ByVal row As Integer,
                         ByVal col As Integer,
                         ByVal cellTypeA As CellKind,
                         ByVal newValue As Font)
            Select Case cellTypeA
                Case CellKind.Row, CellKind.Column
                    Dim Key As Long
                    Key = CkgKsFunc.KeyInt64(row, col, cellTypeA)

                    Dim RCValue As New RCValue
                    ' The owner's current sequence value is what GetValue later compares against
                    ' the crossing row or column entry.
                    RCValue.PriorityOrder = CKG.SeqPriorityOrder
                    RCValue.Value = newValue
                    DictionaryRC(Key) = RCValue
                    ' Marks this key in the grid with this instance's bit. Delete clears the same
                    ' bit through DeleteBitFLG.
                    CKG.DicGrid.EditBitFLG(Key, cellTypeA, BitFlgA)
                    'セルの値を消去
                    If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
                        ' Cell entries outrank row and column entries in GetValue. Without this
                        ' clearing, older cell fonts in the edited row or column would keep hiding
                        ' the new setting. The range runs from 0 to Cols or Rows inclusive.
                        Select Case cellTypeA
                            Case CellKind.Row
                                Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                            Case CellKind.Column
                                Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                        End Select
                    End If
                Case CellKind.Cell
                    Dim Key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                    DictionaryA(Key) = newValue
                    CKG.DicGrid.EditBitFLG(Key, cellTypeA, BitFlgA)
                Case CellKind.DefaultCell
                    ' Only the template changes; no dictionary entry or grid bit is touched.
                    TemplateVal = newValue
            End Select
        End Sub
#End Region

#Region "削除"

        ''' <summary>
        ''' Keys at or above 10^18 are removed from DictionaryRC, and lower keys from DictionaryA.
        ''' Removing a key that is not present does nothing.
        ''' </summary>
        Friend Sub DelByDicIndex(ByVal key As Long)
            If key >= 1000000000000000000L Then
                DictionaryRC.Remove(key)
            Else
                DictionaryA.Remove(key)
            End If
        End Sub

        ''' <summary>
        ''' Every key-level removal goes through here, so the dictionary entry and the grid bit for
        ''' this mask are cleared together.
        ''' </summary>
        Private Sub Delete(ByVal key As Long, cellTypeA As CellKind)

            DelByDicIndex(key)
            CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
        End Sub
        Friend Sub Delete(ByVal row As Integer,
                          ByVal col As Integer,
                          ByVal cellTypeA As CellKind)
            Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
        End Sub

        ''' <summary>
        ''' Removes every setting of the given kind inside the inclusive rectangle from (row1, col1)
        ''' to (row2, col2).
        ''' </summary>
        Friend Sub Delete(ByVal row1 As Integer,
                           ByVal col1 As Integer,
                           ByVal row2 As Integer,
                           ByVal col2 As Integer,
                           ByVal cellTypeA As CellKind)
            Dim Key() As Long = Array.Empty(Of Long)

            Select Case cellTypeA
                ' For Column, rows collapse to -1 so that the loop visits each column once with
                ' the same key shape TryGetColValue reads. Row does the same with columns.
                Case CellKind.Column
                    row1 = -1
                    row2 = -1
                Case CellKind.Row
                    col1 = -1
                    col2 = -1
                Case CellKind.DefaultCell
                    ' Row and Col stay 0 here, so this deletes the key built for (0, 0,
                    ' DefaultCell) and returns; TemplateVal is not changed.
                    Dim Row As Integer
                    Dim Col As Integer
                    Delete(Row, Col, cellTypeA)
                    Exit Sub
            End Select

            ' Cost choice: when the stored cell count times DeleteRatio is smaller than (row2 -
            ' row1) * (col2 - col1), every position is visited; otherwise the stored keys are
            ' scanned. Example: 20 entries with DeleteRatio 10 give 200, against 900 for rows 0 to
            ' 30 and columns 0 to 30.
            ' Row and column kinds are always walked, since their settings are not in DictionaryA.
            If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column OrElse
               DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
                For Row As Integer = row1 To row2
                    For Col As Integer = col1 To col2
                        Delete(Row, Col, cellTypeA)
                    Next
                Next
            Else
                ' The keys are copied before the loop because removing entries while enumerating
                ' Keys directly would throw.
                ReDim Key(DictionaryA.Count) '1つ多く取得
                DictionaryA.Keys.CopyTo(Key, 0)
                For i As Integer = 0 To Key.GetUpperBound(0)
                    ' Only keys that fall inside the rectangle and match the requested kind are
                    ' deleted.
                    If CkgKsFunc.IsInKeyInt64(Key(i),
                                               row1, col1, row2, col2,
                                               cellTypeA, -1, -1) Then
                        Delete(Key(i), cellTypeA)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Empties only the cell level; row and column entries, the template and the grid bits are
        ''' left as they are.
        ''' </summary>
        Private Sub Clear()
            DictionaryA.Clear()
        End Sub
#End Region
        ''' <summary>
        ''' Shifts stored settings to make room for counts new rows or columns starting at
        ''' firstIndex, so that each existing setting stays with its row or column. Only Row and
        ''' Column kinds are accepted.
        ''' </summary>
        Friend Sub Add(ByVal firstIndex As Integer,
                        ByVal counts As Integer,
                        ByVal cellTypeA As CellKind)
            Dim Rows As Integer
            Dim Cols As Integer
            Dim BaseValue As Font = Nothing
            Dim RCValue As New RCValue
            Dim New1 As Long
            Dim Old1 As Long
            Dim Key() As Long
            Dim i As Integer

            Select Case cellTypeA
                Case CellKind.Row
                    ' Chooses to walk positions when the stored cells are at least as many as the
                    ' positions from firstIndex down. Example: 100 rows, 10 columns and firstIndex
                    ' 90 give 100 positions. With 100 or more stored cells every position is
                    ' walked; otherwise only the sorted keys are walked.
                    If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
                        ' Walks from the last row up and copies row r - counts into row r, or
                        ' clears r when the source is empty. Example: inserting 2 rows at 3 moves
                        ' row 3 to 5 and row 4 to 6. Going upward means no source row is
                        ' overwritten before it has been read.
                        For Rows = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                            Old1 = CkgKsFunc.KeyInt64(Rows - counts, Cols, CellKind.Row)
                            New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Row)
                            If DictionaryRC.TryGetValue(Old1, RCValue) Then
                                DictionaryRC(New1) = RCValue
                            Else
                                DictionaryRC.Remove(New1)
                            End If
                            For Cols = 0 To CKG.DicGrid.Cols - 1
                                Old1 = CkgKsFunc.KeyInt64(Rows - counts, Cols, CellKind.Cell)
                                New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Cell)
                                If DictionaryA.TryGetValue(Old1, BaseValue) Then
                                    DictionaryA(New1) = BaseValue
                                Else
                                    DictionaryA.Remove(New1)
                                End If
                            Next Cols
                        Next Rows
                        ' The inserted rows start with no row or cell setting.
                        For Rows = firstIndex To firstIndex + counts - 1
                            New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Row)
                            DictionaryRC.Remove(New1)
                            For Cols = 0 To CKG.DicGrid.Cols - 1
                                New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Cell)
                                DictionaryA.Remove(New1)
                            Next Cols
                        Next Rows
                    Else
                        If DictionaryA.Count > 0 Then
                            ' Sparse path: every stored cell whose row is at or after firstIndex
                            ' moves down by counts. The keys are copied first because the
                            ' dictionary changes inside the loop.
                            ReDim Key(DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(Key, 0)                        'ソート行う
                            Array.Sort(Key)
                            ' The keys are sorted and walked from the largest down. When higher
                            ' rows give larger keys, each entry moves only after the entry sitting
                            ' at its target has already moved.
                            For i = Key.GetUpperBound(0) To 0 Step -1
                                CkgKsFunc.FromKeyInt64(Key(i), Rows, Cols)
                                If Rows >= firstIndex Then
                                    DictionaryA(CkgKsFunc.KeyInt64(Rows + counts, Cols, CellKind.Cell)) = DictionaryA(Key(i))
                                    DictionaryA.Remove(Key(i))
                                End If
                            Next i
                        End If

                        If DictionaryRC.Count > 0 Then
                            ReDim Key(DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(Key, 0)
                            'ソート行う
                            Array.Sort(Key)
                            For i = Key.GetUpperBound(0) To 0 Step -1
                                ' Only row entries are renumbered; column entries keep their keys
                                ' because inserting rows does not change column numbers.
                                If CkgKsFunc.FromKeyInt64(Key(i), Rows, Cols) = CellKind.Row Then
                                    If Rows >= firstIndex Then
                                        DictionaryRC(CkgKsFunc.KeyInt64(Rows + counts, Cols, CellKind.Row)) = DictionaryRC(Key(i))
                                        DictionaryRC.Remove(Key(i))
                                    End If
                                End If
                            Next i
                        End If
                    End If
                ' Column insertion mirrors the row case, with the roles of rows and columns
                ' swapped.
                Case CellKind.Column
                    If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                        For Cols = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                            Old1 = CkgKsFunc.KeyInt64(Rows, Cols - counts, CellKind.Column)
                            New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Column)
                            If DictionaryRC.TryGetValue(Old1, RCValue) Then
                                DictionaryRC(New1) = RCValue
                            Else
                                DictionaryRC.Remove(New1)
                            End If
                            For Rows = 0 To CKG.DicGrid.Rows - 1
                                Old1 = CkgKsFunc.KeyInt64(Rows, Cols - counts, CellKind.Cell)
                                New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Cell)
                                If DictionaryA.TryGetValue(Old1, BaseValue) Then
                                    DictionaryA(New1) = BaseValue
                                Else
                                    DictionaryA.Remove(New1)
                                End If
                            Next Rows
                        Next Cols
                        For Cols = firstIndex To firstIndex + counts - 1
                            New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Column)
                            DictionaryRC.Remove(New1)
                            For Rows = 0 To CKG.DicGrid.Rows - 1
                                New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Cell)
                                DictionaryA.Remove(New1)
                            Next Rows
                        Next Cols
                    Else
                        If DictionaryA.Count > 0 Then
                            ReDim Key(DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(Key, 0)                        'ソート行う
                            Array.Sort(Key)
                            For i = Key.GetUpperBound(0) To 0 Step -1
                                CkgKsFunc.FromKeyInt64(Key(i), Rows, Cols)
                                If Cols >= firstIndex Then
                                    DictionaryA(CkgKsFunc.KeyInt64(Rows, Cols + counts, CellKind.Cell)) = DictionaryA(Key(i))
                                    DictionaryA.Remove(Key(i))
                                End If
                            Next i
                        End If

                        If DictionaryRC.Count > 0 Then
                            ReDim Key(DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(Key, 0)
                            'ソート行う
                            Array.Sort(Key)
                            For i = Key.GetUpperBound(0) To 0 Step -1
                                If CkgKsFunc.FromKeyInt64(Key(i), Rows, Cols) = CellKind.Column Then
                                    If Cols >= firstIndex Then
                                        DictionaryRC(CkgKsFunc.KeyInt64(Rows, Cols + counts, CellKind.Column)) = DictionaryRC(Key(i))
                                        DictionaryRC.Remove(Key(i))
                                    End If
                                End If
                            Next i
                        End If
                    End If
                Case Else
                    ' Cell and DefaultCell have no index to insert at, so they are rejected with
                    ' the resource message Err029.
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
            End Select
        End Sub
        ''' <summary>
        ''' Drops settings for the inclusive range firstIndex to lastIndex of rows or columns and
        ''' moves later ones back by the range length.
        ''' </summary>
        Friend Sub Remove(ByVal firstIndex As Integer,
                           ByVal lastIndex As Integer,
                          ByVal cellTypeA As CellKind)
            Dim Rows As Integer
            Dim Cols As Integer
            Dim MovedFont As Font = Nothing
            Dim RCValue1 As New RCValue
            Dim New1 As Long
            Dim Old1 As Long
            Dim Key() As Long
            Dim i As Integer

            Select Case cellTypeA
                Case CellKind.Row
                    ' Same cost choice as in Add, measured on the rows after lastIndex. Example:
                    ' 100 rows, 10 columns and lastIndex 89 give 10 rows times 10 columns = 100
                    ' positions, so the threshold is 99.
                    If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then
                        ' Walks upward and copies row r into row r - n, where n = lastIndex -
                        ' firstIndex + 1. Example: removing rows 2 to 4 (n = 3) moves row 5 to 2
                        ' and row 6 to 3. Going upward reads each source before it can be
                        ' overwritten.
                        For Rows = lastIndex + 1 To CKG.DicGrid.Rows - 1
                            New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Row)
                            Old1 = CkgKsFunc.KeyInt64(Rows - (lastIndex - firstIndex + 1), Cols, CellKind.Row)
                            If DictionaryRC.TryGetValue(New1, RCValue1) Then
                                DictionaryRC(Old1) = RCValue1
                            Else
                                DictionaryRC.Remove(Old1)
                            End If
                            For Cols = 0 To CKG.DicGrid.Cols - 1
                                New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Cell)
                                Old1 = CkgKsFunc.KeyInt64(Rows - (lastIndex - firstIndex + 1), Cols, CellKind.Cell)
                                If DictionaryA.TryGetValue(New1, MovedFont) Then
                                    DictionaryA(Old1) = MovedFont
                                Else
                                    DictionaryA.Remove(Old1)
                                End If
                            Next Cols
                        Next Rows
                    Else
                        If DictionaryA.Count > 0 Then
                            ReDim Key(DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(Key, 0)                        'ソート行う
                            Array.Sort(Key)
                            ' Walked in ascending order, the mirror of Add. Entries move toward
                            ' lower indexes, so the lower slots are handled before anything lands
                            ' in them.
                            For i = 0 To Key.GetUpperBound(0)
                                CkgKsFunc.FromKeyInt64(Key(i), Rows, Cols)
                                ' Entries inside the removed range are dropped; entries after it
                                ' shift back by the range length.
                                If Rows >= firstIndex And Rows <= lastIndex Then
                                    DictionaryA.Remove(Key(i))
                                ElseIf Rows > lastIndex Then
                                    DictionaryA(CkgKsFunc.KeyInt64(Rows - (lastIndex - firstIndex + 1), Cols, CellKind.Cell)) = DictionaryA(Key(i))
                                    DictionaryA.Remove(Key(i))
                                End If
                            Next i
                        End If

                        If DictionaryRC.Count > 0 Then
                            ReDim Key(DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(Key, 0)
                            'ソート行う
                            Array.Sort(Key)
                            For i = 0 To Key.GetUpperBound(0)
                                ' Only row entries are affected; column entries keep their keys
                                ' when rows are removed.
                                If CkgKsFunc.FromKeyInt64(Key(i), Rows, Cols) = CellKind.Row Then
                                    If Rows >= firstIndex And Rows <= lastIndex Then
                                        DictionaryRC.Remove(Key(i))
                                    ElseIf Rows > lastIndex Then
                                        DictionaryRC(CkgKsFunc.KeyInt64(Rows - (lastIndex - firstIndex + 1), Cols, CellKind.Row)) = DictionaryRC(Key(i))
                                        DictionaryRC.Remove(Key(i))
                                    End If
                                End If
                            Next i
                        End If
                    End If

                ' Column removal mirrors the row case, with rows and columns swapped.
                Case CellKind.Column
                    If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                        For Cols = lastIndex + 1 To CKG.DicGrid.Cols - 1
                            New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Column)
                            Old1 = CkgKsFunc.KeyInt64(Rows, Cols - (lastIndex - firstIndex + 1), CellKind.Column)
                            If DictionaryRC.TryGetValue(New1, RCValue1) Then
                                DictionaryRC(Old1) = RCValue1
                            Else
                                DictionaryRC.Remove(Old1)
                            End If
                            For Rows = 0 To CKG.DicGrid.Rows - 1
                                New1 = CkgKsFunc.KeyInt64(Rows, Cols, CellKind.Cell)
                                Old1 = CkgKsFunc.KeyInt64(Rows, Cols - (lastIndex - firstIndex + 1), CellKind.Cell)
                                If DictionaryA.TryGetValue(New1, MovedFont) Then
                                    DictionaryA(Old1) = MovedFont
                                Else
                                    DictionaryA.Remove(Old1)
                                End If
                            Next Rows
                        Next Cols
                    Else
                        If DictionaryA.Count > 0 Then
                            ReDim Key(DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(Key, 0)                        'ソート行う
                            Array.Sort(Key)
                            For i = 0 To Key.GetUpperBound(0)
                                CkgKsFunc.FromKeyInt64(Key(i), Rows, Cols)
                                If Cols >= firstIndex And Cols <= lastIndex Then
                                    DictionaryA.Remove(Key(i))
                                ElseIf Cols > lastIndex Then
                                    DictionaryA(CkgKsFunc.KeyInt64(Rows, Cols - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(Key(i))
                                    DictionaryA.Remove(Key(i))
                                End If
                            Next i
                        End If

                        If DictionaryRC.Count > 0 Then
                            ReDim Key(DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(Key, 0)
                            'ソート行う
                            Array.Sort(Key)
                            For i = 0 To Key.GetUpperBound(0)
                                If CkgKsFunc.FromKeyInt64(Key(i), Rows, Cols) = CellKind.Column Then
                                    If Cols >= firstIndex And Cols <= lastIndex Then
                                        DictionaryRC.Remove(Key(i))
                                    ElseIf Cols > lastIndex Then
                                        DictionaryRC(CkgKsFunc.KeyInt64(Rows, Cols - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(Key(i))
                                        DictionaryRC.Remove(Key(i))
                                    End If
                                End If
                            Next i
                        End If
                    End If

                Case Else
                    ' As in Add, only Row and Column kinds can be removed.
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
            End Select
        End Sub

        ''' <summary>
        ''' Links the store to its owner and fixes the bit this instance uses in the grid's flags.
        ''' </summary>
        Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Integer, Optional framePosition As FramePosition = FramePosition.NotFrame)
            CKG = RaltaLiaA
            CkgKsFunc = RaltaLiaA.KsFunction
            ' Turns the bit position into a single-bit mask; for example, bitFlg 3 gives 2^3 = 8.
            BitFlgA = CLng(Math.Pow(2D, bitFlg))
            FramePosA = framePosition
        End Sub

    End Class
End Namespace
