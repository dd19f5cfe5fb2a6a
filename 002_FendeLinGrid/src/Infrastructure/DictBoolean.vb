' Keeps a sparse Boolean attribute for a grid in three layers: per-cell values, per-row and
' per-column template values, and one default value. A cell read falls back from its own record to
' the newer of its row or column template, then to the default. Writes and deletes of cell, row
' and column records also set or clear this dictionary's bit in the owning grid's flag table
' through BitFlgA. Add and Remove re-key the stored records when rows or columns are inserted or
' removed, so they must run while the grid's Rows and Cols still describe the table being shifted.
Namespace Infrastructure
''' <summary>
''' Each instance is bound to one owner and one bit position, which it passes to every EditBitFLG
''' and DeleteBitFLG call on the owner's DicGrid.
''' </summary>
Friend Class DictBoolean
    ''' <summary>
    ''' The owner supplies the grid size (DicGrid.Rows/Cols), the priority sequence, DeleteRatio and
    ''' the resource strings used here.
    ''' </summary>
    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction
    ''' <summary>
    ''' Holds only explicitly set cell values; a missing key means the cell inherits from its
    ''' row/column template or from TemplateVal.
    ''' </summary>
    Private ReadOnly DictionaryA As New Dictionary(Of Long, Boolean) ' dictionary of real data (Cell)
    ''' <summary>
    ''' Holds row and column template records, each stamped with a priority so that GetValue can
    ''' tell which of a cell's row or column was set more recently.
    ''' </summary>
    Private ReadOnly DictionaryRC As New Dictionary(Of Long, RCValue) ' dictionary of row & col template
    ''' <summary>
    ''' Single-bit mask computed in the constructor; it identifies this dictionary in the grid's
    ''' per-key flag table.
    ''' </summary>
    Private ReadOnly BitFlgA As Long
    Friend ReadOnly Property BitFlg As Long
        Get
            Return BitFlgA
        End Get
    End Property
    ''' <summary>
    ''' Value returned when neither a cell record nor a row/column template applies; it is set only
    ''' through Edit with CellKind.DefaultCell.
    ''' </summary>
    Private TemplateVal As Boolean

    Private ReadOnly FramePosA As FramePosition

    ''' <summary>
    ''' A template record. The Value is returned for the row or column, and the PriorityOrder is
    ''' compared against the crossing column or row.
    ''' </summary>
    Private Structure RCValue
        ''' <summary> for sorting </summary>
        Friend Value As Boolean
        ''' <summary> 0 - Oldest ~~~~~ Bigger - newest</summary>
        Friend PriorityOrder As Integer
    End Structure

#Region "Get Value "
    ''' <summary>
    ''' get only row value
    ''' </summary>
    ''' <returns>found or not</returns>
    Friend Function TryGetRowValue(row As Integer, ByRef value As Boolean, ByRef priorityOrder As Integer) As Boolean
        ' The row template is looked up with column -1. When nothing is found, value and
        ' priorityOrder are left as the caller passed them and False is returned.
        Dim RowV As RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), RowV) Then
            value = RowV.Value
            priorityOrder = RowV.PriorityOrder
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' get only column value
    ''' </summary>
    ''' <returns>found or not</returns>
    Friend Function TryGetColValue(Col As Integer, ByRef value As Boolean, ByRef priorityOrder As Integer) As Boolean
        ' The column template is looked up with row -1. When nothing is found, both ByRef outputs
        ' are left untouched.
        Dim ColV As RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), ColV) Then
            value = ColV.Value
            priorityOrder = ColV.PriorityOrder
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' get only cell value, not reference the default cell value.
    ''' </summary>
    ''' <param name="value">return value</param>
    ''' <returns>found or not</returns>
    Friend Function TryGetCellValue(row As Integer, col As Integer, ByRef value As Boolean) As Boolean
        ' Reads DictionaryA only. A False result means the cell has no own record, even if a row,
        ' column or default value would apply to it.
        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
    End Function

    ''' <summary>
    ''' Resolves the value actually shown for a position. For a cell, its own record wins first;
    ''' otherwise the row and column templates are compared, and the one with the higher
    ''' PriorityOrder wins.
    ''' </summary>
    Friend Function GetValue(row As Integer, col As Integer, cellTypeA As CellKind) As Boolean
        Select Case cellTypeA

            ' A row or column query ignores cell records and falls back straight to TemplateVal.
            Case CellKind.Row, CellKind.Column
                Dim RCV As RCValue
                If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), RCV) Then
                    Return RCV.Value
                Else
                    Return TemplateVal
                End If
            Case CellKind.Cell
                Dim dicVal As Boolean
                If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), dicVal) Then
                    Return dicVal
                Else
                    Dim PRV, PCV As RCValue
                    ' On a miss, TryGetValue leaves PRV at its default, with PriorityOrder 0. That
                    ' is reset to -1 so that a genuinely stored order of 0 still beats an absent
                    ' template.
                    If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), PRV) Then
                        PRV.PriorityOrder = -1
                    End If
                    If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), PCV) Then
                        PCV.PriorityOrder = -1
                    End If
                    ' Example: row stored with order 5 and column absent (-1) returns the row
                    ' value. Both absent (-1 = -1), or two equal orders, fall through to
                    ' TemplateVal.
                    If PRV.PriorityOrder > PCV.PriorityOrder Then
                        Return PRV.Value
                    ElseIf PCV.PriorityOrder > PRV.PriorityOrder Then
                        Return PCV.Value
                    Else
                        Return TemplateVal
                    End If
                End If

            Case CellKind.DefaultCell
                Return TemplateVal

            Case Else
                ' Any other CellKind is rejected here, whereas Edit silently ignores one.
                Throw New InvalidOperationException("An unexpected error has occured.")
        End Select
    End Function ' Get Value
