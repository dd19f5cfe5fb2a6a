' Stores the string shown for each grid position at three levels: explicit cell values, row or
' column values stamped with a priority sequence number, and one default value. GetValue resolves
' a cell by checking its own entry, then the higher-priority of its row and column entries, then
' the default. Edit and Delete write or remove entries and set or clear this instance's bit in the
' owning grid's flags. Add and Remove shift keyed entries when rows or columns are inserted or
' removed, picking between a per-position walk and a walk over the stored keys.
Namespace Infrastructure
Friend Class DictString

    ''' <summary>
    ''' Owning object; supplies DicGrid (grid size and bit flags), SeqPriorityOrder, DeleteRatio and
    ''' ResMan for the error text.
    ''' </summary>
    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction

    ''' <summary>
    ''' Explicit cell values, keyed by KeyInt64 with CellKind.Cell; an entry here overrides any row,
    ''' column or default value in GetValue.
    ''' </summary>
    Private ReadOnly DictionaryA As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Row and column values, keyed by KeyInt64 with CellKind.Row or CellKind.Column; DelByDicIndex
    ''' tells these keys from cell keys by magnitude alone.
    ''' </summary>
    Private ReadOnly DictionaryRC As New Dictionary(Of Long, RCValue)
    ''' <summary>
    ''' Single-bit mask, 2 to the power of the constructor's bitFlg, handed to DicGrid when entries
    ''' are added or removed.
    ''' </summary>
    Private ReadOnly BitFlgA As Long

    ''' <summary>
    ''' Fallback returned by GetValue when no cell, row or column entry decides the value; set only
    ''' through Edit with CellKind.DefaultCell.
    ''' </summary>
    Private TemplateVal As String = ""

    Private ReadOnly FramePosA As FramePosition


    Friend ReadOnly Property BitFlg As Long
        Get
            Return BitFlgA
        End Get
    End Property

    ''' <summary>
    ''' Row or column value together with the sequence number it got when written, so GetValue can
    ''' tell which of a crossing row and column was set later.
    ''' </summary>
    Private Structure RCValue
        ' ĘD̒l
        Friend Value As String

        ' D揇 ߂̏Ԃ小߂鏇ʂȂ̂ŐD揇Dłۏ؁@D揇dȂȂǂ͖ۏ
        Friend PriorityOrder As Integer
    End Structure


    ''' <summary>
    ''' Returns only an explicit row entry and its priority; it does not fall back to the default
    ''' value.
    ''' </summary>
    Friend Function TryGetRowValue(row As Integer, ByRef value As String, ByRef priorityOrder As Integer) As Boolean

        Dim rcValue As New RCValue()

        ' Column -1 is the placeholder also used by the range Delete for row kinds.
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), rcValue) Then

            value = rcValue.Value
            priorityOrder = rcValue.PriorityOrder
            Return True

        Else
            Return False
        End If

    End Function

    Friend Function TryGetColValue(Col As Integer, ByRef value As String, ByRef priorityOrder As Integer) As Boolean

        Dim rcValue As New RCValue()

        ' Row -1 is the placeholder, mirroring the column -1 used for rows.
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), rcValue) Then

            value = rcValue.Value
            priorityOrder = rcValue.PriorityOrder
            Return True

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Unlike GetValue, this reports only an explicit cell entry and ignores row, column and
    ''' default values.
    ''' </summary>
    Friend Function TryGetCellValue(row As Integer, col As Integer, ByRef value As String) As Boolean
        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
    End Function


    ''' <summary>
    ''' For Row or Column kinds it returns that entry or the default; for Cell it resolves cell,
    ''' then row or column by priority, then default; any other kind returns the default.
    ''' </summary>
    Friend Function GetValue(row As Integer, col As Integer, cellTypeA As CellKind) As String

        Select Case cellTypeA

            Case CellKind.Row, CellKind.Column

                Dim rcValue As New RCValue()

                If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), rcValue) Then
                    Return rcValue.Value
                Else
                    Return TemplateVal
                End If

            Case CellKind.Cell

                Dim resultVal As String = Nothing

                If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), resultVal) Then

                    Return resultVal

                Else

                    ' A missing row or column entry gets priority -1, so an existing entry with a
                    ' non-negative order beats it.
                    Dim rowTemplateVal As New RCValue()
                    Dim colTemplateVal As New RCValue()

                    If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), rowTemplateVal) Then
                        rowTemplateVal.PriorityOrder = -1
                    End If
                    If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), colTemplateVal) Then
                        colTemplateVal.PriorityOrder = -1
                    End If

                    ' Example: row entry priority 5 and no column entry (-1) returns the row
                    ' value; row 3 against column 7 returns the column value; both missing (-1
                    ' equals -1) returns the default.
                    If rowTemplateVal.PriorityOrder > colTemplateVal.PriorityOrder Then
                        Return rowTemplateVal.Value

                    ElseIf colTemplateVal.PriorityOrder > rowTemplateVal.PriorityOrder Then
                        Return colTemplateVal.Value

                    Else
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
    ''' Writes a value at the level given by cellTypeA; Row and Column writes also remove the cell
    ''' entries along that line so the new value is not hidden by them.
    ''' </summary>
    Friend Sub Edit(row As Integer, col As Integer, cellTypeA As CellKind, newValue As String)

        Select Case cellTypeA

            Case CellKind.Row, CellKind.Column

                Dim rcKey As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)

                ' Each Row or Column write takes a fresh sequence number, which is what GetValue
                ' compares when a row and a column cross.
                Dim rcValue As New RCValue() With {.PriorityOrder = CKG.SeqPriorityOrder(), .Value = newValue}

                DictionaryRC(rcKey) = rcValue

                ' Marks this instance's bit for the key in the grid's flags; Delete clears it
                ' again.
                CKG.DicGrid.EditBitFLG(rcKey, cellTypeA, BitFlgA)

                '  ׂẴZ폜
                If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then  'isempty̏ꍇ̂݊
                    ' Skipped when the grid has no rows or no columns, so there are no cell
                    ' entries to sweep.
                    Select Case cellTypeA
                        Case CellKind.Row
                            ' Cell entries override row values in GetValue, so cells in the edited
                            ' row are removed, columns 0 through Cols.
                            Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                        Case CellKind.Column
                            Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                    End Select
                End If

            ' Stores or replaces one cell value and sets the bit flag; earlier row or column
            ' entries stay but are overridden by it.
            Case CellKind.Cell

                ' ZŃL[擾
                Dim key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)

                ' A̒Zɒl݂񂾂Ƃ́ApXdɒuAł彍߂鏇ʂ͐dȂȂǁAۏȂ̂ŎcȂ
                DictionaryA(key) = newValue

                ' tOݒ
                CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)

            ' Only the fallback changes; no key is built and no bit flag is touched.
            Case CellKind.DefaultCell

                TemplateVal = newValue

        End Select

    End Sub

    ''' <summary>
    ''' Routes a raw key by magnitude: at or above 10^18 it is removed from the row and column
    ''' store, otherwise from the cell store. Removing a missing key does nothing.
    ''' </summary>
    Friend Sub DelByDicIndex(key As Long)

        If key >= 1000000000000000000L Then
            DictionaryRC.Remove(key)
        Else
            DictionaryA.Remove(key)
        End If

    End Sub

    ''' <summary>
    ''' Removes one entry and clears this instance's bit for it in the grid.
    ''' </summary>
    Private Sub Delete(key As Long, cellTypeA As CellKind)

        DelByDicIndex(key)

        ' tO폜
        CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)

    End Sub

    Friend Sub Delete(row As Integer, col As Integer, cellTypeA As CellKind)
        Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
    End Sub


    ''' <summary>
    ''' Removes every entry of cellTypeA inside the rectangle from (row1, col1) to (row2, col2),
    ''' both ends inclusive.
    ''' </summary>
    Friend Sub Delete(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, cellTypeA As CellKind)

        Dim key() As Long = {}

        Select Case cellTypeA

            Case CellKind.Column

                ' For Column kinds the row bounds become -1, the same placeholder used in Column
                ' keys, so only the column span matters.
                row1 = -1
                row2 = -1

            Case CellKind.Row

                ' For Row kinds the column bounds become -1, the placeholder used in Row keys.
                col1 = -1
                col2 = -1

            Case CellKind.DefaultCell

                ' The default is cleared through the single-entry Delete with Integer Nothing,
                ' that is row 0 and column 0, and nothing else runs.
                Delete(Nothing, Nothing, cellTypeA)
                Exit Sub

        End Select


        ' Compares stored cell count times DeleteRatio with the rectangle's area. For Row or
        ' Column kinds the forced -1 bounds make one factor zero, so the area is 0 and the
        ' coordinate loop runs only if the left side is negative.
        If DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then

            ' ݕ̐Zʂ̂ق(Ƃɗp͂Ȃ)@폜̏ꍇAAłȂDictionaryAŒ苖e8
            ' Dictionary,Listł̂ق͂Ȃ

            For r As Integer = row1 To row2
                For c As Integer = col1 To col2
                    ' Deleting absent coordinates is harmless because Dictionary.Remove on a
                    ' missing key does nothing.
                    Delete(r, c, cellTypeA)
                Next
            Next

        Else

            ' ݕȂZʂlق

            ' key
            ' Keys are copied into an array first because removing entries while enumerating Keys
            ' throws.
            If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column Then
                ' Row and Column kinds scan the row and column store; every other kind scans the
                ' cell store.
                ReDim key(DictionaryRC.Count - 1)
                DictionaryRC.Keys.CopyTo(key, 0)
            Else
                ReDim key(DictionaryA.Count)
                DictionaryA.Keys.CopyTo(key, 0)
            End If

            For i As Integer = 0 To key.GetUpperBound(0)

                ' IsInKeyInt64 decides from the key itself whether it falls in the rectangle for
                ' this kind, so keys of other kinds are expected to be rejected there.
                If CkgKsFunc.IsInKeyInt64(key(i), row1, col1, row2, col2, cellTypeA) Then
                    Delete(key(i), cellTypeA)
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Empties only the cell store; row, column and default values and the grid flags are left as
    ''' they are.
    ''' </summary>
    Private Sub Clear()
        DictionaryA.Clear()
    End Sub


    ''' <summary>
    ''' 󍂎w
    ''' </summary>
    Friend Sub Add(firstIndex As Integer, counts As Integer, cellTypeA As CellKind)

        ' ̐
        ' ʒu񐔂胋[v񂷂̂łƂl
        Dim row As Integer
        Dim col As Integer

        ' Add shifts entries at or after firstIndex forward by counts to open empty rows or
        ' columns. Only Row and Column kinds are accepted.
        Dim celVal As String = Nothing
        Dim rcVal As New RCValue

        Select Case cellTypeA

            Case CellKind.Row

                ' Dense path check. Example with Rows 10, Cols 4, firstIndex 3: the limit is (10 -
                ' 3) * 4 - 1 = 27, so more than 27 stored cells means walking positions is chosen
                ' over walking keys.
                If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then

                    ' Ń[v ( for  => for and for)

                    Dim oldKey As Long
                    Dim newKey As Long

                    ' 󍂕̃f[^}
                    For row = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1

                        ' 󍂕nߍ󂳂
                        ' TemplateRow}l

                        oldKey = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Row)
                        ' Walking from the last row upward reads row - counts before anything
                        ' writes over it. Example with counts 2: row 9 takes row 7, row 8 takes
                        ' row 6, down to row 5 taking row 3.
                        newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                        If DictionaryRC.TryGetValue(oldKey, rcVal) Then
                            DictionaryRC(newKey) = rcVal
                        Else
                            ' An empty source must also clear the destination, or a stale value
                            ' would stay at the shifted position.
                            DictionaryRC.Remove(newKey)
                        End If

                        For col = 0 To CKG.DicGrid.Cols - 1
                            oldKey = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Cell)
                            newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            If DictionaryA.TryGetValue(oldKey, celVal) Then
                                DictionaryA(newKey) = celVal
                            Else
                                DictionaryA.Remove(newKey)
                            End If
                        Next

                    Next

                    ' [ɂȂl폜
                    For row = firstIndex To firstIndex + counts - 1

                        ' After the copy, rows firstIndex through firstIndex + counts - 1 still
                        ' hold their old entries, so they are cleared to become the inserted blank
                        ' rows.
                        newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                        DictionaryRC.Remove(newKey)

                        For col = 0 To CKG.DicGrid.Cols - 1
                            newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            DictionaryA.Remove(newKey)
                        Next
                    Next

                    ' Row entries were already shifted inside the loop above, so the method
                    ' returns here to keep the later row-entry loop from shifting them again.
                    Exit Sub

                ElseIf DictionaryA.Count > 0 Then

                    ' Ȃ [v

                    ' key
                    Dim key() As Long
                    ReDim key(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(key, 0)

                    ' sort
                    Array.Sort(key)

                    ' Keys are sorted and walked from the largest down, so entries with larger
                    ' keys move before those with smaller ones.
                    For i As Integer = key.GetUpperBound(0) To 0 Step -1

                        CkgKsFunc.FromKeyInt64(key(i), row, col)
                        If row >= firstIndex Then
                            ' The entry is copied to row + counts before its old key is removed,
                            ' so the value is never lost between the two steps.
                            DictionaryA(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Cell)) = DictionaryA(key(i))
                            DictionaryA.Remove(key(i))
                        End If

                    Next

                End If


                ' 񃋁[v
                If DictionaryRC.Count > 0 Then

                    ' key
                    Dim key() As Long
                    ReDim key(DictionaryRC.Count - 1)
                    DictionaryRC.Keys.CopyTo(key, 0)

                    ' sort
                    Array.Sort(key)

                    ' Sparse path for row entries: only Row keys at or after firstIndex move;
                    ' Column keys are left where they are.
                    For i As Integer = key.GetUpperBound(0) To 0 Step -1

                        If CkgKsFunc.FromKeyInt64(key(i), row, col) = CellKind.Row Then

                            If row >= firstIndex Then
                                DictionaryRC(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Row)) = DictionaryRC(key(i))
                                DictionaryRC.Remove(key(i))
                            End If

                        End If

                    Next
                End If

            ' Same two strategies as the Row case, with rows and columns swapped and the limit
            ' based on columns from firstIndex.
            Case CellKind.Column

                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then

                    ' Ń[v

                    Dim oldKey As Long
                    Dim newKey As Long

                    ' Highest column first, so column - counts is read before it is overwritten.
                    For col = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1

                        ' 󍂕nߍ󂳂
                        ' TemplateRow}l

                        oldKey = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Column)
                        newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                        If DictionaryRC.TryGetValue(oldKey, rcVal) Then
                            DictionaryRC(newKey) = rcVal
                        Else
                            DictionaryRC.Remove(newKey)
                        End If

                        For row = 0 To CKG.DicGrid.Rows - 1
                            oldKey = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Cell)
                            newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            If DictionaryA.TryGetValue(oldKey, celVal) Then
                                DictionaryA(newKey) = celVal
                            Else
                                DictionaryA.Remove(newKey)
                            End If
                        Next

                    Next

                    ' [ɂȂl폜
                    For col = firstIndex To firstIndex + counts - 1

                        newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                        DictionaryRC.Remove(newKey)

                        For row = 0 To CKG.DicGrid.Rows - 1
                            newKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                            DictionaryA.Remove(newKey)
                        Next

                    Next

                    ' Column entries were shifted inline, so the later column-entry loop is
                    ' skipped.
                    Exit Sub

                ElseIf DictionaryA.Count > 0 Then

                    ' Ȃ [v

                    ' key
                    Dim key() As Long
                    ReDim key(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(key, 0)

                    ' sort
                    Array.Sort(key)

                    For i As Integer = key.GetUpperBound(0) To 0 Step -1

                        CkgKsFunc.FromKeyInt64(key(i), row, col)
                        If col >= firstIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Cell)) = DictionaryA(key(i))
                            DictionaryA.Remove(key(i))
                        End If

                    Next
                End If


                ' 񃋁[v
                If DictionaryRC.Count > 0 Then

                    ' key
                    Dim key() As Long
                    ReDim key(DictionaryRC.Count - 1)
                    DictionaryRC.Keys.CopyTo(key, 0)

                    ' sort
                    Array.Sort(key)

                    For i As Integer = key.GetUpperBound(0) To 0 Step -1

                        If CkgKsFunc.FromKeyInt64(key(i), row, col) = CellKind.Column Then

                            If col >= firstIndex Then
                                DictionaryRC(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Column)) = DictionaryRC(key(i))
                                DictionaryRC.Remove(key(i))
                            End If

                        End If

                    Next
                End If

            Case Else
                ' Add accepts only Row or Column kinds; any other kind throws with the Err029
                ' resource text.
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))

        End Select

    End Sub

    ''' <summary>
    ''' 폜w
    ''' </summary>
    Friend Sub Remove(firstIndex As Integer, lastIndex As Integer, cellTypeA As CellKind)

        Dim rowVal As Integer
        Dim colVal As Integer

        Dim celVal As String = Nothing
        Dim rcVal As New RCValue

        ' Remove deletes rows or columns firstIndex through lastIndex and moves every later entry
        ' back by lastIndex - firstIndex + 1.
        Select Case cellTypeA

            Case CellKind.Row

                ' Dense path check. Example with Rows 10, Cols 4, lastIndex 4: (10 - 4 - 1) * 4 -
                ' 1 = 19, so more than 19 stored cells takes the position walk.
                If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then

                    ' Ń[v

                    ' äOf[^ړ
                    ' (0,firstIndex)-(0,lastIndex)ŏ̓[v񂷂U܂΂
                    ' 폜̍͂ɂ
                    Dim oldKey As Long
                    Dim newKey As Long

                    ' Walks upward: each destination row is smaller than its source and was either
                    ' in the removed range or already read as a source.
                    For rowVal = lastIndex + 1 To CKG.DicGrid.Rows - 1

                        ' 폜nߍ󂳂
                        ' TemplateRow}l

                        oldKey = CkgKsFunc.KeyInt64(rowVal, colVal, CellKind.Row)
                        ' Example: removing rows 2 to 4 moves 3 rows, so row 7 lands on row 4.
                        newKey = CkgKsFunc.KeyInt64(rowVal - (lastIndex - firstIndex + 1), colVal, CellKind.Row)
                        If DictionaryRC.TryGetValue(oldKey, rcVal) Then
                            DictionaryRC(newKey) = rcVal
                        Else
                            DictionaryRC.Remove(newKey)
                        End If

                        For colVal = 0 To CKG.DicGrid.Cols - 1
                            oldKey = CkgKsFunc.KeyInt64(rowVal, colVal, CellKind.Cell)
                            newKey = CkgKsFunc.KeyInt64(rowVal - (lastIndex - firstIndex + 1), colVal, CellKind.Cell)
                            If DictionaryA.TryGetValue(oldKey, celVal) Then
                                DictionaryA(newKey) = celVal
                            Else
                                DictionaryA.Remove(newKey)
                            End If
                        Next

                    Next

                    ' Row entries were moved inside this loop, so the later row-entry pass is
                    ' skipped.
                    Exit Sub

                ElseIf DictionaryA.Count > 0 Then

                    ' Ȃ [v

                    ' key
                    Dim key() As Long
                    ReDim key(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(key, 0)

                    ' sort
                    Array.Sort(key)

                    ' Ascending key order: entries in the range are dropped and later ones are
                    ' copied back by the removed count.
                    For i As Integer = 0 To key.GetUpperBound(0)

                        CkgKsFunc.FromKeyInt64(key(i), rowVal, colVal)
                        ' Example with firstIndex 2 and lastIndex 4: a cell in row 3 is deleted,
                        ' one in row 7 moves to row 4, and one in row 1 stays.
                        If (rowVal >= firstIndex) And (rowVal <= lastIndex) Then
                            ' ͈͓̔폜
                            DictionaryA.Remove(key(i))
                        ElseIf rowVal > lastIndex Then
                            ' ͈̔͂̉͂ǂ共ɐ̈ɃVtg
                            DictionaryA(CkgKsFunc.KeyInt64(rowVal - (lastIndex - firstIndex + 1), colVal, CellKind.Cell)) = DictionaryA(key(i))
                            DictionaryA.Remove(key(i))
                        End If

                    Next

                End If


                ' 񃋁[v
                If DictionaryRC.Count > 0 Then

                    ' key
                    Dim key() As Long
                    ReDim key(DictionaryRC.Count - 1)
                    DictionaryRC.Keys.CopyTo(key, 0)

                    ' sort
                    Array.Sort(key)

                    For i As Integer = 0 To key.GetUpperBound(0)

                        ' Only Row keys are touched here; column entries keep their positions when
                        ' rows are removed.
                        If CkgKsFunc.FromKeyInt64(key(i), rowVal, colVal) = CellKind.Row Then
                            If rowVal >= firstIndex And rowVal <= lastIndex Then
                                ' ͈͓̔폜
                                DictionaryRC.Remove(key(i))
                            ElseIf rowVal > lastIndex Then
                                ' ͈̔͂̉͂ǂ共ɐ̈ɃVtg
                                DictionaryRC(CkgKsFunc.KeyInt64(rowVal - (lastIndex - firstIndex + 1), colVal, CellKind.Row)) = DictionaryRC(key(i))
                                DictionaryRC.Remove(key(i))
                            End If
                        End If

                    Next

                End If


            Case CellKind.Column

                ' Same strategy choice for columns; this limit is computed from firstIndex rather
                ' than lastIndex.
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then

                    ' Ń[v

                    Dim oldKey As Long
                    Dim newKey As Long

                    For colVal = lastIndex + 1 To CKG.DicGrid.Cols - 1

                        ' 󍂕nߍ󂳂
                        ' TemplateRow}l

                        oldKey = CkgKsFunc.KeyInt64(rowVal, colVal, CellKind.Column)
                        newKey = CkgKsFunc.KeyInt64(rowVal, colVal - (lastIndex - firstIndex + 1), CellKind.Column)
                        If DictionaryRC.TryGetValue(oldKey, rcVal) Then
                            DictionaryRC(newKey) = rcVal
                        Else
                            DictionaryRC.Remove(newKey)
                        End If

                        For rowVal = 0 To CKG.DicGrid.Rows - 1
                            oldKey = CkgKsFunc.KeyInt64(rowVal, colVal, CellKind.Cell)
                            newKey = CkgKsFunc.KeyInt64(rowVal, colVal - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(oldKey, celVal) Then
                                DictionaryA(newKey) = celVal
                            Else
                                DictionaryA.Remove(newKey)
                            End If
                        Next

                    Next

                    Exit Sub

                ElseIf DictionaryA.Count > 0 Then

                    ' Ȃ [v

                    ' key
                    Dim key() As Long
                    ReDim key(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(key, 0)

                    ' sort
                    Array.Sort(key)

                    For i As Integer = 0 To key.GetUpperBound(0)

                        CkgKsFunc.FromKeyInt64(key(i), rowVal, colVal)

                        If (colVal >= firstIndex) And (colVal <= lastIndex) Then
                            ' ͈͓̔폜
                            DictionaryA.Remove(key(i))
                        ElseIf colVal > lastIndex Then
                            ' ͈̔͂̉͂ǂ共ɐ̈ɃVtg
                            DictionaryA(CkgKsFunc.KeyInt64(rowVal, colVal - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(key(i))
                            DictionaryA.Remove(key(i))
                        End If

                    Next

                End If


                ' 񃋁[v
                If DictionaryRC.Count > 0 Then

                    ' key
                    Dim key() As Long
                    ReDim key(DictionaryRC.Count - 1)
                    DictionaryRC.Keys.CopyTo(key, 0)

                    ' sort
                    Array.Sort(key)

                    For i As Integer = 0 To key.GetUpperBound(0)

                        ' Only Column keys are removed or shifted; row entries stay put.
                        If CkgKsFunc.FromKeyInt64(key(i), rowVal, colVal) = CellKind.Column Then
                            If colVal >= firstIndex And colVal <= lastIndex Then
                                ' ͈͓̔폜
                                DictionaryRC.Remove(key(i))
                            ElseIf colVal > lastIndex Then
                                ' ͈̔͂̉͂ǂ共ɐ̈ɃVtg
                                DictionaryRC(CkgKsFunc.KeyInt64(rowVal, colVal - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(key(i))
                                DictionaryRC.Remove(key(i))
                            End If
                        End If

                    Next

                End If


            Case Else
                ' Remove accepts only Row or Column kinds, the same rule as Add.
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))

        End Select

    End Sub

    ''' <summary>
    ''' Takes the owner, the bit position this instance occupies in the grid flags, and an optional
    ''' frame position.
    ''' </summary>
    Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Integer, Optional framePosition As FramePosition = FramePosition.NotFrame)

        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        ' Turns the bit position into a mask, for example bitFlg 3 gives 8.
        BitFlgA = CLng(2 ^ bitFlg)
        FramePosA = framePosition

    End Sub

End Class
End Namespace
