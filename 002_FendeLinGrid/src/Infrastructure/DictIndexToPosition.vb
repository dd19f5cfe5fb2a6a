' Maps a grid cell's row and column to its slot in the drawing arrays, and reports when the cell
' is hidden or lies outside the drawn area. Add caches positions in a dictionary and Clear empties
' it. GetValue first checks row and column visibility through CKG.DicVisible, then reads the
' cache. On a miss it works the answer out from CKG.DrawingA's cell, row and column arrays. Add
' and GetValue build the key the same way, with CkgKsFunc.KeyInt64 and CellKind.Cell.
Option Strict On
Option Explicit On

Namespace Infrastructure
Friend Class DictIndexToPosition
    Private ReadOnly CKG As RaltaLia                                     ' このオプジェクトを生成したKsGridオブジェクト
    Private ReadOnly CkgKsFunc As KsFunction

    ''' <summary>
    ''' Cached positions keyed by KeyInt64(row, col, Cell). Add fills it only for cells outside the
    ''' fixed rows and columns, so a fixed cell never hits the cache and takes the computed path in
    ''' GetValue.
    ''' </summary>
    Private ReadOnly DictionaryA As New Dictionary(Of Long, PositionInfo)
    Friend Function GetValue(ByVal row As Integer, ByVal col As Integer) As PositionInfo
        Dim topPosA As Integer
        Dim leftPosA As Integer
        Dim bottomPosA As Integer
        Dim rightPosA As Integer
        Dim returnA As PositionInfo
        returnA = Nothing

        ' A hidden row or column marks the result Hidden with both positions -1. The two checks
        ' are independent, so both OutOf fields can end up Hidden.
        If CKG.DicVisible.GetValue(row, -1, CellKind.Row) = False Then
            returnA.RowPos = -1
            returnA.ColPos = -1
            returnA.OutOfRow = OutOfRangePos.Hidden
        End If

        If CKG.DicVisible.GetValue(-1, col, CellKind.Column) = False Then
            returnA.RowPos = -1
            returnA.ColPos = -1
            returnA.OutOfCol = OutOfRangePos.Hidden
        End If

        ' A hidden cell can still show through a merge. It goes on only if some row in
        ' row..row+MergeDown and some column in col..col+MergeRight is visible. For example, a
        ' cell on hidden row 4 merged down by 2 continues if row 5 or 6 is visible and one of its
        ' merged columns is too.
        If returnA.OutOfRow = OutOfRangePos.Hidden OrElse returnA.OutOfCol = OutOfRangePos.Hidden Then
            Dim isFindPosA As Boolean = False
            Dim tmpMargeInfo As MergeInfo = CKG.DicMerge.GetValue(row, col)
            If tmpMargeInfo.IsMerge Then
                For i As Integer = row To row + tmpMargeInfo.MergeDown
                    If CKG.DicVisible.GetValue(i, -1, CellKind.Row) = True Then
                        isFindPosA = True
                        Exit For
                    End If
                Next
            End If
            If isFindPosA = True Then
                isFindPosA = False
                For i As Integer = col To col + tmpMargeInfo.MergeRight
                    If CKG.DicVisible.GetValue(-1, i, CellKind.Column) = True Then
                        isFindPosA = True
                        Exit For
                    End If
                Next
            End If
            If isFindPosA = False Then
                Return returnA
            End If
        End If

        ' A cached position comes back as inside the drawn area on both axes. A missing key means
        ' the position must be computed, and any other exception is rethrown.
        Try
            returnA = DictionaryA(CkgKsFunc.KeyInt64(row, col, CellKind.Cell))
            returnA.OutOfRow = OutOfRangePos.InRect
            returnA.OutOfCol = OutOfRangePos.InRect
        Catch ex As Exception
            If ex.GetType.Name = "KeyNotFoundException" Then
                ' Top is the largest RowIndex in the first non-fixed drawing row across the drawn
                ' columns, and bottom is the smallest in the last drawing row, so the range keeps
                ' only indexes common to every column. For example, RowIndex 10 in one column and
                ' 11 in another give top 11. Left and right do the same with ColIndex.
                Dim drawingRowMAx As Integer = CKG.DrawingA.DAT_ArrayCell.GetUpperBound(0)
                Dim drawingColMAx As Integer = CKG.DrawingA.DAT_ArrayCell.GetUpperBound(1)

                topPosA = CKG.DrawingA.DAT_ArrayCell(CKG.DicGrid.FixedRows, CKG.DicGrid.FixedCols).RowIndex
                bottomPosA = CKG.DrawingA.DAT_ArrayCell(drawingRowMAx, CKG.DicGrid.FixedCols).RowIndex
                For i As Integer = CKG.DicGrid.FixedCols To drawingColMAx
                    If topPosA < CKG.DrawingA.DAT_ArrayCell(CKG.DicGrid.FixedRows, i).RowIndex Then
                        topPosA = CKG.DrawingA.DAT_ArrayCell(CKG.DicGrid.FixedRows, i).RowIndex
                    End If
                    If bottomPosA > CKG.DrawingA.DAT_ArrayCell(drawingRowMAx, i).RowIndex Then
                        bottomPosA = CKG.DrawingA.DAT_ArrayCell(drawingRowMAx, i).RowIndex
                    End If
                Next

                leftPosA = CKG.DrawingA.DAT_ArrayCell(CKG.DicGrid.FixedRows, CKG.DicGrid.FixedCols).ColIndex
                rightPosA = CKG.DrawingA.DAT_ArrayCell(CKG.DicGrid.FixedRows, drawingColMAx).ColIndex
                For i As Integer = CKG.DicGrid.FixedRows To drawingRowMAx
                    If leftPosA < CKG.DrawingA.DAT_ArrayCell(i, CKG.DicGrid.FixedCols).ColIndex Then
                        leftPosA = CKG.DrawingA.DAT_ArrayCell(i, CKG.DicGrid.FixedCols).ColIndex
                    End If
                    If rightPosA > CKG.DrawingA.DAT_ArrayCell(i, drawingColMAx).ColIndex Then
                        rightPosA = CKG.DrawingA.DAT_ArrayCell(i, drawingColMAx).ColIndex
                    End If
                Next

                ' A row outside top..bottom gets TopOver or BottomOver with RowPos -1. Otherwise
                ' RowPos is the slot whose DAT_ArrayRow Index equals row, and if none matches it
                ' keeps its earlier value, such as -1 from the hidden check.
                Select Case row
                    Case < topPosA
                        returnA.RowPos = -1
                        returnA.OutOfRow = OutOfRangePos.TopOver
                    Case > bottomPosA
                        returnA.RowPos = -1
                        returnA.OutOfRow = OutOfRangePos.BottomOver
                    Case Else
                        returnA.OutOfRow = OutOfRangePos.InRect
                        For i As Integer = CKG.DicGrid.FixedRows To drawingRowMAx
                            If CKG.DrawingA.DAT_ArrayRow(i).Index = row Then
                                returnA.RowPos = i
                                Exit For
                            End If
                        Next
                End Select

                ' Columns are classified the same way against left and right, using DAT_ArrayCol.
                Select Case col
                    Case < leftPosA
                        returnA.ColPos = -1
                        returnA.OutOfCol = OutOfRangePos.LeftOver
                    Case > rightPosA
                        returnA.ColPos = -1
                        returnA.OutOfCol = OutOfRangePos.RightOver
                    Case Else
                        returnA.OutOfCol = OutOfRangePos.InRect
                        For i As Integer = CKG.DicGrid.FixedCols To drawingColMAx
                            If CKG.DrawingA.DAT_ArrayCol(i).Index = col Then
                                returnA.ColPos = i
                                Exit For
                            End If
                        Next
                End Select

                Return returnA
            Else
                Throw
            End If
        End Try
        Return returnA
    End Function
    Friend Sub Clear()
        DictionaryA.Clear()
    End Sub
    ''' <summary>
    ''' Stores a position only for non-fixed cells and keeps the first one given for a key. A later
    ''' Add for the same cell is ignored until Clear.
    ''' </summary>
    Friend Sub Add(ByVal row As Integer, ByVal col As Integer, ByVal indexToPositionA As PositionInfo)
        If CKG.DicGrid.FixedRows <= row AndAlso CKG.DicGrid.FixedCols <= col Then
            Dim tmpKey As Long = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
            If DictionaryA.ContainsKey(tmpKey) = False Then
                DictionaryA.Add(tmpKey, indexToPositionA)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Takes the grid's KsFunction once, so every key here is built by the same object.
    ''' </summary>
    Public Sub New(ByVal RaltaLiaA As RaltaLia)
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
    End Sub
End Class
End Namespace
