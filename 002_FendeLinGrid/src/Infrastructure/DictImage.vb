' Keeps the image values of a grid in three layers: per-cell images stored under a packed 64-bit
' key, row and column images that carry a priority order taken from the owning RaltaLia when they
' are set, and a single default image used when neither layer answers. GetValue resolves a cell by
' checking its own entry first, then whichever of its row or column entries holds the higher
' priority, then the default. Edit and Delete keep the owning grid's bit flags in step by passing
' this instance's mask to DicGrid. Add and Remove shift stored keys when rows or columns are
' inserted or deleted, so values stay with the same content.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Infrastructure

''' <summary>
''' Each instance is bound to one RaltaLia and one bit position, and builds and decodes its keys
''' through that RaltaLia's KsFunction so they match the keys DicGrid records.
''' </summary>
Friend Class DictImage
    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction
    ''' <summary>
    ''' Holds per-cell images only; entries here take precedence over row and column images in
    ''' GetValue.
    ''' </summary>
    Private ReadOnly DictionaryA As New Dictionary(Of Long, Image)
    ''' <summary>
    ''' Pairs a row or column image with the priority value it received from SeqPriorityOrder when
    ''' it was stored.
    ''' </summary>
    Private Structure RCValue
        Friend Value As Image
        Friend PriorityOrder As Integer
    End Structure
    ''' <summary>
    ''' Holds row and column images. Row keys are built with column -1 and column keys with row -1,
    ''' as the TryGet methods show.
    ''' </summary>
    Private ReadOnly DictionaryRC As New Dictionary(Of Long, RCValue)
    ''' <summary>
    ''' Single-bit mask equal to 2 raised to the constructor's bitFlg. It is handed to DicGrid on
    ''' cell, row and column edits and on deletes, so the grid can record which keys hold a value of
    ''' this kind.
    ''' </summary>
    Private ReadOnly BitFlgA As Long
    Friend ReadOnly Property BitFlg As Long
        Get
            Return BitFlgA
        End Get
    End Property

    ''' <summary>
    ''' Default image returned whenever no cell, row or column entry applies. It is set through Edit
    ''' with CellKind.DefaultCell and is Nothing until then.
    ''' </summary>
    Private TemplateVal As Image = Nothing
    Private ReadOnly FramePosA As FramePosition

    ''' <summary>
    ''' Reads only the row layer. On a miss it returns False and leaves value and priorityOrder as
    ''' the caller passed them.
    ''' </summary>
    Friend Function TryGetRowValue(ByVal row As Integer,
                                   ByRef value As Image,
                                   ByRef priorityOrder As Integer
                                ) As Boolean
        Dim rcV As New RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1L, CellKind.Row), rcV) Then
            value = rcV.Value
            priorityOrder = rcV.PriorityOrder
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Column counterpart of TryGetRowValue, looking up the key with row -1.
    ''' </summary>
    Friend Function TryGetColValue(ByVal Col As Integer,
                                   ByRef value As Image,
                                   ByRef priorityOrder As Integer
                                ) As Boolean
        Dim rcV As New RCValue
        If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1L, Col, CellKind.Column), rcV) Then
            value = rcV.Value
            priorityOrder = rcV.PriorityOrder
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks only at the cell layer and never falls back to row, column or default, so False means
    ''' no image was set on this exact cell.
    ''' </summary>
    Friend Function TryGetCellValue(ByVal row As Integer,
                                    ByVal col As Integer,
                                    ByRef value As Image
                             ) As Boolean
        Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
    End Function
    ''' <summary>
    ''' Resolves the image to display for a coordinate of the given kind, falling back to the
    ''' default image when nothing matches.
    ''' </summary>
    Friend Function GetValue(ByVal row As Integer,
                              ByVal col As Integer,
                              ByVal cellTypeA As CellKind
                            ) As Image
        Dim imageA As Image
        Select Case cellTypeA
            Case CellKind.Column, CellKind.Row
                Dim rcV As New RCValue
                ' A row or column request gets the stored image if present, otherwise the default;
                ' the cell layer is not consulted.
                If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), rcV) Then
                    imageA = rcV.Value
                Else
                    imageA = TemplateVal
                End If
            Case CellKind.Cell
                Dim Image As Image = Nothing
                ' A cell's own image wins over anything set on its row or column.
                If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), Image) Then
                    imageA = Image
                Else
                    Dim rowA As New RCValue
                    Dim colA As New RCValue
                    ' A missing entry gets priority -1 so that any stored entry outranks it.
                    ' Example: a row stored with priority 5 and no column entry compares 5 against
                    ' -1, so the row image is returned; a row at 5 and a column at 7 returns the
                    ' column image.
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), rowA) = False Then
                        rowA.PriorityOrder = -1
                    End If
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), colA) = False Then
                        colA.PriorityOrder = -1
                    End If
                    If rowA.PriorityOrder > colA.PriorityOrder Then
                        imageA = rowA.Value
                    ElseIf colA.PriorityOrder > rowA.PriorityOrder Then
                        imageA = colA.Value
                    Else
                        ' Equal priorities, including the case where neither entry exists, fall
                        ' through to the default image.
                        imageA = TemplateVal
                    End If
                End If
            ' The default kind and any unlisted kind both yield the template image.
            Case CellKind.DefaultCell
                imageA = TemplateVal
            Case Else
                imageA = TemplateVal
        End Select
        Return imageA
    End Function
    ''' <summary>
    ''' Stores newValue in the layer named by cellTypeA and marks the key in DicGrid with this
    ''' instance's bit. The default kind only replaces the template and touches no flags.
    ''' </summary>
    Friend Sub Edit(ByVal row As Integer,
                    ByVal col As Integer,
                    ByVal cellTypeA As CellKind,
                    ByVal newValue As Image
                   )

        Select Case cellTypeA
            Case CellKind.Column, CellKind.Row
                Dim Key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                Dim inputRCV As RCValue
                ' Each row or column write takes a fresh priority from the owner, which GetValue
                ' compares when a cell has both a row and a column image.
                inputRCV.PriorityOrder = CKG.SeqPriorityOrder()
                inputRCV.Value = newValue
                DictionaryRC(Key) = inputRCV
                CKG.DicGrid.EditBitFLG(Key, cellTypeA, BitFlgA)
                ' The cell images along the row or column are cleared because GetValue checks the
                ' cell layer first; left in place, older per-cell images would hide the image just
                ' set. The clear is skipped while the grid has no rows or no columns.
                If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
                    Select Case cellTypeA
                        Case CellKind.Row
                            ' *Row行で設定されたセル値を消去する
                            Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                        Case CellKind.Column
                            ' *Column行で設定されたセル値を消去する
                            Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                    End Select
                End If
            ' Cell writes carry no priority; a cell entry beats row and column entries regardless
            ' of when those were set.
            Case CellKind.Cell
                Dim Key As Long = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                DictionaryA(Key) = newValue
                CKG.DicGrid.EditBitFLG(Key, cellTypeA, BitFlgA)
            Case CellKind.DefaultCell
                TemplateVal = newValue
        End Select
    End Sub


    ''' <summary>
    ''' Routes a raw key to the dictionary that owns it: keys at or above 10^18 go to the row/column
    ''' layer, smaller ones to the cell layer. This removes only the value and leaves DicGrid's
    ''' flags alone; the private Delete overload adds the flag removal.
    ''' </summary>
    Friend Sub DelByDicIndex(ByVal key As Long)
        If key >= 1000000000000000000L Then
            DictionaryRC.Remove(key)
        Else
            DictionaryA.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Removes both the stored value and this instance's bit for the key in DicGrid, keeping the
    ''' two in step.
    ''' </summary>
    Private Sub Delete(ByVal key As Long, ByVal cellTypeA As CellKind)
        DelByDicIndex(key)
        CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
    End Sub

    Friend Sub Delete(ByVal row As Integer, ByVal col As Integer, ByVal cellTypeA As CellKind)
        Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
    End Sub
    ''' <summary>
    ''' Deletes the entries of the given kind inside the rectangle from (row1, col1) to (row2,
    ''' col2), bounds included when coordinates are walked.
    ''' </summary>
    Friend Sub Delete(ByVal row1 As Integer,
                      ByVal col1 As Integer,
                      ByVal row2 As Integer,
                      ByVal col2 As Integer,
                      ByVal cellTypeA As CellKind
                     )
        Dim rowA As Integer
        Dim colA As Integer
        Dim Keys() As Long = Array.Empty(Of Long)

        ' Row and column keys carry -1 in the unused coordinate, so the bounds are forced to -1
        ' there to match. The default kind has no rectangle and goes straight to the single-key
        ' Delete.
        Select Case cellTypeA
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

        ' 辞書の要素をすべて検索して削除するコストと、領域の個数分要素を 探して削除するコストを比較して低い方で処理する
        If DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
            ' This path is reached when DictionaryA.Count times DeleteRatio is below (row2 - row1)
            ' * (col2 - col1), and it deletes each coordinate by key whether or not it holds a
            ' value. Example: 10 cell entries with DeleteRatio 2 against a 5 by 3 area gives 20 <
            ' 15, which is false, so the key scan below runs instead.
            For rowA = row1 To row2
                For colA = col1 To col2
                    Delete(rowA, colA, cellTypeA)
                Next
            Next
        Else
            ' InPosで処理すると、処理中にコレクションを変化させてしまう為、先にKey配列を作成する
            If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column Then
                ' The key snapshot comes from the dictionary that matches the kind. Delete removes
                ' entries while the loop runs, and enumerating a dictionary that changes would
                ' throw.
                ReDim Keys(DictionaryRC.Count - 1)
                DictionaryRC.Keys.CopyTo(Keys, 0)
            Else
                ReDim Keys(DictionaryA.Count)
                DictionaryA.Keys.CopyTo(Keys, 0)
            End If
            ' IsInKeyInt64 decides, for each snapshot key, whether it falls inside the rectangle
            ' for this kind.
            For rowA = 0 To Keys.GetUpperBound(0)
                If CkgKsFunc.IsInKeyInt64(Keys(rowA), row1, col1, row2, col2, cellTypeA, -1, -1) _
                Then Delete(Keys(rowA), cellTypeA)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Empties only the cell layer; row and column images and the template stay.
    ''' </summary>
    Private Sub Clear()
        DictionaryA.Clear()
    End Sub

    ''' <summary>
    ''' Shifts stored row or column images, and the cell images they cover, by counts positions from
    ''' firstIndex onward, opening an empty band where rows or columns were inserted. Any other kind
    ''' throws.
    ''' </summary>
    Friend Sub Add(ByVal firstIndex As Integer, ByVal counts As Integer, ByVal cellTypeA As CellKind)
        Dim rowA As Integer
        Dim colA As Integer
        Dim cellValueA As Image = Nothing
        Dim rcV As New RCValue
        Dim toKey As Long
        Dim fromKey As Long
        Dim Keys() As Long
        Dim iA As Integer

        Select Case cellTypeA
            ' Two strategies follow. When the cell layer holds more entries than there are cells
            ' from firstIndex to the end of the grid, every coordinate is copied; otherwise only
            ' stored keys are moved. Example: 10 rows and 4 columns with firstIndex 2 gives (10 -
            ' 2) * 4 - 1 = 31, so 32 or more cell entries take the coordinate walk.
            Case CellKind.Row
                ' レコード数よりセル辞書の数が多い場合、
                ' レコード数より少ない場合に分けて処理をする
                If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
                    ' *挿入する行がレコード数の末尾に達している時
                    For rowA = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                        ' Rows are walked from the bottom up, and each takes the contents of the
                        ' row counts above it, so a source row is read before it is overwritten.
                        ' Example: 10 rows, firstIndex 2 and counts 3 fill rows 9 down to 5 from
                        ' rows 6 down to 2. A missing source removes the destination so no stale
                        ' value survives.
                        fromKey = CkgKsFunc.KeyInt64(rowA - counts, colA, CellKind.Row)
                        toKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Row)
                        If DictionaryRC.TryGetValue(fromKey, rcV) Then
                            DictionaryRC(toKey) = rcV
                        Else
                            DictionaryRC.Remove(toKey)
                        End If
                        For colA = 0 To CKG.DicGrid.Cols - 1
                            fromKey = CkgKsFunc.KeyInt64(rowA - counts, colA, CellKind.Cell)
                            toKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            If DictionaryA.TryGetValue(fromKey, cellValueA) Then
                                DictionaryA(toKey) = cellValueA
                            Else
                                DictionaryA.Remove(toKey)
                            End If
                        Next
                    Next

                    ' *挿入した領域のセル値を消去する
                    For rowA = firstIndex To firstIndex + counts - 1
                        ' The inserted band from firstIndex to firstIndex + counts - 1 still holds
                        ' copies of its old contents, so its row and cell entries are cleared.
                        toKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Row)
                        DictionaryRC.Remove(toKey)
                        For colA = 0 To CKG.DicGrid.Cols - 1
                            toKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            DictionaryA.Remove(toKey)
                        Next
                    Next
                    ' The coordinate walk has already moved the row entries, so the key-based pass
                    ' below is skipped.
                    Exit Sub
                ElseIf DictionaryA.Count > 0 Then
                    ' *挿入で新規追加された行数がセル辞書に保存されている行数より多い場合
                    'レコード数内で挿入した行数セル値が辞書の数より多い場合は
                    '辞書に含まれる要素を含む行をdelta行数繰り下げる
                    ReDim Keys(DictionaryA.Count - 1)
                    ' Keys are snapshotted because the loop adds and removes entries. Walking the
                    ' sorted snapshot from its end moves larger keys first, so a moved entry does
                    ' not land on a key still waiting to move; this relies on larger keys meaning
                    ' later rows.
                    DictionaryA.Keys.CopyTo(Keys, 0)
                    ' 要素の繰り下げ順序の間違いを防ぐ為、行数の大きい順にソートする
                    System.Array.Sort(Keys)
                    For iA = Keys.GetUpperBound(0) To 0 Step -1
                        CkgKsFunc.FromKeyInt64(Keys(iA), rowA, colA)
                        If rowA >= firstIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(rowA + counts, colA, CellKind.Cell)) = DictionaryA(Keys(iA))
                            DictionaryA.Remove(Keys(iA))
                        End If
                    Next
                End If
                ' Row images are moved the same way. Column entries in DictionaryRC keep their
                ' keys, since a row insert does not change column indexes.
                If DictionaryRC.Count > 0 Then
                    ReDim Keys(DictionaryRC.Count - 1)
                    DictionaryRC.Keys.CopyTo(Keys, 0)
                    ' 要素の繰り下げ順序の間違いを防ぐ為、行数の大きい順にソートする
                    System.Array.Sort(Keys)
                    For iA = Keys.GetUpperBound(0) To 0 Step -1
                        If CkgKsFunc.FromKeyInt64(Keys(iA), rowA, colA) = CellKind.Row Then
                            If rowA >= firstIndex Then
                                DictionaryRC(CkgKsFunc.KeyInt64(rowA + counts, colA, CellKind.Row)) = DictionaryRC(Keys(iA))
                                DictionaryRC.Remove(Keys(iA))
                            End If
                        End If
                    Next
                End If
            ' Column insertion mirrors the row case with rows and columns swapped. The coordinate
            ' walk runs from the last column leftward and then clears the inserted columns; the
            ' key-based path shifts cell and column keys right by counts.
            Case CellKind.Column

                ' レコード数よりセル辞書の数が多い場合、
                ' レコード数より少ない場合に分けて処理をする
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    ' *挿入する行がレコード数の末尾に達している時
                    For colA = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                        ' Each column takes the contents of the column counts to its left; a
                        ' missing source removes the destination.
                        toKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Column)
                        fromKey = CkgKsFunc.KeyInt64(rowA, colA - counts, CellKind.Column)
                        If DictionaryRC.TryGetValue(fromKey, rcV) Then
                            DictionaryRC(toKey) = rcV
                        Else
                            DictionaryRC.Remove(toKey)
                        End If
                        For rowA = 0 To CKG.DicGrid.Rows - 1
                            toKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            fromKey = CkgKsFunc.KeyInt64(rowA, colA - counts, CellKind.Cell)
                            If DictionaryA.TryGetValue(fromKey, cellValueA) Then
                                DictionaryA(toKey) = cellValueA
                            Else
                                DictionaryA.Remove(toKey)
                            End If
                        Next
                    Next

                    ' *挿入しセル値が削除された行のセル値を消去する
                    For colA = firstIndex To firstIndex + counts - 1
                        ' Clears the column and cell entries in the newly inserted columns, which
                        ' still hold copies of what was shifted out.
                        toKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Column)
                        DictionaryRC.Remove(toKey)
                        For rowA = 0 To CKG.DicGrid.Rows - 1
                            toKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            DictionaryA.Remove(toKey)
                        Next
                    Next
                    Exit Sub
                ElseIf DictionaryA.Count > 0 Then
                    'レコード数内で挿入した行数セル値が辞書の数より多い場合は
                    '辞書に含まれる要素を含む行をdelta行数繰り下げる
                    ReDim Keys(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(Keys, 0)
                    ' 要素の繰り下げ順序の間違いを防ぐ為、列数の大きい順にソートする
                    System.Array.Sort(Keys)
                    ' Moves cell keys whose column is at or past firstIndex, working from the
                    ' largest key down so that later moves don't hit keys not yet processed.
                    For iA = Keys.GetUpperBound(0) To 0 Step -1
                        CkgKsFunc.FromKeyInt64(Keys(iA), rowA, colA)
                        If colA >= firstIndex Then
                            DictionaryA(CkgKsFunc.KeyInt64(rowA, colA + counts, CellKind.Cell)) = DictionaryA(Keys(iA))
                            DictionaryA.Remove(Keys(iA))
                        End If
                    Next
                End If
                If DictionaryRC.Count > 0 Then
                    ReDim Keys(DictionaryRC.Count - 1)
                    DictionaryRC.Keys.CopyTo(Keys, 0)
                    ' 要素の繰り下げ順序の間違いを防ぐ為、行数の大きい順にソートする
                    System.Array.Sort(Keys)
                    For iA = Keys.GetUpperBound(0) To 0 Step -1
                        ' Only column entries shift; row entries keep their keys.
                        If CkgKsFunc.FromKeyInt64(Keys(iA), rowA, colA) = CellKind.Column Then
                            If colA >= firstIndex Then
                                DictionaryRC(CkgKsFunc.KeyInt64(rowA, colA + counts, CellKind.Column)) = DictionaryRC(Keys(iA))
                                DictionaryRC.Remove(Keys(iA))
                            End If
                        End If
                    Next
                End If
            ' Only Row and Column can be inserted; other kinds raise an exception with the Err029
            ' resource text.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select

    End Sub

    ''' <summary>
    ''' Closes the gap left by deleting rows or columns firstIndex through lastIndex. Entries inside
    ''' the range are dropped, and entries past it shift back by lastIndex - firstIndex + 1.
    ''' </summary>
    Friend Sub Remove(ByVal firstIndex As Integer, ByVal lastIndex As Integer, ByVal cellTypeA As CellKind)
        Dim rowA As Integer
        Dim colA As Integer
        Dim cellValueA As Image = Nothing
        Dim rcV As New RCValue
        Dim toKey As Long
        Dim fromKey As Long
        Dim Keys() As Long
        Dim iA As Integer

        Select Case cellTypeA
            Case CellKind.Row
                ' レコード数よりセル辞書の数が多い場合、
                ' レコード数より少ない場合に分けて処理をする
                If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then
                    ' *削除する行がレコード数の末尾に達している時
                    For rowA = lastIndex + 1 To CKG.DicGrid.Rows - 1
                        ' Rows below the deleted range are walked top-down, each copied to the row
                        ' delta above it, so a destination has already been read before it is
                        ' written. Example: deleting rows 2 to 4 gives delta 3, so row 5 moves to
                        ' 2, row 6 to 3, and so on. A missing source removes the destination.
                        fromKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Row)
                        toKey = CkgKsFunc.KeyInt64(rowA - (lastIndex - firstIndex + 1), colA, CellKind.Row)
                        If DictionaryRC.TryGetValue(fromKey, rcV) Then
                            DictionaryRC(toKey) = rcV
                        Else
                            DictionaryRC.Remove(toKey)
                        End If
                        For colA = 0 To CKG.DicGrid.Cols - 1
                            fromKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            toKey = CkgKsFunc.KeyInt64(rowA - (lastIndex - firstIndex + 1), colA, CellKind.Cell)
                            If DictionaryA.TryGetValue(fromKey, cellValueA) Then
                                DictionaryA(toKey) = cellValueA
                            Else
                                DictionaryA.Remove(toKey)
                            End If
                        Next
                    Next
                    Exit Sub
                ElseIf DictionaryA.Count > 0 Then
                    'レコード数内で削除する行数セル値が辞書の数より多い場合は
                    '辞書に含まれる要素を含む行をdelta行数繰り下げる
                    ReDim Keys(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(Keys, 0)
                    ' 要素の繰り下げ順序の間違いを防ぐ為、行数の大きい順にソートする
                    System.Array.Sort(Keys)
                    ' The snapshot is walked from the smallest key up, the reverse of Add, because
                    ' entries move toward smaller rows and each destination has already been
                    ' processed or dropped.
                    For iA = 0 To Keys.GetUpperBound(0)
                        CkgKsFunc.FromKeyInt64(Keys(iA), rowA, colA)
                        If rowA >= firstIndex And rowA <= lastIndex Then
                            ' *行数がdeltaF〜deltaLの要素を消去
                            DictionaryA.Remove(Keys(iA))
                        ElseIf rowA > lastIndex Then
                            ' *行数がdeltaLより大きい要素は行数をdeltaCount行繰り下げる
                            DictionaryA(CkgKsFunc.KeyInt64(rowA - (lastIndex - firstIndex + 1), colA, CellKind.Cell)) = DictionaryA(Keys(iA))
                            DictionaryA.Remove(Keys(iA))
                        End If
                    Next
                End If

                ' Row images follow the same drop-or-shift rule; column entries keep their keys.
                If DictionaryRC.Count > 0 Then
                    ReDim Keys(DictionaryRC.Count - 1)
                    DictionaryRC.Keys.CopyTo(Keys, 0)
                    ' 要素の繰り下げ順序の間違いを防ぐ為、行数の大きい順にソートする
                    System.Array.Sort(Keys)
                    For iA = 0 To Keys.GetUpperBound(0)
                        If CkgKsFunc.FromKeyInt64(Keys(iA), rowA, colA) = CellKind.Row Then
                            If rowA >= firstIndex And rowA <= lastIndex Then
                                ' *行数がdeltaF〜deltaLの要素を消去
                                DictionaryRC.Remove(Keys(iA))
                            ElseIf rowA > lastIndex Then
                                ' *行数がdeltaLより大きい要素は行数をdeltaCount行繰り下げる
                                DictionaryRC(CkgKsFunc.KeyInt64(rowA - (lastIndex - firstIndex + 1), colA, CellKind.Row)) = DictionaryRC(Keys(iA))
                                DictionaryRC.Remove(Keys(iA))
                            End If
                        End If
                    Next
                End If
            ' Column deletion mirrors the row case. Columns after lastIndex move left by lastIndex
            ' - firstIndex + 1 in ascending order, and keys inside the range are dropped.
            Case CellKind.Column
                ' レコード数よりセル辞書の数が多い場合、
                ' レコード数より少ない場合に分けて処理をする
                If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                    ' *削除する行がレコード数の末尾に達している時

                    For colA = lastIndex + 1 To CKG.DicGrid.Cols - 1
                        fromKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Column)
                        toKey = CkgKsFunc.KeyInt64(rowA, colA - (lastIndex - firstIndex + 1), CellKind.Column)
                        If DictionaryRC.TryGetValue(fromKey, rcV) Then
                            DictionaryRC(toKey) = rcV
                        Else
                            DictionaryRC.Remove(toKey)
                        End If
                        For rowA = 0 To CKG.DicGrid.Rows - 1
                            fromKey = CkgKsFunc.KeyInt64(rowA, colA, CellKind.Cell)
                            toKey = CkgKsFunc.KeyInt64(rowA, colA - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(fromKey, cellValueA) Then
                                DictionaryA(toKey) = cellValueA
                            Else
                                DictionaryA.Remove(toKey)
                            End If
                        Next
                    Next
                    Exit Sub
                ElseIf DictionaryA.Count > 0 Then
                    'レコード数内で削除する行数セル値が辞書の数より多い場合は
                    '辞書に含まれる要素を含む行をdelta行数繰り下げる
                    ReDim Keys(DictionaryA.Count - 1)
                    DictionaryA.Keys.CopyTo(Keys, 0)
                    ' 要素の繰り下げ順序の間違いを防ぐ為、行数の大きい順にソートする
                    System.Array.Sort(Keys)
                    For iA = 0 To Keys.GetUpperBound(0)
                        CkgKsFunc.FromKeyInt64(Keys(iA), rowA, colA)
                        If colA >= firstIndex And colA <= lastIndex Then
                            ' *行数がdeltaF〜deltaLの要素を消去
                            DictionaryA.Remove(Keys(iA))
                        ElseIf colA > lastIndex Then
                            ' *行数がdeltaLより大きい要素は行数をdeltaCount行繰り下げる
                            DictionaryA(CkgKsFunc.KeyInt64(rowA, colA - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(Keys(iA))
                            DictionaryA.Remove(Keys(iA))
                        End If
                    Next
                End If
                If DictionaryRC.Count > 0 Then
                    ReDim Keys(DictionaryRC.Count - 1)
                    DictionaryRC.Keys.CopyTo(Keys, 0)
                    ' 要素の繰り下げ順序の間違いを防ぐ為、行数の大きい順にソートする
                    System.Array.Sort(Keys)
                    For iA = 0 To Keys.GetUpperBound(0)
                        ' Only column entries are shifted or dropped here.
                        If CkgKsFunc.FromKeyInt64(Keys(iA), rowA, colA) = CellKind.Column Then
                            If colA >= firstIndex And colA <= lastIndex Then
                                ' *行数がdeltaF〜deltaLの要素を消去
                                DictionaryRC.Remove(Keys(iA))
                            ElseIf colA > lastIndex Then
                                ' *行数がdeltaLより大きい要素は行数をdeltaCount行繰り下げる
                                DictionaryRC(CkgKsFunc.KeyInt64(rowA, colA - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(Keys(iA))
                                DictionaryRC.Remove(Keys(iA))
                            End If
                        End If
                    Next
                End If
            ' Any kind other than Row or Column is rejected with the Err029 resource text.
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select

    End Sub

    ''' <summary>
    ''' bitFlg is a bit position, not a mask: bitFlg 3 gives BitFlgA 8. The KsFunction is taken once
    ''' from the owner, so every key in this class is built and decoded by the same instance.
    ''' </summary>
    Friend Sub New(ByVal RaltaLiaA As RaltaLia, ByVal bitFlg As Integer, Optional framePosition As FramePosition = FramePosition.NotFrame)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        ' 2 ^ bitFlg is computed as a Double and then converted to Long.
        BitFlgA = CType(2 ^ bitFlg, Long)
        FramePosA = framePosition
    End Sub
End Class

End Namespace
