' Stores Single-array values for a grid at three levels (individual cells, whole rows or columns,
' and one template value) in Int64-keyed dictionaries whose keys come from KsFunction.KeyInt64.
' GetValue resolves a cell by falling back from an explicit cell entry, to whichever of its row or
' column entry has the higher PriorityOrder, to the template. Edit and the private Delete report
' each changed key to CKG.DicGrid together with this instance's single-bit mask. Add and Remove
' re-key stored entries when rows or columns are inserted or deleted, so positions stay aligned
' with the grid.
Imports FendeLin.Grid.Infrastructure

Namespace Infrastructure

    Friend Class DictSingleArray

        ''' <summary>
        ''' Owning object; this class reads DicGrid (size and change flags), SeqPriorityOrder,
        ''' DeleteRatio and ResMan from it.
        ''' </summary>
        Private ReadOnly CKG As RaltaLia
        Private ReadOnly CkgKsFunc As KsFunction
        'Key:KsFunction.KeyInt64
        Private ReadOnly DictionaryA As New Dictionary(Of Int64, Single())
        ''' <summary>
        ''' Row or column value paired with the PriorityOrder it was given at edit time; GetValue
        ''' compares the row's and the column's orders to decide which one a cell without its own
        ''' entry inherits.
        ''' </summary>
        Private Structure RCValue
            Friend Value As Single()
            Friend PriorityOrder As Integer
        End Structure
        'Key:KsFunction.KeyInt64
        Private ReadOnly DictionaryRC As New Dictionary(Of Int64, RCValue)
        ''' <summary>
        ''' Single-bit mask passed to DicGrid.EditBitFLG and DeleteBitFLG, so the grid can tell
        ''' which store changed a key.
        ''' </summary>
        Private ReadOnly BitFlgA As Int64
        ''' <summary>
        ''' Fallback for every lookup that finds nothing; it stays Nothing until Edit is called with
        ''' CellKind.DefaultCell, so GetValue can return Nothing before then.
        ''' </summary>
        Private TemplateVal() As Single = Nothing
        Private ReadOnly FramePosA As FramePosition

        ''' <summary>
        ''' Exposes the mask built in the constructor, e.g. bitFlg 3 gives 8.
        ''' </summary>
        Friend ReadOnly Property BitFlg As Int64
            Get
                Return BitFlgA
            End Get
        End Property

        '-----------------------------------------------------------------------
        '★	TryGetRowValue
        '
        '	機能			:	Row値を取得
        '	機能説明		:	
        '	備考			:	
        '
        '	Rev.00			:	2007/05/11	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Function TryGetRowValue(ByVal row As Integer, ByRef value() As Single, ByRef priorityOrder As Integer) As Boolean
            ' Row entries are stored with column -1, matching the (row,-1,Row) form Edit
            ' documents. On a miss, value and priorityOrder are left as the caller passed them.
            Dim ValueA As RCValue = Nothing
            If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), ValueA) Then
                value = ValueA.Value
                priorityOrder = ValueA.PriorityOrder
                Return True
            End If
            Return False
        End Function

        '-----------------------------------------------------------------------
        '★	TryGetColValue
        '
        '	機能			:	Col値を取得
        '	機能説明		:	
        '	備考			:	
        '
        '	Rev.00			:	2007/05/11	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Function TryGetColValue(ByVal Col As Integer, ByRef value() As Single, ByRef priorityOrder As Integer) As Boolean
            Dim ValueA As RCValue = Nothing
            ' Column entries use row -1. On a miss the ByRef outputs keep their incoming values.
            If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), ValueA) Then
                value = ValueA.Value
                priorityOrder = ValueA.PriorityOrder
                Return True
            End If
            Return False
        End Function

        '-----------------------------------------------------------------------
        '★	TryGetCellValue
        '
        '	機能			:	cell値を取得
        '	機能説明		:	
        '	備考			:	
        '
        '	Rev.00			:	2022/05/09	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Function TryGetCellValue(ByVal row As Integer, ByVal col As Integer, ByRef value() As Single) As Boolean
            ' Reads only explicit cell entries, with no row, column or template fallback;
            ' Dictionary.TryGetValue sets value to Nothing when the key is absent.
            Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
        End Function

        '-----------------------------------------------------------------------
        '★	GetValue
        '
        '	機能			:	Rowかcellか判断し、値を戻す
        '	機能説明		:	行と列にないもの＝＞セル・・・デフォルト（テンプレート）値があって、プライオリティー設定がなければＯＫ
        '	備考			:	
        '
        '	Rev.00			:	2007/05/11	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Function GetValue(ByVal row As Integer, ByVal col As Integer, ByVal cellTypeA As CellKind) As Single()
            ' The returned array is the stored reference itself, so a caller that changes its
            ' elements changes the stored value.
            Select Case cellTypeA
                Case CellKind.Row, CellKind.Column
                    Dim ValueA As RCValue = Nothing
                    ' For Row or Column kind the key is built from row and col exactly as passed,
                    ' so callers follow the (row,-1) or (-1,col) convention used by Edit.
                    If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), ValueA) Then
                        Return ValueA.Value
                    Else
                        ' A row or column with no entry of its own reports the template value.
                        Return TemplateVal
                    End If
                Case CellKind.Cell
                    Dim ValueA() As Single = Nothing
                    If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), ValueA) Then
                        Return ValueA
                    Else
                        ' RCValue is a Structure, so a missed lookup leaves Value as Nothing and
                        ' PriorityOrder as 0. Setting PriorityOrder to -1 below marks the side as
                        ' absent for the comparison.
                        Dim ValueR As RCValue = Nothing
                        Dim ValueC As RCValue = Nothing
                        ' The row key and the column key are both built from the same (row, col)
                        ' pair and differ only in the kind passed.
                        If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), ValueR) Then
                            ValueR.PriorityOrder = -1
                        End If
                        If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), ValueC) Then
                            ValueC.PriorityOrder = -1
                        End If
                        ' The higher PriorityOrder wins. Example: a row entry with order 5 and no
                        ' column entry (-1) returns the row value. If both are missing (-1 and
                        ' -1), or both have equal orders, the template is returned.
                        If ValueR.PriorityOrder > ValueC.PriorityOrder Then
                            Return ValueR.Value
                        ElseIf ValueC.PriorityOrder > ValueR.PriorityOrder Then
                            Return ValueC.Value
                        Else
                            ' Also reached when the row and column orders are equal, not only when
                            ' neither entry exists.
                            Return TemplateVal
                        End If
                    End If
                Case CellKind.DefaultCell
                    Return TemplateVal
                Case Else
                    Return TemplateVal
            End Select
        End Function

        '-----------------------------------------------------------------------
        '★	Edit
        '
        '	機能			:	編集
        '	返り値			:	なし
        '	機能説明		:	row,col,cellTypeA
        '						(Row,-1,Row)
        '						(-1,Col,column)
        '						(row,col,cell)
        '						(-1,-1,DefaultCell)
        '	備考			:	
        '
        '	Rev.00			:	2007/05/11	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Sub Edit(ByVal row As Integer, ByVal col As Integer, ByVal cellTypeA As CellKind, ByVal newValue() As Single)
            Select Case cellTypeA
                Case CellKind.Row, CellKind.Column
                    ' Row and column values share DictionaryRC. The row or column kind passed to
                    ' KeyInt64 is what keeps a row entry and a column entry with the same index
                    ' apart.
                    Dim KeyA As Int64 = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                    Dim ValueR As New RCValue
                    ' Each row or column edit takes its order from CKG.SeqPriorityOrder. That
                    ' order is what GetValue compares when a cell has both a row entry and a
                    ' column entry.
                    ValueR.PriorityOrder = CKG.SeqPriorityOrder
                    ValueR.Value = newValue
                    DictionaryRC(KeyA) = ValueR
                    '再描画
                    CKG.DicGrid.EditBitFLG(KeyA, cellTypeA, BitFlgA)
                    ' Explicit cell entries in the edited row or column are removed so the new row
                    ' or column value shows through in GetValue. Each removed key is also reported
                    ' to DicGrid by the private Delete. The size check skips this when the grid
                    ' has no rows or columns.
                    If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
                        Select Case cellTypeA
                            Case CellKind.Row
                                ' Passes row1 = row2 = row, which makes the area product in the
                                ' range Delete equal to 0. Unless Count * DeleteRatio is negative,
                                ' that routes to the key-scan branch rather than visiting every
                                ' column.
                                Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
                            Case CellKind.Column
                                Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
                        End Select
                    End If
                Case CellKind.Cell
                    Dim KeyA As Int64 = CkgKsFunc.KeyInt64(row, col, cellTypeA)
                    ' An existing entry is overwritten and a new one is added; the dictionary
                    ' keeps at most one array per key.
                    DictionaryA(KeyA) = newValue
                    '再描画
                    CKG.DicGrid.EditBitFLG(KeyA, cellTypeA, BitFlgA)
                Case CellKind.DefaultCell
                    ' Replaces the fallback used by every GetValue miss. Nothing is reported to
                    ' DicGrid for this kind.
                    TemplateVal = newValue
            End Select
        End Sub

        '-----------------------------------------------------------------------
        '★	DelByDicIndex
        '
        '	機能			:	削除キーを渡し、削除する
        '	返り値			:	なし
        '	機能説明		:	key
        '					
        '	備考			:	
        '
        '	Rev.00			:	2007/05/10	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Sub DelByDicIndex(ByVal key As Int64)
            ' Keys at or above the constant live in DictionaryRC, all others in DictionaryA.
            ' Unlike the private Delete, this does not report the removal to DicGrid. Removing an
            ' absent key is a no-op.
            If 1000000000000000000 <= key Then
                DictionaryRC.Remove(key)
            Else
                DictionaryA.Remove(key)
            End If
        End Sub
        ''' <summary>
        ''' Shared removal step for the public Delete overloads. It picks the dictionary by the same
        ''' key threshold as DelByDicIndex, then reports the key to DicGrid with this instance's
        ''' mask even when nothing was stored under it.
        ''' </summary>
        Private Sub Delete(ByVal key As Int64, ByVal cellTypeA As CellKind)
            If 1000000000000000000 <= key Then
                DictionaryRC.Remove(key)
            Else
                DictionaryA.Remove(key)
            End If
            CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
        End Sub

        '-----------------------------------------------------------------------
        '★	Delete
        '
        '	機能			:	削除
        '	返り値			:	なし
        '	機能説明		:	row,col,cellTypeA
        '						(Row,-1,Row)
        '						(-1,Col,column)
        '						(row,col,cell)
        '						(-1,-1,DefaultCell)
        '	備考			:	
        '
        '	Rev.00			:	2007/05/10	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Sub Delete(ByVal row As Integer, ByVal col As Integer, ByVal cellTypeA As CellKind)
            ' The key is built from the (row,-1), (-1,col) or (row,col) convention listed above,
            ' so callers must pass -1 for the unused index.
            Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
        End Sub

        '-----------------------------------------------------------------------
        '★	Delete
        '
        '	機能			:	範囲削除
        '	返り値			:	なし
        '	機能説明		:	row1,col1,row2,col2,cellTypeA
        '						(Row1,Col1,Row2,Col2,Row)
        '						(Row1,Col1,Row2,Col2,column)
        '						(Row1,Col1,Row2,Col2,cell)
        '	備考			:	
        '
        '	Rev.00			:	2007/05/10	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Sub Delete(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal cellTypeA As CellKind)

            Dim Row As Integer
            Dim Col As Integer
            Dim DelRowLast As Integer
            Dim DelColLast As Integer
            Dim KeyA() As Int64 = {}

            ' Forcing the unused index to -1 makes the loops below visit exactly the keys Edit
            ' stores for rows (col -1) or columns (row -1).
            Select Case cellTypeA
                Case CellKind.Column
                    '列削除の時はCol引数
                    row1 = -1
                    row2 = -1
                Case CellKind.Row
                    col1 = -1
                    col2 = -1
                Case CellKind.DefaultCell
                    ' The DefaultCell case returns straight after this call and never reaches the
                    ' range logic below.
                    Delete(Row, Col, cellTypeA)
                    Exit Sub
            End Select

            '削除地域が多い時は消去対象を作る（Ratio<3の時は逐次削除）
            If cellTypeA <> CellKind.Cell OrElse DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
                ' The loops are inclusive at both ends, so a range from 0 to Cols visits Cols + 1
                ' columns.
                For Row = row1 To row2
                    For Col = col1 To col2
                        Delete(Row, Col, cellTypeA)
                    Next Col
                Next Row
            Else
                '削除地域が少ないときは、なるべくセッティングする
                ReDim KeyA(DictionaryA.Count)
                ' The keys are copied out before any removal because removing from a Dictionary
                ' while enumerating its Keys collection throws.
                DictionaryA.Keys.CopyTo(KeyA, 0)

                For Row = 0 To KeyA.GetUpperBound(0)
                    ' The kind passed on to the private Delete is always Cell here, since only the
                    ' Cell kind reaches this branch.
                    If CkgKsFunc.IsInKeyInt64(KeyA(Row), row1, col1, row2, col2, cellTypeA, -1, -1) Then
                        Delete(KeyA(Row), cellTypeA)
                    End If
                Next
            End If

        End Sub


        '-----------------------------------------------------------------------
        '★	Clear
        '
        '	機能			:	クリア
        '	返り値			:	なし
        '	機能説明		:	
        '	備考			:	
        '
        '	Rev.00			:	2007/05/10	新規作成
        '
        '-----------------------------------------------------------------------
        Private Sub Clear()
            ' Empties only the cell dictionary. Row and column entries and the template are kept,
            ' and DicGrid is not notified.
            DictionaryA.Clear()
        End Sub


        '-----------------------------------------------------------------------
        '★	Add
        '
        '	機能			:	追加
        '	返り値			:	なし
        '	機能説明		:	Col　引数
        '							row,NotUse,Row
        '							,NotUse,column
        '	備考			:	
        '
        '	Rev.00			:	2007/05/10	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Sub Add(ByVal firstIndex As Integer, ByVal counts As Integer, ByVal cellTypeA As CellKind)
            Dim row As Integer
            Dim col As Integer
            Dim Value() As Single = Nothing
            Dim ValueRC As RCValue = Nothing
            Dim BaseKey As Int64
            Dim ChangeKey As Int64
            Dim ValueKey() As Int64
            Dim FromRow As Integer
            Dim FromCol As Integer

            ' Only Row and Column insertion are handled; any other kind reaches Case Else and
            ' throws.
            Select Case cellTypeA
                Case CellKind.Row
                    ' Chooses between two shifting strategies. The dense one walks every grid
                    ' coordinate from the insertion point onward. The sparse one moves only the
                    ' stored keys. Dense is used when the cell count exceeds the number of grid
                    ' cells at or after firstIndex, minus one.
                    If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
                        ' Walks bottom-up so each source row is read before it is overwritten.
                        ' Example: Rows 10, firstIndex 2, counts 3 copies rows 6..2 into rows
                        ' 9..5, then the loop below clears rows 2..4.
                        For row = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
                            ChangeKey = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Row)
                            BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                            ' Copying an absence as a Remove keeps the destination empty, so stale
                            ' entries below the insertion point do not survive the shift.
                            If DictionaryRC.TryGetValue(ChangeKey, ValueRC) Then
                                DictionaryRC(BaseKey) = ValueRC
                            Else
                                DictionaryRC.Remove(BaseKey)
                            End If

                            For col = 0 To CKG.DicGrid.Cols - 1
                                ChangeKey = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Cell)
                                BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                If DictionaryA.TryGetValue(ChangeKey, Value) Then
                                    DictionaryA(BaseKey) = Value
                                Else
                                    DictionaryA.Remove(BaseKey)
                                End If
                            Next
                        Next
                        ' The inserted rows start empty of row and cell entries, so GetValue falls
                        ' back to column entries or the template there.
                        For row = firstIndex To firstIndex + counts - 1
                            BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                            DictionaryRC.Remove(BaseKey)

                            For col = 0 To CKG.DicGrid.Cols - 1
                                BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                DictionaryA.Remove(BaseKey)
                            Next
                        Next
                    Else
                        'A）テーブルの中で該当項目移動
                        If DictionaryA.Count > 0 Then
                            '行、列は昇順
                            '-9,223,372,036,854,775,808～9,223,372,036,854,775,807
                            ReDim ValueKey(DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(ValueKey, 0)
                            ' Sorting lets the loop run from the highest key downward. If key
                            ' order rises with row as the note above says, every entry already
                            ' sitting at a destination has been moved away before anything lands
                            ' on it.
                            Array.Sort(ValueKey)
                            For Col = ValueKey.GetUpperBound(0) To 0 Step -1
                                CkgKsFunc.FromKeyInt64(ValueKey(Col), FromRow, FromCol)
                                ' Entries before firstIndex keep their keys. Entries at or after
                                ' it move down by counts rows, keeping their column.
                                If FirstIndex <= FromRow Then
                                    DictionaryA(CkgKsFunc.KeyInt64(FromRow + counts, FromCol, CellKind.Cell)) = DictionaryA(ValueKey(Col))
                                    DictionaryA.Remove(ValueKey(Col))
                                End If
                            Next
                        End If
                        '行総括移動
                        If DictionaryRC.Count > 0 Then
                            '行、列は昇順
                            ReDim ValueKey(DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(ValueKey, 0)
                            Array.Sort(ValueKey)
                            For row = ValueKey.GetUpperBound(0) To 0 Step -1
                                ' Only row-kind entries move; column entries in DictionaryRC keep
                                ' their keys because a row insertion does not change column
                                ' indices.
                                If CkgKsFunc.FromKeyInt64(ValueKey(row), FromRow, FromCol) = CellKind.Row Then
                                    If FirstIndex <= fromRow Then
                                        DictionaryRC(CkgKsFunc.KeyInt64(fromRow + counts, fromCol, CellKind.Row)) = DictionaryRC(ValueKey(row))
                                        DictionaryRC.Remove(ValueKey(row))
                                    End If
                                End If
                            Next
                        End If
                    End If
                Case CellKind.Column
                    ' Column counterpart of the row case: it uses the same dense-or-sparse choice
                    ' with rows and columns swapped and shifts entries right by counts columns.
                    If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                        ' Walks right-to-left so each source column is read before it is
                        ' overwritten, mirroring the bottom-up row walk.
                        For col = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
                            ChangeKey = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Column)
                            BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                            If DictionaryRC.TryGetValue(ChangeKey, ValueRC) Then
                                DictionaryRC(BaseKey) = ValueRC
                            Else
                                DictionaryRC.Remove(BaseKey)
                            End If

                            For row = 0 To CKG.DicGrid.Rows - 1
                                ChangeKey = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Cell)
                                BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                If DictionaryA.TryGetValue(ChangeKey, Value) Then
                                    DictionaryA(BaseKey) = Value
                                Else
                                    DictionaryA.Remove(BaseKey)
                                End If
                            Next
                        Next
                        For col = firstIndex To firstIndex + counts - 1
                            BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                            DictionaryRC.Remove(BaseKey)

                            For row = 0 To CKG.DicGrid.Rows - 1
                                BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                DictionaryA.Remove(BaseKey)
                            Next
                        Next
                    Else
                        'A）テーブルの中で該当項目移動
                        If DictionaryA.Count > 0 Then
                            '行、列は昇順
                            '-9,223,372,036,854,775,808～9,223,372,036,854,775,807
                            ReDim ValueKey(DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(ValueKey, 0)
                            Array.Sort(ValueKey)
                            ' Descending key order matters for the same reason as the row shift:
                            ' destinations are vacated before entries are written to them.
                            For row = ValueKey.GetUpperBound(0) To 0 Step -1
                                CkgKsFunc.FromKeyInt64(ValueKey(row), FromRow, FromCol)
                                If FirstIndex <= fromCol Then
                                    DictionaryA(CkgKsFunc.KeyInt64(fromRow, fromCol + counts, CellKind.Cell)) = DictionaryA(ValueKey(row))
                                    DictionaryA.Remove(ValueKey(row))
                                End If
                            Next
                        End If
                        '列総括移動
                        If DictionaryRC.Count > 0 Then
                            '行、列は昇順
                            ReDim ValueKey(DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(ValueKey, 0)
                            Array.Sort(ValueKey)
                            For row = ValueKey.GetUpperBound(0) To 0 Step -1
                                ' Only column-kind entries shift; row entries keep their keys.
                                If CkgKsFunc.FromKeyInt64(ValueKey(row), FromRow, FromCol) = CellKind.Column Then
                                    If FirstIndex <= FromCol Then
                                        DictionaryRC(CkgKsFunc.KeyInt64(fromRow, fromCol + counts, CellKind.Column)) = DictionaryRC(ValueKey(row))
                                        DictionaryRC.Remove(ValueKey(row))
                                    End If
                                End If
                            Next
                        End If
                    End If
                Case Else
                    ' The message text is looked up in CKG.ResMan under "Err029".
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
            End Select
        End Sub

        '-----------------------------------------------------------------------
        '★	Remove
        '
        '	機能			:	削除
        '	返り値			:	なし
        '	機能説明		:	
        '					row,NotUse,Row
        '					NotUse,column
        '	備考			:	
        '
        '	Rev.00			:	2007/05/10	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Sub Remove(ByVal firstIndex As Integer, ByVal lastIndex As Integer, ByVal cellTypeA As CellKind)
            Dim row As Integer
            Dim col As Integer
            Dim Value() As Single = Nothing
            Dim ValueRC As RCValue = Nothing
            Dim BaseKey As Int64
            Dim ChangeKey As Int64
            Dim ValueKey() As Int64
            Dim fromRow As Integer
            Dim fromCol As Integer

            ' Removes rows or columns firstIndex..lastIndex inclusive and moves later entries back
            ' by n = lastIndex - firstIndex + 1. Any other kind throws.
            Select Case cellTypeA
                Case CellKind.Row
                    ' Same dense-or-sparse choice as Add, measured from the first row after the
                    ' removed block.
                    If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then
                        ' Walks top-down so each destination row is written before it is itself
                        ' read as a source. Example: firstIndex 2, lastIndex 3 gives n = 2, so row
                        ' 4 moves to 2 and row 5 moves to 3.
                        For row = lastIndex + 1 To CKG.DicGrid.Rows - 1
                            BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
                            ChangeKey = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)
                            ' A missing source becomes a Remove at the destination, so removed
                            ' rows do not keep their old entries when nothing replaces them.
                            If DictionaryRC.TryGetValue(BaseKey, ValueRC) Then
                                DictionaryRC(ChangeKey) = ValueRC
                            Else
                                DictionaryRC.Remove(ChangeKey)
                            End If

                            For col = 0 To CKG.DicGrid.Cols - 1
                                BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                ChangeKey = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)
                                If DictionaryA.TryGetValue(BaseKey, Value) Then
                                    DictionaryA(ChangeKey) = Value
                                Else
                                    DictionaryA.Remove(ChangeKey)
                                End If
                            Next
                        Next
                    Else
                        'テーブルの中で該当項目移動
                        If DictionaryA.Count > 0 Then
                            '行、列は昇順
                            '-9,223,372,036,854,775,808～9,223,372,036,854,775,807
                            ReDim ValueKey(DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(ValueKey, 0)
                            Array.Sort(ValueKey)
                            ' Ascending order means each destination, n rows lower, has already
                            ' been processed (removed or moved) before an entry is written into
                            ' it, provided key order rises with row.
                            For row = 0 To ValueKey.GetUpperBound(0)
                                CkgKsFunc.FromKeyInt64(ValueKey(row), FromRow, FromCol)
                                ' Entries inside the removed block are dropped. Entries after it
                                ' move up by n. Entries before firstIndex are untouched.
                                If FirstIndex <= fromRow And fromRow <= lastIndex Then
                                    DictionaryA.Remove(ValueKey(row))
                                ElseIf lastIndex < fromRow Then
                                    DictionaryA(CkgKsFunc.KeyInt64(fromRow - (lastIndex - firstIndex + 1), fromCol, CellKind.Cell)) = DictionaryA(ValueKey(row))
                                    DictionaryA.Remove(ValueKey(row))
                                End If
                            Next
                        End If
                        '行総括移動
                        If DictionaryRC.Count > 0 Then
                            '行、列は昇順
                            '-9,223,372,036,854,775,808～9,223,372,036,854,775,807
                            ReDim ValueKey(DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(ValueKey, 0)
                            Array.Sort(ValueKey)
                            ' Only row-kind entries are dropped or moved; column entries in
                            ' DictionaryRC keep their keys.
                            For row = 0 To ValueKey.GetUpperBound(0)
                                If CkgKsFunc.FromKeyInt64(ValueKey(row), FromRow, FromCol) = CellKind.Row Then
                                    If FirstIndex <= fromRow And fromRow <= lastIndex Then
                                        DictionaryRC.Remove(ValueKey(row))
                                    ElseIf lastIndex < fromRow Then
                                        DictionaryRC(CkgKsFunc.KeyInt64(fromRow - (lastIndex - firstIndex + 1), fromCol, CellKind.Row)) = DictionaryRC(ValueKey(row))
                                        DictionaryRC.Remove(ValueKey(row))
                                    End If
                                End If
                            Next
                        End If
                    End If
                ' Column counterpart of the row removal: entries in columns firstIndex..lastIndex
                ' are dropped and later columns move left by n.
                Case CellKind.Column
                    If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
                        ' Left-to-right walk mirrors the top-down row walk, so a destination
                        ' column is filled before it is read as a source.
                        For col = lastIndex + 1 To CKG.DicGrid.Cols - 1
                            BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
                            ChangeKey = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)
                            If DictionaryRC.TryGetValue(BaseKey, ValueRC) Then
                                DictionaryRC(ChangeKey) = ValueRC
                            Else
                                DictionaryRC.Remove(ChangeKey)
                            End If

                            For row = 0 To CKG.DicGrid.Rows - 1
                                BaseKey = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
                                ChangeKey = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)
                                If DictionaryA.TryGetValue(BaseKey, Value) Then
                                    DictionaryA(ChangeKey) = Value
                                Else
                                    DictionaryA.Remove(ChangeKey)
                                End If
                            Next
                        Next
                    Else
                        'A）テーブルの中で該当項目移動
                        If DictionaryA.Count > 0 Then
                            '行、列は昇順
                            '-9,223,372,036,854,775,808～9,223,372,036,854,775,807
                            ReDim ValueKey(DictionaryA.Count - 1)
                            DictionaryA.Keys.CopyTo(ValueKey, 0)
                            Array.Sort(ValueKey)
                            ' Ascending key order lets each left-moving entry land on a key that
                            ' has already been cleared or moved.
                            For row = 0 To ValueKey.GetUpperBound(0)
                                CkgKsFunc.FromKeyInt64(ValueKey(row), FromRow, FromCol)
                                If FirstIndex <= fromCol And fromCol <= lastIndex Then
                                    DictionaryA.Remove(ValueKey(row))
                                ElseIf lastIndex < fromCol Then
                                    DictionaryA(CkgKsFunc.KeyInt64(fromRow, fromCol - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(ValueKey(row))
                                    DictionaryA.Remove(ValueKey(row))
                                End If
                            Next
                        End If
                        '列総括移動
                        If DictionaryRC.Count > 0 Then
                            '行、列は昇順
                            '-9,223,372,036,854,775,808～9,223,372,036,854,775,807
                            ReDim ValueKey(DictionaryRC.Count - 1)
                            DictionaryRC.Keys.CopyTo(ValueKey, 0)
                            Array.Sort(ValueKey)
                            For row = 0 To ValueKey.GetUpperBound(0)
                                ' Only column-kind entries are affected; row entries keep their
                                ' keys.
                                If CkgKsFunc.FromKeyInt64(ValueKey(row), FromRow, FromCol) = CellKind.Column Then
                                    If FirstIndex <= fromCol And fromCol <= lastIndex Then
                                        DictionaryRC.Remove(ValueKey(row))
                                    ElseIf lastIndex < fromCol Then
                                        DictionaryRC(CkgKsFunc.KeyInt64(fromRow, fromCol - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(ValueKey(row))
                                        DictionaryRC.Remove(ValueKey(row))
                                    End If
                                End If
                            Next
                        End If
                    End If
                ' Same message and exception type as the insertion path.
                Case Else
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
            End Select
        End Sub

        '-----------------------------------------------------------------------
        '★	New
        '
        '	機能			:	コンストラクター
        '	返り値			:	なし
        '	機能説明		:	
        '	備考			:	
        '
        '	Rev.00			:	2007/05/10	新規作成
        '
        '-----------------------------------------------------------------------
        Friend Sub New(ByVal RaltaLiaA As RaltaLia, ByVal bitFlg As Integer, Optional ByVal framePosition As FramePosition = FramePosition.NotFrame)
            ' Kept for access to the shared grid state and settings used by every editing method.
            CKG = RaltaLiaA
            ' The key builder and decoder used for every dictionary key in this class.
            CkgKsFunc = RaltaLiaA.KsFunction
            ' Converts a bit index to a single-bit mask, e.g. 0 gives 1 and 5 gives 32. The power
            ' is computed as a Double, and CLng throws OverflowException for index 63 or above.
            BitFlgA = CLng(2 ^ bitFlg)
            FramePosA = framePosition
        End Sub

    End Class
End Namespace