#End Region

#Region "Edit"
    ''' <summary>
    ''' Edit a value
    ''' </summary>
    Friend Sub Edit(row As Integer, col As Integer, cellTypeA As CellKind, newValue As Boolean)
        ' Edit writes one record and flags it. For a row or column, it also wipes that line's cell
        ' records so that the new template becomes visible.
        Dim key As Long
        Dim RecordValue As RCValue
        Select Case cellTypeA
            Case CellKind.Row, CellKind.Column
                key = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                ' Each template write takes a fresh number from the owner's sequence; a higher
                ' number counts as newer in GetValue's row-versus-column comparison.
                RecordValue.PriorityOrder = CKG.SeqPriorityOrder()
                RecordValue.Value = newValue
                DictionaryRC(key) = RecordValue
                CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)
                ' The cell records along the edited row or column would otherwise keep overriding
                ' the template just written. The wipe is skipped while the grid has no rows or no
                ' columns.
                If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then ' delete the cells in order to any template changes.
                    Select Case cellTypeA
                        Case CellKind.Row
                            ' With row1 = row2, the area product inside the range Delete is 0, so
                            ' it takes the key-scan branch rather than walking every column.
                            Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                        Case CellKind.Column
                            Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                    End Select
                End If
            Case CellKind.Cell
                key = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                DictionaryA(key) = newValue
                CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)

            Case CellKind.DefaultCell
                ' Only the in-memory default changes; no bit flag is set, because the default is
                ' not stored under a dictionary key.
                TemplateVal = newValue

            Case Else
                ' Kinds other than Row, Column, Cell and DefaultCell are ignored without error.
                Exit Sub
        End Select
    End Sub

#End Region

#Region "Delete"
    ''' <summary>
    ''' Remove a record from the dictionary.
    ''' </summary>
    ''' <param name="key">Key for DictionaryA record</param>
    Friend Sub DelByDicIndex(key As Long)
        ' Keys at or above 10^18 are treated as row/column template keys and all lower keys as
        ' cell keys; the key builder's encoding has to respect this split.
        If key >= 1000000000000000000L Then
            DictionaryRC.Remove(key)
        Else
            DictionaryA.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Except to call from inside class DictBoolean
    ''' </summary>
    ''' <param name="key">generated key to access the DictionaryA </param>
    Private Sub Delete(key As Long, cellTypeA As CellKind)
        ' The record is removed before this dictionary's bit is cleared for the same key in the
        ' grid's flag table.
        DelByDicIndex(key)
        CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
    End Sub

    Friend Sub Delete(row As Integer, col As Integer, cellTypeA As CellKind)
        ' The key is built from the coordinates and the kind, then handed to the private key-based
        ' overload.
        Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
    End Sub

    ''' <summary>
    ''' Delete the selected cells.  Adjust ReDim Indexes(DictionaryA.Count) if delete value in for..next
    ''' </summary>
    Friend Sub Delete(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, cellTypeA As CellKind)
        ' For a Column or Row range, the unused coordinate pair is forced to -1. DefaultCell only
        ' deletes the record for the key built from (0, 0, DefaultCell), and TemplateVal is left
        ' unchanged.
        Dim I, J As Integer, Indexes(-1) As Long
        Select Case cellTypeA
            Case CellKind.Column
                row1 = -1
                row2 = -1
            Case CellKind.Row
                col1 = -1
                col2 = -1
            Case CellKind.DefaultCell
                Delete(I, J, cellTypeA)

                Exit Sub
        End Select

        ' Chooses between two strategies. Example: 10 records with DeleteRatio 2 give 20, and rows
        ' 0..5 by cols 0..5 give 5*5 = 25, so every coordinate is visited. For Row or Column the
        ' forced -1 pair makes one factor 0.
        If DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then

            ' Visits each coordinate of the inclusive range. Each call deletes by key even when no
            ' record exists, and still clears the flag bit.
            For I = row1 To row2
                For J = col1 To col2
                    Delete(I, J, cellTypeA)
                Next
            Next

        Else

            If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column Then
                ' The keys are copied into an array first because removing entries from a
                ' Dictionary while enumerating its Keys throws an exception.
                ReDim Indexes(DictionaryRC.Count)
                DictionaryRC.Keys.CopyTo(Indexes, 0)
            Else
                ReDim Indexes(DictionaryA.Count)
                DictionaryA.Keys.CopyTo(Indexes, 0)
            End If
            For I = 0 To Indexes.GetUpperBound(0)
                ' Only keys that IsInKeyInt64 places inside the requested rectangle and kind are
                ' deleted, together with their flag bit.
                If CkgKsFunc.IsInKeyInt64(Indexes(I), row1, col1, row2, col2, cellTypeA, -1, -1) Then '<------------------------ In
                    Delete(Indexes(I), cellTypeA)
                End If
            Next
        End If
    End Sub ' delete AreaByKey

    ''' <summary>
    ''' Empties the cell records only; templates, TemplateVal and the grid's flag bits are left as
    ''' they are.
    ''' </summary>
    Private Sub Clear()
        DictionaryA.Clear()

    End Sub
