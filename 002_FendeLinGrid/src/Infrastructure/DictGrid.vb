' Keeps a grid's dimensions, frozen header rows and columns, scroll position and frame settings,
' and tracks which cells, rows and columns carry any stored attributes. Two dictionaries map an
' Int64 position key, built by the KsFunction helper, to a bit mask naming the attribute
' dictionaries on the owning RaltaLia that hold an entry for that key. EditBitFLG and DeleteBitFLG
' keep the masks up to date as attributes are set and cleared. When Rows or Cols shrinks,
' DeleteRows and DeleteCols use the masks to purge every attribute of the cut-off positions
' through Delete. Add and Remove re-key the masks when rows or columns are inserted or removed in
' the middle.
Option Explicit On
Imports FendeLin.Grid.Infrastructure

Namespace Infrastructure
Public Class DictGrid

    ''' <summary>
    ''' Owning grid object, set once in the constructor; its attribute dictionaries, scroll bars,
    ''' drawing, focus and sorting state are read and changed by almost every member here.
    ''' </summary>
    Private ReadOnly CKG As RaltaLia
    ''' <summary>
    ''' Position-key helper taken from the owning grid; it packs (row, column, kind) into the Int64
    ''' keys used by both mask dictionaries and unpacks them again.
    ''' </summary>
    Private ReadOnly CkgKsFunc As KsFunction

    ''' <summary>
    ''' Friend field so other classes in the assembly can read the frame appearance without going
    ''' through the Appearance property.
    ''' </summary>
    Friend AppearanceA As GridFrameAppearance

    ''' <summary>
    ''' Taken from the drawing object's frame style on each read, so the value follows the last
    ''' layout pass rather than being cached here.
    ''' </summary>
    Public ReadOnly Property AreaRect() As Rectangle
        Get
            Return CKG.DrawingA.DAT_GridFlameStyle.AreaRect
        End Get
    End Property

    ''' <summary>
    ''' Same source as AreaRect, but returns the drawing object's second rectangle, which this
    ''' property exposes as the area without scroll bars.
    ''' </summary>
    Public ReadOnly Property AreaRectWithOutScrollBar() As Rectangle
        Get
            Return CKG.DrawingA.DAT_GridFlameStyle.AreaRect2
        End Get
    End Property

    ''' <summary>
    ''' When True, setting FixedRows or FixedCols also paints the frozen band's back color and
    ''' gradient; when False, the frozen cells keep whatever colors they already had.
    ''' </summary>
    Private FixedLineBackColorAutoSetA As Boolean = True

    Public Property FixedLineBackColorAutoSet() As Boolean
        Get
            Return FixedLineBackColorAutoSetA
        End Get
        Set(ByVal Value As Boolean)
            FixedLineBackColorAutoSetA = Value
        End Set
    End Property
    Public Property BackColor() As System.Drawing.Color
        Get
            Return CKG.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            CKG.BackColor = value
        End Set
    End Property
    Friend WallPaperMethodA As WallPaperPositions
    Public Property WallPaperPosition() As WallPaperPositions
        Get
            Return WallPaperMethodA
        End Get
        Set(ByVal Value As WallPaperPositions)
            WallPaperMethodA = Value
        End Set
    End Property
    Friend WallPaperA As Image = Nothing
    Public Property WallPaper() As Image
        Get
            Return WallPaperA
        End Get
        Set(ByVal value As Image)
            WallPaperA = value
        End Set
    End Property

    ''' <summary>
    ''' Friend fields back the scroll-bar switches so drawing and key-handling code elsewhere can
    ''' read them directly.
    ''' </summary>
    Friend EnabledVScroll As Boolean
    Public Property VScrollBarEnabled() As Boolean  'VScroll無し -> Top行番号=FixedRowのときもHome,UpArrowとかで前行が選択可能になる->スクロールされない
        Get
            Return EnabledVScroll
        End Get
        Set(ByVal value As Boolean)
            EnabledVScroll = value
        End Set
    End Property
    Friend EnabledHScroll As Boolean
    Public Property HScrollBarEnabled() As Boolean
        Get
            Return EnabledHScroll
        End Get
        Set(ByVal value As Boolean)
            EnabledHScroll = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the size of the owning grid's scroll-bar controls directly, so nothing is
    ''' stored in this class.
    ''' </summary>
    Public Property HScrollBarHeight() As Integer
        Get
            Return CKG.HScrollBar1.Height
        End Get
        Set(ByVal value As Integer)
            CKG.HScrollBar1.Height = value
        End Set
    End Property
    Public Property VScrollBarWidth() As Integer
        Get
            Return CKG.VScrollBar1.Width
        End Get
        Set(ByVal value As Integer)
            CKG.VScrollBar1.Width = value
        End Set
    End Property

    ''' <summary>
    ''' Number of frozen header rows. The setter keeps it between 0 and Rows and keeps TopRow at or
    ''' below the first scrollable row.
    ''' </summary>
    Private FixedRowsA As Integer = 0
    Public Property FixedRows() As Integer
        Get
            Return FixedRowsA
        End Get
        Set(ByVal Value As Integer)
            ' Rejects counts outside 0..Rows. With Rows = 0, any positive value fails here, so the
            ' merge check below is only reached with rows that exist.
            If Value > Rows Or Value < 0 Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err003"))
            End If
            ' With no columns there are no cells whose merges could cross the new boundary, so the
            ' scan is skipped.
            If ColsA > 0 Then   'Rowsの時点で0行ならFixedRowもエラー
                Dim Cou1, Cou2 As Integer
                Dim MergeInfo As MergeInfo
                ' A merged cell that starts inside the frozen band may not reach past it. Example:
                ' Value = 2 and a merge at R1C0 with MergeDown = 1 gives 1 + 1 = 2 >= 2, which
                ' throws and names "R1C0" in the message.
                For Cou1 = 0 To Value - 1            'Merge確認
                    For Cou2 = 0 To ColsA - 1
                        MergeInfo = CKG.DicMerge.GetValue(Cou1, Cou2)
                        If MergeInfo.IsMerge And Cou1 + MergeInfo.MergeDown >= Value Then
                            Throw New ArgumentException(CKG.ResMan.GetString("Err004") & " R" & Cou1.ToString & "C" & Cou2.ToString)
                        End If
                    Next
                Next
            End If
            ' The new count is stored only after validation, so a rejected value leaves the
            ' previous count and colors untouched.
            FixedRowsA = Value
            If FixedRowsA > 0 AndAlso FixedLineBackColorAutoSetA Then
                ' The whole frozen band gets a fixed back color. Its last row gets a bottom
                ' gradient to mark the edge against the scrolling area.
                CKG.Row(0, FixedRowsA - 1).BackColor = Color.FromArgb(247, 248, 250)  '{247,248,250}
                CKG.Row(FixedRowsA - 1).BackColorGradient = BackColorGradient.Bottom
                ' Cells in the corner where frozen rows and frozen columns meet lose their
                ' gradient. FixedCols does the same, so the corner ends up flat whichever setter
                ' runs last.
                If FixedColsA > 0 Then
                    CKG.Cell(0, 0, FixedRowsA - 1, FixedColsA - 1).BackColorGradient = BackColorGradient.None
                End If
            End If
            ' Focus is dropped because the focused cell may now lie inside the frozen band.
            CKG.FocusingA.SetNoFocus()
            ' Routes through the TopRow setter, so the first scrollable row also gets the
            ' visibility search and the change event.
            If TopRow < FixedRowsA Then
                TopRow = FixedRowsA
            End If
            CKG.Sorting.LastSortClear()             'スクロール等と連動していないためカラムヘッダペイントの更新
            ' Flags the vertical scroll data as stale so the drawing code rebuilds it on its next
            ' use.
            CKG.DrawingA.ScrollIndexA.UpdatedVScrollData = True
        End Set
    End Property

    ''' <summary>
    ''' Number of frozen columns; the mirror of FixedRows, with MergeRight, column colors and
    ''' LeftCol in place of rows.
    ''' </summary>
    Private FixedColsA As Integer = 0
    Public Property FixedCols() As Integer
        Get
            Return FixedColsA
        End Get
        Set(ByVal Value As Integer)
            If Value > Cols Or Value < 0 Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err005"))
            End If
            ' With no rows there are no cells to inspect, so the merge scan is skipped.
            If RowsA > 0 Then   'Colsの時点で0列ならFixedColもエラー
                Dim Cou1, Cou2 As Integer
                Dim MergeInfo As MergeInfo
                For Cou2 = 0 To Value - 1            'Merge確認
                    For Cou1 = 0 To RowsA - 1
                        MergeInfo = CKG.DicMerge.GetValue(Cou1, Cou2)
                        ' Example: Value = 3 and a merge at R4C1 with MergeRight = 2 gives 1 + 2 =
                        ' 3 >= 3, so the call throws and names "R4C1".
                        If MergeInfo.IsMerge And Cou2 + MergeInfo.MergeRight >= Value Then
                            Throw New ArgumentException(CKG.ResMan.GetString("Err006") & " R" & Cou1.ToString & "C" & Cou2.ToString)
                        End If
                    Next
                Next
            End If
            FixedColsA = Value
            ' Frozen columns get their own fixed color, plus a right-edge gradient on the last
            ' frozen column.
            If FixedColsA > 0 AndAlso FixedLineBackColorAutoSetA Then
                CKG.Col(0, FixedColsA - 1).BackColor = Color.FromArgb(245, 249, 253)  '{245,249,253}
                CKG.Col(FixedColsA - 1).BackColorGradient = BackColorGradient.Right
                If FixedRowsA > 0 Then
                    CKG.Cell(0, 0, FixedRowsA - 1, FixedColsA - 1).BackColorGradient = BackColorGradient.None
                End If
            End If
            CKG.FocusingA.SetNoFocus()
            ' Pushes the first scrollable column past the frozen band through the LeftCol setter.
            If LeftCol < FixedColsA Then
                LeftCol = FixedColsA
            End If
            CKG.Sorting.LastSortClear()             'スクロール等と連動していないためカラムヘッダペイントの更新
            CKG.DrawingA.ScrollIndexA.UpdatedHScrollData = True
        End Set
    End Property

    ''' <summary>
    ''' Index of the first scrollable row shown. The setter clamps the request, skips hidden rows,
    ''' and fires OnTopRowLeftColChange only when the stored index actually changes.
    ''' </summary>
    Private TopRowA As Integer = 0
    Public Property TopRow() As Integer
        Get
            Return TopRowA
        End Get
        Set(ByVal Value As Integer)
            '来た方向で探す
            Dim CEA As New CellEventArgs
            ' The event arguments carry the old and new positions. The column part is set to
            ' LeftColA on both sides, so only the row can differ.
            CEA.LastRowA = TopRowA
            CEA.LastColA = LeftColA
            CEA.NewColA = LeftColA
            ' Past-the-end request: clamp to the last row, but not above the frozen band, and
            ' search backwards for a visible row. Example: RowsA = 10 and Value = 15 clamp to 9;
            ' if row 9 is hidden, the previous visible row is tried.
            If Value >= RowsA Then       '選択行より前の可視行を返す
                Value = RowsA - 1
                If Value < FixedRowsA Then Value = FixedRowsA
                ' The -1 column with CellKind.Row addresses the row-level entry, not a cell.
                If CKG.DicVisible.GetValue(Value, -1, CellKind.Row) Then    'セルの可視行ならそのまま
                    TopRowA = Value
                Else
                    ' If the row found by the backward search is not visible either, TopRowA keeps
                    ' its old value and no event fires.
                    Value = CkgKsFunc.PreviewVisibleRow(Value)
                    If CKG.DicVisible.GetValue(Value, -1, CellKind.Row) Then
                        TopRowA = Value
                    Else
                        'False:固定行を入れたい場合
                    End If
                End If
                CEA.NewRowA = TopRowA
                If CEA.NewRow <> CEA.LastRow Then CKG.OnTopRowLeftColChange(Me, CEA)
            Else
                ' In-range request: a value inside the frozen band is raised to FixedRowsA, then
                ' the search runs forward from there to the next visible row.
                If Value < FixedRowsA Then Value = FixedRowsA
                If CKG.DicVisible.GetValue(Value, -1, CellKind.Row) Then    'セルの可視行ならそのまま
                    TopRowA = Value
                Else
                    ' As in the backward case, an unsuccessful forward search leaves TopRowA
                    ' unchanged.
                    Value = CkgKsFunc.NextVisibleRow(Value)
                    If CKG.DicVisible.GetValue(Value, -1, CellKind.Row) Then
                        TopRowA = Value
                    Else
                        'False:固定行を入れたい場合
                    End If
                End If
                CEA.NewRowA = TopRowA
                If CEA.NewRow <> CEA.LastRow Then CKG.OnTopRowLeftColChange(Me, CEA)
            End If
        End Set
    End Property


    Private LeftColA As Integer = 0

    ''' <summary>
    ''' First scrollable column shown. It is clamped and searched exactly like TopRow, but uses
    ''' column-level visibility entries with a -1 row and keeps the row part of the event constant.
    ''' </summary>
    Public Property LeftCol() As Integer
        Get
            Return LeftColA
        End Get
        Set(ByVal Value As Integer)
            '来た方向で探す
            Dim CEA As New CellEventArgs
            CEA.LastRowA = TopRowA
            CEA.LastColA = LeftColA
            CEA.NewRowA = TopRowA
            ' Past-the-end request: clamp to the last column, at least FixedColsA, then search
            ' backwards for a visible column.
            If Value >= ColsA Then       '選択行より前の可視行を返す
                Value = ColsA - 1
                If Value < FixedColsA Then Value = FixedColsA
                If CKG.DicVisible.GetValue(-1, Value, CellKind.Column) Then    'セルの可視行ならそのまま
                    LeftColA = Value
                Else
                    Value = CkgKsFunc.PreviewVisibleCol(Value)
                    If CKG.DicVisible.GetValue(-1, Value, CellKind.Column) Then
                        LeftColA = Value
                    Else
                        'False:固定行を入れたい場合
                    End If
                End If
                CEA.NewColA = LeftColA
                If CEA.NewCol <> CEA.LastCol Then CKG.OnTopRowLeftColChange(Me, CEA)
            Else
                ' In-range request: lift the value out of the frozen band, then search forward for
                ' a visible column.
                If Value < FixedColsA Then Value = FixedColsA
                If CKG.DicVisible.GetValue(-1, Value, CellKind.Column) Then    'セルの可視行ならそのまま
                    LeftColA = Value
                Else
                    Value = CkgKsFunc.NextVisibleCol(Value)
                    If CKG.DicVisible.GetValue(-1, Value, CellKind.Column) Then
                        LeftColA = Value
                    End If
                End If
                CEA.NewColA = LeftColA
                If CEA.NewCol <> CEA.LastCol Then CKG.OnTopRowLeftColChange(Me, CEA)

            End If
        End Set
    End Property

    ''' <summary>
    ''' Total row count, starting at 3. Shrinking it purges all stored attributes and values of the
    ''' removed rows.
    ''' </summary>
    Private RowsA As Integer = 3
    Public Property Rows() As Integer
        Get
            Return RowsA
        End Get
        Set(ByVal Value As Integer)
            ' Counts outside 0 to 1,000,000,000 are rejected before any state changes.
            If Value > 1000000000 Or Value < 0 Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err001"))
            End If
            ' The old count is kept so DeleteRows knows which rows were cut off; DeleteRows does
            ' nothing when the count grows or stays the same.
            Dim OldRows As Integer = RowsA
            CKG.FocusingA.SetNoFocus()
            RowsA = Value
            DeleteRows(RowsA, OldRows)
            ' These clamps run after RowsA is updated, so the FixedRows and TopRow setters
            ' validate against the new size. FixedRows re-runs its merge check and its coloring.
            If FixedRows > RowsA Then FixedRows = RowsA
            If TopRow > RowsA - 1 Then TopRow = RowsA - 1
            ' Drawing data is rebuilt only on shrink, after the purge, so it no longer refers to
            ' deleted rows.
            If OldRows > RowsA Then CKG.DrawingA.MakeData()
            CKG.Sorting.LastSortClear()
            CKG.DrawingA.ScrollIndexA.UpdatedVScrollData = True
        End Set
    End Property

    ''' <summary>
    ''' Total column count; the mirror of Rows, using DeleteCols, FixedCols, LeftCol and the
    ''' horizontal scroll data.
    ''' </summary>
    Private ColsA As Integer = 3
    Public Property Cols() As Integer
        Get
            Return ColsA
        End Get
        Set(ByVal Value As Integer)
            If Value > 1000000000 Or Value < 0 Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err002"))
            End If
            Dim OldCols As Integer = ColsA
            CKG.FocusingA.SetNoFocus()
            ColsA = Value
            DeleteCols(ColsA, OldCols)
            If FixedCols > ColsA Then FixedCols = ColsA
            If LeftCol > ColsA - 1 Then LeftCol = ColsA - 1
            If OldCols > ColsA Then CKG.DrawingA.MakeData()
            CKG.Sorting.LastSortClear()
            CKG.DrawingA.ScrollIndexA.UpdatedHScrollData = True
        End Set
    End Property

    ''' <summary>
    ''' Cell-level masks: key from KeyInt64(row, col, CellKind.Cell), value is the OR of the BitFlg
    ''' of each attribute dictionary holding an entry for that cell.
    ''' </summary>
    Private DictionaryA As New Dictionary(Of Long, Long)        'キー .., 辞書のBit
    ''' <summary>
    ''' Row- and column-level masks, keyed with -1 in the unused coordinate and CellKind.Row or
    ''' CellKind.Column. They are kept apart from cell masks so a whole row or column can be found
    ''' without scanning cells.
    ''' </summary>
    Private DictionaryRC As New Dictionary(Of Long, Long)       'キー .., 辞書のBit

    ''' <summary>
    ''' Purges rows newRowCounts..lastRowCounts-1 across all columns: cell masks, then row masks,
    ''' each via Delete, then cell values through DicValue by range, since values have no flag in
    ''' Delete.
    ''' </summary>
    Private Sub DeleteRows(ByVal newRowCounts As Integer, ByVal lastRowCounts As Integer)
        If newRowCounts < lastRowCounts Then
            Dim Cou1, Cou2 As Integer
            '一旦辞書を整理する
            Dim Key As Long
            Dim BitArray As Long
            Dim KeyA() As Long
            Try
                ' Chooses the cheaper pass. If the stored-key count scaled by DeleteRatio exceeds
                ' the number of cells cut off, each candidate key is probed; otherwise every
                ' stored key is tested against the range. Example: 500 keys and 3 rows × 10
                ' columns = 30 candidates probe when 500 × DeleteRatio > 30.
                If DictionaryA.Count * CKG.DeleteRatio > (lastRowCounts - newRowCounts) * ColsA Then
                    For Cou1 = newRowCounts To lastRowCounts - 1
                        For Cou2 = 0 To ColsA - 1
                            Key = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Cell)
                            If DictionaryA.TryGetValue(Key, BitArray) Then
                                Delete(Key, BitArray)
                                DictionaryA.Remove(Key)
                            End If
                        Next
                    Next
                Else
                    ' Keys are copied to an array first because removing from a Dictionary while
                    ' enumerating its Keys collection throws.
                    ReDim KeyA(DictionaryA.Keys.Count - 1)
                    DictionaryA.Keys.CopyTo(KeyA, 0)
                    Dim LastIndex = KeyA.GetUpperBound(0)
                    For Cou1 = 0 To LastIndex
                        If CkgKsFunc.IsInKeyInt64(KeyA(Cou1), newRowCounts, 0, lastRowCounts - 1, ColsA - 1, CellKind.Cell, -1, -1) Then
                            Delete(KeyA(Cou1), DictionaryA(KeyA(Cou1)))
                            DictionaryA.Remove(KeyA(Cou1))
                        End If
                    Next
                End If
            Catch ex As Exception
                ' On any failure in the try block, the purge falls back to a full key scan.
                ' Entries already removed are simply no longer among the copied keys, so repeating
                ' the work is harmless.
                ReDim KeyA(DictionaryA.Keys.Count - 1)
                DictionaryA.Keys.CopyTo(KeyA, 0)
                Dim LastIndex = KeyA.GetUpperBound(0)
                For Cou1 = 0 To LastIndex
                    If CkgKsFunc.IsInKeyInt64(KeyA(Cou1), newRowCounts, 0, lastRowCounts - 1, ColsA - 1, CellKind.Cell, -1, -1) Then
                        Delete(KeyA(Cou1), DictionaryA(KeyA(Cou1)))
                        DictionaryA.Remove(KeyA(Cou1))
                    End If
                Next
            End Try
            Try
                ' Same choice for row-level masks, where the number of candidates is just the
                ' number of rows removed.
                If DictionaryRC.Count * CKG.DeleteRatio > lastRowCounts - newRowCounts Then
                    For Cou1 = newRowCounts To lastRowCounts - 1
                        Key = CkgKsFunc.KeyInt64(Cou1, -1, CellKind.Row)
                        If DictionaryRC.TryGetValue(Key, BitArray) Then
                            Delete(Key, BitArray)
                            DictionaryRC.Remove(Key)
                        End If
                    Next
                Else
                    ' Full-scan form for row masks: the range is rows
                    ' newRowCounts..lastRowCounts-1 with -1 in both column bounds, matching the -1
                    ' column used in row keys.
                    ReDim KeyA(DictionaryRC.Keys.Count - 1)
                    DictionaryRC.Keys.CopyTo(KeyA, 0)
                    Dim LastIndex = KeyA.GetUpperBound(0)
                    For Cou1 = 0 To LastIndex
                        If CkgKsFunc.IsInKeyInt64(KeyA(Cou1), newRowCounts, -1, lastRowCounts - 1, -1, CellKind.Row, -1, -1) Then
                            Delete(KeyA(Cou1), DictionaryRC(KeyA(Cou1)))
                            DictionaryRC.Remove(KeyA(Cou1))
                        End If
                    Next
                End If
            Catch ex As Exception
                ReDim KeyA(DictionaryRC.Keys.Count - 1)
                DictionaryRC.Keys.CopyTo(KeyA, 0)
                Dim LastIndex = KeyA.GetUpperBound(0)
                For Cou1 = 0 To LastIndex
                    If CkgKsFunc.IsInKeyInt64(KeyA(Cou1), newRowCounts, -1, lastRowCounts - 1, -1, CellKind.Row, -1, -1) Then
                        Delete(KeyA(Cou1), DictionaryRC(KeyA(Cou1)))
                        DictionaryRC.Remove(KeyA(Cou1))
                    End If
                Next
            End Try
            'DicValue
            CKG.DicValue.Delete(newRowCounts, 0, lastRowCounts - 1, ColsA - 1)

        End If
    End Sub
    ''' <summary>
    ''' Column counterpart of DeleteRows: purges columns newColCounts..lastColCounts-1 over all
    ''' RowsA rows, then column masks, then the value block through DicValue.
    ''' </summary>
    Private Sub DeleteCols(ByVal newColCounts As Integer, ByVal lastColCounts As Integer)
        If newColCounts < lastColCounts Then
            Dim Cou1, Cou2 As Integer
            '一旦辞書を整理する
            Dim Key As Long
            Dim BitArray As Long
            Dim KeyA() As Long
            Try
                ' The candidate count is removed columns × RowsA. Example: dropping 2 of 8 columns
                ' in a 100-row grid gives 200 probes versus scanning all stored keys.
                If DictionaryA.Count * CKG.DeleteRatio > (lastColCounts - newColCounts) * RowsA Then
                    For Cou2 = newColCounts To lastColCounts - 1
                        For Cou1 = 0 To RowsA - 1
                            Key = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Cell)
                            If DictionaryA.TryGetValue(Key, BitArray) Then
                                Delete(Key, BitArray)
                                DictionaryA.Remove(Key)
                            End If
                        Next
                    Next
                Else
                    ReDim KeyA(DictionaryA.Keys.Count - 1)
                    DictionaryA.Keys.CopyTo(KeyA, 0)
                    Dim LastIndex = KeyA.GetUpperBound(0)
                    For Cou2 = 0 To LastIndex
                        If CkgKsFunc.IsInKeyInt64(KeyA(Cou2), 0, newColCounts, RowsA - 1, lastColCounts - 1, CellKind.Cell, -1, -1) Then
                            Delete(KeyA(Cou2), DictionaryA(KeyA(Cou2)))
                            DictionaryA.Remove(KeyA(Cou2))
                        End If
                    Next
                End If
            Catch ex As Exception
                ReDim KeyA(DictionaryA.Keys.Count - 1)
                DictionaryA.Keys.CopyTo(KeyA, 0)
                Dim LastIndex = KeyA.GetUpperBound(0)
                For Cou2 = 0 To LastIndex
                    If CkgKsFunc.IsInKeyInt64(KeyA(Cou2), 0, newColCounts, RowsA - 1, lastColCounts - 1, CellKind.Cell, -1, -1) Then
                        Delete(KeyA(Cou2), DictionaryA(KeyA(Cou2)))
                        DictionaryA.Remove(KeyA(Cou2))
                    End If
                Next
            End Try
            Try
                ' Column-level masks are probed one key per removed column, built with a -1 row.
                If DictionaryRC.Count * CKG.DeleteRatio > lastColCounts - newColCounts Then
                    For Cou2 = newColCounts To lastColCounts - 1
                        Key = CkgKsFunc.KeyInt64(-1, Cou2, CellKind.Column)
                        If DictionaryRC.TryGetValue(Key, BitArray) Then
                            Delete(Key, BitArray)
                            DictionaryRC.Remove(Key)
                        End If
                    Next
                Else
                    ReDim KeyA(DictionaryRC.Keys.Count - 1)
                    DictionaryRC.Keys.CopyTo(KeyA, 0)
                    Dim LastIndex = KeyA.GetUpperBound(0)
                    For Cou2 = 0 To LastIndex
                        If CkgKsFunc.IsInKeyInt64(KeyA(Cou2), -1, newColCounts, -1, lastColCounts - 1, CellKind.Column, -1, -1) Then
                            Delete(KeyA(Cou2), DictionaryRC(KeyA(Cou2)))
                            DictionaryRC.Remove(KeyA(Cou2))
                        End If
                    Next
                End If
            Catch ex As Exception
                ReDim KeyA(DictionaryRC.Keys.Count - 1)
                DictionaryRC.Keys.CopyTo(KeyA, 0)
                Dim LastIndex = KeyA.GetUpperBound(0)
                For Cou2 = 0 To LastIndex
                    If CkgKsFunc.IsInKeyInt64(KeyA(Cou2), -1, newColCounts, -1, lastColCounts - 1, CellKind.Column, -1, -1) Then
                        Delete(KeyA(Cou2), DictionaryRC(KeyA(Cou2)))
                        DictionaryRC.Remove(KeyA(Cou2))
                    End If
                Next
            End Try
            'DicValue
            CKG.DicValue.Delete(0, newColCounts, RowsA - 1, lastColCounts - 1)

        End If
    End Sub

    ''' <summary>
    ''' Removes the entry for one key from each attribute dictionary whose BitFlg bit is set in the
    ''' mask, so dictionaries with no entry for the key are skipped. DicValue has no check here and
    ''' is cleared separately by range.
    ''' </summary>
    Private Sub Delete(ByVal key As Long, ByVal bitFlg As Long)
        ' A nonzero And result converts to True under implicit conversion, so any overlap with the
        ' dictionary's flag triggers its deletion.
        If (bitFlg And CKG.DicFrameTopColor.BitFlg) Then
            CKG.DicFrameTopColor.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameLeftColor.BitFlg) Then
            CKG.DicFrameLeftColor.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameBottomColor.BitFlg) Then
            CKG.DicFrameBottomColor.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameRightColor.BitFlg) Then
            CKG.DicFrameRightColor.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameTopWidth.BitFlg) Then
            CKG.DicFrameTopWidth.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameLeftWidth.BitFlg) Then
            CKG.DicFrameLeftWidth.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameBottomWidth.BitFlg) Then
            CKG.DicFrameBottomWidth.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameRightWidth.BitFlg) Then
            CKG.DicFrameRightWidth.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameTopCompoundArray.BitFlg) Then
            CKG.DicFrameTopCompoundArray.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameLeftCompoundArray.BitFlg) Then
            CKG.DicFrameLeftCompoundArray.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameBottomCompoundArray.BitFlg) Then
            CKG.DicFrameBottomCompoundArray.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFrameRightCompoundArray.BitFlg) Then
            CKG.DicFrameRightCompoundArray.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicBackColor.BitFlg) Then
            CKG.DicBackColor.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicValComment.BitFlg) Then
            CKG.DicValComment.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicValExpression.BitFlg) Then
            CKG.DicValExpression.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicValData.BitFlg) Then
            CKG.DicValData.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicValIcon.BitFlg) Then
            CKG.DicValIcon.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicValCellToolTip.BitFlg) Then
            CKG.DicValCellToolTip.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicVisible.BitFlg) Then
            CKG.DicVisible.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicHeight.BitFlg) Then
            CKG.DicHeight.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicWidth.BitFlg) Then
            CKG.DicWidth.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicAppearance.BitFlg) Then
            CKG.DicAppearance.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFont.BitFlg) Then
            CKG.DicFont.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicBackColorGradient.BitFlg) Then
            CKG.DicBackColorGradient.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicForeColor.BitFlg) Then
            CKG.DicForeColor.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicStringFormat.BitFlg) Then
            CKG.DicStringFormat.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicFormat.BitFlg) Then
            CKG.DicFormat.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicMerge.BitFlg) Then
            CKG.DicMerge.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicResizing.BitFlg) Then
            CKG.DicResizing.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicWallPaper.BitFlg) Then
            CKG.DicWallPaper.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicCellType.BitFlg) Then
            CKG.DicCellType.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicComboItem.BitFlg) Then
            CKG.DicComboItem.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicIconSize.BitFlg) Then
            CKG.DicIconSize.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicEditable.BitFlg) Then
            CKG.DicEditable.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicImeMode.BitFlg) Then
            CKG.DicImeMode.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicMultiLine.BitFlg) Then
            CKG.DicMultiLine.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicCanFocus.BitFlg) Then
            CKG.DicCanFocus.DelByDicIndex(key)
        End If
        If (bitFlg And CKG.DicWallPaperMethod.BitFlg) Then
            CKG.DicWallPaperMethod.DelByDicIndex(key)
        End If

    End Sub


    ''' <summary>
    ''' Re-keys masks after counts rows or columns are inserted at firstIndex: masks at or after
    ''' firstIndex move up by counts, and the inserted slots are left with no mask. Only Row and
    ''' Column are accepted.
    ''' </summary>
    Friend Sub Add(ByVal firstIndex As Integer, ByVal counts As Integer, ByVal cellTypeA As CellKind)
        Dim Cou1, Cou2 As Integer
        Dim BitArray As Long
        Dim BeforeKey As Long
        Dim AfterKey As Long
        Dim KeyA() As Long
        Dim Cou As Integer
        Select Case cellTypeA
            Case CellKind.Row
                '一旦辞書を整理する
                If DictionaryA.Count > (Rows - firstIndex) * Cols - 1 Then
                    ' Walks from the last row down so a source row is read before anything
                    ' overwrites it. Example: Rows = 10, firstIndex = 2, counts = 3 copies rows
                    ' 6..2 into 9..5.
                    For Cou1 = Rows - 1 To firstIndex + counts Step -1
                        BeforeKey = CkgKsFunc.KeyInt64(Cou1 - counts, Cou2, CellKind.Row)
                        AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Row)
                        If DictionaryRC.TryGetValue(BeforeKey, BitArray) Then
                            DictionaryRC.Item(AfterKey) = BitArray
                        Else
                            DictionaryRC.Remove(AfterKey)
                        End If
                        For Cou2 = 0 To Cols - 1
                            BeforeKey = CkgKsFunc.KeyInt64(Cou1 - counts, Cou2, CellKind.Cell)
                            AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Cell)
                            If DictionaryA.TryGetValue(BeforeKey, BitArray) Then
                                DictionaryA.Item(AfterKey) = BitArray
                            Else
                                DictionaryA.Remove(AfterKey)
                            End If
                        Next
                    Next
                    ' The newly inserted rows then lose any mask left from the copy. In the
                    ' example, rows 2..4 are cleared.
                    For Cou1 = firstIndex To firstIndex + counts - 1
                        AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Row)
                        DictionaryRC.Remove(AfterKey)
                        For Cou2 = 0 To Cols - 1
                            AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Cell)
                            DictionaryA.Remove(AfterKey)
                        Next
                    Next
                Else
                    ' Sparse case: only stored keys are touched, one by one. Keys before
                    ' firstIndex stay put; later ones move to index + counts.
                    If DictionaryA.Count > 0 Then
                        ReDim KeyA(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(KeyA, 0)
                        ' The keys are sorted and walked from the largest down. With keys that
                        ' grow with the row, a key's destination has already been moved out before
                        ' it is written.
                        Array.Sort(KeyA)
                        Cou = KeyA.GetUpperBound(0)
                        Do Until Cou < 0
                            CkgKsFunc.FromKeyInt64(KeyA(Cou), Cou1, Cou2)
                            If Cou1 >= firstIndex Then
                                DictionaryA.Item(CkgKsFunc.KeyInt64(Cou1 + counts, Cou2, CellKind.Cell)) = DictionaryA.Item(KeyA(Cou))
                                DictionaryA.Remove(KeyA(Cou))
                            End If
                            Cou += -1
                        Loop
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim KeyA(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(KeyA, 0)
                        Array.Sort(KeyA)
                        Cou = KeyA.GetUpperBound(0)
                        Do Until Cou < 0
                            ' DictionaryRC also holds column-level keys, so only row-kind keys are
                            ' shifted here; column masks keep their positions when rows are
                            ' inserted.
                            If CkgKsFunc.FromKeyInt64(KeyA(Cou), Cou1, Cou2) = CellKind.Row AndAlso Cou1 >= firstIndex Then
                                DictionaryRC.Item(CkgKsFunc.KeyInt64(Cou1 + counts, Cou2, CellKind.Row)) = DictionaryRC.Item(KeyA(Cou))
                                DictionaryRC.Remove(KeyA(Cou))
                            End If
                            Cou += -1
                        Loop
                    End If
                End If
            Case CellKind.Column
                '一旦辞書を整理する
                If DictionaryA.Count > (Cols - firstIndex) * Rows - 1 Then
                    For Cou2 = Cols - 1 To firstIndex + counts Step -1
                        BeforeKey = CkgKsFunc.KeyInt64(Cou1, Cou2 - counts, CellKind.Column)
                        AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Column)
                        If DictionaryRC.TryGetValue(BeforeKey, BitArray) Then
                            DictionaryRC.Item(AfterKey) = BitArray
                        Else
                            DictionaryRC.Remove(AfterKey)
                        End If
                        For Cou1 = 0 To Rows - 1
                            BeforeKey = CkgKsFunc.KeyInt64(Cou1, Cou2 - counts, CellKind.Cell)
                            AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Cell)
                            If DictionaryA.TryGetValue(BeforeKey, BitArray) Then
                                DictionaryA.Item(AfterKey) = BitArray
                            Else
                                DictionaryA.Remove(AfterKey)
                            End If
                        Next
                    Next
                    For Cou2 = firstIndex To firstIndex + counts - 1
                        AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Column)
                        DictionaryRC.Remove(AfterKey)
                        For Cou1 = 0 To Rows - 1
                            AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Cell)
                            DictionaryA.Remove(AfterKey)
                        Next
                    Next
                Else
                    ' Sparse column case: cell keys at or after firstIndex move right by counts,
                    ' again walked from the largest sorted key down.
                    If DictionaryA.Count > 0 Then
                        ReDim KeyA(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(KeyA, 0)
                        Array.Sort(KeyA)
                        Cou = KeyA.GetUpperBound(0)
                        Do Until Cou < 0
                            CkgKsFunc.FromKeyInt64(KeyA(Cou), Cou1, Cou2)
                            If Cou2 >= firstIndex Then
                                DictionaryA.Item(CkgKsFunc.KeyInt64(Cou1, Cou2 + counts, CellKind.Cell)) = DictionaryA.Item(KeyA(Cou))
                                DictionaryA.Remove(KeyA(Cou))
                            End If
                            Cou += -1
                        Loop
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim KeyA(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(KeyA, 0)
                        Array.Sort(KeyA)
                        Cou = KeyA.GetUpperBound(0)
                        Do Until Cou < 0
                            If CkgKsFunc.FromKeyInt64(KeyA(Cou), Cou1, Cou2) = CellKind.Column AndAlso Cou2 >= firstIndex Then
                                DictionaryRC.Item(CkgKsFunc.KeyInt64(Cou1, Cou2 + counts, CellKind.Column)) = DictionaryRC.Item(KeyA(Cou))
                                DictionaryRC.Remove(KeyA(Cou))
                            End If
                            Cou += -1
                        Loop
                    End If
                End If
            Case Else
                Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
        End Select
    End Sub
    ''' <summary>
    ''' Re-keys masks after rows or columns firstIndex..lastIndex are removed. Masks inside the
    ''' range are dropped, and masks after it move down by lastIndex - firstIndex + 1.
    ''' </summary>
    Friend Sub Remove(ByVal firstIndex As Integer, ByVal lastIndex As Integer, ByVal cellTypeA As CellKind)
        Dim Cou1, Cou2 As Integer
        Dim BitArray As Long
        Dim BeforeKey As Long
        Dim AfterKey As Long
        Dim KeyA() As Long
        Dim Cou As Integer
        Select Case cellTypeA
            Case CellKind.Row
                ' Dense case: copy each position after the removed block straight onto its new
                ' index. Example: firstIndex = 2, lastIndex = 3, Rows = 10 gives a shift of 2, so
                ' rows 4..9 land on 2..7.
                If DictionaryA.Count > (Rows - lastIndex - 1) * Cols - 1 Then
                    ' Walks upwards, so each target row is written only after its own mask has
                    ' already been read into a lower row.
                    For Cou1 = lastIndex + 1 To Rows - 1
                        BeforeKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Row)
                        AfterKey = CkgKsFunc.KeyInt64(Cou1 - (lastIndex - firstIndex + 1), Cou2, CellKind.Row)
                        If DictionaryRC.TryGetValue(BeforeKey, BitArray) Then
                            DictionaryRC.Item(AfterKey) = BitArray
                        Else
                            DictionaryRC.Remove(AfterKey)
                        End If
                        For Cou2 = 0 To Cols - 1
                            BeforeKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Cell)
                            AfterKey = CkgKsFunc.KeyInt64(Cou1 - (lastIndex - firstIndex + 1), Cou2, CellKind.Cell)
                            If DictionaryA.TryGetValue(BeforeKey, BitArray) Then
                                DictionaryA.Item(AfterKey) = BitArray
                            Else
                                DictionaryA.Remove(AfterKey)
                            End If
                        Next
                    Next
                Else
                    ' Sparse case: the sorted keys are walked upwards. A shifted key always moves
                    ' to a lower index, which has already been visited, so a moved entry is never
                    ' processed twice.
                    If DictionaryA.Count > 0 Then
                        ReDim KeyA(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(KeyA, 0)
                        Array.Sort(KeyA)
                        For Cou = 0 To KeyA.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(KeyA(Cou), Cou1, Cou2)
                            ' Keys inside the removed block are dropped outright; keys before
                            ' firstIndex stay where they are.
                            If Cou1 >= firstIndex And Cou1 <= lastIndex Then
                                DictionaryA.Remove(KeyA(Cou))
                            ElseIf Cou1 > lastIndex Then
                                DictionaryA.Item(CkgKsFunc.KeyInt64(Cou1 - (lastIndex - firstIndex + 1), Cou2, CellKind.Cell)) = DictionaryA.Item(KeyA(Cou))
                                DictionaryA.Remove(KeyA(Cou))
                            End If
                        Next
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim KeyA(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(KeyA, 0)
                        Array.Sort(KeyA)
                        For Cou = 0 To KeyA.GetUpperBound(0)
                            ' Only row-kind keys in DictionaryRC are affected by a row removal;
                            ' column masks are skipped.
                            If CkgKsFunc.FromKeyInt64(KeyA(Cou), Cou1, Cou2) = CellKind.Row Then
                                If Cou1 >= firstIndex And Cou1 <= lastIndex Then
                                    DictionaryRC.Remove(KeyA(Cou))
                                ElseIf Cou1 > lastIndex Then
                                    DictionaryRC.Item(CkgKsFunc.KeyInt64(Cou1 - (lastIndex - firstIndex + 1), Cou2, CellKind.Row)) = DictionaryRC.Item(KeyA(Cou))
                                    DictionaryRC.Remove(KeyA(Cou))
                                End If
                            End If

                        Next
                    End If
                End If
            Case CellKind.Column
                ' Column removal mirrors the row case, moving column-level and cell masks left by
                ' the width of the removed block.
                If DictionaryA.Count > (Cols - firstIndex) * Rows - 1 Then
                    For Cou2 = lastIndex + 1 To Cols - 1
                        BeforeKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Column)
                        AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2 - (lastIndex - firstIndex + 1), CellKind.Column)
                        If DictionaryRC.TryGetValue(BeforeKey, BitArray) Then
                            DictionaryRC.Item(AfterKey) = BitArray
                        Else
                            DictionaryRC.Remove(AfterKey)
                        End If
                        For Cou1 = 0 To Rows - 1
                            BeforeKey = CkgKsFunc.KeyInt64(Cou1, Cou2, CellKind.Cell)
                            AfterKey = CkgKsFunc.KeyInt64(Cou1, Cou2 - (lastIndex - firstIndex + 1), CellKind.Cell)
                            If DictionaryA.TryGetValue(BeforeKey, BitArray) Then
                                DictionaryA.Item(AfterKey) = BitArray
                            Else
                                DictionaryA.Remove(AfterKey)
                            End If
                        Next
                    Next
                Else
                    If DictionaryA.Count > 0 Then
                        ReDim KeyA(DictionaryA.Count - 1)
                        DictionaryA.Keys.CopyTo(KeyA, 0)
                        Array.Sort(KeyA)
                        For Cou = 0 To KeyA.GetUpperBound(0)
                            CkgKsFunc.FromKeyInt64(KeyA(Cou), Cou1, Cou2)
                            If Cou2 >= firstIndex And Cou2 <= lastIndex Then
                                DictionaryA.Remove(KeyA(Cou))
                            ElseIf Cou2 > lastIndex Then
                                DictionaryA.Item(CkgKsFunc.KeyInt64(Cou1, Cou2 - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA.Item(KeyA(Cou))
                                DictionaryA.Remove(KeyA(Cou))
                            End If
                        Next
                    End If
                    If DictionaryRC.Count > 0 Then
                        ReDim KeyA(DictionaryRC.Count - 1)
                        DictionaryRC.Keys.CopyTo(KeyA, 0)
                        Array.Sort(KeyA)
                        For Cou = 0 To KeyA.GetUpperBound(0)
                            If CkgKsFunc.FromKeyInt64(KeyA(Cou), Cou1, Cou2) = CellKind.Column Then
                                If Cou2 >= firstIndex And Cou2 <= lastIndex Then
                                    DictionaryRC.Remove(KeyA(Cou))
                                ElseIf Cou2 > lastIndex Then
                                    DictionaryRC.Item(CkgKsFunc.KeyInt64(Cou1, Cou2 - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC.Item(KeyA(Cou))
                                    DictionaryRC.Remove(KeyA(Cou))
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
    ''' Records that the attribute dictionary identified by bitFLG now holds an entry for keyA. Cell
    ''' keys go to DictionaryA; row and column keys go to DictionaryRC.
    ''' </summary>
    Friend Sub EditBitFLG(ByVal keyA As Long, ByVal cellTypeA As CellKind, ByVal bitFLG As Long)
        Dim BitArray As Long
        Select Case cellTypeA
            Case CellKind.Cell
                If DictionaryA.TryGetValue(keyA, BitArray) Then       '一度PutInput後で編集、Entryとする
                    ' Addition is used only when no bit of bitFLG is present yet, so it gives the
                    ' same result as Or. If the flag is already present, nothing changes.
                    If (BitArray And bitFLG) = 0 Then
                        BitArray = BitArray + bitFLG                        'Cell型なので足してよい
                        DictionaryA(keyA) = BitArray
                    Else
                        Exit Sub
                    End If
                Else
                    ' The first attribute stored for a key creates its mask entry.
                    DictionaryA.Add(keyA, bitFLG)
                End If
            Case Else
                If DictionaryRC.TryGetValue(keyA, BitArray) Then       '一度PutInput後で編集、Entryとする
                    If (BitArray And bitFLG) = 0 Then
                        BitArray = BitArray + bitFLG                        'Cell型なので足してよい
                        DictionaryRC(keyA) = BitArray
                    Else
                        Exit Sub
                    End If
                Else
                    DictionaryRC.Add(keyA, bitFLG)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Clears bitFLG from keyA's mask when it is present, and drops the mask entry once it reaches
    ''' zero, so the dictionaries hold only keys that still have at least one attribute.
    ''' </summary>
    Friend Sub DeleteBitFLG(ByVal keyA As Long, ByVal cellTypeA As CellKind, ByVal bitFLG As Long)
        Dim BitArray As Long
        Select Case cellTypeA
            Case CellKind.Cell
                If DictionaryA.TryGetValue(keyA, BitArray) Then
                    ' Subtraction runs only when the flag overlaps the mask; for a single-bit flag
                    ' that is set, it clears exactly that bit.
                    If (BitArray And bitFLG) Then
                        BitArray = BitArray - bitFLG
                        If BitArray <= 0 Then
                            DictionaryA.Remove(keyA)
                        Else
                            DictionaryA.Item(keyA) = BitArray
                        End If
                    End If
                End If
            Case Else
                If DictionaryRC.TryGetValue(keyA, BitArray) Then
                    If (BitArray And bitFLG) Then
                        BitArray = BitArray - bitFLG
                        If BitArray = 0 Then
                            DictionaryRC.Remove(keyA)
                        Else
                            DictionaryRC.Item(keyA) = BitArray
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the appearance object that the AppearanceA field exposes to the rest of the
    ''' assembly.
    ''' </summary>
    Public Property Appearance() As GridFrameAppearance
        Get
            Return AppearanceA
        End Get
        Set(ByVal value As GridFrameAppearance)
            AppearanceA = value
        End Set
    End Property
    ''' <summary>
    ''' Five frame-style objects, one per Position value, are created in the constructor and exposed
    ''' read-only, so callers change their settings but cannot replace them.
    ''' </summary>
    Private FrameTopStyleA As GridFrameStyle
    Public ReadOnly Property TopFrameStyle() As GridFrameStyle
        Get
            Return FrameTopStyleA
        End Get
    End Property

    Private FrameLeftStyleA As GridFrameStyle
    Public ReadOnly Property LeftFrameStyle() As GridFrameStyle
        Get
            Return FrameLeftStyleA
        End Get
    End Property
    Private FrameRightStyleA As GridFrameStyle
    Public ReadOnly Property RightFrameStyle() As GridFrameStyle
        Get
            Return FrameRightStyleA
        End Get
    End Property
    Private FrameBottomStyleA As GridFrameStyle
    Public ReadOnly Property BottomFrameStyle() As GridFrameStyle
        Get
            Return FrameBottomStyleA
        End Get
    End Property

    Private FrameAllStyleA As GridFrameStyle
    Public ReadOnly Property AllFrameStyle() As GridFrameStyle
        Get
            Return FrameAllStyleA
        End Get
    End Property
    '-------------------------------
    Public Function GetAllHeight() As String
        ' Builds an array of Rows + 1 elements, the row count followed by each row's height, and
        ' joins it through SetElement with a tab. Example: 3 rows give {3, h0, h1, h2}.
        Dim Cou As Integer
        Dim ParameterA(Rows) As Object
        ParameterA(0) = Rows
        For Cou = 0 To Rows - 1
            ParameterA(Cou + 1) = CKG.DicHeight.GetValue(Cou, -1, CellKind.Row)
        Next
        Return CkgKsFunc.SetElement(ParameterA, vbTab)
    End Function
    ''' <summary>
    ''' Column version of GetAllHeight: the column count followed by each column's width, taken from
    ''' the column-level entries.
    ''' </summary>
    Public Function GetAllWidth() As String
        Dim Cou As Integer
        Dim ParameterA(Cols) As Object
        ParameterA(0) = Cols
        For Cou = 0 To Cols - 1
            ParameterA(Cou + 1) = CKG.DicWidth.GetValue(-1, Cou, CellKind.Column)
        Next
        Return CkgKsFunc.SetElement(ParameterA, vbTab)
    End Function
    ''' <summary>
    ''' Reads the layout written by GetAllHeight. Element 0 is the count, applied first when setRows
    ''' is True so the loop runs over the new row count; elements 1..Rows are the heights.
    ''' </summary>
    Public Sub SetAllHeight(ByVal parameter As String, ByVal setRows As Boolean)
        Dim Cou As Integer
        Dim Parameters() As String = CkgKsFunc.GetElement(parameter, vbTab)
        If setRows Then Rows = CInt(Parameters(0))
        For Cou = 1 To Rows
            ' The first element that is missing or not a valid integer ends the loop. Heights
            ' already applied stay, and later rows keep their current heights.
            Try
                CKG.DicHeight.Edit(Cou - 1, -1, CellKind.Row, CInt(Parameters(Cou)))
            Catch ex As Exception
                Exit For
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Reads the GetAllWidth layout. Element 0 sets Cols when setCols is True, and element n
    ''' becomes the width of column n-1 until an element fails to convert or is missing.
    ''' </summary>
    Public Sub SetAllWidth(ByVal parameter As String, ByVal setCols As Boolean)
        Dim Cou As Integer
        Dim Parameters() As String = CkgKsFunc.GetElement(parameter, vbTab)
        If setCols Then Cols = CInt(Parameters(0))
        For Cou = 1 To Cols
            Try
                CKG.DicWidth.Edit(-1, Cou - 1, CellKind.Column, CInt(Parameters(Cou)))
            Catch ex As Exception
                Exit For
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Takes the owning grid and its key helper, then creates one frame style per side plus one for
    ''' all sides, each bound to the same owner.
    ''' </summary>
    Friend Sub New(ByVal RaltaLiaA As RaltaLia)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        FrameTopStyleA = New GridFrameStyle(CKG, Position.Top)
        FrameLeftStyleA = New GridFrameStyle(CKG, Position.Left)
        FrameRightStyleA = New GridFrameStyle(CKG, Position.Right)
        FrameBottomStyleA = New GridFrameStyle(CKG, Position.Bottom)
        FrameAllStyleA = New GridFrameStyle(CKG, Position.All)
    End Sub
End Class
End Namespace
