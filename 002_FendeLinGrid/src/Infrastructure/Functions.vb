' Translates between grid cell indexes and on-screen cell positions and finds where a merged range
' ends, all by reading tables held by the RaltaLia instance given to the constructor.
' IndexFromPosition reads DAT_ArrayCell by position, and PositionFromIndex reads
' DAT_DicIndexToPosition by index. Both return -1 pairs for cells outside the drawn area rather
' than failing.
Option Explicit On
Option Strict On

Namespace Infrastructure
    ''' <summary>
    ''' 汎用関数を提供します
    ''' </summary>
    Public Class Functions
        Private CKG As RaltaLia
        Public Sub IndexFromPosition(ByVal rowPosition As Integer, ByVal colPosition As Integer, ByRef row As Integer, ByRef col As Integer)
            Try
                row = CKG.DrawingA.DAT_ArrayCell(rowPosition, colPosition).RowIndex
                col = CKG.DrawingA.DAT_ArrayCell(rowPosition, colPosition).ColIndex
            Catch ex As Exception
                ' Only an out-of-range position becomes -1, -1; any other exception propagates
                ' unchanged.
                If ex.GetType().Name = "IndexOutOfRangeException" Then
                    row = -1
                    col = -1
                Else
                    Throw
                End If
            End Try

        End Sub

        Public Sub PositionFromIndex(ByVal row As Integer, ByVal col As Integer, ByRef rowPosition As Integer, ByRef colPosition As Integer)
            ' 有効範囲チェック
            If row < 0 OrElse row >= CKG.DicGrid.Rows Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err035"))
            End If
            If col < 0 OrElse col >= CKG.DicGrid.Cols Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err035"))
            End If

            Dim position As PositionInfo = CKG.DrawingA.DAT_DicIndexToPosition.GetValue(row, col)
            ' A cell outside the visible rectangle in either direction yields -1, -1, while an
            ' index outside the grid throws above instead.
            If position.OutOfCol <> OutOfRangePos.InRect Or position.OutOfRow <> OutOfRangePos.InRect Then
                rowPosition = -1
                colPosition = -1
            Else
                rowPosition = position.RowPos
                colPosition = position.ColPos
            End If

        End Sub

        Public Sub GetMergeEndCell(ByVal row As Integer, ByVal col As Integer, ByRef row2 As Integer, ByRef col2 As Integer)
            Dim mInfo As MergeInfo
            mInfo = CKG.DicMerge.GetValue(row, col)
            ' Example: a merge starting at (2, 3) with MergeDown 1 and MergeRight 2 ends at (3,
            ' 5).
            row2 = row + mInfo.MergeDown
            col2 = col + mInfo.MergeRight
        End Sub
        Public Sub New(ByVal RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
        End Sub

    End Class

End Namespace
