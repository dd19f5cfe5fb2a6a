' Keeps StringFormat settings for a grid at three levels: single cells, whole rows or columns, and
' one default template. Each entry is addressed by a Long key that KsFunction.KeyInt64 builds from
' row, column and CellKind. GetValue resolves a cell by taking its own entry first, then the row
' or column entry with the larger priority stamp, then the template. Edit and Delete change
' entries and keep the owning grid's per-key bit flags in step through DicGrid.EditBitFLG and
' DeleteBitFLG, using this instance's single-bit mask. Add and Remove renumber stored entries when
' rows or columns are inserted or removed, either by walking every grid position or by walking the
' sorted stored keys.
Option Strict On
Option Explicit On

Namespace Infrastructure
    ''' <summary>
    ''' One instance holds one formatting layer, and its bit mask is passed to the grid each time an
    ''' entry of this layer is set or deleted.
    ''' </summary>
    Friend Class DictStringFormat
        ''' <summary>
        ''' Pairs a row or column format with the stamp CKG.SeqPriorityOrder gave when it was set.
        ''' GetValue compares these stamps when a cell has no entry of its own.
        ''' </summary>
        Private Structure RCValue
            Friend Value As StringFormat
            Friend PriorityOrder As Integer
        End Structure
        ''' <summary>
        ''' Owning object that supplies priority stamps, the DeleteRatio, grid size through DicGrid,
        ''' the flag store, and resource strings for errors.
        ''' </summary>
        Private ReadOnly CKG As RaltaLia
        Private ReadOnly CkgKsFunc As KsFunction
        ''' <summary>
        ''' Explicit per-cell formats, added only by Edit with CellKind.Cell. In GetValue such an
        ''' entry wins over any row or column entry.
        ''' </summary>
        Private ReadOnly DictionaryA As New Dictionary(Of Long, StringFormat)
        ''' <summary>
        ''' Row and column formats with their stamps. DelByDicIndex sends keys at or above 10^18
        ''' here, so the two dictionaries are told apart by key value alone.
        ''' </summary>
        Private ReadOnly DictionaryRC As New Dictionary(Of Long, RCValue)
        Private ReadOnly BitFlgA As Long
        ''' <summary>
        ''' Fallback returned by GetValue when no cell, row or column entry decides. It stays
        ''' Nothing until Edit is called with CellKind.DefaultCell.
        ''' </summary>
        Private TemplateVal As StringFormat = Nothing
        Private ReadOnly FramePosA As FramePosition

        Friend ReadOnly Property BitFlg As Long
            Get
                Return BitFlgA
            End Get
        End Property

        ''' <summary>
        ''' Looks up the row entry by the key built with column -1 and returns its format and stamp.
        ''' On a miss both ByRef arguments keep whatever the caller passed in.
        ''' </summary>
        Friend Function TryGetRowValue(row As Integer, ByRef value As StringFormat, ByRef priorityOrder As Integer) As Boolean
            Dim ValueA As New RCValue
            If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), ValueA) Then
                value = ValueA.Value
                priorityOrder = ValueA.PriorityOrder
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Column counterpart of TryGetRowValue, keyed with row -1. It reports only the column
        ''' entry, with no template fallback.
        ''' </summary>
        Friend Function TryGetColValue(Col As Integer, ByRef value As StringFormat, ByRef priorityOrder As Integer) As Boolean
            Dim ValueA As New RCValue
            If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), ValueA) Then
                value = ValueA.Value
                priorityOrder = ValueA.PriorityOrder
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Reports only an explicit cell entry. Unlike GetValue, it does not consult row, column or
        ''' template formats.
        ''' </summary>
        Friend Function TryGetCellValue(row As Integer, col As Integer, ByRef value As StringFormat) As Boolean
            Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
        End Function
        ''' <summary>
        ''' For Row or Column it returns that entry or the template. For Cell it runs the full
        ''' resolution below. DefaultCell and any other kind return the template.
        ''' </summary>
        Friend Function GetValue(row As Integer, col As Integer, cellTypeA As CellKind) As StringFormat
            Select Case cellTypeA
                Case CellKind.Column, CellKind.Row

                    Dim ValueRC As New RCValue
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), ValueRC) Then
                        Return ValueRC.Value
                    Else
                        Return TemplateVal
                    End If
                Case CellKind.Cell
                    Dim ValueA As StringFormat = Nothing
                    If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), ValueA) Then
                        Return ValueA
                    Else
                        Dim ValueRowA As New RCValue
                        Dim ValueColA As New RCValue
                        ' A missing row or column gets stamp -1, so a stored entry with a stamp of
                        ' 0 or more beats it. Example: row stamp 7 and no column entry gives 7 >
                        ' -1, so the row format is returned.
                        If Not (DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), ValueRowA)) Then
                            ValueRowA.PriorityOrder = -1
                        End If
                        If Not (DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), ValueColA)) Then
                            ValueColA.PriorityOrder = -1
                        End If
                        If ValueRowA.PriorityOrder > ValueColA.PriorityOrder Then
                            Return ValueRowA.Value
                        ElseIf ValueColA.PriorityOrder > ValueRowA.PriorityOrder Then
                            Return ValueColA.Value
                        Else
                            ' Equal stamps fall back to the template rather than choosing either
                            ' side. This includes the case where both are missing at -1.
                            Return TemplateVal
                        End If
                    End If
                Case CellKind.DefaultCell
                    Return TemplateVal
                Case Else
                    Return TemplateVal
            End Select
        End Function
        ''' <summary>
        ''' Row and Column edits get a fresh priority stamp, which GetValue compares. Cell edits
        ''' simply overwrite. DefaultCell only replaces the template and sets no flag.
        ''' </summary>
        Friend Sub Edit(row As Integer, col As Integer, cellTypeA As CellKind, newValue As StringFormat)
            Select Case cellTypeA
                Case CellKind.Row, CellKind.Column
                    Dim keyA As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                    Dim RCValueA As New RCValue
                    RCValueA.PriorityOrder = CKG.SeqPriorityOrder()
                    RCValueA.Value = newValue
                    DictionaryRC.Item(keyA) = RCValueA
                    CKG.DicGrid.EditBitFLG(keyA, cellTypeA, BitFlgA)
                    ' After a row or column format is set, the explicit cell entries along it are
                    ' deleted so the new format shows through GetValue. This is skipped while the
                    ' grid has no rows or no columns.
                    If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
                        Select Case cellTypeA
                            Case CellKind.Row
                                Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                            Case CellKind.Column
                                Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                        End Select
                    End If

                Case CellKind.Cell
                    Dim key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                    DictionaryA.Item(key) = newValue
                    CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)
                Case CellKind.DefaultCell
                    TemplateVal = newValue
            End Select
        End Sub
        ''' <summary>
        ''' Routes a raw key by its value: keys from 1000000000000000000 upward go to the row and
        ''' column dictionary, smaller ones to the cell dictionary. Removing an absent key does
        ''' nothing.
        ''' </summary>
        Friend Sub DelByDicIndex(key As Long)
            If key >= 1000000000000000000L Then
                DictionaryRC.Remove(key)
            Else
                DictionaryA.Remove(key)
            End If
        End Sub
        ''' <summary>
        ''' Removes the entry and clears this layer's bit for that key in the grid, keeping the
        ''' flags in step with the dictionaries.
        ''' </summary>
        Private Sub Delete(key As Long, cellTypeA As CellKind)
            DelByDicIndex(key)

            CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
        End Sub
        Friend Sub Delete(row As Integer, col As Integer, cellTypeA As CellKind)
            Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
        End Sub
        ''' <summary>
        ''' Clears every entry of the given kind within the inclusive rectangle from (row1, col1) to
        ''' (row2, col2). For Column the rows are pinned to -1 and for Row the columns are, so the
        ''' loops visit one key per column or row index. DefaultCell deletes the single key for
        ''' (0,0) and returns.
        ''' </summary>
        Friend Sub Delete(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, cellTypeA As CellKind)

            Dim keys(-1) As Long

            Select Case cellTypeA
                Case CellKind.Column
                    row1 = -1 : row2 = -1
                Case CellKind.Row
                    col1 = -1 : col2 = -1
                Case CellKind.DefaultCell
                    Delete(0, 0, cellTypeA)
                    Exit Sub
            End Select

            ' Picks between visiting every position in the rectangle and scanning the stored cell
            ' keys. Row and Column deletes always visit every position, because their entries are
            ' not in the cell dictionary. Example: 100 entries, ratio 2, rows 0-9 and
            ' columns 0-29 give 200 < 261, so every position is visited.
            If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column OrElse DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
                For rowA As Integer = row1 To row2
                    For col3 As Integer = col1 To col2
                        Delete(rowA, col3, cellTypeA)
                    Next
                Next
            Else
                ' The keys are copied out first because entries are removed during the walk, which
                ' is not allowed while enumerating the dictionary itself.
                ReDim keys(DictionaryA.Count)
                DictionaryA.Keys.CopyTo(keys, 0)

                For i As Integer = 0 To keys.GetUpperBound(0)
                    ' Each stored key is deleted only if IsInKeyInt64 places it in the rectangle.
                    ' The cost therefore follows the number of stored cells, not the rectangle's
                    ' area.
                    If CkgKsFunc.IsInKeyInt64(keys(i), row1, col1, row2, col2, cellTypeA, -1, -1) Then
                        Delete(keys(i), cellTypeA)
                    End If
                Next
            End If

        End Sub
        Private Sub Clear()
            DictionaryA.Clear()
        End Sub
        ''' <summary>
        ''' Makes room for counts new rows or columns at firstIndex by moving stored entries at or
        ''' after firstIndex up by counts, together with the row or column entries of the same kind.
        ''' Any other kind raises InvalidOperationException with the Err029 resource text.
        ''' </summary>
        Friend Sub Add(firstIndex As Integer, counts As Integer, cellTypeA As CellKind)
            Dim row As Integer
            Dim col As Integer
            Dim OldCellA As StringFormat = Nothing
            Dim OldRCA As New RCValue
            Dim newKey As Long
            Dim oldKey As Long
            Dim Keys() As Long

            Select Case cellTypeA
                Case CellKind.Row
                    ' Dense path, taken when stored cells outnumber the positions from firstIndex
                    ' to the end, less one. Example: Rows 10, Cols 4, firstIndex 3, counts 2 gives
                    ' (10-3)*4-1 = 27. With 28 or more cells, rows 9 down to 5 take the entries of
                    ' rows 7 down to 3, and then rows 3 and 4 are emptied.
                    If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
                        ' Walking from the bottom row upward reads each source row before it is
                        ' itself overwritten. Where the source is empty, the target entry is
                        ' removed so no stale entry remains.
                        For row = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1

                            oldKey = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Row)
                            newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                            If DictionaryRC.TryGetValue(oldKey, OldRCA) Then
                                DictionaryRC.Item(newKey) = OldRCA
                            Else
                                DictionaryRC.Remove(newKey)
                            End If

                            For col = 0 To CKG.DicGrid.Cols - 1
                                oldKey = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Cell)
                                newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                If DictionaryA.TryGetValue(oldKey, OldCellA) Then
                                    DictionaryA.Item(newKey) = OldCellA
                                Else
                                    DictionaryA.Remove(newKey)
                                End If
                            Next
                        Next

                        ' The newly opened rows are emptied, so they keep neither cell entries nor
                        ' a row format.
                        For row = firstIndex To firstIndex + counts - 1
                            newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                            DictionaryRC.Remove(newKey)
                            For col = 0 To CKG.DicGrid.Cols - 1
                                newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                DictionaryA.Remove(newKey)
                            Next
                        Next

                    Else

                        ' Sparse path: only stored keys are visited. The sorted copy is walked
                        ' from the last key to the first, and working on a copy keeps the walk
                        ' independent of the changes made to the dictionary.
                        If DictionaryA.Count > 0 Then
                            ReDim Keys(0 To DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(Keys, 0)
                            Array.Sort(Keys)
                            For i As Integer = Keys.GetUpperBound(0) To 0 Step -1
                                CkgKsFunc.FromKeyInt64(Keys(i), row, col)
                                ' Entries before firstIndex stay where they are; only those at or
                                ' after it are re-keyed to row + counts.
                                If row >= firstIndex Then
                                    DictionaryA.Item(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Cell)) = DictionaryA.Item(Keys(i))
                                    DictionaryA.Remove(Keys(i))
                                End If
                            Next
                        End If

                        If DictionaryRC.Count > 0 Then
                            ReDim Keys(0 To DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(Keys, 0)
                            Array.Sort(Keys)
                            For i As Integer = Keys.GetUpperBound(0) To 0 Step -1
                                ' FromKeyInt64 fills row and col and returns the kind. Column
                                ' entries in the same dictionary are therefore skipped and keep
                                ' their keys.
                                If CkgKsFunc.FromKeyInt64(Keys(i), row, col) = CellKind.Row Then
                                    If row >= firstIndex Then
                                        DictionaryRC.Item(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Row)) = DictionaryRC.Item(Keys(i))
                                        DictionaryRC.Remove(Keys(i))
                                    End If
                                End If
                            Next
                        End If
                    End If

                Case CellKind.Column

                    ' Same dense test and bottom-up copy as for rows, with rows and columns
                    ' exchanged, so entries move right by counts.
                    If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                        For col = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1

                            oldKey = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Column)
                            newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                            If DictionaryRC.TryGetValue(oldKey, OldRCA) Then
                                DictionaryRC.Item(newKey) = OldRCA
                            Else
                                DictionaryRC.Remove(newKey)
                            End If

                            For row = 0 To CKG.DicGrid.Rows - 1
                                oldKey = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Cell)
                                newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                If DictionaryA.TryGetValue(oldKey, OldCellA) Then
                                    DictionaryA.Item(newKey) = OldCellA
                                Else
                                    DictionaryA.Remove(newKey)
                                End If
                            Next
                        Next

                        For col = firstIndex To firstIndex + counts - 1
                            newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                            DictionaryRC.Remove(newKey)
                            For row = 0 To CKG.DicGrid.Rows - 1
                                newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                DictionaryA.Remove(newKey)
                            Next
                        Next

                    Else

                        ' Sparse column path mirrors the row one: stored cells at or right of
                        ' firstIndex are re-keyed to col + counts.
                        If DictionaryA.Count > 0 Then
                            ReDim Keys(0 To DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(Keys, 0)
                            Array.Sort(Keys)
                            For i As Integer = Keys.GetUpperBound(0) To 0 Step -1
                                CkgKsFunc.FromKeyInt64(Keys(i), row, col)
                                If col >= firstIndex Then
                                    DictionaryA.Item(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Cell)) = DictionaryA.Item(Keys(i))
                                    DictionaryA.Remove(Keys(i))
                                End If
                            Next
                        End If

                        If DictionaryRC.Count > 0 Then
                            ReDim Keys(0 To DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(Keys, 0)
                            Array.Sort(Keys)
                            For i As Integer = Keys.GetUpperBound(0) To 0 Step -1
                                If CkgKsFunc.FromKeyInt64(Keys(i), row, col) = CellKind.Column Then
                                    If col >= firstIndex Then
                                        DictionaryRC.Item(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Column)) = DictionaryRC.Item(Keys(i))
                                        DictionaryRC.Remove(Keys(i))
                                    End If
                                End If
                            Next
                        End If
                    End If

                Case Else
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
            End Select

        End Sub
        ''' <summary>
        ''' Deletes the rows or columns from firstIndex to lastIndex inclusive. Entries inside that
        ''' range are dropped, and later entries move back by n = lastIndex - firstIndex + 1. Any
        ''' other kind raises InvalidOperationException with the Err029 text.
        ''' </summary>
        Friend Sub Remove(firstIndex As Integer, lastIndex As Integer, cellTypeA As CellKind)
            Dim row As Integer
            Dim col As Integer
            Dim CellA As StringFormat = Nothing
            Dim RCA As New RCValue
            Dim newKey As Long
            Dim oldKey As Long
            Dim keys() As Long
            Select Case cellTypeA
                Case CellKind.Row
                    ' Dense path, taken when stored cells outnumber the positions after lastIndex,
                    ' less one. It copies each later row to row - n and removes the target where
                    ' the source is empty. Example: firstIndex 2, lastIndex 4 gives n = 3, so row
                    ' 7 is copied to row 4.
                    If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then

                        ' Walking forward from lastIndex + 1 reads each source before any later
                        ' copy can overwrite it, because each target lies n rows before its
                        ' source.
                        For row = lastIndex + 1 To CKG.DicGrid.Rows - 1
                            oldKey = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                            newKey = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)
                            If DictionaryRC.TryGetValue(oldKey, RCA) Then
                                DictionaryRC.Item(newKey) = RCA
                            Else
                                DictionaryRC.Remove(newKey)
                            End If
                            For col = 0 To CKG.DicGrid.Cols - 1
                                oldKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                newKey = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)
                                If DictionaryA.TryGetValue(oldKey, CellA) Then
                                    DictionaryA.Item(newKey) = CellA
                                Else
                                    DictionaryA.Remove(newKey)
                                End If
                            Next
                        Next
                    Else

                        ' Sparse path walks the sorted keys in ascending order, the reverse of
                        ' Add, because entries move to lower indices here.
                        If DictionaryA.Count > 0 Then
                            ReDim keys(0 To DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(keys, 0)
                            Array.Sort(keys)
                            For i As Integer = 0 To keys.GetUpperBound(0)
                                CkgKsFunc.FromKeyInt64(keys(i), row, col)
                                ' An entry inside the removed range is dropped, one after it is
                                ' re-keyed n rows back, and one before it is left alone.
                                If row >= firstIndex And row <= lastIndex Then
                                    DictionaryA.Remove(keys(i))
                                ElseIf row > lastIndex Then
                                    DictionaryA.Item(CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)) = DictionaryA.Item(keys(i))
                                    DictionaryA.Remove(keys(i))
                                End If
                            Next
                        End If

                        If DictionaryRC.Count > 0 Then
                            ReDim keys(0 To DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(keys, 0)
                            Array.Sort(keys)
                            For i As Integer = 0 To keys.GetUpperBound(0)
                                ' Only row entries are dropped or re-keyed here; column entries
                                ' sharing the dictionary keep their keys.
                                If CkgKsFunc.FromKeyInt64(keys(i), row, col) = CellKind.Row Then
                                    If row >= firstIndex And row <= lastIndex Then
                                        DictionaryRC.Remove(keys(i))
                                    ElseIf row > lastIndex Then
                                        DictionaryRC.Item(CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)) = DictionaryRC.Item(keys(i))
                                        DictionaryRC.Remove(keys(i))
                                    End If
                                End If
                            Next
                        End If
                    End If

                Case CellKind.Column

                    ' Column counterpart of the row handling: entries after lastIndex are re-keyed
                    ' n columns back, either position by position or key by key.
                    If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then

                        For col = lastIndex + 1 To CKG.DicGrid.Cols - 1
                            oldKey = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                            newKey = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)
                            If DictionaryRC.TryGetValue(oldKey, RCA) Then
                                DictionaryRC.Item(newKey) = RCA
                            Else
                                DictionaryRC.Remove(newKey)
                            End If
                            For row = 0 To CKG.DicGrid.Rows - 1
                                oldKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                newKey = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)
                                If DictionaryA.TryGetValue(oldKey, CellA) Then
                                    DictionaryA.Item(newKey) = CellA
                                Else
                                    DictionaryA.Remove(newKey)
                                End If
                            Next
                        Next
                    Else

                        If DictionaryA.Count > 0 Then
                            ReDim keys(0 To DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(keys, 0)
                            Array.Sort(keys)
                            For i As Integer = 0 To keys.GetUpperBound(0)
                                CkgKsFunc.FromKeyInt64(keys(i), row, col)

                                ' A cell inside the removed columns is dropped, one to the right
                                ' is re-keyed n columns back, and one to the left stays.
                                If col >= firstIndex And col <= lastIndex Then
                                    DictionaryA.Remove(keys(i))
                                ElseIf col > lastIndex Then
                                    DictionaryA.Item(CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA.Item(keys(i))
                                    DictionaryA.Remove(keys(i))
                                End If

                            Next
                        End If

                        If DictionaryRC.Count > 0 Then
                            ReDim keys(0 To DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(keys, 0)
                            Array.Sort(keys)
                            For i As Integer = 0 To keys.GetUpperBound(0)
                                ' Only column entries are touched; row entries in the same
                                ' dictionary are left unchanged.
                                If CkgKsFunc.FromKeyInt64(keys(i), row, col) = CellKind.Column Then
                                    If col >= firstIndex And col <= lastIndex Then
                                        DictionaryRC.Remove(keys(i))
                                    ElseIf col > lastIndex Then
                                        DictionaryRC.Item(CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC.Item(keys(i))
                                        DictionaryRC.Remove(keys(i))
                                    End If
                                End If

                            Next
                        End If
                    End If

                Case Else
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
            End Select

        End Sub

        ''' <summary>
        ''' bitFlg is a bit position turned into a mask, e.g. 3 gives 2^3 = 8. CLng converts the
        ''' Double result of the ^ operator. The KsFunction is read once from the owner, so every
        ''' key in this class is built by the same helper.
        ''' </summary>
        Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Integer, Optional framePosition As FramePosition = FramePosition.NotFrame)
            CKG = RaltaLiaA
            CkgKsFunc = RaltaLiaA.KsFunction
            BitFlgA = CLng(2 ^ bitFlg)
            FramePosA = framePosition
        End Sub
    End Class
End Namespace
