' Stores Int32 values for a grid at four levels: individual cells, whole rows, whole columns and
' one default value. Each position is turned into one Int64 key by the shared KsFunction. Cells
' live in one dictionary and rows and columns in another, where each entry also carries a priority
' order. GetValue resolves a cell in this order: the cell's own entry, then the more recently
' ordered of its row and column entries, then the default. Edit and Delete also report each
' written or removed key to the owner's DicGrid together with this instance's bit flag. Add and
' Remove shift stored entries when rows or columns are inserted or deleted.
Namespace Infrastructure
''' <summary>
''' Values are kept sparsely, so a position with no entry costs no memory and falls back through the
''' lookup order in GetValue.
''' </summary>
Friend Class DictInt32
    ''' <summary>
    ''' Owning grid object, which supplies DicGrid (sizes and bit-flag bookkeeping),
    ''' SeqPriorityOrder, DeleteRatio and ResMan.
    ''' </summary>
    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction
    ''' <summary>
    ''' Cell-level values, keyed by KeyInt64(row, col, CellKind.Cell).
    ''' </summary>
    Private ReadOnly DictionaryA As Dictionary(Of Int64, Int32) = New Dictionary(Of Int64, Int32)
    ''' <summary>
    ''' Row- and column-level values; each entry keeps the priority order it was given when it was
    ''' written.
    ''' </summary>
    Private ReadOnly DictionaryRC As Dictionary(Of Int64, RCValue) = New Dictionary(Of Long, RCValue)
    ''' <summary>
    ''' A single power-of-two bit set by the constructor, passed to DicGrid with every key this
    ''' instance writes or deletes.
    ''' </summary>
    Private ReadOnly BitFlgA As Int64
    Friend ReadOnly Property BitFlg As Int64
        Get
            Return BitFlgA
        End Get
    End Property

    ''' <summary>
    ''' Looks up a whole-row entry using column -1 as the key's column part, and returns both its
    ''' value and its priority order.
    ''' </summary>
    Friend Function TryGetRowValue(row As Int32, ByRef value As Int32, ByRef priorityOrder As Int32) As Boolean
        Dim rcValue As RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), rcValue) Then
            value = rcValue.Value
            priorityOrder = rcValue.PriorityOrder
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Mirror of TryGetRowValue for a whole column, using row -1 as the key's row part.
    ''' </summary>
    Friend Function TryGetColValue(Col As Int32, ByRef value As Int32, ByRef priorityOrder As Int32) As Boolean
        Dim rcValue As RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), rcValue) Then
            value = rcValue.Value
            priorityOrder = rcValue.PriorityOrder
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads only an explicit cell entry; unlike GetValue it does not fall back to row, column or
    ''' default values.
    ''' </summary>
    Friend Function TryGetCellValue(row As Int32, col As Int32, ByRef value As Int32) As Boolean
        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
    End Function
    ''' <summary>
    ''' Fallback value, changed only through Edit with CellKind.DefaultCell.
    ''' </summary>
    Private TemplateVal As Int32
    Private ReadOnly FramePosA As FramePosition

    Friend Function GetValue(row As Int32, col As Int32, cellTypeA As CellKind) As Int32

        Select Case cellTypeA
            Case CellKind.Row, CellKind.Column
                Dim value As RCValue
                ' The key for a row or column lookup is built from the row and col exactly as
                ' passed, so callers must pass the same placeholder coordinates that Edit used
                ' when it stored the entry.
                If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), value) Then
                    Return value.Value
                Else
                    Return TemplateVal
                End If
            Case CellKind.Cell
                Dim value As Int32
                If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), value) Then
                    Return value
                Else
                    ' RCValue is a structure, so a failed TryGetValue leaves a default instance
                    ' with Value 0 and PriorityOrder 0. Setting PriorityOrder to -1 makes a
                    ' missing entry lose to any stored entry whose order is 0 or higher.
                    Dim rValue As RCValue
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), rValue) = False Then
                        rValue.PriorityOrder = -1
                    End If
                    Dim cValue As RCValue
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), cValue) = False Then
                        cValue.PriorityOrder = -1
                    End If
                    ' Worked example: the row entry has order 5 and the column entry has order 7,
                    ' so the column value is returned. If neither entry exists, both orders are -1
                    ' and the tie returns TemplateVal. Two stored entries with equal order also
                    ' fall through to TemplateVal.
                    If rValue.PriorityOrder > cValue.PriorityOrder Then
                        Return rValue.Value
                    ElseIf cValue.PriorityOrder > rValue.PriorityOrder Then
                        Return cValue.Value
                    Else
                        Return TemplateVal
                    End If
                End If

            Case CellKind.DefaultCell
                Return TemplateVal
        End Select
        ' Reached only for a CellKind value that none of the cases above handles.
        Throw New InvalidOperationException("An unexpected error has occured.")
    End Function

    ''' <summary>
    ''' Writes a value at the level given by cellTypeA; any other kind is silently ignored.
    ''' </summary>
    Friend Sub Edit(row As Int32, col As Int32, cellTypeA As CellKind, newValue As Int32)
        Select Case cellTypeA
            Case CellKind.Row, CellKind.Column
                Dim KeyVall = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                Dim wkRcValue As RCValue
                ' The entry takes the owner's current SeqPriorityOrder, which GetValue compares
                ' against the crossing row or column entry to decide which one shows in a cell.
                wkRcValue.PriorityOrder = CKG.SeqPriorityOrder
                wkRcValue.Value = newValue
                DictionaryRC(KeyVall) = wkRcValue
                CKG.DicGrid.EditBitFLG(KeyVall, cellTypeA, BitFlgA)
                ' Explicit cells outrank row and column values in GetValue, so the cells on the
                ' edited row or column are cleared to let the new value show through. This is
                ' skipped while the grid has no rows or no columns.
                If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
                    Select Case cellTypeA
                        Case CellKind.Row
                            'rowの場合、対応するRow上のCellを全削除
                            Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                        Case CellKind.Column
                            'columnの場合、対応するColumn上のCellを全削除
                            Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                    End Select
                End If

            Case CellKind.Cell
                Dim keyVal = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                DictionaryA(keyVal) = newValue
                CKG.DicGrid.EditBitFLG(keyVal, cellTypeA, BitFlgA)

            Case CellKind.DefaultCell
                TemplateVal = newValue

            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Chooses the dictionary from the key's magnitude alone: keys at or above this threshold are
    ''' treated as row or column entries, and all smaller keys as cell entries. Removing an absent
    ''' key has no effect.
    ''' </summary>
    Friend Sub DelByDicIndex(key As Int64)
        If key >= 1000000000000000000 Then
            DictionaryRC.Remove(key)
        Else
            DictionaryA.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Every single-key deletion goes through here, so the dictionary and DicGrid's flag
    ''' bookkeeping for this instance stay in step.
    ''' </summary>
    Private Sub Delete(key As Int64, cellTypeA As CellKind)
        DelByDicIndex(key)
        CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
    End Sub

    Friend Sub Delete(row As Int32, col As Int32, cellTypeA As CellKind)
        Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
    End Sub

    ''' <summary>
    ''' Deletes every entry of one kind inside the inclusive rectangle (row1, col1)-(row2, col2).
    ''' For a whole row or column, the unused coordinate is forced to -1 so it matches the keys Edit
    ''' builds.
    ''' </summary>
    Friend Sub Delete(row1 As Int32, col1 As Int32, row2 As Int32, col2 As Int32, cellTypeA As CellKind)
        Dim row As Int32, col As Int32
        Dim DicKeys() As Int64 = {}
        Select Case cellTypeA
            Case CellKind.Column : row1 = -1 : row2 = -1
            Case CellKind.Row : col1 = -1 : col2 = -1
            ' The default value has no position, so only the single-key path is used and the range
            ' is ignored.
            Case CellKind.DefaultCell : Delete(row, col, cellTypeA) : Exit Sub
        End Select

        'Dictionaryより選択範囲が広い場合、
        If DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
            ' Visits every coordinate in the range and deletes it by key, whether or not an entry
            ' exists there.
            For row = row1 To row2
                For col = col1 To col2
                    Delete(row, col, cellTypeA)
                Next
            Next
        Else
            ' Copies the keys into an array first, because removing entries from a Dictionary
            ' while enumerating its Keys collection throws.
            If cellTypeA = CellKind.Cell Then
                ReDim DicKeys(DictionaryA.Count)
                DictionaryA.Keys.CopyTo(DicKeys, 0)
            Else
                ReDim DicKeys(DictionaryRC.Count)
                DictionaryRC.Keys.CopyTo(DicKeys, 0)
            End If
            Dim ii As Int32 = DicKeys.GetUpperBound(0)
            ' Here row is reused as an index into the key array, not as a grid row.
            For row = 0 To ii
                ' IsInKeyInt64 decides whether each stored key falls inside the rectangle for the
                ' requested kind.
                If CkgKsFunc.IsInKeyInt64(DicKeys(row), row1, col1, row2, col2, cellTypeA, -1, -1) Then
                    Delete(DicKeys(row), cellTypeA)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Empties only the cell dictionary; row, column and default values are kept.
    ''' </summary>
    Private Sub Clear()
        DictionaryA.Clear()
    End Sub

    ''' <summary>
    ''' Shifts entries to make room for counts new rows or columns starting at firstIndex. Entries
    ''' at or beyond firstIndex move down or right by counts. Any other kind throws.
    ''' </summary>
    Friend Sub Add(firstIndex As Int32, counts As Int32, cellTypeA As CellKind)
        Dim row As Int32, col As Int32, KeyVal As Int64, KeyVal2 As Int64, wkValue As RCValue
        Dim WkVal As Int32
        Dim DicKeys() As Int64, i As Int32
        Select Case cellTypeA
            Case CellKind.Row
                ' Dense path, used when the cell dictionary holds at least as many entries as
                ' there are cells from firstIndex to the end of the grid. Example: 10 rows, 4
                ' columns and firstIndex 3 give 7 * 4 = 28, so the dense path is taken once Count
                ' is 28 or more.
                If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
                    ' Works from the bottom row upward, copying each row from the row counts above
                    ' it. Rows already written are always below the current row, so each source is
                    ' read before it can be overwritten. Example: with 10 rows, firstIndex 3 and
                    ' counts 2, rows 9 to 5 receive the contents of rows 7 to 3.
                    For row = (CKG.DicGrid.Rows - 1) To (firstIndex + counts) Step -1
                        KeyVal2 = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Row)
                        KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                        If DictionaryRC.TryGetValue(KeyVal2, wkValue) Then
                            DictionaryRC(KeyVal) = wkValue
                        Else
                            ' A target with no source entry is cleared so that no stale value
                            ' stays at the shifted position.
                            DictionaryRC.Remove(KeyVal)
                        End If
                        For col = 0 To CKG.DicGrid.Cols - 1
                            KeyVal2 = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Cell)
                            KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyVal2, WkVal) Then
                                DictionaryA(KeyVal) = WkVal
                            Else
                                DictionaryA.Remove(KeyVal)
                            End If
                        Next
                    Next
                    ' The newly opened rows still hold copies of their old contents after the
                    ' shift, so they are cleared and left empty.
                    For row = firstIndex To (firstIndex + counts - 1)
                        KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                        DictionaryRC.Remove(KeyVal)
                        For col = 0 To CKG.DicGrid.Cols - 1
                            KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            DictionaryA.Remove(KeyVal)
                        Next
                    Next
                Else
                    ' Sparse path: only keys that exist are visited. Snapshots are sorted and
                    ' walked from the largest key down, and each moved entry is re-keyed to row +
                    ' counts.
                    If DictionaryA.Count > 0 Then
                        ReDim DicKeys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(DicKeys, 0)
                        Array.Sort(DicKeys)
                        For i = DicKeys.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(DicKeys(i), row, col)
                            If row >= firstIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Cell)) = DictionaryA(DicKeys(i))
                                DictionaryA.Remove(DicKeys(i))
                            End If
                        Next
                    End If

                    ' Only whole-row entries are shifted; whole-column entries keep their keys
                    ' when rows are inserted.
                    If DictionaryRC.Count > 0 Then
                        ReDim DicKeys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(DicKeys, 0)
                        Array.Sort(DicKeys)
                        For i = DicKeys.GetUpperBound(0) To 0 Step -1
                            If CkgKsFunc.FromKeyInt64(DicKeys(i), row, col) = CellKind.Row AndAlso row >= firstIndex Then
                                DictionaryRC(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Row)) = DictionaryRC(DicKeys(i))
                                DictionaryRC.Remove(DicKeys(i))
                            End If
                        Next
                    End If
                End If
            ' Column counterpart of the row insertion above, moving entries right by counts and
            ' comparing the cell count with the number of cells from column firstIndex onward.
            Case CellKind.Column
                ' Example: 6 columns, 5 rows and firstIndex 2 give 4 * 5 = 20, so the dense path
                ' is taken once Count is 20 or more.
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    For col = CKG.DicGrid.Cols - 1 To (firstIndex + counts) Step -1
                        KeyVal2 = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Column)
                        KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                        If DictionaryRC.TryGetValue(KeyVal2, wkValue) Then
                            DictionaryRC(KeyVal) = wkValue
                        Else
                            DictionaryRC.Remove(KeyVal)
                        End If
                        For row = 0 To CKG.DicGrid.Rows - 1
                            KeyVal2 = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Cell)
                            KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyVal2, WkVal) Then
                                DictionaryA(KeyVal) = WkVal
                            Else
                                DictionaryA.Remove(KeyVal)
                            End If
                        Next
                    Next
                    For col = firstIndex To (firstIndex + counts - 1)
                        KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                        DictionaryRC.Remove(KeyVal)
                        For row = 0 To CKG.DicGrid.Rows - 1
                            KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            DictionaryA.Remove(KeyVal)
                        Next
                    Next
                Else
                    ' Sparse path for columns: sorted keys walked from the largest down, with each
                    ' cell at or right of firstIndex re-keyed to col + counts.
                    If DictionaryA.Count > 0 Then
                        ReDim DicKeys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(DicKeys, 0)
                        Array.Sort(DicKeys)
                        For i = DicKeys.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(DicKeys(i), row, col)
                            If col >= firstIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Cell)) = DictionaryA(DicKeys(i))
                                DictionaryA.Remove(DicKeys(i))
                            End If
                        Next
                    End If

                    If DictionaryRC.Count > 0 Then
                        ReDim DicKeys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(DicKeys, 0)
                        Array.Sort(DicKeys)
                        For i = DicKeys.GetUpperBound(0) To 0 Step -1
                            If CkgKsFunc.FromKeyInt64(DicKeys(i), row, col) = CellKind.Column AndAlso col >= firstIndex Then
                                DictionaryRC(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Column)) = DictionaryRC(DicKeys(i))
                                DictionaryRC.Remove(DicKeys(i))
                            End If
                        Next
                    End If
                End If
            ' Only whole rows or whole columns can be inserted; any other kind raises an
            ' InvalidOperationException whose message comes from the owner's resources.
            Case Else : Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' Removes rows or columns firstIndex to lastIndex inclusive, and shifts later entries back by
    ''' n = lastIndex - firstIndex + 1.
    ''' </summary>
    Friend Sub Remove(firstIndex As Int32, lastIndex As Int32, cellTypeA As CellKind)
        Dim row As Int32, col As Int32, KeyVal As Int64, KeyVal2 As Int64, wkValue As RCValue
        Dim WkVal As Int32
        Dim DicKeys() As Int64, i As Int32
        Select Case cellTypeA
            Case CellKind.Row
                If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then
                    ' Dense path, walking upward. Each target row lies n above its source, so
                    ' every source row is read before any later step writes to it. Example:
                    ' firstIndex 2 and lastIndex 4 give n = 3, so row 7's entries move to row 4.
                    For row = (lastIndex + 1) To CKG.DicGrid.Rows - 1
                        KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                        KeyVal2 = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)
                        If DictionaryRC.TryGetValue(KeyVal, wkValue) Then
                            DictionaryRC(KeyVal2) = wkValue
                        Else
                            DictionaryRC.Remove(KeyVal2)
                        End If
                        For col = 0 To CKG.DicGrid.Cols - 1
                            KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            KeyVal2 = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyVal, WkVal) Then
                                DictionaryA(KeyVal2) = WkVal
                            Else
                                DictionaryA.Remove(KeyVal2)
                            End If
                        Next
                    Next
                Else
                    ' Sparse path: sorted keys walked in ascending order. Entries inside the
                    ' removed band are dropped, and entries past lastIndex are re-keyed n
                    ' positions back.
                    If DictionaryA.Count > 0 Then
                        ReDim DicKeys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(DicKeys, 0)
                        Array.Sort(DicKeys)
                        For i = 0 To DicKeys.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(DicKeys(i), row, col)
                            ' Uses And rather than AndAlso; both comparisons have no side effects,
                            ' so the result is the same.
                            If row >= firstIndex And row <= lastIndex Then
                                DictionaryA.Remove(DicKeys(i))
                            ElseIf row > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)) = DictionaryA(DicKeys(i))
                                DictionaryA.Remove(DicKeys(i))
                            End If
                        Next
                    End If

                    If DictionaryRC.Count > 0 Then
                        ReDim DicKeys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(DicKeys, 0)
                        Array.Sort(DicKeys)
                        For i = 0 To DicKeys.GetUpperBound(0)
                            ' Only whole-row entries take part; column entries are left where they
                            ' are.
                            If CkgKsFunc.FromKeyInt64(DicKeys(i), row, col) = CellKind.Row Then
                                If row >= firstIndex And row <= lastIndex Then
                                    DictionaryRC.Remove(DicKeys(i))
                                ElseIf row > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)) = DictionaryRC(DicKeys(i))
                                    DictionaryRC.Remove(DicKeys(i))
                                End If
                            End If
                        Next
                    End If
                End If
            ' Column counterpart of the row removal, moving entries left by n.
            Case CellKind.Column
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    ' Dense path, walking rightward so each source column is read before it can be
                    ' overwritten.
                    For col = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                        KeyVal2 = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)
                        If DictionaryRC.TryGetValue(KeyVal, wkValue) Then
                            DictionaryRC(KeyVal2) = wkValue
                        Else
                            DictionaryRC.Remove(KeyVal2)
                        End If
                        For row = 0 To CKG.DicGrid.Rows - 1
                            KeyVal = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            KeyVal2 = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyVal, WkVal) Then
                                DictionaryA(KeyVal2) = WkVal
                            Else
                                DictionaryA.Remove(KeyVal2)
                            End If
                        Next
                    Next
                Else
                    ' Sparse path for columns, using the same ascending walk as the row case.
                    If DictionaryA.Count > 0 Then
                        ReDim DicKeys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(DicKeys, 0)
                        Array.Sort(DicKeys)
                        For i = 0 To DicKeys.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(DicKeys(i), row, col)
                            If col >= firstIndex And col <= lastIndex Then
                                DictionaryA.Remove(DicKeys(i))
                            ElseIf col > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(DicKeys(i))
                                DictionaryA.Remove(DicKeys(i))
                            End If
                        Next
                    End If

                    If DictionaryRC.Count > 0 Then
                        ReDim DicKeys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(DicKeys, 0)
                        Array.Sort(DicKeys)
                        For i = 0 To DicKeys.GetUpperBound(0)
                            If CkgKsFunc.FromKeyInt64(DicKeys(i), row, col) = CellKind.Column Then
                                If col >= firstIndex And col <= lastIndex Then
                                    DictionaryRC.Remove(DicKeys(i))
                                ElseIf col > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(DicKeys(i))
                                    DictionaryRC.Remove(DicKeys(i))
                                End If
                            End If
                        Next
                    End If
                End If
            ' Same rejection of other kinds as in Add.
            Case Else : Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' The value plus the order it was written in. GetValue compares orders so that the later of a
    ''' crossing row and column wins.
    ''' </summary>
    Private Structure RCValue
        Friend Value As Int32
        Friend PriorityOrder As Int32
    End Structure

    ''' <summary>
    ''' bitFlg is a bit position, not a mask.
    ''' </summary>
    Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Int32, Optional framePosition As FramePosition = FramePosition.NotFrame)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        ' Turns the position into a single-bit mask. The ^ operator yields a Double, which is
        ' converted on assignment; for example, bitFlg 3 gives 8.
        BitFlgA = 2 ^ bitFlg
        FramePosA = framePosition
    End Sub

End Class
End Namespace
