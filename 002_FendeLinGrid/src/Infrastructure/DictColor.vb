' Stores grid colors at three levels: per cell, per whole row or column, and one template color.
' Each entry is keyed by a Long that CkgKsFunc.KeyInt64 builds from a row, a column and a
' CellKind. GetValue resolves a cell by checking its own color first, then the row and column
' entries by priority order, then the template. Edit and Delete keep each stored key in step with
' a bit flag in CKG.DicGrid that carries this instance's BitFlg. Add and Remove shift stored keys
' when rows or columns are inserted into or taken out of the grid.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Infrastructure
Friend Class DictColor
    ''' <summary>
    ''' Pairs a row or column color with the priority order taken when it was edited; GetValue
    ''' compares a row's and a column's PriorityOrder to pick which one colors a cell that has no
    ''' color of its own.
    ''' </summary>
    Private Structure RCValue
        Friend Value As System.Drawing.Color
        Friend PriorityOrder As Integer
    End Structure

    ''' <summary>
    ''' Supplies the grid (DicGrid), the priority sequence, DeleteRatio and the resource strings
    ''' used by the methods below.
    ''' </summary>
    Private ReadOnly CKG As RaltaLia
    ''' <summary>
    ''' Builds keys with KeyInt64, decodes them with FromKeyInt64 and tests them against a range
    ''' with IsInKeyInt64.
    ''' </summary>
    Private ReadOnly CkgKsFunc As KsFunction
    ''' <summary>
    ''' Per-cell colors, keyed by Cell-kind keys; an entry here always wins over row, column and
    ''' template colors in GetValue.
    ''' </summary>
    Private ReadOnly DictionaryA As New Dictionary(Of Long, System.Drawing.Color)
    ''' <summary>
    ''' Row and column entries share this dictionary; the lookups below build Row keys with column
    ''' -1 and Column keys with row -1.
    ''' </summary>
    Private ReadOnly DictionaryRC As New Dictionary(Of Long, RCValue)
    ''' <summary>
    ''' Single bit, 2 to the power of bitFlgNo, handed to DicGrid whenever a key is stored or
    ''' deleted.
    ''' </summary>
    Private ReadOnly BitFlgA As Long
    ''' <summary>
    ''' Fallback color for cells and rows or columns with no entry; starts as Color.Empty and
    ''' changes only through Edit with DefaultCell.
    ''' </summary>
    Private TemplateVal As System.Drawing.Color = System.Drawing.Color.Empty
    Private ReadOnly FramePosA As FramePosition
    Friend ReadOnly Property BitFlg As Long
        Get
            Return BitFlgA
        End Get
    End Property

    ''' <summary>
    ''' Reads only the row entry, never cell or template colors; on a miss it returns False and
    ''' leaves value and priorityOrder untouched.
    ''' </summary>
    Friend Function TryGetRowValue(row As Integer, ByRef value As System.Drawing.Color, ByRef priorityOrder As Integer) As Boolean
        Dim rcEntry As RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), rcEntry) Then
            value = rcEntry.Value
            priorityOrder = rcEntry.PriorityOrder
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Mirror of TryGetRowValue for a column entry, keyed with row -1.
    ''' </summary>
    Friend Function TryGetColValue(Col As Integer, ByRef value As System.Drawing.Color, ByRef priorityOrder As Integer) As Boolean
        Dim rcEntry As RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), rcEntry) Then
            value = rcEntry.Value
            priorityOrder = rcEntry.PriorityOrder
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads only an explicit cell color, with no fallback to the row, column or template.
    ''' </summary>
    Friend Function TryGetCellValue(row As Integer, col As Integer, ByRef value As System.Drawing.Color) As Boolean
        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
    End Function

    ''' <summary>
    ''' Returns the color that applies at a position of the given kind; Row and Column kinds return
    ''' their own entry or the template, while Cell runs the full fallback chain.
    ''' </summary>
    Friend Function GetValue(row As Integer, col As Integer, cellTypeA As CellKind) As System.Drawing.Color
        Select Case cellTypeA
            Case CellKind.Row, CellKind.Column 'Non FramePosThrough
                Dim lngKey As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                Dim outRcValue As RCValue
                If DictionaryRC.TryGetValue(lngKey, outRcValue) Then
                    Return outRcValue.Value
                Else
                    Return TemplateVal
                End If

            Case CellKind.Cell
                ' A cell's own color ends the search before any row or column entry is looked at.
                Dim lngKey As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                Dim outValue As System.Drawing.Color
                If DictionaryA.TryGetValue(lngKey, outValue) Then
                    Return outValue
                Else
                    ' A missing row or column entry gets priority -1, so it loses to any stored
                    ' entry as long as stored priorities are 0 or more.
                    Dim rcVal As RCValue
                    If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), rcVal) Then
                        rcVal.PriorityOrder = -1
                    End If
                    Dim rcVal2 As RCValue
                    If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), rcVal2) Then
                        rcVal2.PriorityOrder = -1
                    End If
                    ' Example: row entry with priority 5 and column entry with priority 7 gives
                    ' the column color; if both are missing, both sides are -1, they tie, and the
                    ' template is returned.
                    If rcVal.PriorityOrder > rcVal2.PriorityOrder Then
                        Return rcVal.Value
                    ElseIf rcVal2.PriorityOrder > rcVal.PriorityOrder Then
                        Return rcVal2.Value
                    Else
                        Return TemplateVal
                    End If
                End If

            Case CellKind.DefaultCell
                Return TemplateVal
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Stores a color for one cell, a whole row or column, or the template, and marks the key's bit
    ''' in DicGrid for cell, row and column edits.
    ''' </summary>
    Friend Sub Edit(row As Integer,
               col As Integer,
               cellTypeA As CellKind,
               newValue As System.Drawing.Color)
        Select Case cellTypeA
            Case CellKind.Row, CellKind.Column
                Dim lngKey As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                Dim rcInsertVal As RCValue
                ' Each row or column edit takes a fresh value from CKG.SeqPriorityOrder, which
                ' GetValue later compares when a row and a column both color the same cell.
                rcInsertVal.PriorityOrder = CKG.SeqPriorityOrder()
                rcInsertVal.Value = newValue
                DictionaryRC(lngKey) = rcInsertVal
                ' Sets this instance's bit for the key in the grid so the grid knows the key has a
                ' color stored here.
                CKG.DicGrid.EditBitFLG(lngKey, cellTypeA, BitFlgA)

                ' Cell colors are checked before row and column entries, so the cells along the
                ' edited row or column are deleted so that the new color shows through; this runs
                ' only when the grid has at least one row and one column.
                If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
                    Select Case cellTypeA
                        Case CellKind.Row
                            Call Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                        Case CellKind.Column
                            Call Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                    End Select
                End If

            Case CellKind.Cell
                Dim lngKey As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                ' Overwrites any earlier color for the cell; unlike row and column edits, no
                ' priority is recorded.
                DictionaryA(lngKey) = newValue
                CKG.DicGrid.EditBitFLG(lngKey, cellTypeA, BitFlgA)

            Case CellKind.DefaultCell
                ' Only the template changes; no key is stored and no bit flag is touched.
                TemplateVal = newValue
        End Select
    End Sub

    ''' <summary>
    ''' Keys at or above the threshold are removed from the row/column dictionary and smaller keys
    ''' from the cell dictionary; removing an absent key does nothing.
    ''' </summary>
    Friend Sub DelByDicIndex(ByVal key As Long)
        If key >= 1000000000000000000L Then
            DictionaryRC.Remove(key)
        Else
            DictionaryA.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Removes the stored entry and then clears its bit in DicGrid, keeping the grid's flags in
    ''' step with the dictionaries.
    ''' </summary>
    Private Sub Delete(ByVal key As Long, ByVal cellTypeA As CellKind)
        Call DelByDicIndex(key)
        CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
    End Sub

    ''' <summary>
    ''' Builds the key for one position of the given kind and deletes it together with its bit flag.
    ''' </summary>
    Friend Sub Delete(ByVal row As Integer,
                      ByVal col As Integer,
                      ByVal cellTypeA As CellKind)
        Call Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
    End Sub

    ''' <summary>
    ''' Deletes every entry of the given kind inside the inclusive rectangle row1..row2 by
    ''' col1..col2.
    ''' </summary>
    Friend Sub Delete(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, cellTypeA As CellKind)
        Dim keyArray() As Long = {}
        Select Case cellTypeA
            Case CellKind.Column
                ' Column keys ignore the row, so both row bounds collapse to -1 and the loop below
                ' visits only columns col1..col2.
                row1 = -1
                row2 = -1
            Case CellKind.Row
                col1 = -1
                col2 = -1
            Case CellKind.DefaultCell
                ' The template has no range; a single delete with dummy indexes is done and the
                ' method returns.
                Call Delete(0, 0, cellTypeA) 'Col,Row index  is dummy
                Exit Sub
        End Select

        ' Picks how to clear a range. Row and column deletes, and cell areas (row2 - row1) *
        ' (col2 - col1) over Count * DeleteRatio, visit every position; smaller areas scan the
        ' stored cell keys. Example: 200 stored cells with DeleteRatio 2 gives 400, so a 30 x 20
        ' area (600) visits every position.
        If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column OrElse (DictionaryA.Count * CKG.DeleteRatio) < (row2 - row1) * (col2 - col1) Then
            ' Inclusive bounds: rows 2 to 4 with columns 0 to 1 visit six positions, and each
            ' visit also clears the bit flag even when nothing was stored there.
            For row As Integer = row1 To row2 'High(Delete) Cost.
                For col As Integer = col1 To col2
                    Call Delete(row, col, cellTypeA)
                Next col
            Next row
        Else
            'Low Delete(SelectionArea) Cost, High SearchIn(KeyArray) Cost.
            ReDim keyArray(DictionaryA.Count)
            ' Snapshots the keys first, because deleting from DictionaryA while enumerating its
            ' Keys collection would throw.
            DictionaryA.Keys.CopyTo(keyArray, 0)
            Dim keyIndex As Integer = keyArray.GetUpperBound(0)
            For i As Integer = 0 To keyIndex
                ' Only keys whose decoded position falls inside the rectangle for this kind are
                ' deleted.
                If CkgKsFunc.IsInKeyInt64(keyArray(i), row1, col1, row2, col2, cellTypeA, -1, -1) Then
                    Call Delete(keyArray(i), cellTypeA)
                End If
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Empties only the per-cell colors; row and column entries and the template stay.
    ''' </summary>
    Private Sub Clear()
        DictionaryA.Clear()
    End Sub

    ''' <summary>
    ''' Shifts stored colors down or right by counts starting at firstIndex, so the inserted rows or
    ''' columns start uncolored; only Row and Column kinds are accepted.
    ''' </summary>
    Friend Sub Add(ByVal firstIndex As Integer, ByVal counts As Integer, ByVal cellTypeA As CellKind)
        Dim row As Integer
        Dim col As Integer
        Dim colVal As System.Drawing.Color
        Dim rcVal As RCValue = Nothing
        Dim lngKeyNew As Long
        Dim lngKeyOld As Long
        Dim lngKeys() As Long

        Select Case cellTypeA
            Case CellKind.Row 'Add count row From firtsIndex row
                ' Chooses between walking every grid position and moving only the stored keys.
                ' Example: Rows 10, Cols 4, firstIndex 6 gives (10 - 6) * 4 - 1 = 15, so 16 or
                ' more stored cells take the position walk.
                If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
                    ' Copies from row - counts into row going from the bottom up, so a source row
                    ' is read before anything overwrites it; sources reach only Rows - 1 - counts,
                    ' so DicGrid.Rows must already include the inserted rows.
                    For row = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                        lngKeyOld = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Row)
                        lngKeyNew = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                        If DictionaryRC.TryGetValue(lngKeyOld, rcVal) Then
                            DictionaryRC(lngKeyNew) = rcVal
                        Else
                            DictionaryRC.Remove(lngKeyNew)
                        End If

                        For col = 0 To CKG.DicGrid.Cols - 1
                            lngKeyOld = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Cell)
                            lngKeyNew = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            If DictionaryA.TryGetValue(lngKeyOld, colVal) Then
                                DictionaryA(lngKeyNew) = colVal
                            Else
                                DictionaryA.Remove(lngKeyNew)
                            End If
                        Next col
                    Next row

                    ' Clears the opened rows firstIndex..firstIndex + counts - 1, which still hold
                    ' their old entries after the copy.
                    For row = firstIndex To firstIndex + counts - 1
                        lngKeyNew = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                        DictionaryRC.Remove(lngKeyNew)
                        For col = 0 To CKG.DicGrid.Cols - 1
                            lngKeyNew = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            DictionaryA.Remove(lngKeyNew)
                        Next col
                    Next row

                Else
                    ' Sorted path: each stored cell at or below firstIndex moves down by counts,
                    ' walked from the largest key down so that, when keys grow with the row index,
                    ' a target slot has already been vacated before it is written.
                    If DictionaryA.Count > 0 Then
                        ReDim lngKeys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(lngKeys, 0)
                        Array.Sort(lngKeys) ' CellA.keys is require to update Dictionary.Keys Sequentially
                        For i As Integer = lngKeys.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(lngKeys(i), row, col)
                            If row >= firstIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Cell)) = DictionaryA(lngKeys(i))
                                DictionaryA.Remove(lngKeys(i))
                            End If
                        Next i
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim lngKeys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(lngKeys, 0)
                        Array.Sort(lngKeys) ' CellA.keys is require to update Dictionary.Keys Sequentially
                        For i As Integer = lngKeys.GetUpperBound(0) To 0 Step -1
                            ' Only Row-kind entries move; column entries cover every row and keep
                            ' their keys.
                            If CkgKsFunc.FromKeyInt64(lngKeys(i), row, col) = CellKind.Row Then
                                If row >= firstIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Row)) = DictionaryRC(lngKeys(i))
                                    DictionaryRC.Remove(lngKeys(i))
                                End If
                            End If
                        Next i
                    End If
                End If

            ' Same two strategies as the Row case with rows and columns swapped: stored cells at
            ' or right of firstIndex move right by counts.
            Case CellKind.Column 'Add new count col From firtsIndex col
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    ' Walks from the rightmost column leftward so each source column is read
                    ' before it is overwritten.
                    For col = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                        lngKeyOld = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Column)
                        lngKeyNew = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                        If DictionaryRC.TryGetValue(lngKeyOld, rcVal) Then
                            DictionaryRC(lngKeyNew) = rcVal
                        Else
                            DictionaryRC.Remove(lngKeyNew)
                        End If

                        For row = 0 To CKG.DicGrid.Rows - 1
                            lngKeyOld = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Cell)
                            lngKeyNew = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            If DictionaryA.TryGetValue(lngKeyOld, colVal) Then
                                DictionaryA(lngKeyNew) = colVal
                            Else
                                DictionaryA.Remove(lngKeyNew)
                            End If
                        Next row
                    Next col

                    ' Clears the opened columns, whose old entries were copied right but are still
                    ' present.
                    For col = firstIndex To firstIndex + counts - 1
                        lngKeyNew = CkgKsFunc.KeyInt64(row, col, CellKind.Column) 'Row Index is dummy
                        DictionaryRC.Remove(lngKeyNew)
                        For row = 0 To CKG.DicGrid.Rows - 1 'lngKey with Col-Index
                            lngKeyNew = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            DictionaryA.Remove(lngKeyNew)
                        Next row
                    Next col

                Else
                    If DictionaryA.Count > 0 Then
                        ReDim lngKeys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(lngKeys, 0)
                        Array.Sort(lngKeys) ' CellA.keys is require to update Dictionary.Keys Sequentially
                        For i As Integer = lngKeys.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(lngKeys(i), row, col)
                            If col >= firstIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Cell)) = DictionaryA(lngKeys(i))
                                DictionaryA.Remove(lngKeys(i))
                            End If
                        Next i
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim lngKeys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(lngKeys, 0)
                        Array.Sort(lngKeys) ' CellA.keys is require to update Dictionary.Keys Sequentially
                        For i As Integer = lngKeys.GetUpperBound(0) To 0 Step -1
                            ' Only Column-kind entries move; row entries span every column and
                            ' keep their keys.
                            If CkgKsFunc.FromKeyInt64(lngKeys(i), row, col) = CellKind.Column Then
                                If col >= firstIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Column)) = DictionaryRC(lngKeys(i))
                                    DictionaryRC.Remove(lngKeys(i))
                                End If
                            End If
                        Next i
                    End If
                End If
            Case Else
                ' Cell and DefaultCell kinds cannot be inserted, so the call fails with the Err029
                ' resource message.
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' Deletes the colors in rows or columns firstIndex..lastIndex and shifts later entries up or
    ''' left by lastIndex - firstIndex + 1; only Row and Column kinds are accepted.
    ''' </summary>
    Friend Sub Remove(ByVal firstIndex As Integer, ByVal lastIndex As Integer, ByVal cellTypeA As CellKind)
        Dim row As Integer
        Dim col As Integer
        Dim colVal As System.Drawing.Color
        Dim rcVal As RCValue = Nothing
        Dim lngKeyNew As Long
        Dim lngKeyOld As Long
        Dim lngKeys() As Long

        Select Case cellTypeA
            Case CellKind.Row
                ' Example: Rows 10, Cols 4, lastIndex 4 gives (10 - 4 - 1) * 4 - 1 = 19, so 20 or
                ' more stored cells take the position walk.
                If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then
                    For row = lastIndex + 1 To CKG.DicGrid.Rows - 1
                        lngKeyOld = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                        ' Example: removing rows 2 to 4 gives a shift of 3, so row 7's entry is
                        ' copied to row 4; walking top-down reads each source before it is
                        ' overwritten.
                        lngKeyNew = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)
                        If DictionaryRC.TryGetValue(lngKeyOld, rcVal) Then
                            DictionaryRC(lngKeyNew) = rcVal
                        Else
                            DictionaryRC.Remove(lngKeyNew)
                        End If

                        For col = 0 To CKG.DicGrid.Cols - 1
                            lngKeyOld = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            lngKeyNew = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)
                            If DictionaryA.TryGetValue(lngKeyOld, colVal) Then
                                DictionaryA(lngKeyNew) = colVal
                            Else
                                DictionaryA.Remove(lngKeyNew)
                            End If
                        Next col
                    Next row
                Else
                    ' Sorted path, walked from the smallest key up, the reverse of Add, so entries
                    ' move toward lower rows that were already handled.
                    If DictionaryA.Count > 0 Then
                        ReDim lngKeys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(lngKeys, 0)
                        Array.Sort(lngKeys) ' CellA.keys is require to update Dictionary.Keys Sequentially
                        For i As Integer = 0 To lngKeys.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(lngKeys(i), row, col)
                            ' Entries inside the removed range are dropped; entries above
                            ' firstIndex are left in place.
                            If row >= firstIndex And row <= lastIndex Then
                                DictionaryA.Remove(lngKeys(i))
                            ElseIf row > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)) = DictionaryA(lngKeys(i))
                                DictionaryA.Remove(lngKeys(i))
                            End If
                        Next i
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim lngKeys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(lngKeys, 0)
                        Array.Sort(lngKeys) ' CellA.keys is require to update Dictionary.Keys Sequentially
                        For i As Integer = 0 To lngKeys.GetUpperBound(0)
                            If CkgKsFunc.FromKeyInt64(lngKeys(i), row, col) = CellKind.Row Then
                                If row >= firstIndex And row <= lastIndex Then
                                    DictionaryRC.Remove(lngKeys(i))
                                ElseIf row > lastIndex Then
                                    ' Row entries below the removed range move up by the same
                                    ' shift; column entries are not touched.
                                    DictionaryRC(CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)) = DictionaryRC(lngKeys(i))
                                    DictionaryRC.Remove(lngKeys(i))
                                End If
                            End If
                        Next i
                    End If
                End If

            Case CellKind.Column
                ' Column counterpart of the Row case: positions right of lastIndex are copied left
                ' by lastIndex - firstIndex + 1.
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    For col = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        lngKeyOld = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                        lngKeyNew = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)
                        If DictionaryRC.TryGetValue(lngKeyOld, rcVal) Then
                            DictionaryRC(lngKeyNew) = rcVal
                        Else
                            DictionaryRC.Remove(lngKeyNew)
                        End If

                        For row = 0 To CKG.DicGrid.Rows - 1
                            lngKeyOld = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            lngKeyNew = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(lngKeyOld, colVal) Then
                                DictionaryA(lngKeyNew) = colVal
                            Else
                                DictionaryA.Remove(lngKeyNew)
                            End If
                        Next row
                    Next col

                Else
                    If DictionaryA.Count > 0 Then
                        ReDim lngKeys(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(lngKeys, 0)
                        Array.Sort(lngKeys) ' CellA.keys is require to update Dictionary.Keys Sequentially
                        For i As Integer = 0 To lngKeys.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(lngKeys(i), row, col)
                            ' Cells in the removed columns are dropped and cells to the right move
                            ' left by the column shift.
                            If col >= firstIndex And col <= lastIndex Then
                                DictionaryA.Remove(lngKeys(i))
                            ElseIf col > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(lngKeys(i))
                                DictionaryA.Remove(lngKeys(i))
                            End If
                        Next i
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim lngKeys(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(lngKeys, 0)
                        Array.Sort(lngKeys) ' CellA.keys is require to update Dictionary.Keys Sequentially
                        For i As Integer = 0 To lngKeys.GetUpperBound(0)
                            ' Only Column-kind entries shift left; row entries keep their keys.
                            If CkgKsFunc.FromKeyInt64(lngKeys(i), row, col) = CellKind.Column Then
                                If col >= firstIndex And col <= lastIndex Then
                                    DictionaryRC.Remove(lngKeys(i))
                                ElseIf col > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(lngKeys(i))
                                    DictionaryRC.Remove(lngKeys(i))
                                End If
                            End If
                        Next i
                    End If
                End If

            Case Else
                ' Cell and DefaultCell kinds cannot be removed this way and fail with the Err029
                ' resource message.
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' Takes the grid context, the bit number that identifies this color store in DicGrid's flags,
    ''' and an optional frame position.
    ''' </summary>
    Friend Sub New(ByVal RaltaLiaA As RaltaLia, bitFlgNo As Integer, Optional framePos As FramePosition = FramePosition.NotFrame)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        ' Example: bitFlgNo 3 gives 2 ^ 3 = 8, a single bit that EditBitFLG and DeleteBitFLG
        ' receive for every key.
        BitFlgA = CLng(Math.Pow(2, bitFlgNo))
        FramePosA = framePos
    End Sub
End Class
End Namespace
