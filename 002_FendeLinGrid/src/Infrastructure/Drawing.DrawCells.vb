Option Explicit On
Option Strict On

Namespace Infrastructure
Partial Public Class Drawing

    ''' <summary>
    ''' Draws the laid-out cells from the back: every back colour first, then every content, then
    ''' every frame, so no fill covers a neighbour's text or line. A merged area shows its content
    ''' once, from the slot whose RowPos/ColPos is its own (the one holding the whole rectangle).
    ''' </summary>
    Private Sub DrawCells()
        For DFB_LoopR = 0 To DAT_ArrayCell.GetUpperBound(0)
            For DFB_LoopC = 0 To DAT_ArrayCell.GetUpperBound(1)
                DrawCellBackColor(DFB_LoopR, DFB_LoopC)
            Next
        Next
        For DFB_LoopR = 0 To DAT_ArrayCell.GetUpperBound(0)
            For DFB_LoopC = 0 To DAT_ArrayCell.GetUpperBound(1)
                DFB_DAT_ArrayCell = DAT_ArrayCell(DFB_LoopR, DFB_LoopC)
                If DFB_DAT_ArrayCell.RowPos = DFB_LoopR AndAlso DFB_DAT_ArrayCell.ColPos = DFB_LoopC Then
                    DrawCell(DFB_DAT_ArrayCell)
                End If
            Next
        Next
        For DFB_LoopR = 0 To DAT_ArrayCell.GetUpperBound(0)
            For DFB_LoopC = 0 To DAT_ArrayCell.GetUpperBound(1)
                DrawFrame(DFB_LoopR, DFB_LoopC)
            Next
        Next
    End Sub

End Class
End Namespace
