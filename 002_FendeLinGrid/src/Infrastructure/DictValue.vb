' Holds cell text in a sparse dictionary keyed by the packed row/column value. Edit drops blank
' text, and missing cells read back as an empty string. Row and column insertion and removal move
' entries to their shifted keys. Each chooses between walking every affected grid position and
' walking only the stored keys, depending on how many entries exist compared with the affected
' area. Edit, Add and Remove raise IsEditedForCalc, which stays set until a caller clears it
' through the property.
Namespace Infrastructure
Friend Class DictValue
    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction
    ''' <summary>
    ''' Friend field, so other code can change entries without going through Edit or raising
    ''' IsEditedForCalc.
    ''' </summary>
    Friend DictionaryA As New Dictionary(Of Long, String)
    Private ReadOnly StrBlank As String = ""

    ''' <summary>
    ''' Set by Edit, Add and Remove but not by Delete; nothing in this class clears it.
    ''' </summary>
    Private IsEditedForCalcA As Boolean
    Friend Property IsEditedForCalc As Boolean
        Get
            Return IsEditedForCalcA
        End Get
        Set(value As Boolean)
            IsEditedForCalcA = value
        End Set
    End Property
    ''' <summary>
    ''' Missing cells return StrBlank rather than Nothing.
    ''' </summary>
    Friend Function GetValue(ByVal row As Integer, ByVal col As Integer) As String
        Dim result As String = Nothing
        If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), result) Then
            Return result
        Else
            Return StrBlank
        End If
    End Function
    ''' <summary>
    ''' Dictionary.ContainsValue scans every entry, so its cost grows with the number of stored
    ''' cells.
    ''' </summary>
    Friend Function ContainsValue(ByVal value As String) As Boolean
        Return DictionaryA.ContainsValue(value)
    End Function
    Friend Sub Edit(ByVal row As Integer, ByVal col As Integer, ByVal newValue As String)
        IsEditedForCalcA = True
        ' Blank input removes the entry, so Edit leaves only non-blank text in the dictionary.
        If CkgKsFunc.IsNothingOrBlank(newValue) Then
            DictionaryA.Remove(CkgKsFunc.KeyInt64(row, col, CellKind.Cell))
        Else
            DictionaryA.Item(CkgKsFunc.KeyInt64(row, col, CellKind.Cell)) = newValue
        End If
    End Sub
    Private Sub Delete(ByVal key As Long)
        DictionaryA.Remove(key)
    End Sub
    Friend Sub Delete(ByVal row As Integer, ByVal col As Integer)
        Delete(CkgKsFunc.KeyInt64(row, col, CellKind.Cell))
    End Sub
    ''' <summary>
    ''' Clears the rectangle row1..row2 by col1..col2, both ends inclusive.
    ''' </summary>
    Friend Sub Delete(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
        Dim indexRow_ As Integer
        Dim indexCol_ As Integer
        ' Per-cell deletion is used when Count*DeleteRatio exceeds the product of the row and
        ' column differences; otherwise the keys are scanned. For example, Count*DeleteRatio = 40
        ' against (0,0)-(4,9) gives 40 > 36, so all 50 cells are deleted one by one.
        If (DictionaryA.Count * CKG.DeleteRatio) > ((row2 - row1) * (col2 - col1)) Then
            For indexRow_ = row1 To row2
                For indexCol_ = col1 To col2
                    Delete(indexRow_, indexCol_)
                Next
            Next
        Else
            Dim dicKeysDicValueOfText(DictionaryA.Count) As Long
            ' Keys are copied out so the dictionary can be changed while they are walked.
            DictionaryA.Keys.CopyTo(dicKeysDicValueOfText, 0)
            For indexRow_ = 0 To dicKeysDicValueOfText.GetUpperBound(0)
                If CkgKsFunc.IsInKeyInt64(dicKeysDicValueOfText(indexRow_), row1, col1, row2, col2, CellKind.Cell, -1, -1) Then
                    Delete(dicKeysDicValueOfText(indexRow_))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inserts counts empty rows or columns at firstIndex by moving later entries counts positions
    ''' further on.
    ''' </summary>
    Friend Sub Add(ByVal firstIndex As Integer, ByVal counts As Integer, ByVal cellTypeA As CellKind)
        Dim indexRow_ As Integer
        Dim indexCol_ As Integer
        Dim beforeKey_ As Long
        Dim newKey_ As Long
        Dim textBefore_ As String = Nothing

        IsEditedForCalcA = True
        Select Case cellTypeA
            Case CellKind.Row
                ' Takes the dense path when Count is at least the number of grid cells from
                ' firstIndex to the end. For example, with Rows 10, Cols 5 and firstIndex 4, it
                ' needs 30 or more entries.
                If DictionaryA.Count > (((CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols) - 1) Then
                    ' Walks from the last row down, so each source row is read before it becomes a
                    ' target. A missing source removes the target, so no stale text stays behind.
                    For indexRow_ = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                        For indexCol_ = 0 To CKG.DicGrid.Cols - 1
                            beforeKey_ = CkgKsFunc.KeyInt64(indexRow_ - counts, indexCol_, CellKind.Cell)
                            newKey_ = CkgKsFunc.KeyInt64(indexRow_, indexCol_, CellKind.Cell)
                            If DictionaryA.TryGetValue(beforeKey_, textBefore_) Then
                                DictionaryA.Item(newKey_) = textBefore_
                            Else
                                DictionaryA.Remove(newKey_)
                            End If
                        Next
                    Next
                    ' The inserted rows are then emptied, since they still hold the text that was
                    ' copied further down.
                    For indexRow_ = firstIndex To firstIndex + counts - 1
                        For indexCol_ = 0 To CKG.DicGrid.Cols - 1
                            newKey_ = CkgKsFunc.KeyInt64(indexRow_, indexCol_, CellKind.Cell)
                            DictionaryA.Remove(newKey_)
                        Next
                    Next
                ElseIf DictionaryA.Count > 0 Then
                    ' Sparse path: moves only stored keys, taking the sorted keys from the highest
                    ' down. For example, with counts 2 and firstIndex 3, an entry at row 5 moves
                    ' to row 7 and its old key is removed, while rows before 3 stay put.
                    Dim dicKeysDicValueOfText(DictionaryA.Count - 1) As Long
                    DictionaryA.Keys.CopyTo(dicKeysDicValueOfText, 0)
                    System.Array.Sort(dicKeysDicValueOfText)
                    For index_ As Integer = dicKeysDicValueOfText.GetUpperBound(0) To 0 Step -1
                        CkgKsFunc.FromKeyInt64(dicKeysDicValueOfText(index_), indexRow_, indexCol_)
                        If indexRow_ >= firstIndex Then
                            DictionaryA.Item(CkgKsFunc.KeyInt64(indexRow_ + counts, indexCol_, CellKind.Cell)) = DictionaryA.Item(dicKeysDicValueOfText(index_))
                            DictionaryA.Remove(dicKeysDicValueOfText(index_))
                        End If
                    Next
                End If
            ' Column insertion mirrors the row case with rows and columns swapped.
            Case CellKind.Column
                If DictionaryA.Count > (((CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows) - 1) Then
                    For indexCol_ = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                        For indexRow_ = 0 To CKG.DicGrid.Rows - 1
                            beforeKey_ = CkgKsFunc.KeyInt64(indexRow_, indexCol_ - counts, CellKind.Cell)
                            newKey_ = CkgKsFunc.KeyInt64(indexRow_, indexCol_, CellKind.Cell)
                            If DictionaryA.TryGetValue(beforeKey_, textBefore_) Then
                                DictionaryA.Item(newKey_) = textBefore_
                            Else
                                DictionaryA.Remove(newKey_)
                            End If
                        Next
                    Next
                    For indexCol_ = firstIndex To firstIndex + counts - 1
                        For indexRow_ = 0 To CKG.DicGrid.Rows - 1
                            newKey_ = CkgKsFunc.KeyInt64(indexRow_, indexCol_, CellKind.Cell)
                            DictionaryA.Remove(newKey_)
                        Next
                    Next
                ElseIf DictionaryA.Count > 0 Then
                    Dim dicKeysDicValueOfText(DictionaryA.Count - 1) As Long
                    DictionaryA.Keys.CopyTo(dicKeysDicValueOfText, 0)
                    System.Array.Sort(dicKeysDicValueOfText)
                    For index_ As Integer = dicKeysDicValueOfText.GetUpperBound(0) To 0 Step -1
                        CkgKsFunc.FromKeyInt64(dicKeysDicValueOfText(index_), indexRow_, indexCol_)
                        If indexCol_ >= firstIndex Then
                            DictionaryA.Item(CkgKsFunc.KeyInt64(indexRow_, indexCol_ + counts, CellKind.Cell)) = DictionaryA.Item(dicKeysDicValueOfText(index_))
                            DictionaryA.Remove(dicKeysDicValueOfText(index_))
                        End If
                    Next
                End If
            ' Only Row and Column are handled; other kinds throw with the Err029 resource string.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub
    ''' <summary>
    ''' Deletes rows or columns firstIndex..lastIndex and moves later entries back by the size of
    ''' the block.
    ''' </summary>
    Friend Sub Remove(ByVal firstIndex As Integer, ByVal lastIndex As Integer, ByVal cellTypeA As CellKind)
        Dim counts_ As Integer
        Dim indexRow_ As Integer
        Dim indexCol_ As Integer
        Dim beforeKey_ As Long
        Dim newKey_ As Long
        Dim textBefore_ As String = Nothing

        IsEditedForCalcA = True
        Select Case cellTypeA
            Case CellKind.Row
                ' For example, removing rows 2-3 gives counts_ 2.
                counts_ = lastIndex - firstIndex + 1
                ' Takes the dense path when Count is at least the number of cells after lastIndex.
                ' Rows are copied upward in ascending order, so each source is read before it
                ' becomes a target, and an empty source removes the target.
                If DictionaryA.Count > (((CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols) - 1) Then
                    For indexRow_ = lastIndex + 1 To CKG.DicGrid.Rows - 1
                        For indexCol_ = 0 To CKG.DicGrid.Cols - 1
                            beforeKey_ = CkgKsFunc.KeyInt64(indexRow_, indexCol_, CellKind.Cell)
                            newKey_ = CkgKsFunc.KeyInt64(indexRow_ - counts_, indexCol_, CellKind.Cell)
                            If DictionaryA.TryGetValue(beforeKey_, textBefore_) Then
                                DictionaryA.Item(newKey_) = textBefore_
                            Else
                                DictionaryA.Remove(newKey_)
                            End If
                        Next
                    Next
                ElseIf DictionaryA.Count > 0 Then
                    Dim dicKeysDicValueOfText(DictionaryA.Count - 1) As Long
                    DictionaryA.Keys.CopyTo(dicKeysDicValueOfText, 0)
                    System.Array.Sort(dicKeysDicValueOfText)
                    ' Sparse path walks the sorted keys upward. Entries inside the removed block
                    ' are deleted and later ones move back by counts_; for example, removing rows
                    ' 2-3 moves row 5 to row 3.
                    For index_ As Integer = 0 To dicKeysDicValueOfText.GetUpperBound(0)
                        CkgKsFunc.FromKeyInt64(dicKeysDicValueOfText(index_), indexRow_, indexCol_)
                        If indexRow_ >= firstIndex And indexRow_ <= lastIndex Then
                            DictionaryA.Remove(dicKeysDicValueOfText(index_))
                        ElseIf indexRow_ > lastIndex Then
                            DictionaryA.Item(CkgKsFunc.KeyInt64(indexRow_ - counts_, indexCol_, CellKind.Cell)) = DictionaryA.Item(dicKeysDicValueOfText(index_))
                            DictionaryA.Remove(dicKeysDicValueOfText(index_))
                        End If
                    Next
                End If
            Case CellKind.Column
                counts_ = lastIndex - firstIndex + 1
                ' Column removal follows the row case with rows and columns swapped; its
                ' dense-path threshold counts the cells from firstIndex onward.
                If DictionaryA.Count > (((CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows) - 1) Then
                    For indexCol_ = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        For indexRow_ = 0 To CKG.DicGrid.Rows - 1
                            beforeKey_ = CkgKsFunc.KeyInt64(indexRow_, indexCol_, CellKind.Cell)
                            newKey_ = CkgKsFunc.KeyInt64(indexRow_, indexCol_ - counts_, CellKind.Cell)
                            If DictionaryA.TryGetValue(beforeKey_, textBefore_) Then
                                DictionaryA.Item(newKey_) = textBefore_
                            Else
                                DictionaryA.Remove(newKey_)
                            End If
                        Next
                    Next
                ElseIf DictionaryA.Count > 0 Then
                    Dim dicKeysDicValueOfText(DictionaryA.Count - 1) As Long
                    DictionaryA.Keys.CopyTo(dicKeysDicValueOfText, 0)
                    System.Array.Sort(dicKeysDicValueOfText)
                    For index_ As Integer = 0 To dicKeysDicValueOfText.GetUpperBound(0)
                        CkgKsFunc.FromKeyInt64(dicKeysDicValueOfText(index_), indexRow_, indexCol_)
                        If indexCol_ >= firstIndex And indexCol_ <= lastIndex Then
                            DictionaryA.Remove(dicKeysDicValueOfText(index_))
                        ElseIf indexCol_ > lastIndex Then
                            DictionaryA.Item(CkgKsFunc.KeyInt64(indexRow_, indexCol_ - counts_, CellKind.Cell)) = DictionaryA.Item(dicKeysDicValueOfText(index_))
                            DictionaryA.Remove(dicKeysDicValueOfText(index_))
                        End If
                    Next
                End If
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub

    ''' <summary>
    ''' Keeps CKG for grid size, DeleteRatio and resources, and keeps its KsFunction for packing and
    ''' unpacking keys.
    ''' </summary>
    Friend Sub New(ByVal RaltaLiaA As RaltaLia)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
    End Sub

End Class
End Namespace
