' Stores Single values for a sparse grid in two dictionaries keyed by 64-bit keys from
' CkgKsFunc.KeyInt64: one holds individual cells, the other holds whole rows and columns. Each row
' or column entry carries the priority order it was given when written. GetValue resolves a cell
' by its own entry first, then by whichever of its row or column entry has the higher priority
' order, then by the template value. Edits and keyed deletes also update this instance's bit flag
' through CKG.DicGrid, and a row or column edit removes the cell entries it covers. Add and Remove
' shift stored entries when rows or columns are inserted or deleted, picking between a coordinate
' walk and a key-snapshot walk by how many cell entries exist.
Namespace Infrastructure
Friend Class DictSingle
    ''' <summary>
    ''' Row or column entry: the value plus the priority order taken from CKG.SeqPriorityOrder when
    ''' it was written; GetValue compares these orders to decide whether the row or the column wins
    ''' for a cell without its own entry.
    ''' </summary>
    Private Structure RCValue
        Friend Value As Single
        Friend PriorityOrder As Integer
    End Structure
    ''' <summary>
    ''' The owner supplies grid dimensions, priority orders, bit-flag storage, the delete ratio and
    ''' resource strings; CkgKsFunc builds and decodes every key used here.
    ''' </summary>
    Private ReadOnly CKG As RaltaLia, CkgKsFunc As KsFunction
    ''' <summary>
    ''' Cell-level entries, keyed with CellKind.Cell; an entry here takes precedence over any row,
    ''' column or template value in GetValue.
    ''' </summary>
    Private ReadOnly DictionaryA As New Dictionary(Of Long, Single)
    ''' <summary>
    ''' Row and column entries share this one dictionary; Add and Remove tell them apart by the
    ''' CellKind that FromKeyInt64 returns.
    ''' </summary>
    Private ReadOnly DictionaryRC As New Dictionary(Of Long, RCValue)
    ''' <summary>
    ''' Single-bit mask set in the constructor, handed to DicGrid.EditBitFLG on cell, row and column
    ''' edits and to DeleteBitFLG on keyed deletes.
    ''' </summary>
    Private ReadOnly BitFlgA As Long
    Friend ReadOnly Property BitFlg() As Long
        Get
            Return BitFlgA
        End Get
    End Property
    ''' <summary>
    ''' Fallback returned when neither a cell entry nor a deciding row or column entry exists; only
    ''' Edit with CellKind.DefaultCell writes it.
    ''' </summary>
    Private TemplateVal As Single
    Private ReadOnly FramePosA As FramePosition

    ''' <summary>
    ''' Looks up the row entry under the key built from the row with column -1; returns False and
    ''' leaves value and priorityOrder untouched when the row has no entry.
    ''' </summary>
    Friend Function TryGetRowValue(row As Integer, ByRef value As Single, ByRef priorityOrder As Integer) As Boolean
        Dim rcVal As RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1L, CellKind.Row), rcVal) Then
            value = rcVal.Value
            priorityOrder = rcVal.PriorityOrder
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Column counterpart of TryGetRowValue, keyed with row -1.
    ''' </summary>
    Friend Function TryGetColValue(Col As Integer, ByRef value As Single, ByRef priorityOrder As Integer) As Boolean
        Dim rcVal As RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1L, Col, CellKind.Column), rcVal) Then
            value = rcVal.Value
            priorityOrder = rcVal.PriorityOrder
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads only the cell's own entry; row, column and template fallbacks are not consulted, so
    ''' False can come back even where GetValue still returns a value.
    ''' </summary>
    Friend Function TryGetCellValue(row As Integer, col As Integer, ByRef value As Single) As Boolean
        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
    End Function

    ''' <summary>
    ''' Gets the cell value.
    ''' </summary>
    Friend Function GetValue(row As Integer, col As Integer, cellTypeA As CellKind) As Single
        Select Case cellTypeA '.VisualStudio（スルー）
            Case CellKind.Row, CellKind.Column
                Dim rcVal As RCValue
                ' For a Row or Column request the key is built from row and col as given, and a
                ' missing entry falls back to the template value, never to a cell entry.
                If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), rcVal) Then
                    Return rcVal.Value
                Else
                    Return TemplateVal
                End If
            Case CellKind.Cell
                Dim value As Single
                If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), value) Then
                    Return value
                Else
                    Dim valueR As RCValue
                    ' A missing row or column entry gets priority -1 while its value stays at the
                    ' default, so a present entry with an order of 0 or more beats it.
                    If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), valueR) Then
                        valueR.PriorityOrder = -1
                    End If
                    Dim valueC As RCValue
                    If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), valueC) Then
                        valueC.PriorityOrder = -1
                    End If
                    ' Example: a row entry with order 5 and a column entry with order 3 returns
                    ' the row value; if neither exists both orders are -1 and the template value
                    ' is returned, as it also is when two stored orders are equal.
                    If valueR.PriorityOrder > valueC.PriorityOrder Then
                        Return valueR.Value
                    ElseIf valueC.PriorityOrder > valueR.PriorityOrder Then
                        Return valueC.Value
                    Else
                        Return TemplateVal
                    End If
                End If
            Case CellKind.DefaultCell
                Return TemplateVal
            ' Any other CellKind value is outside what this store handles.
            Case Else
                Throw New InvalidOperationException("An unexpected error has occured.")
        End Select
    End Function

    ''' <summary>
    ''' Edits the cell value.
    ''' </summary>
    Friend Sub Edit(row As Integer, col As Integer, cellTypeA As CellKind, newValue As Single)
        Select Case cellTypeA '.VisualStudio（スルー）
            Case CellKind.Row, CellKind.Column
                ' The entry is stamped with CKG.SeqPriorityOrder so GetValue can compare it with
                ' the crossing column or row entry.
                Dim key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                Dim rcVal As RCValue
                rcVal.PriorityOrder = CKG.SeqPriorityOrder
                rcVal.Value = newValue
                DictionaryRC(key) = rcVal
                'ビットフラグを編集する
                CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)
                ' After a row or column value is set, the cell entries along it are deleted so
                ' GetValue falls through to the new value; this is skipped when the grid has no
                ' rows or no columns. Example: editing row 2 on a grid with 5 columns deletes
                ' cells (2,0) to (2,5) through the range Delete, which also clears their bit
                ' flags.
                If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
                    Select Case cellTypeA '.VisualStudio（スルー）
                        Case CellKind.Row
                            Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                        Case CellKind.Column
                            ' Same for a column: cells from row 0 to DicGrid.Rows at that column
                            ' are deleted.
                            Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                    End Select
                End If
            Case CellKind.Cell
                Dim key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                DictionaryA(key) = newValue
                'ビットフラグを編集する
                CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)
            ' Only the template changes; no bit flag is touched and no stored entry is removed.
            Case CellKind.DefaultCell
                TemplateVal = newValue
        End Select
    End Sub

    ''' <summary>
    ''' Removes a raw key without touching bit flags; keys at or above the threshold below go to the
    ''' row/column dictionary, all others to the cell dictionary.
    ''' </summary>
    Friend Sub DelByDicIndex(key As Long)
        If key >= 1000000000000000000L Then
            DictionaryRC.Remove(key)
        Else
            DictionaryA.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Keyed delete: removes the entry from the dictionary DelByDicIndex picks, then clears this
    ''' instance's bit for the key through DicGrid.DeleteBitFLG.
    ''' </summary>
    Private Sub Delete(key As Long, cellTypeA As CellKind)
        DelByDicIndex(key)
        'ビットフラグを削除する
        CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
    End Sub

    Friend Sub Delete(row As Integer, col As Integer, cellTypeA As CellKind)
        Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
    End Sub

    ''' <summary>
    ''' Deletes entries of the given kind between two corners, inclusive. For Row or Column the
    ''' cross-axis bounds are forced to -1, the same placeholder TryGetRowValue and TryGetColValue
    ''' put in row and column keys.
    ''' </summary>
    Friend Sub Delete(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, cellTypeA As CellKind)
        Dim rowA As Integer, colA As Integer, keysA() As Long = {}
        Select Case cellTypeA '.VisualStudio（スルー）
            Case CellKind.Column
                row1 = -1
                row2 = -1
            Case CellKind.Row
                col1 = -1
                col2 = -1
            Case CellKind.DefaultCell
                Delete(rowA, colA, cellTypeA)
                Exit Sub
        End Select
        ' Row and Column ranges, and cell ranges where DictionaryA.Count times CKG.DeleteRatio is
        ' below (row2-row1)*(col2-col1), visit each coordinate; otherwise existing cell keys are
        ' scanned. Example: 10 entries, ratio 2, corners (0,0)-(3,4) gives 20 < 12, false, so the
        ' key scan runs. The product uses differences, not inclusive counts, so a single-row range
        ' gives 0.
        If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column OrElse DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
            'ループの回数が少ない場合
            For rowA = row1 To row2
                For colA = col1 To col2
                    Delete(rowA, colA, cellTypeA)
                Next colA
            Next rowA
        Else
            'データの数が少ない場合
            ReDim keysA(DictionaryA.Count - 1)
            ' Keys are copied to an array first because removing entries while enumerating
            ' Dictionary.Keys would throw.
            DictionaryA.Keys.CopyTo(keysA, 0)
            For rowA = 0 To keysA.GetUpperBound(0)
                ' Only keys IsInKeyInt64 accepts for these corners and kind are deleted, each
                ' through the keyed Delete so its bit flag is cleared too.
                If CkgKsFunc.IsInKeyInt64(keysA(rowA), row1, col1, row2, col2, cellTypeA, -1, -1) Then
                    Delete(keysA(rowA), cellTypeA)
                End If
            Next rowA
        End If
    End Sub

    ''' <summary>
    ''' Empties only the cell dictionary; row and column entries and the template are kept.
    ''' </summary>
    Private Sub Clear()
        DictionaryA.Clear()
    End Sub

    ''' <summary>
    ''' Inserts counts rows or columns at firstIndex by moving entries at or after firstIndex up by
    ''' counts; bit flags are not touched, and only Row and Column are accepted.
    ''' </summary>
    Friend Sub Add(firstIndex As Integer, counts As Integer, cellTypeA As CellKind)
        Dim rowB As Integer, colB As Integer, valueA As Single, key1 As Long, key2 As Long, rcVal As RCValue
        Select Case cellTypeA '.VisualStudio（スルー）
            Case CellKind.Row
                ' The coordinate walk is taken when the cell entry count reaches the number of
                ' cells from firstIndex to the last row. Example: 10 rows, 5 columns, firstIndex 4
                ' gives (10-4)*5-1 = 29, so 30 or more entries take it.
                If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
                    'データ数が多い時
                    For rowB = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                        ' Rows are walked bottom up, copying row rowB-counts into rowB, so each
                        ' source is read before a later iteration overwrites it; a missing source
                        ' removes the destination so stale data does not survive. Example:
                        ' inserting 2 rows at 3 in a 10-row grid copies rows 7 down to 3 into rows
                        ' 9 down to 5.
                        key2 = CkgKsFunc.KeyInt64(rowB - counts, colB, CellKind.Row)
                        key1 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Row)
                        If DictionaryRC.TryGetValue(key2, rcVal) Then
                            DictionaryRC(key1) = rcVal
                        Else
                            DictionaryRC.Remove(key1)
                        End If
                        For colB = 0 To CKG.DicGrid.Cols - 1
                            key2 = CkgKsFunc.KeyInt64(rowB - counts, colB, CellKind.Cell)
                            key1 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Cell)
                            If DictionaryA.TryGetValue(key2, valueA) Then
                                DictionaryA(key1) = valueA
                            Else
                                DictionaryA.Remove(key1)
                            End If
                        Next colB
                    Next rowB
                    ' The opened rows, firstIndex through firstIndex+counts-1, are emptied of row
                    ' and cell entries so they read as unset.
                    For rowB = firstIndex To firstIndex + counts - 1
                        key1 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Row)
                        DictionaryRC.Remove(key1)
                        For colB = 0 To CKG.DicGrid.Cols - 1
                            key1 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Cell)
                            DictionaryA.Remove(key1)
                        Next colB
                    Next rowB
                Else
                    'データ数が少ない時
                    Dim keys() As Long
                    ' Sparse path: only existing keys are visited, from a sorted snapshot, because
                    ' the dictionary changes while keys are processed.
                    If DictionaryA.Count > 0 Then
                        ReDim keys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(keys, 0)
                        Array.Sort(keys)
                        ' The snapshot is walked from the highest key down; each move writes to a
                        ' key that may already hold an entry, so the visiting order decides which
                        ' entries move before their key is overwritten.
                        For idx8 As Integer = keys.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(keys(idx8), rowB, colB)
                            ' Cells at or after the insertion row move down by counts; cells above
                            ' it stay.
                            If rowB >= firstIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(rowB + counts, colB, CellKind.Cell)) = DictionaryA(keys(idx8))
                                DictionaryA.Remove(keys(idx8))
                            End If
                        Next idx8
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim keys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(keys, 0)
                        Array.Sort(keys)
                        For idx8 As Integer = keys.GetUpperBound(0) To 0 Step -1
                            ' Only row entries shift on a row insert; column entries in the same
                            ' dictionary stay put.
                            If CkgKsFunc.FromKeyInt64(keys(idx8), rowB, colB) = CellKind.Row Then
                                If rowB >= firstIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(rowB + counts, colB, CellKind.Row)) = DictionaryRC(keys(idx8))
                                    DictionaryRC.Remove(keys(idx8))
                                End If
                            End If
                        Next idx8
                    End If
                End If
            Case CellKind.Column
                ' Same test for columns, e.g. 8 columns, 6 rows and firstIndex 2 gives (8-2)*6-1 =
                ' 35, so 36 or more entries take the coordinate walk.
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    'データ数が多い時
                    For colB = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                        key2 = CkgKsFunc.KeyInt64(rowB, colB - counts, CellKind.Column)
                        key1 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Column)
                        If DictionaryRC.TryGetValue(key2, rcVal) Then
                            DictionaryRC(key1) = rcVal
                        Else
                            DictionaryRC.Remove(key1)
                        End If
                        For rowB = 0 To CKG.DicGrid.Rows - 1
                            key2 = CkgKsFunc.KeyInt64(rowB, colB - counts, CellKind.Cell)
                            key1 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Cell)
                            If DictionaryA.TryGetValue(key2, valueA) Then
                                DictionaryA(key1) = valueA
                            Else
                                DictionaryA.Remove(key1)
                            End If
                        Next rowB
                    Next colB
                    ' The inserted columns are emptied of column and cell entries.
                    For colB = firstIndex To firstIndex + counts - 1
                        key1 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Column)
                        DictionaryRC.Remove(key1)
                        For rowB = 0 To CKG.DicGrid.Rows - 1
                            key1 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Cell)
                            DictionaryA.Remove(key1)
                        Next rowB
                    Next colB
                Else
                    'データ数が少ない時
                    Dim keys() As Long
                    If DictionaryA.Count > 0 Then
                        ReDim keys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(keys, 0)
                        Array.Sort(keys)
                        For idx8 As Integer = keys.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(keys(idx8), rowB, colB)
                            If colB >= firstIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(rowB, colB + counts, CellKind.Cell)) = DictionaryA(keys(idx8))
                                DictionaryA.Remove(keys(idx8))
                            End If
                        Next idx8
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim keys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(keys, 0)
                        Array.Sort(keys)
                        For idx8 As Integer = keys.GetUpperBound(0) To 0 Step -1
                            ' Only column entries move on a column insert.
                            If CkgKsFunc.FromKeyInt64(keys(idx8), rowB, colB) = CellKind.Column Then
                                If colB >= firstIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(rowB, colB + counts, CellKind.Column)) = DictionaryRC(keys(idx8))
                                    DictionaryRC.Remove(keys(idx8))
                                End If
                            End If
                        Next idx8
                    End If
                End If
            ' Cell and DefaultCell kinds raise the resource string Err029.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' Deletes rows or columns firstIndex through lastIndex inclusive and moves later entries back
    ''' by the span lastIndex-firstIndex+1; bit flags are not touched.
    ''' </summary>
    Friend Sub Remove(firstIndex As Integer, lastIndex As Integer, cellTypeA As CellKind)
        Dim rowB As Integer, colB As Integer, valueA As Single, key1 As Long, key2 As Long, rcVal As RCValue
        Select Case cellTypeA '.VisualStudio（スルー）
            Case CellKind.Row
                ' The test counts cells after lastIndex: 10 rows, 5 columns and lastIndex 4 give
                ' (10-4-1)*5-1 = 24, so 25 or more cell entries take the coordinate walk.
                If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then
                    'データ数が多い時
                    For rowB = lastIndex + 1 To CKG.DicGrid.Rows - 1
                        key2 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Row)
                        ' Rows are walked in ascending order, so row rowB is read as a source
                        ' before the iteration for rowB plus the span overwrites it. Example:
                        ' removing rows 2 to 4 gives a span of 3, so row 5 lands on row 2 and row
                        ' 9 on row 6.
                        key1 = CkgKsFunc.KeyInt64(rowB - (lastIndex - firstIndex + 1), colB, CellKind.Row)
                        If DictionaryRC.TryGetValue(key2, rcVal) Then
                            DictionaryRC(key1) = rcVal
                        Else
                            DictionaryRC.Remove(key1)
                        End If
                        For colB = 0 To CKG.DicGrid.Cols - 1
                            key2 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Cell)
                            key1 = CkgKsFunc.KeyInt64(rowB - (lastIndex - firstIndex + 1), colB, CellKind.Cell)
                            If DictionaryA.TryGetValue(key2, valueA) Then
                                DictionaryA(key1) = valueA
                            Else
                                DictionaryA.Remove(key1)
                            End If
                        Next colB
                    Next rowB
                Else
                    'データ数が少ない時
                    If DictionaryA.Count > 0 Then
                        Dim keys(DictionaryA.Count - 1) As Long
                        DictionaryA.Keys.CopyTo(keys, 0)
                        Array.Sort(keys)
                        ' Ascending over the sorted snapshot: entries inside the removed range are
                        ' dropped, entries past lastIndex move back by the span, earlier entries
                        ' stay.
                        For idx9 As Integer = 0 To keys.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(keys(idx9), rowB, colB)
                            If rowB >= firstIndex And rowB <= lastIndex Then
                                DictionaryA.Remove(keys(idx9))
                            ElseIf rowB > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(rowB - (lastIndex - firstIndex + 1), colB, CellKind.Cell)) = DictionaryA(keys(idx9))
                                DictionaryA.Remove(keys(idx9))
                            End If
                        Next idx9
                    End If
                    If DictionaryRC.Count > 0 Then
                        Dim keys(DictionaryRC.Count - 1) As Long
                        DictionaryRC.Keys.CopyTo(keys, 0)
                        Array.Sort(keys)
                        For idx9 As Integer = 0 To keys.GetUpperBound(0)
                            ' Only row entries shift for a row removal; column entries remain.
                            If CkgKsFunc.FromKeyInt64(keys(idx9), rowB, colB) = CellKind.Row Then
                                If rowB >= firstIndex And rowB <= lastIndex Then
                                    DictionaryRC.Remove(keys(idx9))
                                ElseIf rowB > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(rowB - (lastIndex - firstIndex + 1), colB, CellKind.Row)) = DictionaryRC(keys(idx9))
                                    DictionaryRC.Remove(keys(idx9))
                                End If
                            End If
                        Next idx9
                    End If
                End If
            Case CellKind.Column
                ' Column test: 8 columns, 6 rows and firstIndex 2 give (8-2)*6-1 = 35, so 36 or
                ' more entries take the coordinate walk.
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    'データ数が多い時
                    For colB = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        key2 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Column)
                        ' Columns after lastIndex are copied left by the span in ascending order,
                        ' and a destination is cleared whenever its source has no entry.
                        key1 = CkgKsFunc.KeyInt64(rowB, colB - (lastIndex - firstIndex + 1), CellKind.Column)
                        If DictionaryRC.TryGetValue(key2, rcVal) Then
                            DictionaryRC(key1) = rcVal
                        Else
                            DictionaryRC.Remove(key1)
                        End If
                        For rowB = 0 To CKG.DicGrid.Rows - 1
                            key2 = CkgKsFunc.KeyInt64(rowB, colB, CellKind.Cell)
                            key1 = CkgKsFunc.KeyInt64(rowB, colB - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(key2, valueA) Then
                                DictionaryA(key1) = valueA
                            Else
                                DictionaryA.Remove(key1)
                            End If
                        Next rowB
                    Next colB
                Else
                    'データ数が少ない時
                    If DictionaryA.Count > 0 Then
                        Dim keys(DictionaryA.Count - 1) As Long
                        DictionaryA.Keys.CopyTo(keys, 0)
                        Array.Sort(keys)
                        For idx9 As Integer = 0 To keys.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(keys(idx9), rowB, colB)
                            ' Cells in removed columns are dropped; cells to their right move left
                            ' by the span.
                            If colB >= firstIndex And colB <= lastIndex Then
                                DictionaryA.Remove(keys(idx9))
                            ElseIf colB > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(rowB, colB - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(keys(idx9))
                                DictionaryA.Remove(keys(idx9))
                            End If
                        Next idx9
                    End If
                    If DictionaryRC.Count > 0 Then
                        Dim keys(DictionaryRC.Count - 1) As Long
                        DictionaryRC.Keys.CopyTo(keys, 0)
                        Array.Sort(keys)
                        For idx9 As Integer = 0 To keys.GetUpperBound(0)
                            ' Only column entries move for a column removal.
                            If CkgKsFunc.FromKeyInt64(keys(idx9), rowB, colB) = CellKind.Column Then
                                If colB >= firstIndex And colB <= lastIndex Then
                                    DictionaryRC.Remove(keys(idx9))
                                ElseIf colB > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(rowB, colB - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(keys(idx9))
                                    DictionaryRC.Remove(keys(idx9))
                                End If
                            End If
                        Next idx9
                    End If
                End If
            ' Cell and DefaultCell kinds raise the resource string Err029, as in Add.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the owner and its KsFunction for building keys, and records the frame position.
    ''' </summary>
    Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Integer, Optional framePosition As FramePosition = FramePosition.NotFrame)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        ' The argument is an exponent: bitFlg 3 gives a mask of 8; Math.Pow works in Double, and
        ' CLng turns the exact power of two back into a Long.
        BitFlgA = CLng(Math.Pow(2.0#, bitFlg))
        FramePosA = framePosition
    End Sub
End Class
End Namespace
