' Holds string-array values for a grid at three levels: single cells, whole rows or columns, and a
' default template. Edit writes a level and marks the key in CKG.DicGrid with this instance's bit.
' GetValue resolves a cell by falling back from the cell entry, to the row or column entry with
' the higher priority, to the template. The Delete overloads remove entries and clear the bit
' again. Add and Remove move stored entries to shifted keys when rows or columns are inserted into
' or removed from the grid. Cell entries live in DictionaryA and row or column entries in
' DictionaryRC, both keyed by CkgKsFunc.KeyInt64.
Option Strict On
Option Explicit On

Imports System.Data

Namespace Infrastructure
Friend Class DictStringArray
    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction

    ''' <summary>
    ''' Row or column entry: the value plus the PriorityOrder taken when Edit stored it. GetValue
    ''' compares these orders to choose between a row and a column entry for a cell.
    ''' </summary>
    Private Structure RCValue
        Friend Value() As String
        Friend PriorityOrder As Integer
    End Structure
    Private ReadOnly DictionaryA As New Dictionary(Of Long, String())
    Private ReadOnly DictionaryRC As New Dictionary(Of Long, RCValue)

    ''' <summary>
    ''' Single-bit mask, 2 raised to the constructor's bitFlg. It is passed to CKG.DicGrid's
    ''' EditBitFLG and DeleteBitFLG to mark keys that hold a value of this kind.
    ''' </summary>
    Private ReadOnly BitFlgA As Long
    Friend ReadOnly Property BitFlg As Long
        Get
            Return BitFlgA
        End Get
    End Property

    ''' <summary>
    ''' Fallback returned whenever no cell, row or column entry applies. It stays Nothing until Edit
    ''' is called with CellKind.DefaultCell.
    ''' </summary>
    Private TemplateVal() As String = Nothing

    Private ReadOnly FramePosA As FramePosition
    ''' <summary>
    ''' 優先度が高い、Value()とPriorityOrderを返す
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="value"></param>
    ''' <returns>RowValue kalaの時がTrue、KeyNotFoundExceptionがあった場合は、Falseを返す</returns>
    Friend Function TryGetRowValue(ByVal row As Integer, ByRef value() As String, ByRef priorityOrder As Integer) As Boolean

        ' Only the row-level entry is read here, not cell entries. On a miss, value and
        ' priorityOrder keep whatever the caller passed in.
        Dim tmpDictRcItem As New RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), tmpDictRcItem) Then
            value = tmpDictRcItem.Value
            priorityOrder = tmpDictRcItem.PriorityOrder
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' 優先度が高い、Value()とPriorityOrderを返す
    ''' </summary>
    ''' <param name="Col"></param>
    ''' <param name="value"></param>
    ''' <returns>ColumnValue kalaの時がTrue、KeyNotFoundExceptionがあった場合は、Falseを返す</returns>
    Friend Function TryGetColValue(ByVal Col As Integer, ByRef value() As String, ByRef priorityOrder As Integer) As Boolean

        ' Column-level counterpart of TryGetRowValue, with the same behaviour on a miss.
        Dim tmpDictRcItem As New RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), tmpDictRcItem) Then
            value = tmpDictRcItem.Value
            priorityOrder = tmpDictRcItem.PriorityOrder
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Reads only the cell's own entry, with no fallback to row, column or template. On a miss,
    ''' TryGetValue sets value to Nothing.
    ''' </summary>
    Friend Function TryGetCellValue(ByVal row As Integer, ByVal col As Integer, ByRef value() As String) As Boolean

        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)

    End Function
    ''' <summary>
    ''' DefaultCell and any unlisted kind give TemplateVal. A row or column with no entry of its own
    ''' also gets the template.
    ''' </summary>
    Friend Function GetValue(ByVal row As Integer, ByVal col As Integer, ByVal cellTypeA As CellKind) As String()
        Select Case cellTypeA
            Case CellKind.Row, CellKind.Column

                Dim tmpDictRcItem As New RCValue
                If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), tmpDictRcItem) Then
                    Return tmpDictRcItem.Value
                Else
                    Return TemplateVal
                End If

            Case CellKind.Cell
                Dim value() As String = Nothing
                If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), value) Then
                    Return value
                Else
                    ' With no cell entry, the row and column entries compete on PriorityOrder, and
                    ' a missing one counts as -1. A row entry stored with order 5 and a column
                    ' entry with order 7 give the column's value. Equal orders, including both
                    ' missing, give TemplateVal.
                    Dim rowDictRcItem As New RCValue
                    Dim colDictRcItem As New RCValue
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), rowDictRcItem) = False Then
                        rowDictRcItem.PriorityOrder = -1
                    End If
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), colDictRcItem) = False Then
                        colDictRcItem.PriorityOrder = -1
                    End If

                    If rowDictRcItem.PriorityOrder > colDictRcItem.PriorityOrder Then
                        Return rowDictRcItem.Value
                    ElseIf colDictRcItem.PriorityOrder > rowDictRcItem.PriorityOrder Then
                        Return colDictRcItem.Value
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
    Friend Sub Edit(ByVal row As Integer, ByVal col As Integer, ByVal cellTypeA As CellKind, ByVal newValue As String())
        Select Case cellTypeA
            Case CellKind.Row, CellKind.Column
                Dim key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                Dim newRcValue As New RCValue
                ' Each row or column value gets a fresh number from CKG.SeqPriorityOrder(), which
                ' GetValue later uses to rank it against the crossing column or row.
                newRcValue.PriorityOrder = CKG.SeqPriorityOrder()
                newRcValue.Value = newValue
                DictionaryRC(key) = newRcValue

                CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)
                ' Setting a row or column drops every cell entry along it, columns 0..Cols or rows
                ' 0..Rows inclusive, so those cells show the new value. A grid with no rows or no
                ' columns has nothing to clear.
                If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
                    Select Case cellTypeA
                        Case CellKind.Row
                            Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                        Case CellKind.Column
                            Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                    End Select
                End If
            ' A cell entry replaces any earlier one for the same key and is marked with this
            ' instance's bit.
            Case CellKind.Cell
                Dim key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                DictionaryA(key) = newValue
                CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)

            ' The template is replaced for every position without an entry. No bit flag is set for
            ' it.
            Case CellKind.DefaultCell
                TemplateVal = newValue
            Case Else
                Return  ' 未設定の場合何もしない
        End Select
    End Sub
    ''' <summary>
    ''' Chooses the dictionary by key size: keys of 10^18 or more are treated as row or column keys
    ''' and removed from DictionaryRC, smaller ones as cell keys from DictionaryA. Removing a key
    ''' that is not present does nothing.
    ''' </summary>
    Friend Sub DelByDicIndex(ByVal key As Long)
        If 1000000000000000000 <= key Then
            DictionaryRC.Remove(key)
        Else
            DictionaryA.Remove(key)
        End If
    End Sub
    ''' <summary>
    ''' Each removal made through the Delete overloads also clears this instance's bit for the key
    ''' in CKG.DicGrid.
    ''' </summary>
    Private Sub Delete(ByVal key As Long, cellTypeA As CellKind)
        DelByDicIndex(key)
        CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
    End Sub
    Friend Sub Delete(ByVal row As Integer, ByVal col As Integer, ByVal cellTypeA As CellKind)
        Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
    End Sub
    ''' <summary>
    ''' Range bounds are inclusive. For a row range the columns collapse to -1, and for a column
    ''' range the rows do. So deleting rows 2 to 4 removes three row keys, one each for rows 2, 3
    ''' and 4.
    ''' </summary>
    Friend Sub Delete(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal cellTypeA As CellKind)
        Dim childrowA As Integer
        Dim ChildColA As Integer
        Dim tmpArray() As Long = New Long() {}
        Select Case cellTypeA
            Case CellKind.Column
                row1 = -1
                row2 = -1
            Case CellKind.Row
                col1 = -1
                col2 = -1
            ' The DefaultCell key is built from row 0 and column 0, because both loop variables
            ' are still at their initial value.
            Case CellKind.DefaultCell
                Delete(childrowA, ChildColA, cellTypeA)
                Exit Sub
        End Select

        ' Row and column deletes go index by index, since only cell keys are tested below. Cells
        ' go index by index when DictionaryA.Count * DeleteRatio is below (row2 - row1) *
        ' (col2 - col1). Otherwise it tests every stored key. With 100 entries and ratio 2, rows
        ' 0..10 by columns 0..30 give 200 < 300, so the index loop runs.
        If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column OrElse (DictionaryA.Count * CKG.DeleteRatio) < ((row2 - row1) * (col2 - col1)) Then
            For childrowA = row1 To row2
                For ChildColA = col1 To col2
                    Delete(childrowA, ChildColA, cellTypeA)
                Next
            Next
        Else
            ' Keys are copied to an array first because removing from a Dictionary while
            ' enumerating its Keys would throw.
            ReDim tmpArray(DictionaryA.Count - 1)
            DictionaryA.Keys.CopyTo(tmpArray, 0)
            For childrowA = 0 To tmpArray.GetUpperBound(0)
                If CkgKsFunc.IsInKeyInt64(tmpArray(childrowA), row1, col1, row2, col2, cellTypeA, -1, -1) Then
                    Delete(tmpArray(childrowA), cellTypeA)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Empties only the cell entries. Row, column and template values and the bit flags stay as
    ''' they are.
    ''' </summary>
    Private Sub Clear()
        DictionaryA.Clear()
    End Sub
    ''' <summary>
    ''' Makes room for counts rows or columns at firstIndex by moving each entry at or after
    ''' firstIndex forward by counts. Kinds other than Row and Column throw.
    ''' </summary>
    Friend Sub Add(ByVal firstIndex As Integer, ByVal counts As Integer, ByVal cellTypeA As CellKind)
        Dim rowA As Integer
        Dim colA As Integer
        Dim tmpValue() As String = Nothing
        Dim tmpRcValue As New RCValue
        Dim tmpKey As Long
        Dim tmpBaseKey As Long
        Dim tmpArray() As Long
        Dim i As Integer
        Select Case cellTypeA
            Case CellKind.Row
                ' The grid-position walk is used when the cell dictionary holds more than (Rows -
                ' firstIndex) * Cols - 1 entries. For example, Rows 10, Cols 5 and firstIndex 3
                ' give 34, so 35 or more cell entries take this path.
                If DictionaryA.Count > ((CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1) Then
                    ' Destinations run from the last row down to firstIndex + counts, each copied
                    ' from the row counts lower, so a source is read before it is overwritten. An
                    ' empty source removes the destination's old entry. With Rows 10, inserting 2
                    ' rows at 3 copies row 7 to 9, then 6 to 8, down to 3 to 5.
                    For rowA = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                        tmpBaseKey = CkgKsFunc.KeyInt64(rowA - counts, colA, CellKind.Row)
                        tmpKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Row)
                        If DictionaryRC.TryGetValue(tmpBaseKey, tmpRcValue) Then
                            DictionaryRC(tmpKey) = tmpRcValue
                        Else
                            DictionaryRC.Remove(tmpKey)
                        End If
                        For colA = 0 To CKG.DicGrid.Cols - 1
                            tmpBaseKey = CkgKsFunc.KeyInt64(rowA - counts, colA, CellKind.Cell)
                            tmpKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            If DictionaryA.TryGetValue(tmpBaseKey, tmpValue) Then
                                DictionaryA(tmpKey) = tmpValue
                            Else
                                DictionaryA.Remove(tmpKey)
                            End If
                        Next
                    Next
                    ' The inserted rows firstIndex..firstIndex+counts-1 are then emptied, so they
                    ' start with no row or cell values.
                    For rowA = firstIndex To firstIndex + counts - 1
                        tmpKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Row)
                        DictionaryRC.Remove(tmpKey)
                        For colA = 0 To CKG.DicGrid.Cols - 1
                            tmpKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            DictionaryA.Remove(tmpKey)
                        Next
                    Next
                Else
                    ' The key path sorts the stored keys and walks them from the largest down. It
                    ' writes each moved entry at its shifted key before removing the old one. This
                    ' order keeps a moved entry from landing on a key still waiting to move,
                    ' provided larger keys mean larger row indexes. With counts 2 and firstIndex
                    ' 3, a cell on row 5 moves to row 7 and a cell on row 2 stays.
                    If DictionaryA.Count > 0 Then
                        ReDim tmpArray(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(tmpArray, 0)
                        Array.Sort(tmpArray)
                        For i = tmpArray.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(tmpArray(i), rowA, colA)
                            If firstIndex <= rowA Then
                                DictionaryA(CkgKsFunc.KeyInt64(rowA + counts, colA, CellKind.Cell)) = DictionaryA(tmpArray(i))
                                DictionaryA.Remove(tmpArray(i))
                            End If
                        Next
                    End If
                    ' Only row-kind keys in DictionaryRC are shifted. Column entries keep their
                    ' keys when rows are inserted.
                    If DictionaryRC.Count > 0 Then
                        ReDim tmpArray(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(tmpArray, 0)
                        Array.Sort(tmpArray)
                        For i = tmpArray.GetUpperBound(0) To 0 Step -1
                            If CkgKsFunc.FromKeyInt64(tmpArray(i), rowA, colA) = CellKind.Row Then
                                If firstIndex <= rowA Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(rowA + counts, colA, CellKind.Row)) = DictionaryRC(tmpArray(i))
                                    DictionaryRC.Remove(tmpArray(i))
                                End If
                            End If
                        Next
                    End If
                End If
            ' Column insertion mirrors the row case with rows and columns swapped, including the
            ' same two strategies and the descending order.
            Case CellKind.Column
                If DictionaryA.Count > ((CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1) Then
                    For colA = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                        tmpBaseKey = CkgKsFunc.KeyInt64(rowA, colA - counts, CellKind.Column)
                        tmpKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Column)
                        If DictionaryRC.TryGetValue(tmpBaseKey, tmpRcValue) Then
                            DictionaryRC(tmpKey) = tmpRcValue
                        Else
                            DictionaryRC.Remove(tmpKey)
                        End If
                        For rowA = 0 To CKG.DicGrid.Rows - 1
                            tmpBaseKey = CkgKsFunc.KeyInt64(rowA, colA - counts, CellKind.Cell)
                            tmpKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            If DictionaryA.TryGetValue(tmpBaseKey, tmpValue) Then
                                DictionaryA(tmpKey) = tmpValue
                            Else
                                DictionaryA.Remove(tmpKey)
                            End If
                        Next
                    Next
                    For colA = firstIndex To firstIndex + counts - 1
                        tmpKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Column)
                        DictionaryRC.Remove(tmpKey)
                        For rowA = 0 To CKG.DicGrid.Rows - 1
                            tmpKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            DictionaryA.Remove(tmpKey)
                        Next
                    Next
                Else
                    If DictionaryA.Count > 0 Then
                        ReDim tmpArray(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(tmpArray, 0)
                        Array.Sort(tmpArray)
                        For i = tmpArray.GetUpperBound(0) To 0 Step -1
                            CkgKsFunc.FromKeyInt64(tmpArray(i), rowA, colA)
                            If firstIndex <= colA Then
                                DictionaryA(CkgKsFunc.KeyInt64(rowA, colA + counts, CellKind.Cell)) = DictionaryA(tmpArray(i))
                                DictionaryA.Remove(tmpArray(i))
                            End If
                        Next
                    End If
                    ' As with rows, only column-kind keys in DictionaryRC are shifted here.
                    If DictionaryRC.Count > 0 Then
                        ReDim tmpArray(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(tmpArray, 0)
                        Array.Sort(tmpArray)
                        For i = tmpArray.GetUpperBound(0) To 0 Step -1
                            If CkgKsFunc.FromKeyInt64(tmpArray(i), rowA, colA) = CellKind.Column Then
                                If firstIndex <= colA Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(rowA, colA + counts, CellKind.Column)) = DictionaryRC(tmpArray(i))
                                    DictionaryRC.Remove(tmpArray(i))
                                End If
                            End If
                        Next
                    End If
                End If
            ' Any kind other than Row or Column raises InvalidOperationException with the Err029
            ' resource text.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029")) ' コレクションリストの内容と実際のグリッドに矛盾が生じました。
        End Select
    End Sub

    ''' <summary>
    ''' Removes rows or columns firstIndex..lastIndex inclusive and moves later entries back by
    ''' lastIndex - firstIndex + 1.
    ''' </summary>
    Friend Sub Remove(ByVal firstIndex As Integer, ByVal lastIndex As Integer, ByVal cellTypeA As CellKind)
        Dim rowA As Integer
        Dim colA As Integer
        Dim tmpValue() As String = Nothing
        Dim tmpRCValue As New RCValue
        Dim tmpKey As Long
        Dim tmpBaseKey As Long
        Dim tmpArray() As Long
        Dim i As Integer
        Select Case cellTypeA
            Case CellKind.Row
                ' The position walk runs forward from lastIndex + 1 to Rows - 1 and copies each
                ' row to the row that many lower. Ascending order works because each destination
                ' lies before its source. Removing rows 2..3 copies row 4 to 2, then 5 to 3, and
                ' so on. An empty source removes the destination's entry.
                If DictionaryA.Count > ((CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1) Then
                    For rowA = lastIndex + 1 To CKG.DicGrid.Rows - 1
                        tmpBaseKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Row)
                        tmpKey = CkgKsFunc.KeyInt64(rowA - (lastIndex - firstIndex + 1), colA, CellKind.Row)
                        If DictionaryRC.TryGetValue(tmpBaseKey, tmpRCValue) Then
                            DictionaryRC(tmpKey) = tmpRCValue
                        Else
                            DictionaryRC.Remove(tmpKey)
                        End If
                        For colA = 0 To CKG.DicGrid.Cols - 1
                            tmpBaseKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            tmpKey = CkgKsFunc.KeyInt64(rowA - (lastIndex - firstIndex + 1), colA, CellKind.Cell)
                            If DictionaryA.TryGetValue(tmpBaseKey, tmpValue) Then
                                DictionaryA(tmpKey) = tmpValue
                            Else
                                DictionaryA.Remove(tmpKey)
                            End If
                        Next
                    Next
                Else
                    ' The key path walks the sorted keys in ascending order. Entries inside the
                    ' range are dropped and later ones moved back. Removing rows 2..3 drops a cell
                    ' on row 3, moves one on row 5 to row 3, and leaves row 1 alone.
                    If DictionaryA.Count > 0 Then
                        ReDim tmpArray(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(tmpArray, 0)
                        Array.Sort(tmpArray)
                        For i = 0 To tmpArray.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(tmpArray(i), rowA, colA)
                            If firstIndex <= rowA And rowA <= lastIndex Then
                                DictionaryA.Remove(tmpArray(i))
                            ElseIf rowA > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(rowA - (lastIndex - firstIndex + 1), colA, CellKind.Cell)) = DictionaryA(tmpArray(i))
                                DictionaryA.Remove(tmpArray(i))
                            End If
                        Next
                    End If
                    ' Only row-kind keys in DictionaryRC take part when rows are removed. Column
                    ' entries are left in place.
                    If DictionaryRC.Count > 0 Then
                        ReDim tmpArray(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(tmpArray, 0)
                        Array.Sort(tmpArray)
                        For i = 0 To tmpArray.GetUpperBound(0)
                            If CkgKsFunc.FromKeyInt64(tmpArray(i), rowA, colA) = CellKind.Row Then
                                If firstIndex <= rowA And rowA <= lastIndex Then
                                    DictionaryRC.Remove(tmpArray(i))
                                ElseIf rowA > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(rowA - (lastIndex - firstIndex + 1), colA, CellKind.Row)) = DictionaryRC(tmpArray(i))
                                    DictionaryRC.Remove(tmpArray(i))
                                End If
                            End If
                        Next
                    End If
                End If
            ' Column removal mirrors the row case with the roles of rows and columns swapped.
            Case CellKind.Column
                If DictionaryA.Count > ((CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1) Then
                    For colA = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        tmpBaseKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Column)
                        tmpKey = CkgKsFunc.KeyInt64(rowA, colA - (lastIndex - firstIndex + 1), CellKind.Column)
                        If DictionaryRC.TryGetValue(tmpBaseKey, tmpRCValue) Then
                            DictionaryRC(tmpKey) = tmpRCValue
                        Else
                            DictionaryRC.Remove(tmpKey)
                        End If
                        For rowA = 0 To CKG.DicGrid.Rows - 1
                            tmpBaseKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            tmpKey = CkgKsFunc.KeyInt64(rowA, colA - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(tmpBaseKey, tmpValue) Then
                                DictionaryA(tmpKey) = tmpValue
                            Else
                                DictionaryA.Remove(tmpKey)
                            End If
                        Next
                    Next
                Else
                    If DictionaryA.Count > 0 Then
                        ReDim tmpArray(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(tmpArray, 0)
                        Array.Sort(tmpArray)
                        For i = 0 To tmpArray.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(tmpArray(i), rowA, colA)
                            If firstIndex <= colA And colA <= lastIndex Then
                                DictionaryA.Remove(tmpArray(i))
                            ElseIf colA > lastIndex Then
                                DictionaryA(CkgKsFunc.KeyInt64(rowA, colA - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(tmpArray(i))
                                DictionaryA.Remove(tmpArray(i))
                            End If
                        Next
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim tmpArray(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(tmpArray, 0)
                        Array.Sort(tmpArray)
                        For i = 0 To tmpArray.GetUpperBound(0)
                            If CkgKsFunc.FromKeyInt64(tmpArray(i), rowA, colA) = CellKind.Column Then
                                If firstIndex <= colA And colA <= lastIndex Then
                                    DictionaryRC.Remove(tmpArray(i))
                                ElseIf colA > lastIndex Then
                                    DictionaryRC(CkgKsFunc.KeyInt64(rowA, colA - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(tmpArray(i))
                                    DictionaryRC.Remove(tmpArray(i))
                                End If
                            End If
                        Next
                    End If
                End If
            ' Any other kind raises InvalidOperationException with the Err029 resource text, as in
            ' Add.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029")) ' コレクションリストの内容と実際のグリッドに矛盾が生じました。
        End Select
    End Sub

    ''' <summary>
    ''' bitFlg selects the bit position, so 3 gives mask 8. framePosition defaults to NotFrame when
    ''' it is omitted.
    ''' </summary>
    Friend Sub New(ByVal RaltaLiaA As RaltaLia, ByVal bitFlg As Integer, Optional ByVal framePosition As FramePosition = FramePosition.NotFrame)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        BitFlgA = CLng(2 ^ bitFlg)
        FramePosA = framePosition
    End Sub
End Class

End Namespace