#End Region

    ''' <summary>
    ''' Shifts stored records to open space for counts new rows or columns starting at firstIndex.
    ''' Moved records keep their values and priorities, but their flag bits in the grid are not
    ''' touched here.
    ''' </summary>
    Friend Sub Add(firstIndex As Integer, counts As Integer, cellTypeA As CellKind)
        Dim I, J, K As Integer
        Dim IsCellV As Boolean

        Dim RecordValue As New RCValue
        Select Case cellTypeA
            Case CellKind.Row
                ' Dense-versus-sparse test. Example: Rows 10, Cols 4, firstIndex 3 give (10-3)*4-1
                ' = 27, so 28 or more cell records take the coordinate walk; fewer take the
                ' sorted-key pass.
                If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
                    'move rows to bottom
                    For I = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                        'move RC Template
                        Dim keyOld As Long = CkgKsFunc.KeyInt64(I - counts, J, CellKind.Row)
                        ' The walk runs from the bottom up so that each source row is read before
                        ' it is overwritten. Example: Rows 10, firstIndex 3, counts 2 copies 7→9,
                        ' 6→8 … 3→5.
                        Dim keyNew As Long = CkgKsFunc.KeyInt64(I, J, CellKind.Row)
                        ' A missing source removes the destination record, so stale data is not
                        ' left behind at the shifted position.
                        If DictionaryRC.TryGetValue(keyOld, RecordValue) Then
                            DictionaryRC(keyNew) = RecordValue
                        Else
                            DictionaryRC.Remove(keyNew)
                        End If
                        'move Cells
                        For J = 0 To CKG.DicGrid.Cols - 1
                            keyOld = CkgKsFunc.KeyInt64(I - counts, J, CellKind.Cell)
                            keyNew = CkgKsFunc.KeyInt64(I, J, CellKind.Cell)
                            If DictionaryA.TryGetValue(keyOld, IsCellV) Then
                                DictionaryA(keyNew) = IsCellV
                            Else
                                DictionaryA.Remove(keyNew)
                            End If
                        Next
                    Next
                    'delete the add selected row
                    For I = firstIndex To firstIndex + counts - 1
                        ' After shifting, the inserted rows firstIndex … firstIndex+counts-1 are
                        ' emptied, so they start with no template and no cell records.
                        Dim LKey As Long = CkgKsFunc.KeyInt64(I, J, CellKind.Row)
                        DictionaryRC.Remove(LKey)
                        For J = 0 To CKG.DicGrid.Cols - 1
                            LKey = CkgKsFunc.KeyInt64(I, J, CellKind.Cell)
                            DictionaryA.Remove(LKey)
                        Next
                    Next

                Else ' Dictioanry row less than compare table size
                    ' The sparse path touches only existing records instead of every coordinate
                    ' from firstIndex down.
                    If DictionaryA.Count > 0 Then
                        'move Cells
                        Dim LKeys(DictionaryA.Count - 1) As Long
                        ' A sorted snapshot of the keys is needed because the loop adds and
                        ' removes entries in the same Dictionary.
                        DictionaryA.Keys.CopyTo(LKeys, 0)
                        Array.Sort(LKeys)
                        ' Keys are visited from largest to smallest. Where keys rise with the row,
                        ' a record moved down lands on a key that has already been visited and
                        ' moved, not one still waiting.
                        For K = LKeys.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(LKeys(K), I, J)
                            If I >= firstIndex Then
                                ' The value is written under the row+counts key before the old key
                                ' is removed; the column index J stays the same.
                                DictionaryA(CkgKsFunc.KeyInt64(I + counts, J, CellKind.Cell)) = DictionaryA(LKeys(K))
                                DictionaryA.Remove(LKeys(K))
                            End If
                        Next
                    End If
                    If DictionaryRC.Count > 0 Then
                        'move RC Template
                        Dim LKeys(DictionaryRC.Count - 1) As Long
                        DictionaryRC.Keys.CopyTo(LKeys, 0)
                        Array.Sort(LKeys)
                        For K = LKeys.GetUpperBound(0) To 0 Step -1
                            ' Only Row templates move here; Column templates are left at their
                            ' keys because a row insert does not change column indexes.
                            If CkgKsFunc.FromKeyInt64(LKeys(K), I, J) = CellKind.Row Then
                                If I >= firstIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(I + counts, J, CellKind.Row)) = DictionaryRC(LKeys(K))
                                    DictionaryRC.Remove(LKeys(K))
                                End If
                            End If
                        Next
                    End If
                End If

            Case CellKind.Column
                ' Same dense-versus-sparse test as for rows, with the roles of Rows and Cols
                ' swapped.
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    'move Cols to right   ' I = row, J = Col
                    For J = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                        'move RC
                        Dim keyOld As Long = CkgKsFunc.KeyInt64(I, J - counts, CellKind.Column) 'old RC Key
                        ' Columns are walked from right to left, and each column's template and
                        ' cells are copied from column J-counts before that column is itself
                        ' overwritten.
                        Dim keyNew As Long = CkgKsFunc.KeyInt64(I, J, CellKind.Column) 'New RC Key
                        If DictionaryRC.TryGetValue(keyOld, RecordValue) Then
                            DictionaryRC(keyNew) = RecordValue
                        Else
                            DictionaryRC.Remove(keyNew)
                        End If
                        For I = 0 To CKG.DicGrid.Rows - 1
                            'move Cells
                            keyOld = CkgKsFunc.KeyInt64(I, J - counts, CellKind.Cell)
                            keyNew = CkgKsFunc.KeyInt64(I, J, CellKind.Cell)
                            If DictionaryA.TryGetValue(keyOld, IsCellV) Then
                                DictionaryA(keyNew) = IsCellV
                            Else
                                DictionaryA.Remove(keyNew)
                            End If
                        Next
                    Next
                    'Del
                    For J = firstIndex To firstIndex + counts - 1
                        'Del RC
                        Dim LKey As Long = CkgKsFunc.KeyInt64(I, J, CellKind.Column)
                        ' The inserted columns firstIndex … firstIndex+counts-1 lose their
                        ' template and every cell record.
                        DictionaryRC.Remove(LKey)

                        For I = 0 To CKG.DicGrid.Rows - 1
                            'del Cells
                            LKey = CkgKsFunc.KeyInt64(I, J, CellKind.Cell)
                            DictionaryA.Remove(LKey)
                        Next
                    Next

                Else ' Dictioanry column less than compare table size
                    ' Sparse column shift: sorted keys are visited from the top down, and any cell
                    ' at or right of firstIndex moves to J+counts.
                    If DictionaryA.Count > 0 Then
                        Dim LKeys(DictionaryA.Count - 1) As Long ' key dic maybe missing any record, so need re-use the keys
                        DictionaryA.Keys.CopyTo(LKeys, 0) ' when extended table bounder not alway see return new keys
                        Array.Sort(LKeys)
                        For K = LKeys.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(LKeys(K), I, J)
                            If J >= firstIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(I, J + counts, CellKind.Cell)) = DictionaryA(LKeys(K))
                                DictionaryA.Remove(LKeys(K))
                            End If
                        Next
                    End If
                    If DictionaryRC.Count > 0 Then
                        Dim LKeys(DictionaryRC.Count - 1) As Long ' key dic maybe missing any record, so need re-use the keys
                        DictionaryRC.Keys.CopyTo(LKeys, 0) ' when extended table bounder not alway see return new keys
                        Array.Sort(LKeys)
                        For K = LKeys.GetUpperBound(0) To 0 Step -1
                            ' Only Column templates are shifted; Row templates keep their keys
                            ' because a column insert does not renumber rows.
                            If CkgKsFunc.FromKeyInt64(LKeys(K), I, J) = CellKind.Column Then
                                If J >= firstIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(I, J + counts, CellKind.Column)) = DictionaryRC(LKeys(K))
                                    DictionaryRC.Remove(LKeys(K))
                                End If
                            End If
                        Next
                    End If
                End If


            Case Else
                ' Add supports only Row and Column kinds; the error text comes from the owner's
                ' resource manager.
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' call before remove data grid table.
    ''' </summary>
    ''' <param name="firstIndex">from</param>
    ''' <param name="lastIndex">to</param>
    Friend Sub Remove(firstIndex As Integer, lastIndex As Integer, cellTypeA As CellKind)
        ' Closes the gap left by removing the inclusive range firstIndex…lastIndex. Each later row
        ' or column shifts back by n = lastIndex-firstIndex+1, so removing 2..4 moves row 7 to row
        ' 4.
        Dim I, J, K As Integer
        Dim IsCellV As Boolean
        Dim RecordValue As New RCValue
        Select Case cellTypeA
            Case CellKind.Row
                ' Dense test for row removal, counted from the first row after the removed block:
                ' Rows 10, Cols 4, lastIndex 4 give (10-4-1)*4-1 = 19.
                If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then
                    'move rows to top
                    For I = lastIndex + 1 To CKG.DicGrid.Rows - 1
                        'move RC Template
                        Dim keyOld As Long = CkgKsFunc.KeyInt64(I, J, CellKind.Row)
                        ' The walk runs from the top down, because each destination I-n lies above
                        ' its source and has already been read or is inside the removed block.
                        Dim keyNew As Long = CkgKsFunc.KeyInt64(I - (lastIndex - firstIndex + 1), J, CellKind.Row)
                        ' A missing source removes the destination, so records from the removed
                        ' rows do not survive under the shifted keys.
                        If DictionaryRC.TryGetValue(keyOld, RecordValue) Then
                            DictionaryRC(keyNew) = RecordValue
                        Else
                            DictionaryRC.Remove(keyNew)
                        End If
                        'move Cells
                        For J = 0 To CKG.DicGrid.Cols - 1
                            keyOld = CkgKsFunc.KeyInt64(I, J, CellKind.Cell)
                            keyNew = CkgKsFunc.KeyInt64(I - (lastIndex - firstIndex + 1), J, CellKind.Cell)
                            If DictionaryA.TryGetValue(keyOld, IsCellV) Then
                                DictionaryA(keyNew) = IsCellV
                            Else
                                DictionaryA.Remove(keyNew)
                            End If
                        Next
                    Next
                Else ' Dictioanry row less than compare table size
                    ' The sparse path deletes cells inside the removed rows and shifts the ones
                    ' below it upward.
                    If DictionaryA.Count > 0 Then
                        'move Cells
                        Dim LKeys(DictionaryA.Count - 1) As Long
                        DictionaryA.Keys.CopyTo(LKeys, 0)
                        Array.Sort(LKeys)
                        ' Keys are visited from smallest to largest. Where keys rise with the row,
                        ' the lower destination key has already been visited before a record is
                        ' moved onto it.
                        For K = 0 To LKeys.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(LKeys(K), I, J)
                            ' Rows before firstIndex are neither deleted nor moved.
                            If I >= firstIndex And I <= lastIndex Then
                                DictionaryA.Remove(LKeys(K))
                            ElseIf I > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(I - (lastIndex - firstIndex + 1), J, CellKind.Cell)) = DictionaryA(LKeys(K))
                                DictionaryA.Remove(LKeys(K))
                            End If
                        Next
                    End If
                    If DictionaryRC.Count > 0 Then
                        'move RC Template
                        Dim LKeys(DictionaryRC.Count - 1) As Long
                        DictionaryRC.Keys.CopyTo(LKeys, 0)
                        Array.Sort(LKeys)
                        For K = 0 To LKeys.GetUpperBound(0)
                            ' Row templates in the removed block are dropped and later ones move
                            ' up by n; Column templates are skipped.
                            If CkgKsFunc.FromKeyInt64(LKeys(K), I, J) = CellKind.Row Then
                                If I >= firstIndex And I <= lastIndex Then
                                    DictionaryRC.Remove(LKeys(K))
                                ElseIf I > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(I - (lastIndex - firstIndex + 1), J, CellKind.Row)) = DictionaryRC(LKeys(K))
                                    DictionaryRC.Remove(LKeys(K))
                                End If
                            End If
                        Next
                    End If
                End If
            Case CellKind.Column
                ' Unlike the row case, this dense test counts columns from firstIndex rather than
                ' from lastIndex+1.
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    'move Cols to left   ' I = row, J = Col
                    For J = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        'move RC
                        Dim keyOld As Long = CkgKsFunc.KeyInt64(I, J, CellKind.Column) 'old RC Key
                        ' Columns after the removed block are walked left to right, and each
                        ' template and its cells move n columns to the left.
                        Dim keyNew As Long = CkgKsFunc.KeyInt64(I, J - (lastIndex - firstIndex + 1), CellKind.Column) 'New RC Key
                        If DictionaryRC.TryGetValue(keyOld, RecordValue) Then
                            DictionaryRC(keyNew) = RecordValue
                        Else
                            DictionaryRC.Remove(keyNew)
                        End If
                        For I = 0 To CKG.DicGrid.Rows - 1
                            'move Cells
                            keyOld = CkgKsFunc.KeyInt64(I, J, CellKind.Cell)
                            keyNew = CkgKsFunc.KeyInt64(I, J - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(keyOld, IsCellV) Then
                                DictionaryA(keyNew) = IsCellV
                            Else
                                DictionaryA.Remove(keyNew)
                            End If
                        Next
                    Next
                Else ' Dictioanry column less than compare table size
                    ' Sparse column removal: cells in columns firstIndex…lastIndex are dropped,
                    ' and those to the right move left by n.
                    If DictionaryA.Count > 0 Then
                        Dim LKeys(DictionaryA.Count - 1) As Long ' key dic maybe missing any record, so need re-use the keys
                        DictionaryA.Keys.CopyTo(LKeys, 0) ' when extended table bounder not alway see return new keys
                        Array.Sort(LKeys)
                        For K = 0 To LKeys.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(LKeys(K), I, J)
                            If J >= firstIndex And J <= lastIndex Then
                                DictionaryA.Remove(LKeys(K))
                            ElseIf J > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(I, J - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(LKeys(K))
                                DictionaryA.Remove(LKeys(K))
                            End If
                        Next
                    End If
                    ' Only Column templates are dropped or shifted here; Row templates keep their
                    ' keys.
                    If DictionaryRC.Count > 0 Then
                        'remove RC, first keys in RC.Keys as row, Col and then take next value plus bound (next index of RC.Keys's value) To 
                        Dim LKeys(DictionaryRC.Count - 1) As Long ' key dic maybe missing any record, so need re-use the keys
                        DictionaryRC.Keys.CopyTo(LKeys, 0) ' when extended table bounder not alway see return new keys
                        Array.Sort(LKeys)
                        For K = 0 To LKeys.GetUpperBound(0)
                            If CkgKsFunc.FromKeyInt64(LKeys(K), I, J) = CellKind.Column Then
                                If J >= firstIndex And J <= lastIndex Then
                                    DictionaryRC.Remove(LKeys(K))
                                ElseIf J > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(I, J - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(LKeys(K))
                                    DictionaryRC.Remove(LKeys(K))
                                End If
                            End If
                        Next
                    End If
                End If

            Case Else
                ' Remove supports only Row and Column kinds; the message comes from the owner's
                ' resource manager.
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' Binds the dictionary to its owner and caches the owner's key helper, which every method here
    ''' uses for building and decoding keys.
    ''' </summary>
    Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Integer, Optional framePosition As FramePosition = FramePosition.NotFrame)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        ' bitFlg is a bit position, not a mask. For example, 3 gives 2^3 = 8, a single bit that
        ' other instances can share the same flag word with.
        BitFlgA = CType(2 ^ bitFlg, Long)
        FramePosA = framePosition
    End Sub

End Class
End Namespace
