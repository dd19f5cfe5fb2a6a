' Keeps merge information for grid cells in a sparse dictionary keyed by a packed row/column
' value, and returns a default "no merge" value for cells that have no entry. Edit and the Delete
' overloads also pass this store's bit to CKG.DicGrid for the same key. The nested MergeAdjust
' rewrites merges when rows or columns are inserted or removed. Its RemoveMerge snapshots every
' merged cell, shifts or trims it, and empties the dictionary. NewMerge must then be called to
' write the surviving merges back through CKG.Cell.
Namespace Infrastructure
Friend Class DictMerge
    Private ReadOnly CKG As RaltaLia
    Private ReadOnly CkgKsFunc As KsFunction
    Private ReadOnly DictionaryA As New Dictionary(Of Long, MergeInfo)
    ''' <summary>
    ''' Single-bit mask equal to 2 raised to bitFlg, built in the constructor; for example, bitFlg 3
    ''' gives 8. It is the value handed to the DicGrid flag calls.
    ''' </summary>
    Private ReadOnly BitFlgA As Long
    ''' <summary>
    ''' Default MergeInfo returned for cells with no entry: origin -1, -1 and a span of zero.
    ''' </summary>
    Private TemplateVal As MergeInfo

    Friend ReadOnly Property MergeNothing As MergeInfo
        Get
            Return TemplateVal
        End Get
    End Property
    Friend ReadOnly Property BitFlg As Long
        Get
            Return BitFlgA
        End Get
    End Property
    ''' <summary>
    ''' Looks up the packed Cell key; a missing key yields TemplateVal, so callers always receive a
    ''' MergeInfo.
    ''' </summary>
    Friend Function GetValue(ByVal row As Integer, ByVal col As Integer) As MergeInfo
        Dim result As MergeInfo
        If Not DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), result) Then
            result = TemplateVal
        End If

        Return result
    End Function
    ''' <summary>
    ''' Adds or overwrites the entry, then sets this store's bit for the same key in DicGrid.
    ''' </summary>
    Friend Sub Edit(ByVal row As Integer, ByVal col As Integer, ByVal newValue As MergeInfo)
        Dim key1 As Long = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
        DictionaryA.Item(key1) = newValue
        CKG.DicGrid.EditBitFLG(key1, CellKind.Cell, BitFlgA)
    End Sub
    ''' <summary>
    ''' Removes only the dictionary entry and leaves the DicGrid bit as it is, unlike the Delete
    ''' overloads.
    ''' </summary>
    Friend Sub DelByDicIndex(ByVal key As Long)
        DictionaryA.Remove(key)
    End Sub
    ''' <summary>
    ''' Removes the entry and clears this store's bit for the key in DicGrid.
    ''' </summary>
    Private Sub Delete(ByVal key As Long, ByVal cellTypeA As CellKind)
        DelByDicIndex(key)
        CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
    End Sub
    ''' <summary>
    ''' Packs the key with the given cell kind rather than always with CellKind.Cell.
    ''' </summary>
    Friend Sub Delete(ByVal row As Integer, ByVal col As Integer, ByVal cellTypeA As CellKind)
        Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
    End Sub
    ''' <summary>
    ''' Clears every merge entry in the rectangle row1..row2 by col1..col2, both ends inclusive.
    ''' </summary>
    Friend Sub Delete(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
        Dim indexRow_ As Integer
        Dim indexCol_ As Integer
        Dim dicKeysDicValueOfText(-1) As Long
        ' Chooses between visiting each cell of the rectangle and scanning the stored keys, by
        ' comparing Count times DeleteRatio with the product of the row and column differences.
        ' For example, with Count*DeleteRatio = 20 and the rectangle (0,0)-(4,9), 20 < 4*9 = 36,
        ' so all 5 by 10 cells are visited.
        If (DictionaryA.Count * CKG.DeleteRatio) < ((row2 - row1) * (col2 - col1)) Then
            For indexRow_ = row1 To row2
                For indexCol_ = col1 To col2
                    Delete(indexRow_, indexCol_, CellKind.Cell)
                Next
            Next
        Else
            ReDim dicKeysDicValueOfText(DictionaryA.Count)
            ' Keys are copied to an array first because removing from a Dictionary while
            ' enumerating its Keys throws.
            DictionaryA.Keys.CopyTo(dicKeysDicValueOfText, 0)
            For indexRow_ = 0 To dicKeysDicValueOfText.GetUpperBound(0)
                If CkgKsFunc.IsInKeyInt64(dicKeysDicValueOfText(indexRow_), row1, col1, row2, col2, CellKind.Cell, -1, -1) Then
                    Delete(dicKeysDicValueOfText(indexRow_), CellKind.Cell)
                End If
            Next
        End If
    End Sub
    Private Sub Clear()
        DictionaryA.Clear()
    End Sub

    Friend Sub New(ByVal RaltaLiaA As RaltaLia, ByVal bitFlg As Integer)
        MyBase.New()
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        BitFlgA = CLng(2 ^ bitFlg)
        With TemplateVal
            .MergeCol = -1
            .MergeRow = -1
            .MergeRight = 0
            .MergeDown = 0
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds merges after rows or columns are inserted or removed, working directly on the
    ''' dictionary of CKG.DicMerge. RemoveMerge fills ArrayMerge and must run before NewMerge;
    ''' NewMerge on a fresh instance writes nothing.
    ''' </summary>
    Friend Class MergeAdjust
        Private ReadOnly CKG As RaltaLia
        Private ReadOnly CkgKsFunc As KsFunction
        Private ReadOnly MergeDicA As Dictionary(Of Long, MergeInfo)
        Private ReadOnly FirstIndexA As Integer
        Private ReadOnly LastIndexA As Integer
        ''' <summary>
        ''' Number of inserted rows or columns when adding. When removing, Adjust overwrites it with
        ''' LastIndexA - FirstIndexA + 1.
        ''' </summary>
        Private CountsA As Integer
        Private ReadOnly CellTypeA As CellKind
        Private ReadOnly AddRemoveA As AddRemove
        ''' <summary>
        ''' Snapshot of merged cells with adjusted positions, filled by GetMergeData and consumed by
        ''' NewMerge.
        ''' </summary>
        Private ArrayMerge(-1) As MergeData

        ''' <summary>
        ''' Snapshot and adjust must come before Clear, since afterwards ArrayMerge holds the only
        ''' copy of the merges.
        ''' </summary>
        Friend Sub RemoveMerge()
            GetMergeData()
            Adjust()
            MergeDicA.Clear()
        End Sub
        ''' <summary>
        ''' Entries flagged DeleteIt are skipped and so disappear, because the dictionary was
        ''' emptied. The rest set MergeDown and MergeRight on their new top-left cell through
        ''' CKG.Cell.
        ''' </summary>
        Friend Sub NewMerge()
            For index_ As Integer = 0 To ArrayMerge.GetUpperBound(0)
                If ArrayMerge(index_).DeleteIt = False Then
                    CKG.Cell(ArrayMerge(index_).Merge.MergeRow, ArrayMerge(index_).Merge.MergeCol).MergeDown = ArrayMerge(index_).Merge.MergeDown
                    CKG.Cell(ArrayMerge(index_).Merge.MergeRow, ArrayMerge(index_).Merge.MergeCol).MergeRight = ArrayMerge(index_).Merge.MergeRight
                End If
            Next
        End Sub
        ''' <summary>
        ''' Decodes each key back to row and column and keeps only entries whose IsMerge is true. It
        ''' records both the copy that Adjust will shift and the original Row/Col used later as a
        ''' copy source. The array grows by one element per merge.
        ''' </summary>
        Private Sub GetMergeData()
            Dim key_ As Long
            Dim row_ As Integer
            Dim col_ As Integer
            Dim merge_ As MergeData
            For Each key_ In MergeDicA.Keys
                CkgKsFunc.FromKeyInt64(key_, row_, col_)
                merge_.Merge = MergeDicA.Item(key_)
                If merge_.Merge.IsMerge = True Then
                    merge_.Merge.MergeRow = row_
                    merge_.Merge.MergeCol = col_
                    merge_.Row = row_
                    merge_.Col = col_
                    merge_.Expression = CKG.ValuesA.Expression(row_, col_)
                    ReDim Preserve ArrayMerge(ArrayMerge.GetUpperBound(0) + 1)
                    ArrayMerge(ArrayMerge.GetUpperBound(0)) = merge_
                End If
            Next
        End Sub
        ''' <summary>
        ''' Shifts or resizes every snapshotted merge for the change. Each Row and Column branch
        ''' sets DeleteIt on every element, and any other kind throws.
        ''' </summary>
        Private Sub Adjust()
            Select Case CellTypeA
                Case CellKind.Row
                    Select Case AddRemoveA
                        Case AddRemove.Add
                            For index_ As Integer = 0 To ArrayMerge.GetUpperBound(0)
                                With ArrayMerge(index_)
                                    ' Row insert: merges starting at or after FirstIndexA move
                                    ' down by CountsA. A merge starting earlier whose last row
                                    ' (MergeRow+MergeDown) reaches FirstIndexA grows instead. For
                                    ' example, rows 2-5 with 2 rows inserted at row 4 become
                                    ' MergeDown 5, covering rows 2-7.
                                    If .Merge.MergeRow >= FirstIndexA Then
                                        .Merge.MergeRow += CountsA
                                    Else
                                        If (.Merge.MergeRow + .Merge.MergeDown) >= FirstIndexA Then
                                            .Merge.MergeDown += CountsA
                                        End If
                                    End If
                                    .DeleteIt = False
                                End With            '関数に出さないほうが速度的に有利？
                            Next
                        Case AddRemove.Remove
                            CountsA = LastIndexA - FirstIndexA + 1
                            For index_ As Integer = 0 To ArrayMerge.GetUpperBound(0)
                                With ArrayMerge(index_)
                                    Select Case .Merge.MergeRow
                                        ' A merge starting after the removed block just moves up
                                        ' by the block size.
                                        Case Is > LastIndexA
                                            .DeleteIt = False
                                            .Merge.MergeRow -= CountsA
                                        ' A merge starting inside the block is dropped if it also
                                        ' ends inside it; otherwise it keeps the rows after the
                                        ' block. For example, rows 3-8 with rows 2-4 removed give
                                        ' MergeDown 8-5 = 3, starting at row 2.
                                        Case Is >= FirstIndexA
                                            If (.Merge.MergeRow + .Merge.MergeDown) <= LastIndexA Then
                                                .DeleteIt = True
                                            Else
                                                .DeleteIt = False
                                                .Merge.MergeDown = .Merge.MergeRow + .Merge.MergeDown - (LastIndexA + 1)
                                                .Merge.MergeRow = FirstIndexA
                                                ' Copies the original top-left cell to row
                                                ' LastIndexA+1, the first row after the block, which
                                                ' becomes the new top-left once the rows are gone.
                                                CKG.Cell(.Row, .Col).CopyTo(.Merge.MergeRow + CountsA, .Merge.MergeCol, True, True, False)
                                            End If
                                        ' A merge starting before the block is untouched if it
                                        ' ends before the block, and is cut to end at
                                        ' FirstIndexA-1 if it ends inside it. Otherwise it is
                                        ' shortened by the block size. For example, rows 1-5 with
                                        ' rows 3-6 removed become MergeDown 1, and rows 1-8 with
                                        ' rows 3-4 removed become MergeDown 5.
                                        Case Else
                                            Select Case .Merge.MergeRow + .Merge.MergeDown
                                                Case Is < FirstIndexA
                                                    .DeleteIt = False
                                                Case Is <= LastIndexA
                                                    .DeleteIt = False
                                                    .Merge.MergeDown = FirstIndexA - .Merge.MergeRow - 1
                                                Case Else
                                                    .DeleteIt = False
                                                    .Merge.MergeDown -= CountsA
                                            End Select
                                    End Select
                                End With            '関数に出さないほうが速度的に有利？
                            Next
                    End Select
                ' Column handling mirrors the row case, using MergeCol and MergeRight.
                Case CellKind.Column
                    Select Case AddRemoveA
                        Case AddRemove.Add
                            For index_ As Integer = 0 To ArrayMerge.GetUpperBound(0)
                                With ArrayMerge(index_)
                                    If .Merge.MergeCol >= FirstIndexA Then
                                        .Merge.MergeCol += CountsA
                                    Else
                                        If (.Merge.MergeCol + .Merge.MergeRight) >= FirstIndexA Then
                                            .Merge.MergeRight += CountsA
                                        End If
                                    End If
                                    .DeleteIt = False
                                End With            '関数に出さないほうが速度的に有利？
                            Next
                        Case AddRemove.Remove
                            CountsA = LastIndexA - FirstIndexA + 1
                            For index_ As Integer = 0 To ArrayMerge.GetUpperBound(0)
                                With ArrayMerge(index_)
                                    Select Case .Merge.MergeCol
                                        Case Is > LastIndexA
                                            .DeleteIt = False
                                            .Merge.MergeCol -= CountsA
                                        Case Is >= FirstIndexA
                                            If (.Merge.MergeCol + .Merge.MergeRight) <= LastIndexA Then
                                                .DeleteIt = True
                                            Else
                                                .DeleteIt = False
                                                .Merge.MergeRight = .Merge.MergeCol + .Merge.MergeRight - (LastIndexA + 1)
                                                .Merge.MergeCol = FirstIndexA
                                                ' As in the row case, the original origin cell is
                                                ' copied to column LastIndexA+1 of the same row.
                                                CKG.Cell(.Row, .Col).CopyTo(.Merge.MergeRow, .Merge.MergeCol + CountsA, True, True, False)
                                            End If
                                        Case Else
                                            Select Case .Merge.MergeCol + .Merge.MergeRight
                                                Case Is < FirstIndexA
                                                    .DeleteIt = False
                                                Case Is <= LastIndexA
                                                    .DeleteIt = False
                                                    .Merge.MergeRight = FirstIndexA - .Merge.MergeCol - 1
                                                Case Else
                                                    .DeleteIt = False
                                                    .Merge.MergeRight -= CountsA
                                            End Select
                                    End Select
                                End With            '関数に出さないほうが速度的に有利？
                            Next
                    End Select
                Case Else
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
            End Select
        End Sub

        ''' <summary>
        ''' Only stores its arguments; no work is done until RemoveMerge is called.
        ''' </summary>
        Public Sub New(ByVal RaltaLiaA As RaltaLia, ByVal firstIndex As Integer, ByVal lastIndex As Integer,
                       ByVal counts As Integer, ByVal cellType As CellKind, ByVal addRemove As AddRemove)
            MyBase.New()

            CKG = RaltaLiaA
            CkgKsFunc = RaltaLiaA.KsFunction
            MergeDicA = CKG.DicMerge.DictionaryA
            FirstIndexA = firstIndex
            LastIndexA = lastIndex
            CountsA = counts
            CellTypeA = cellType
            AddRemoveA = addRemove
        End Sub

        ''' <summary>
        ''' Row and Col keep the position before adjustment, while Merge holds the adjusted origin
        ''' and span. DeleteIt marks merges that lie wholly inside a removed block.
        ''' </summary>
        Private Structure MergeData
            Friend Merge As MergeInfo
            Friend Expression As String
            Friend DeleteIt As Boolean
            Friend Row As Integer
            Friend Col As Integer
        End Structure
    End Class
End Class
End Namespace
