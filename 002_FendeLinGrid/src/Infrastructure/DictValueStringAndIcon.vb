' Two sparse stores for per-cell grid data, one for strings and one for Icon objects, each keyed
' by a Long that KsFunction.KeyInt64 builds from a row, a column and CellKind.Cell. Each store is
' created with a bit number and owns the single bit 2^n. Edit and the flag-clearing deletes keep
' that bit in step on CKG.DicGrid through EditBitFLG and DeleteBitFLG. Add and Remove shift the
' stored entries when rows or columns are inserted or removed, either by walking every cell past
' the change or by walking only the stored keys. The string store also sets IsEditedForCalc on
' each change.
Namespace Infrastructure
Friend Class DictValueString

    ''' <summary>
    ''' CKG supplies the grid (DicGrid with Rows, Cols and the flag table), DeleteRatio and ResMan;
    ''' CkgKsFunc packs and unpacks the keys.
    ''' </summary>
    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction
    ''' <summary>
    ''' Holds only cells that have a value; an absent key means an empty cell, so Count is the
    ''' number of filled cells, not the grid size.
    ''' </summary>
    Private ReadOnly DictionaryA As Dictionary(Of Long, String) = New Dictionary(Of Long, String)
    ''' <summary>
    ''' A single bit, 2 to the power of the constructor's bitFlg, that marks this store's cells in
    ''' DicGrid.
    ''' </summary>
    Private ReadOnly BitFlgA As Long
    Private ReadOnly StrBlank As String = ""

    ''' <summary>
    ''' Every method that changes the store sets this to True, and no code in this class sets it
    ''' back, so it stays True until code outside the class clears it.
    ''' </summary>
    Friend Property IsEditedForCalc As Boolean

    Friend ReadOnly Property KeyValuePair As Object(,)
        Get
            ' Builds a 2 by Count array with keys in row 0 and the matching strings in row 1, in
            ' dictionary enumeration order. With an empty store the second upper bound is -1,
            ' which gives an array with no columns rather than an error.
            Dim arrKeyPair(1, DictionaryA.Count - 1) As Object
            Dim Idx As Integer = 0
            For Each KeyPair As KeyValuePair(Of Long, String) In DictionaryA
                arrKeyPair(0, Idx) = KeyPair.Key
                arrKeyPair(1, Idx) = KeyPair.Value
                Idx += 1
            Next

            Return arrKeyPair

        End Get

    End Property

    Friend ReadOnly Property Count As Integer
        Get
            Return DictionaryA.Count
        End Get
    End Property

    Friend ReadOnly Property BitFlg As Long
        Get
            Return BitFlgA
        End Get
    End Property

    Friend Function TryGetValue(row As Integer, col As Integer, ByRef value As String) As Boolean
        ' Only cell-kind keys are looked up; when the cell is absent the dictionary sets value to
        ' Nothing and the result is False.
        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)

    End Function

    ''' <summary>
    ''' Works like TryGetValue, but returns StrBlank for an absent cell, so callers need no branch.
    ''' </summary>
    Friend Function GetValue(row As Integer, col As Integer) As String
        Dim strRet As String = Nothing
        If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), strRet) Then
            Return strRet
        Else
            Return StrBlank
        End If

    End Function

    ''' <summary>
    ''' Scans all stored strings one by one, so its cost grows with Count.
    ''' </summary>
    Friend Function ContainsValue(value As String) As Boolean
        Return DictionaryA.ContainsValue(value)

    End Function

    ''' <summary>
    ''' Blank or Nothing input removes the entry and clears this store's bit for the cell; any other
    ''' value inserts or overwrites the entry and sets the bit. Values written through this method
    ''' are therefore never blank.
    ''' </summary>
    Friend Sub Edit(row As Integer, col As Integer, newValue As String)

        IsEditedForCalc = True

        Dim Key As Long = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)

        If CkgKsFunc.IsNothingOrBlank(newValue) Then
            DictionaryA.Remove(Key)
            CKG.DicGrid.DeleteBitFLG(Key, CellKind.Cell, BitFlgA)

        Else
            DictionaryA(Key) = newValue
            CKG.DicGrid.EditBitFLG(Key, CellKind.Cell, BitFlgA)

        End If

    End Sub

    ''' <summary>
    ''' Removes only the dictionary entry and leaves the DicGrid bit as it is; the private Delete
    ''' also clears the bit.
    ''' </summary>
    Friend Sub DelByDicIndex(key As Long)
        IsEditedForCalc = True

        DictionaryA.Remove(key)

    End Sub

    ''' <summary>
    ''' Clears both the entry and the bit. Dictionary.Remove on a missing key does nothing, so the
    ''' dictionary side of deleting an empty cell is a no-op.
    ''' </summary>
    Private Sub Delete(key As Long)
        IsEditedForCalc = True

        DelByDicIndex(key)
        CKG.DicGrid.DeleteBitFLG(key, CellKind.Cell, BitFlgA)

    End Sub

    Friend Sub Delete(row As Integer, col As Integer)

        Delete(CkgKsFunc.KeyInt64(row, col, CellKind.Cell))

    End Sub

    ''' <summary>
    ''' Deletes every cell in the inclusive rectangle row1..row2, col1..col2.
    ''' </summary>
    Friend Sub Delete(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
        Dim Keys() As Long = {}

        ' Picks a strategy. If Count × DeleteRatio is below (row2 − row1) × (col2 − col1), each
        ' cell of the rectangle is deleted in turn; otherwise the stored keys are scanned. For
        ' rows 0–4 and cols 0–4 the area term is 4 × 4 = 16, so 3 entries with a ratio of 5 (15)
        ' take the per-cell loop.
        If DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
            'データ件数・範囲比考慮

            For Row As Integer = row1 To row2
                For Col As Integer = col1 To col2
                    Delete(Row, Col)
                Next Col
            Next Row

        Else
            'DictionaryAからKey(位置情報)を配列Keysに格納
            ReDim Keys(DictionaryA.Count)
            ' The keys are copied out first because Delete removes entries, and changing a
            ' Dictionary while enumerating its Keys throws.
            DictionaryA.Keys.CopyTo(Keys, 0)

            'keysをループしながら、範囲なかの情報を削除
            For Idx As Integer = 0 To Keys.GetUpperBound(0)
                ' The two -1 arguments are passed to IsInKeyInt64 as they stand; only keys it
                ' reports as inside the rectangle are deleted.
                If CkgKsFunc.IsInKeyInt64(Keys(Idx), row1, col1, row2, col2, CellKind.Cell, -1, -1) Then
                    Delete(Keys(Idx))
                End If
            Next Idx

        End If

    End Sub

    ''' <summary>
    ''' Shifts stored cells to make room for counts new rows or columns starting at firstIndex,
    ''' leaving the inserted band empty. The DicGrid bit flags are not touched here.
    ''' </summary>
    Friend Sub Add(firstIndex As Integer, counts As Integer, cellTypeA As CellKind)
        Dim Row, Col As Integer
        Dim value As String = Nothing
        Dim KeyFrom, KeyTo As Long
        Dim ItemKey() As Long
        Dim L As Integer

        IsEditedForCalc = True

        Select Case cellTypeA
            Case CellKind.Row
                ' Takes the dense branch when Count reaches the number of cells from firstIndex to
                ' the last row. With Rows = 10, Cols = 5 and firstIndex = 4 the limit is 6 × 5 − 1
                ' = 29, so 30 entries walk every cell and 29 walk only the stored keys.
                If DictionaryA.Count > ((CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1) Then

                    ' Walks bottom-up so each source row is read before anything is written onto
                    ' it. With Rows = 10, firstIndex = 2 and counts = 3, rows 9..5 receive rows
                    ' 6..2. An empty source removes its target, so blanks move too, and the old
                    ' contents of rows 7..9 are overwritten.
                    For Row = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                        For Col = 0 To CKG.DicGrid.Cols - 1
                            KeyFrom = CkgKsFunc.KeyInt64(Row - counts, Col, CellKind.Cell)
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyFrom, value) Then
                                DictionaryA(KeyTo) = value
                            Else
                                DictionaryA.Remove(KeyTo)
                            End If
                        Next Col
                    Next Row

                    ' After the copy, rows firstIndex..firstIndex+counts-1 still hold their old
                    ' values, so they are cleared here to form the empty inserted rows.
                    For Row = firstIndex To firstIndex + counts - 1
                        For Col = 0 To CKG.DicGrid.Cols - 1
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            DictionaryA.Remove(KeyTo)
                        Next Col
                    Next Row

                ElseIf DictionaryA.Count > 0 Then

                    ' Sparse branch: the keys are copied and sorted because the dictionary is
                    ' changed inside the loop.
                    ReDim ItemKey(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(ItemKey, 0)
                    Array.Sort(ItemKey)

                    ' Visits keys from largest to smallest and moves each cell whose row is at or
                    ' after firstIndex down by counts. No bound from DicGrid.Rows is applied here.
                    ' Going downward avoids writing onto a not-yet-moved entry only if a larger
                    ' key never belongs to an earlier row.
                    For L = ItemKey.GetUpperBound(0) To 0 Step -1
                        ' FromKeyInt64 fills Row and Col by reference from the key.
                        CkgKsFunc.FromKeyInt64(ItemKey(L), Row, Col)

                        If Row >= firstIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(Row + counts, Col, CellKind.Cell)) = DictionaryA(ItemKey(L))
                            DictionaryA.Remove(ItemKey(L))
                        End If
                    Next L

                End If

            ' Same scheme as the row case with rows and columns swapped: the dense limit is (Cols
            ' − firstIndex) × Rows − 1, columns are copied right-to-left, and then the inserted
            ' columns are cleared.
            Case CellKind.Column
                If DictionaryA.Count > ((CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1) Then

                    For Col = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                        For Row = 0 To CKG.DicGrid.Rows - 1
                            KeyFrom = CkgKsFunc.KeyInt64(Row, Col - counts, CellKind.Cell)
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyFrom, value) Then
                                DictionaryA(KeyTo) = value
                            Else
                                DictionaryA.Remove(KeyTo)
                            End If
                        Next Row
                    Next Col

                    For Col = firstIndex To firstIndex + counts - 1
                        For Row = 0 To CKG.DicGrid.Rows - 1
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            DictionaryA.Remove(KeyTo)
                        Next Row
                    Next Col

                ElseIf DictionaryA.Count > 0 Then

                    ReDim ItemKey(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(ItemKey, 0)
                    Array.Sort(ItemKey)

                    ' Sparse column shift: each entry with Col ≥ firstIndex moves to Col + counts,
                    ' visiting keys from largest to smallest.
                    For L = ItemKey.GetUpperBound(0) To 0 Step -1
                        CkgKsFunc.FromKeyInt64(ItemKey(L), Row, Col)

                        If Col >= firstIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(Row, Col + counts, CellKind.Cell)) = DictionaryA(ItemKey(L))
                            DictionaryA.Remove(ItemKey(L))
                        End If
                    Next L

                End If

            ' Any CellKind other than Row or Column is rejected with the Err029 resource message.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))

        End Select

    End Sub

    ''' <summary>
    ''' Drops the inclusive band firstIndex..lastIndex of rows or columns and closes the gap by
    ''' moving later cells back by n = lastIndex − firstIndex + 1.
    ''' </summary>
    Friend Sub Remove(firstIndex As Integer, lastIndex As Integer, cellTypeA As CellKind)
        Dim Row, Col As Integer
        Dim value As String = Nothing
        Dim KeyFrom, KeyTo As Long
        Dim ItemKey() As Long
        Dim L As Integer

        IsEditedForCalc = True

        Select Case cellTypeA
            Case CellKind.Row
                ' The dense limit counts the cells below the removed band: Rows = 10, Cols = 5 and
                ' lastIndex = 3 give 6 × 5 − 1 = 29.
                If DictionaryA.Count > ((CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1) Then
                    ' Walks top-down because each target lies above its source, which has already
                    ' been read. With firstIndex = 2 and lastIndex = 3 (n = 2), row 4 goes to 2,
                    ' row 5 to 3, and so on. The removed rows are overwritten by this copy, and
                    ' this loop does not clear the last n rows.
                    For Row = lastIndex + 1 To CKG.DicGrid.Rows - 1
                        For Col = 0 To CKG.DicGrid.Cols - 1
                            KeyFrom = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            KeyTo = CkgKsFunc.KeyInt64(Row - (lastIndex - firstIndex + 1), Col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyFrom, value) Then
                                DictionaryA(KeyTo) = value
                            Else
                                DictionaryA.Remove(KeyTo)
                            End If
                        Next Col
                    Next Row

                ElseIf DictionaryA.Count > 0 Then

                    ' Sparse branch: works on a sorted copy of the keys so entries can be removed
                    ' inside the loop.
                    ReDim ItemKey(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(ItemKey, 0)
                    Array.Sort(ItemKey)

                    ' Ascending order matches the shift direction: entries inside the band are
                    ' dropped and later ones move up by n, provided keys sort by row first.
                    For L = 0 To ItemKey.GetUpperBound(0)
                        CkgKsFunc.FromKeyInt64(ItemKey(L), Row, Col)

                        ' In VB, And evaluates both comparisons, which does nothing extra here
                        ' because both are plain integer tests.
                        If Row >= firstIndex And Row <= lastIndex Then
                            DictionaryA.Remove(ItemKey(L))

                        ElseIf Row > lastIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(Row - (lastIndex - firstIndex + 1), Col, CellKind.Cell)) = DictionaryA(ItemKey(L))
                            DictionaryA.Remove(ItemKey(L))

                        End If
                    Next L

                End If

            ' Column counterpart of the row case: columns after lastIndex are copied left by n row
            ' by row, and the sparse branch drops or shifts entries by column.
            Case CellKind.Column
                If DictionaryA.Count > ((CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1) Then
                    For Col = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        For Row = 0 To CKG.DicGrid.Rows - 1
                            KeyFrom = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyFrom, value) Then
                                DictionaryA(KeyTo) = value
                            Else
                                DictionaryA.Remove(KeyTo)
                            End If
                        Next Row
                    Next Col

                ElseIf DictionaryA.Count > 0 Then

                    ReDim ItemKey(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(ItemKey, 0)
                    Array.Sort(ItemKey)

                    ' Ascending sparse pass: entries in columns firstIndex..lastIndex are removed,
                    ' and those beyond move left by n.
                    For L = 0 To ItemKey.GetUpperBound(0)
                        CkgKsFunc.FromKeyInt64(ItemKey(L), Row, Col)

                        If Col >= firstIndex And Col <= lastIndex Then
                            DictionaryA.Remove(ItemKey(L))

                        ElseIf Col > lastIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(Row, Col - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(ItemKey(L))
                            DictionaryA.Remove(ItemKey(L))

                        End If
                    Next L

                End If

            ' Rejects kinds other than Row and Column, as in Add.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))

        End Select

    End Sub

    Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Integer)

        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        ' bitFlg selects the bit, so bitFlg = 3 gives BitFlgA = 8. The ^ operator yields a Double,
        ' which CLng converts back to Long.
        BitFlgA = CLng(2 ^ bitFlg)

    End Sub

End Class

''' <summary>
''' Icon counterpart of DictValueString with the same keys, bit handling and shifting rules, but
''' without IsEditedForCalc, KeyValuePair, Count or ContainsValue.
''' </summary>
Friend Class DictValueIcon

    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction
    ''' <summary>
    ''' Stores Icon references; an absent key means the cell has no icon.
    ''' </summary>
    Private ReadOnly DictionaryA As Dictionary(Of Long, Icon) = New Dictionary(Of Long, Icon)
    Private ReadOnly BitFlgA As Long
    Private ReadOnly IconNothing As Icon = Nothing

    Friend ReadOnly Property BitFlg As Long
        Get
            Return BitFlgA
        End Get
    End Property

    Friend Function TryGetValue(row As Integer, col As Integer, ByRef value As Icon) As Boolean
        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)

    End Function

    ''' <summary>
    ''' Returns IconNothing, which is Nothing, when no icon is stored for the cell.
    ''' </summary>
    Friend Function GetValue(row As Integer, col As Integer) As Icon
        Dim retIcon As Icon = Nothing
        If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), retIcon) Then
            Return retIcon
        Else
            Return IconNothing
        End If

    End Function

    ''' <summary>
    ''' Nothing removes the icon and clears the bit; any other Icon is stored by reference and sets
    ''' the bit.
    ''' </summary>
    Friend Sub Edit(row As Integer, col As Integer, newValue As Icon)

        Dim Key As Long = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)

        If newValue Is Nothing Then
            DictionaryA.Remove(Key)
            CKG.DicGrid.DeleteBitFLG(Key, CellKind.Cell, BitFlgA)

        Else
            DictionaryA(Key) = newValue
            CKG.DicGrid.EditBitFLG(Key, CellKind.Cell, BitFlgA)

        End If

    End Sub

    ''' <summary>
    ''' Removes only the entry; the DicGrid bit stays set.
    ''' </summary>
    Friend Sub DelByDicIndex(key As Long)
        DictionaryA.Remove(key)

    End Sub

    Private Sub Delete(key As Long)
        DelByDicIndex(key)
        CKG.DicGrid.DeleteBitFLG(key, CellKind.Cell, BitFlgA)

    End Sub

    Friend Sub Delete(row As Integer, col As Integer)

        Delete(CkgKsFunc.KeyInt64(row, col, CellKind.Cell))

    End Sub

    Friend Sub Delete(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
        Dim Keys() As Long = {}

        ' Same strategy choice as the string store's range Delete, driven by CKG.DeleteRatio and
        ' the rectangle's row and column differences.
        If DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
            'データ件数・範囲比考慮

            For Row As Integer = row1 To row2
                For Col As Integer = col1 To col2
                    Delete(Row, Col)

                Next Col
            Next Row

        Else
            'DictionaryAからKey(位置情報)を配列Keysに格納
            ReDim Keys(DictionaryA.Count)
            ' Takes a snapshot of the keys so Delete can remove entries during the loop.
            DictionaryA.Keys.CopyTo(Keys, 0)

            'keysをループしながら、範囲なかの情報を削除
            For Idx As Integer = 0 To Keys.GetUpperBound(0)
                If CkgKsFunc.IsInKeyInt64(Keys(Idx), row1, col1, row2, col2, CellKind.Cell, -1, -1) Then
                    Delete(Keys(Idx))
                End If

            Next Idx

        End If

    End Sub

    ''' <summary>
    ''' Insertion shift for icons, built like DictValueString.Add but without setting any edit flag.
    ''' </summary>
    Friend Sub Add(firstIndex As Integer, counts As Integer, cellTypeA As CellKind)
        Dim Row, Col As Integer
        Dim ico As Icon = Nothing
        Dim KeyFrom, KeyTo As Long
        Dim ItemKey() As Long
        Dim L As Integer

        Select Case cellTypeA
            Case CellKind.Row
                If DictionaryA.Count > ((CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1) Then

                    ' Copies bottom-up so sources are read before they are overwritten; the next
                    ' loop then empties the inserted rows.
                    For Row = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                        For Col = 0 To CKG.DicGrid.Cols - 1
                            KeyFrom = CkgKsFunc.KeyInt64(Row - counts, Col, CellKind.Cell)
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyFrom, ico) Then
                                DictionaryA(KeyTo) = ico
                            Else
                                DictionaryA.Remove(KeyTo)
                            End If
                        Next Col
                    Next Row

                    For Row = firstIndex To firstIndex + counts - 1
                        For Col = 0 To CKG.DicGrid.Cols - 1
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            DictionaryA.Remove(KeyTo)
                        Next Col
                    Next Row

                ElseIf DictionaryA.Count > 0 Then

                    ReDim ItemKey(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(ItemKey, 0)
                    Array.Sort(ItemKey)

                    ' Sparse pass from the largest key down, moving each icon whose row is at or
                    ' after firstIndex down by counts.
                    For L = ItemKey.GetUpperBound(0) To 0 Step -1
                        CkgKsFunc.FromKeyInt64(ItemKey(L), Row, Col)

                        If Row >= firstIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(Row + counts, Col, CellKind.Cell)) = DictionaryA(ItemKey(L))
                            DictionaryA.Remove(ItemKey(L))
                        End If
                    Next L

                End If

            Case CellKind.Column
                If DictionaryA.Count > ((CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1) Then

                    ' Columns are copied right-to-left by counts, and the inserted columns are
                    ' emptied afterwards.
                    For Col = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                        For Row = 0 To CKG.DicGrid.Rows - 1
                            KeyFrom = CkgKsFunc.KeyInt64(Row, Col - counts, CellKind.Cell)
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyFrom, ico) Then
                                DictionaryA(KeyTo) = ico
                            Else
                                DictionaryA.Remove(KeyTo)
                            End If
                        Next Row
                    Next Col

                    For Col = firstIndex To firstIndex + counts - 1
                        For Row = 0 To CKG.DicGrid.Rows - 1
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            DictionaryA.Remove(KeyTo)
                        Next Row
                    Next Col

                ElseIf DictionaryA.Count > 0 Then

                    ReDim ItemKey(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(ItemKey, 0)
                    Array.Sort(ItemKey)

                    ' Sparse column pass, moving each icon whose column is at or after firstIndex
                    ' right by counts.
                    For L = ItemKey.GetUpperBound(0) To 0 Step -1
                        CkgKsFunc.FromKeyInt64(ItemKey(L), Row, Col)

                        If Col >= firstIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(Row, Col + counts, CellKind.Cell)) = DictionaryA(ItemKey(L))
                            DictionaryA.Remove(ItemKey(L))
                        End If
                    Next L

                End If

            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select

    End Sub

    ''' <summary>
    ''' Removal shift for icons, built like DictValueString.Remove.
    ''' </summary>
    Friend Sub Remove(firstIndex As Integer, lastIndex As Integer, cellTypeA As CellKind)
        Dim Row, Col As Integer
        Dim ico As Icon = Nothing
        Dim KeyFrom, KeyTo As Long
        Dim ItemKey() As Long
        Dim L As Integer

        Select Case cellTypeA
            Case CellKind.Row
                If DictionaryA.Count > ((CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1) Then
                    ' Copies top-down, moving rows after lastIndex up by n = lastIndex −
                    ' firstIndex + 1; the removed rows are overwritten in the process.
                    For Row = lastIndex + 1 To CKG.DicGrid.Rows - 1
                        For Col = 0 To CKG.DicGrid.Cols - 1
                            KeyFrom = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            KeyTo = CkgKsFunc.KeyInt64(Row - (lastIndex - firstIndex + 1), Col, CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyFrom, ico) Then
                                DictionaryA(KeyTo) = ico
                            Else
                                DictionaryA.Remove(KeyTo)
                            End If
                        Next Col
                    Next Row

                ElseIf DictionaryA.Count > 0 Then

                    ReDim ItemKey(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(ItemKey, 0)
                    Array.Sort(ItemKey)

                    ' Ascending sparse pass: icons in the removed rows are dropped and later ones
                    ' move up by n.
                    For L = 0 To ItemKey.GetUpperBound(0)
                        CkgKsFunc.FromKeyInt64(ItemKey(L), Row, Col)

                        If Row >= firstIndex And Row <= lastIndex Then
                            DictionaryA.Remove(ItemKey(L))

                        ElseIf Row > lastIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(Row - (lastIndex - firstIndex + 1), Col, CellKind.Cell)) = DictionaryA(ItemKey(L))
                            DictionaryA.Remove(ItemKey(L))
                        End If
                    Next L
                End If

            Case CellKind.Column
                If DictionaryA.Count > ((CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1) Then
                    ' Columns after lastIndex are copied left by n, row by row.
                    For Col = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        For Row = 0 To CKG.DicGrid.Rows - 1
                            KeyFrom = CkgKsFunc.KeyInt64(Row, Col, CellKind.Cell)
                            KeyTo = CkgKsFunc.KeyInt64(Row, Col - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(KeyFrom, ico) Then
                                DictionaryA(KeyTo) = ico
                            Else
                                DictionaryA.Remove(KeyTo)
                            End If
                        Next Row
                    Next Col

                ElseIf DictionaryA.Count > 0 Then

                    ReDim ItemKey(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(ItemKey, 0)
                    Array.Sort(ItemKey)

                    ' Ascending sparse pass over columns: icons in the band are dropped and later
                    ' ones move left by n.
                    For L = 0 To ItemKey.GetUpperBound(0)
                        CkgKsFunc.FromKeyInt64(ItemKey(L), Row, Col)

                        If Col >= firstIndex And Col <= lastIndex Then
                            DictionaryA.Remove(ItemKey(L))

                        ElseIf Col > lastIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(Row, Col - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(ItemKey(L))
                            DictionaryA.Remove(ItemKey(L))
                        End If
                    Next L
                End If

            ' Any kind other than Row or Column raises the Err029 message.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select

    End Sub

    Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Integer)

        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        ' Gives the same bit computation as the string store, so bitFlg = 3 yields 8.
        BitFlgA = CLng(2 ^ bitFlg)

    End Sub

End Class
End Namespace
