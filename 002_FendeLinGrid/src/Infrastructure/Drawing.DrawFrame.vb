' Draws the border of one grid cell: the style at DAT_ArrayCell(row, col) decides which of the
' four sides are drawn, and sets each side's pen width, color, compound array and dashes. A first
' pass sets up the four side pens. It also works out each side's endpoints from the lines that
' meet at its corners and from PriorityLineA, and stores them in shared DF_ fields. Shadow passes
' then read those fields and draw one-unit tinted lines along and beside each side, chosen by
' OrgMergeAppearance of the cell and its neighbours. Last, the four main lines are drawn over the
' shadows on BGraphics.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Namespace Infrastructure
Partial Public Class Drawing

    ''' <summary>
    ''' 罫線描画サブルーチン
    ''' </summary>
    ''' <param name="DF_RowPos">->罫線を描画する行位置</param>
    ''' <param name="DF_ColPos">->罫線を描画する列位置</param>
    Private Sub DrawFrame(ByVal DF_RowPos As Integer, ByVal DF_ColPos As Integer)
        '作業エリア
        DF_rectStyle = DAT_ArrayCell(DF_RowPos, DF_ColPos)

        '線の描画-上----------------------------------------------------------------------
        If DF_rectStyle.DrawFlame.Top Then
            ' The pens are fields shared by every cell, so each property is assigned again on
            ' every call. DashPattern is assigned only when the style supplies one; otherwise the
            ' pen keeps the pattern it already holds.
            DF_PenTop.Width = DF_rectStyle.TopWidth
            DF_PenTop.Color = DF_rectStyle.TopColor
            DF_PenTop.CompoundArray = DF_rectStyle.TopCompoundArray
            DF_PenTop.DashStyle = DF_rectStyle.TopDashStyle
            DF_PenTop.DashOffset = DF_rectStyle.TopDashOffset
            If DF_rectStyle.TopDashPattern IsNot Nothing Then
                DF_PenTop.DashPattern = DF_rectStyle.TopDashPattern
            End If
            ' Any width above 1 moves the far end one unit outward. The shadow code subtracts the
            ' same DF_WideLineEndExtra again, so shadows end where the
            ' line would have ended without it. The field is shared by all four sides, so each
            ' side sets it again before using it.
            If DF_rectStyle.TopWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' The top line is horizontal along the frame rectangle's top edge, so y1 and y2 are
            ' equal and only the x endpoints are adjusted below.
            DF_TopLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top
            DF_TopLinePoints.y2 = DF_TopLinePoints.y1

            '罫線があるかのチェック（全体レイアウト）
            DF_TopHas1.Right = False            '右側の罫線をチェック(対象セル)
            ' DF_TopHas1 records what meets the top line's left end. Bottom is this cell's own
            ' left line, and Left is the top line of the cell to the left. Top and Right are
            ' cleared, so Result() sees only those two. In column 0 there is no left neighbour, so
            ' Left is False and the array is never read at column -1.
            DF_TopHas1.Top = False              '上側の罫線をチェック(対象セル)
            DF_TopHas1.Bottom = DF_rectStyle.LeftWidth > 0 '下側の罫線をチェック(対象セル)
            If DF_ColPos > 0 Then
                DF_TopHas1.Left = DAT_ArrayCell(DF_RowPos, DF_ColPos - 1).TopWidth > 0 '左側の罫線をチェック(エリア外）
            Else
                DF_TopHas1.Left = False
            End If

            ' DF_TopHas2 mirrors this for the right end. Bottom is this cell's own right line, and
            ' Right is the next column's top line. That neighbour is read only while the column is
            ' below GetUpperBound(1), the last column index.
            DF_TopHas2.Left = False             '左側の罫線をチェック(対象セル)
            DF_TopHas2.Top = False              '上側の罫線をチェック(対象セル)
            DF_TopHas2.Bottom = DF_rectStyle.RightWidth > 0  '下側の罫線をチェック(対象セル)
            If DF_ColPos < DAT_ArrayCell.GetUpperBound(1) Then
                DF_TopHas2.Right = DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).TopWidth > 0 '右側の罫線をチェック(エリア外）
            Else
                DF_TopHas2.Right = False
            End If

            ' PriorityLineA decides which line owns a corner. With Horizontal the top line reaches
            ' across the meeting vertical line; with Vertical it stops where that line ends. For
            ' the top line only a Bottom result moves an end. Any other result leaves the end at
            ' the rectangle edge.
            Select Case PriorityLineA
                Case HV.Horizontal
                    Select Case DF_TopHas1.Result()
                        Case HasLineResult.Bottom
                            ' Example: Left = 10 and LeftWidth = 3 give x1 = 10 - Floor(1.5) = 9,
                            ' so the top line starts one unit left of the left line's centre.
                            DF_TopLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left - CSng(System.Math.Floor(DF_rectStyle.LeftWidth / 2.0))
                        Case Else
                            DF_TopLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left
                    End Select
                    Select Case DF_TopHas2.Result()
                        Case HasLineResult.Bottom
                            ' Horizontal priority moves the right end outward by
                            ' Ceiling(RightWidth/2). With Right = 110, TopWidth = 3 and RightWidth
                            ' = 3: x2 = 110 - 1 + 1 + 2 = 112. With TopWidth 1 the extra is 0 and
                            ' x2 = 111.
                            DF_TopLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra + CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0))
                        Case Else
                            DF_TopLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra
                    End Select
                Case HV.Vertical
                    Select Case DF_TopHas1.Result()
                        Case HasLineResult.Bottom
                            ' Vertical priority moves the start inward instead: Left = 10 and
                            ' LeftWidth = 3 give x1 = 10 + Ceiling(1.5) = 12, just past the left
                            ' line.
                            DF_TopLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left + CSng(System.Math.Ceiling(DF_rectStyle.LeftWidth / 2.0))
                        Case Else
                            DF_TopLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left
                    End Select
                    Select Case DF_TopHas2.Result()
                        Case HasLineResult.Bottom
                            ' Under vertical priority the right end moves inward by
                            ' Floor(RightWidth/2): Right = 110, TopWidth = 3 and RightWidth = 3
                            ' give 110 - 1 + 1 - 1 = 109.
                            DF_TopLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(DF_rectStyle.RightWidth / 2.0))
                        Case Else
                            DF_TopLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra
                    End Select
                Case Else
            End Select
            ' If the adjustments make both ends meet, x2 is moved by 0.1 so that DrawLine never
            ' gets two identical points. The same guard follows every endpoint calculation and
            ' every shadow segment below.
            If DF_TopLinePoints.x1 = DF_TopLinePoints.x2 Then
                DF_TopLinePoints.x2 = DF_TopLinePoints.x2 + 0.1
            End If
        End If

        '線の描画-下----------------------------------------------------------------------
        If DF_rectStyle.DrawFlame.Bottom Then
            DF_PenBottom.Width = DF_rectStyle.BottomWidth
            DF_PenBottom.Color = DF_rectStyle.BottomColor
            DF_PenBottom.CompoundArray = DF_rectStyle.BottomCompoundArray
            DF_PenBottom.DashStyle = DF_rectStyle.BottomDashStyle
            DF_PenBottom.DashOffset = DF_rectStyle.BottomDashOffset
            If DF_rectStyle.BottomDashPattern IsNot Nothing Then
                DF_PenBottom.DashPattern = DF_rectStyle.BottomDashPattern
            End If

            If DF_rectStyle.BottomWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' The bottom line runs along the rectangle's bottom edge. Its corners can also meet
            ' the vertical lines of the row below, so each end checks three neighbouring lines
            ' instead of two.
            DF_BottomLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Bottom
            DF_BottomLinePoints.y2 = DF_BottomLinePoints.y1

            '罫線があるかのチェック（１－全体レイアウト）
            DF_BottomHas1.Right = False         '右側の罫線をチェック(対象セル)
            ' At the left end, Top is this cell's own left line, Left is the bottom line of the
            ' left neighbour, and Bottom is the left line of the cell below. Column 0 and the last
            ' row leave the missing neighbours False.
            DF_BottomHas1.Top = DF_rectStyle.LeftWidth > 0    '上側の罫線をチェック(対象セル)
            If DF_ColPos > 0 Then
                DF_BottomHas1.Left = DAT_ArrayCell(DF_RowPos, DF_ColPos - 1).BottomWidth > 0 '左側の罫線をチェック(エリア外）
            Else
                DF_BottomHas1.Left = False
            End If

            ' Reading the row below is guarded by GetUpperBound(0), the last row index, so on the
            ' last row the lower lines count as absent.
            If DAT_ArrayCell.GetUpperBound(0) > DF_RowPos Then
                DF_BottomHas1.Bottom = DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).LeftWidth > 0 '下側の罫線をチェック(対象セル)
            Else
                DF_BottomHas1.Bottom = False                                                '下側の罫線をチェック(対象セル)
            End If

            '罫線があるかのチェック（２－全体レイアウト）
            DF_BottomHas2.Left = False          '左側の罫線をチェック(対象セル)
            ' At the right end, Top is this cell's right line, Right is the next column's bottom
            ' line, and Bottom is the right line of the cell below.
            DF_BottomHas2.Top = DF_rectStyle.RightWidth > 0    '上側の罫線をチェック(対象セル)
            If DF_ColPos < DAT_ArrayCell.GetUpperBound(1) Then
                DF_BottomHas2.Right = DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).BottomWidth > 0 '右側の罫線をチェック(エリア外）
            Else
                DF_BottomHas2.Right = False
            End If
            If DAT_ArrayCell.GetUpperBound(0) > DF_RowPos Then
                DF_BottomHas2.Bottom = DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).RightWidth > 0  '下側の罫線をチェック(対象セル)
            Else
                DF_BottomHas2.Bottom = False
            End If


            ' Under horizontal priority the bottom line extends over a single vertical line at a
            ' corner, using that line's own width. When Result() reports TopBottom, lines from
            ' above and below both meet the corner, and the end moves inward by half of the
            ' thinner one instead. Example: LeftWidth 3 above and 1 below give Min 1, so x1 = Left
            ' + Ceiling(0.5) = Left + 1.
            Select Case PriorityLineA
                Case HV.Horizontal
                    Select Case DF_BottomHas1.Result()
                        Case HasLineResult.Top
                            DF_BottomLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left - CSng(System.Math.Floor(DF_rectStyle.LeftWidth / 2.0))
                        Case HasLineResult.Bottom
                            ' Only the line from the cell below meets this end, so that cell's
                            ' LeftWidth sets the offset: a width of 2 gives x1 = Left - 1.
                            DF_BottomLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left - CSng(System.Math.Floor((DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).LeftWidth) / 2.0))
                        Case HasLineResult.TopBottom
                            DF_BottomLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left + CSng(System.Math.Ceiling((Min(DF_rectStyle.LeftWidth, (DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).LeftWidth))) / 2.0))
                        Case Else
                            DF_BottomLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left
                    End Select
                    Select Case DF_BottomHas2.Result()
                        Case HasLineResult.Top
                            DF_BottomLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra + CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0))
                        Case HasLineResult.Bottom
                            DF_BottomLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra + CSng(System.Math.Ceiling(DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).RightWidth / 2.0))
                        Case HasLineResult.TopBottom
                            ' With lines above and below the right end, the end is pulled left by
                            ' Floor(Min/2) instead of extending. RightWidth 3 and 5 give Min 3 and
                            ' Floor(1.5) = 1, so x2 = Right - 1 + extra - 1.
                            DF_BottomLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(Min(DF_rectStyle.RightWidth, DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).RightWidth) / 2.0))
                        Case Else
                            DF_BottomLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra
                    End Select
                ' Vertical priority keeps the bottom line inside the vertical lines at both ends.
                ' TopLeftBottom is grouped with TopBottom here, so it also uses the thinner of the
                ' lines above and below.
                Case HV.Vertical
                    Select Case DF_BottomHas1.Result()
                        Case HasLineResult.Top
                            DF_BottomLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left + CSng(System.Math.Ceiling(DF_rectStyle.LeftWidth / 2.0))
                        Case HasLineResult.Bottom
                            DF_BottomLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left + CSng(System.Math.Ceiling(DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).LeftWidth / 2.0))
                        Case HasLineResult.TopLeftBottom, HasLineResult.TopBottom
                            DF_BottomLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left + CSng(System.Math.Ceiling((Min(DF_rectStyle.LeftWidth, DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).LeftWidth)) / 2.0))
                        Case Else
                            DF_BottomLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left
                    End Select
                    Select Case DF_BottomHas2.Result()
                        Case HasLineResult.Top
                            DF_BottomLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(DF_rectStyle.RightWidth / 2.0))
                        Case HasLineResult.Bottom
                            DF_BottomLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).RightWidth / 2.0))
                        Case HasLineResult.TopLeftBottom, HasLineResult.TopBottom
                            DF_BottomLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(Min(DF_rectStyle.RightWidth, DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).RightWidth) / 2.0))
                        Case Else
                            DF_BottomLinePoints.x2 = DF_rectStyle.AreaRectForFlame.Right - 1 + DF_WideLineEndExtra
                    End Select
            End Select
            If DF_BottomLinePoints.x1 = DF_BottomLinePoints.x2 Then
                DF_BottomLinePoints.x2 = DF_BottomLinePoints.x2 + 0.1
            End If
        End If

        '線の描画-右----------------------------------------------------------------------
        If DF_rectStyle.DrawFlame.Right Then
            DF_PenRight.Width = DF_rectStyle.RightWidth
            DF_PenRight.Color = DF_rectStyle.RightColor
            DF_PenRight.CompoundArray = DF_rectStyle.RightCompoundArray
            DF_PenRight.DashStyle = DF_rectStyle.RightDashStyle
            DF_PenRight.DashOffset = DF_rectStyle.RightDashOffset

            If DF_rectStyle.RightDashPattern IsNot Nothing Then
                DF_PenRight.DashPattern = DF_rectStyle.RightDashPattern
            End If
            If DF_rectStyle.RightWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' The right line is vertical at the rectangle's right edge, so x1 and x2 are fixed and
            ' only y1 and y2 are adjusted.
            DF_RightLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Right
            DF_RightLinePoints.x2 = DF_RightLinePoints.x1

            '罫線があるかのチェック
            DF_RightHas1.Bottom = False        '下側の罫線をチェック(対象セル)
            ' At the top end, Left is this cell's top line, Top is the right line of the row
            ' above, and Right is the next column's top line; Bottom is cleared. The shadow pass
            ' later reads these flags again.
            DF_RightHas1.Left = DF_rectStyle.TopWidth > 0         '左側の罫線をチェック(対象セル)
            If DF_RowPos > 0 Then
                DF_RightHas1.Top = DAT_ArrayCell(DF_RowPos - 1, DF_ColPos).RightWidth > 0 '上側の罫線をチェック(エリア外）
            Else
                DF_RightHas1.Top = False
            End If

            If DAT_ArrayCell.GetUpperBound(1) > DF_ColPos Then
                DF_RightHas1.Right = DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).TopWidth > 0 '右側の罫線をチェック(対象セル)
            Else
                DF_RightHas1.Right = False '右側の罫線をチェック(対象セル)
            End If

            DF_RightHas2.Top = False            '上側の罫線をチェック(対象セル)
            ' At the bottom end, Left is this cell's bottom line, Bottom is the right line of the
            ' row below, and Right is the next column's bottom line; Top is cleared.
            DF_RightHas2.Left = DF_rectStyle.BottomWidth > 0         '左側の罫線をチェック(対象セル)
            If DAT_ArrayCell.GetUpperBound(0) > DF_RowPos Then
                DF_RightHas2.Bottom = DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).RightWidth > 0 '下側の罫線をチェック(対象セル)
            Else
                DF_RightHas2.Bottom = False '下側の罫線をチェック(対象セル)
            End If
            If DF_ColPos < DAT_ArrayCell.GetUpperBound(1) Then
                DF_RightHas2.Right = DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).BottomWidth > 0   '右側の罫線をチェック(対象セル)
            Else
                DF_RightHas2.Right = False '右側の罫線をチェック(対象セル)
            End If

            ' Under horizontal priority the right line gives way at its corners. It starts
            ' Ceiling(w/2) below the top edge and ends Floor(w/2) above its bottom end. Example:
            ' Top = 20 and TopWidth = 3 give y1 = 22. When horizontal lines meet from both sides
            ' (LeftRight and the groupings with it), the thinner width is used.
            Select Case PriorityLineA
                Case HV.Horizontal
                    Select Case DF_RightHas1.Result()
                        Case HasLineResult.Left
                            DF_RightLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top + CSng(System.Math.Ceiling(DF_rectStyle.TopWidth / 2.0))
                        Case HasLineResult.Right
                            DF_RightLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top + CSng(System.Math.Ceiling(DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).TopWidth / 2.0))
                        Case HasLineResult.TopLeftRight, HasLineResult.LeftRight
                            DF_RightLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top + CSng(System.Math.Ceiling((Min(DF_rectStyle.TopWidth, DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).TopWidth)) / 2.0))
                        Case Else
                            DF_RightLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top
                    End Select
                    Select Case DF_RightHas2.Result()
                        Case HasLineResult.Left
                            DF_RightLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(DF_rectStyle.BottomWidth / 2.0))
                        Case HasLineResult.Right
                            DF_RightLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).BottomWidth / 2.0))
                        Case HasLineResult.LeftRight, HasLineResult.LeftRightBottom
                            DF_RightLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(Min(DF_rectStyle.BottomWidth, DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).BottomWidth) / 2.0))
                        Case Else
                            DF_RightLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra
                    End Select
                Case HV.Vertical
                    Select Case DF_RightHas1.Result()
                        Case HasLineResult.Left
                            ' Vertical priority extends the right line past the corner instead:
                            ' Top = 20 and TopWidth = 3 give y1 = 20 - 1 = 19. With horizontal
                            ' lines on both sides (LeftRight) it still starts inside, by Ceiling
                            ' of half the thinner width.
                            DF_RightLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top - CSng(System.Math.Floor(DF_rectStyle.TopWidth / 2.0))
                        Case HasLineResult.Right
                            DF_RightLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top - CSng(System.Math.Floor(DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).TopWidth / 2.0))
                        Case HasLineResult.LeftRight
                            DF_RightLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top + CSng(System.Math.Ceiling(Min(DF_rectStyle.TopWidth, DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).TopWidth) / 2.0))
                        Case Else
                            DF_RightLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top
                    End Select
                    Select Case DF_RightHas2.Result()
                        Case HasLineResult.Left
                            DF_RightLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0))
                        Case HasLineResult.Right
                            DF_RightLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra + CSng(System.Math.Ceiling(DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).BottomWidth / 2.0))
                        Case HasLineResult.LeftRight
                            ' With horizontal lines on both sides, the bottom end is pulled up by
                            ' Floor(Min/2), just like the top end. The single-line cases above
                            ' extend it downward by Ceiling instead.
                            DF_RightLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(Min(DF_rectStyle.BottomWidth, DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).BottomWidth) / 2.0))
                        Case Else
                            DF_RightLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra
                    End Select
                Case Else
            End Select
            If DF_RightLinePoints.y1 = DF_RightLinePoints.y2 Then
                DF_RightLinePoints.y2 = DF_RightLinePoints.y2 + 0.1
            End If
        End If

        '線の描画-左----------------------------------------------------------------------
        If DF_rectStyle.DrawFlame.Left Then
            DF_PenLeft.Width = DF_rectStyle.LeftWidth
            DF_PenLeft.Color = DF_rectStyle.LeftColor
            DF_PenLeft.CompoundArray = DF_rectStyle.LeftCompoundArray
            DF_PenLeft.DashStyle = DF_rectStyle.LeftDashStyle
            DF_PenLeft.DashOffset = DF_rectStyle.LeftDashOffset
            If DF_rectStyle.LeftDashPattern IsNot Nothing Then
                DF_PenLeft.DashPattern = DF_rectStyle.LeftDashPattern
            End If
            If DF_rectStyle.LeftWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' The left line is vertical at the rectangle's left edge; only its y endpoints change.
            DF_LeftLinePoints.x1 = DF_rectStyle.AreaRectForFlame.Left
            DF_LeftLinePoints.x2 = DF_LeftLinePoints.x1

            '罫線があるかのチェック
            DF_LeftHas1.Bottom = False         '下側の罫線をチェック(対象セル)
            DF_LeftHas1.Left = False           '左側の罫線をチェック(対象セル)
            ' Only two flags are live at each end of the left line. Right is this cell's own top
            ' or bottom line, and Top or Bottom is the left line of the row above or below. Left
            ' neighbours are never consulted, so the Result() cases below act only on Right.
            DF_LeftHas1.Right = DF_rectStyle.TopWidth > 0   '右側の罫線をチェック(対象セル)
            If DF_RowPos > 0 Then
                DF_LeftHas1.Top = DAT_ArrayCell(DF_RowPos - 1, DF_ColPos).LeftWidth > 0 '上側の罫線をチェック(エリア外）
            Else
                DF_LeftHas1.Top = False
            End If
            DF_LeftHas2.Top = False             '上側の罫線をチェック(対象セル)
            DF_LeftHas2.Left = False            '左側の罫線をチェック(対象セル)
            DF_LeftHas2.Right = DF_rectStyle.BottomWidth > 0  '右側の罫線をチェック(対象セル)
            If DF_RowPos < DAT_ArrayCell.GetUpperBound(0) Then
                DF_LeftHas2.Bottom = DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).LeftWidth > 0 '下側の罫線をチェック(エリア外）
            Else
                DF_LeftHas2.Bottom = False          '下側の罫線をチェック(対象セル)
            End If


            ' Under horizontal priority the left line starts Ceiling(TopWidth/2) below the top and
            ' ends Floor(BottomWidth/2) above the bottom end when this cell has those lines.
            ' Example: Top = 20, TopWidth 3, Bottom = 60, BottomWidth 3 and LeftWidth 1 give y1 =
            ' 22 and y2 = 60 - 1 + 0 - 1 = 58.
            Select Case PriorityLineA
                Case HV.Horizontal
                    Select Case DF_LeftHas1.Result()
                        Case HasLineResult.Right
                            DF_LeftLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top + CSng(System.Math.Ceiling(DF_rectStyle.TopWidth / 2.0))
                        Case Else
                            DF_LeftLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top
                    End Select
                    Select Case DF_LeftHas2.Result()
                        Case HasLineResult.Right
                            DF_LeftLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra - CSng(System.Math.Floor(DF_rectStyle.BottomWidth / 2.0))
                        Case Else
                            DF_LeftLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra
                    End Select
                Case HV.Vertical
                    '１つめの点
                    Select Case DF_LeftHas1.Result()
                        Case HasLineResult.Right
                            ' Vertical priority extends the left line over its own top line:
                            ' TopWidth 3 gives y1 = Top - 1.
                            DF_LeftLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top - CSng(System.Math.Floor(DF_rectStyle.TopWidth / 2.0))
                        Case Else
                            DF_LeftLinePoints.y1 = DF_rectStyle.AreaRectForFlame.Top
                    End Select
                    '２つめの点
                    Select Case DF_LeftHas2.Result()
                        Case HasLineResult.Right
                            ' At the bottom it extends by Ceiling(BottomWidth/2): Bottom = 60,
                            ' BottomWidth 3 and LeftWidth 3 give 60 - 1 + 1 + 2 = 62.
                            DF_LeftLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0))
                        Case Else
                            DF_LeftLinePoints.y2 = DF_rectStyle.AreaRectForFlame.Bottom - 1 + DF_WideLineEndExtra
                    End Select

                Case Else
            End Select
            If DF_LeftLinePoints.y1 = DF_LeftLinePoints.y2 Then
                DF_LeftLinePoints.y2 = DF_LeftLinePoints.y2 + 0.1
            End If
        End If


        '線の描画-右(グラデーション設定と影の描画も含む)---------------------------------
        If DF_rectStyle.DrawFlame.Right Then
            ' This shadow pass reads the endpoints and neighbour flags stored by the first pass in
            ' DF_RightLinePoints, DF_RightHas1 and DF_RightHas2, so it must stay after that pass.
            ' DF_WideLineEndExtra is set again here because the shared field still holds the left
            ' side's value, which was computed last.
            If DF_rectStyle.RightWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' A nonzero OrgMergeAppearance for this cell adds a one-unit line just inside the
            ' right line, on the cell's own side. Example: Right = 110 and RightWidth = 3 give x =
            ' 110 - 1 - 1 = 108.
            If OrgMergeAppearance(DF_RowPos, DF_ColPos) <> 0 Then
                DF_ShadowLine.x1 = DF_RightLinePoints.x1 - CSng(System.Math.Floor(DF_rectStyle.RightWidth / 2.0)) - 1
                DF_ShadowLine.x2 = DF_ShadowLine.x1
                ' When this cell's top line meets the right line, the shadow starts one unit below
                ' that line's lower half instead of at the right line's start. Top = 20 and
                ' TopWidth 3 give 20 + 2 + 1 = 23.
                If DF_RightHas1.Left Then
                    DF_ShadowLine.y1 = DF_rectStyle.AreaRectForFlame.Top + CSng(System.Math.Ceiling(DF_rectStyle.TopWidth / 2.0)) + 1
                Else
                    DF_ShadowLine.y1 = DF_RightLinePoints.y1
                End If
                ' With a bottom line, the shadow stops at Bottom - Floor(BottomWidth/2) - 2, which
                ' is 57 for Bottom = 60 and width 3. Without one, it ends where the right line
                ' ends, less the wide-line extension.
                If DF_RightHas2.Left Then
                    DF_ShadowLine.y2 = DF_rectStyle.AreaRectForFlame.Bottom - CSng(System.Math.Floor(DF_rectStyle.BottomWidth / 2.0)) - 2
                Else
                    DF_ShadowLine.y2 = DF_RightLinePoints.y2 - DF_WideLineEndExtra
                End If
                If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                    DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                End If

                ' Every shadow pass follows one color scheme. A setting of 1 tints a border color
                ' of this cell, and a setting of 2 tints the OrgMergeBackColor of the cell the
                ' shadow lies in, and the two take opposite ratios. Above or to the left of a
                ' line, setting 1 uses BrightColorRatioA; below or to the right, it uses
                ' ShadowColorRatioA.
                Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos)
                    Case 1
                        'すべて直接セルに書く場合
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, BrightColorRatioA)
                    Case 2
                        'すべて直接セルの属性で書く場合
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos), ShadowColorRatioA)
                End Select
                BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
            End If

            ' The shadow on the far side of the right line belongs to the next column. It sits
            ' Ceiling(RightWidth/2) right of the centre, so 110 + 2 = 112 for width 3. Its ends
            ' follow that neighbour's top and bottom lines when they meet the corner.
            If DF_ColPos < DAT_ArrayCell.GetUpperBound(1) Then
                If OrgMergeAppearance(DF_RowPos, DF_ColPos + 1) <> 0 Then
                    DF_ShadowLine.x1 = DF_RightLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0))
                    DF_ShadowLine.x2 = DF_ShadowLine.x1
                    ' The neighbour's top line starts the shadow at Top + Ceiling(its width/2).
                    ' The neighbour's bottom line ends it at Bottom - Floor(its width/2) - 1,
                    ' which is 58 for Bottom = 60 and width 3.
                    If DF_RightHas1.Right Then
                        DF_ShadowLine.y1 = DF_rectStyle.AreaRectForFlame.Top + CSng(System.Math.Ceiling(DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).TopWidth / 2.0))
                    Else
                        DF_ShadowLine.y1 = DF_RightLinePoints.y1
                    End If
                    If DF_RightHas2.Right Then
                        DF_ShadowLine.y2 = DF_rectStyle.AreaRectForFlame.Bottom - CSng(System.Math.Floor(DAT_ArrayCell(DF_RowPos, DF_ColPos + 1).BottomWidth / 2.0)) - 1
                    Else
                        DF_ShadowLine.y2 = DF_RightLinePoints.y2 - DF_WideLineEndExtra
                    End If
                    If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                        DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                    End If

                    Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos + 1)
                        Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                            '下側の罫線はある。
                            '下側のセルも直接編集でセル出力する
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                        Case 2

                            '下側の罫線はない
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos + 1), BrightColorRatioA)
                    End Select
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
            Else
                ' In the last column there is no neighbour, so this cell's own Appearance of 1
                ' draws the outer shadow along the whole right line, without any corner trimming.
                If DF_rectStyle.Appearance = 1 Then
                    DF_ShadowLine.x1 = DF_RightLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0))
                    DF_ShadowLine.x2 = DF_ShadowLine.x1
                    DF_ShadowLine.y1 = DF_RightLinePoints.y1
                    DF_ShadowLine.y2 = DF_RightLinePoints.y2 - DF_WideLineEndExtra
                    If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                        DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                    End If
                    DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
            End If
            ' A cap above the right line's top end is drawn when no line meets that end. Under
            ' vertical priority it is also drawn whenever the row above has no right line. The cap
            ' is a horizontal run one unit above y1, split at the line's centre into a left half
            ' and a right half. Each half is coloured for the cell it lies in.
            If (PriorityLineA = HV.Vertical AndAlso (DF_RightHas1.Top = False)) OrElse _
            ((DF_RightHas1.Top Or DF_RightHas1.Left Or DF_RightHas1.Right) = False) Then
                DF_ShadowLine.y1 = DF_RightLinePoints.y1 - 1
                DF_ShadowLine.y2 = DF_ShadowLine.y1
                ' The left half covers x - Floor(w/2) to x - 1, so it exists only for widths above
                ' 1. Width 3 at x = 110 gives 109 to 109, which the guard widens to 109.1. It also
                ' needs a row above with a nonzero setting.
                If (DF_rectStyle.RightWidth > 1) AndAlso (DF_RowPos > 0) AndAlso (OrgMergeAppearance(DF_RowPos - 1, DF_ColPos) <> 0) Then
                    DF_ShadowLine.x1 = DF_RightLinePoints.x1 - CSng(System.Math.Floor(DF_rectStyle.RightWidth / 2.0))
                    DF_ShadowLine.x2 = DF_RightLinePoints.x1 - 1
                    If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                        DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                    End If

                    Select Case OrgMergeAppearance(DF_RowPos - 1, DF_ColPos)
                        Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                            '上側の罫線はある。
                            '上側のセルも直接編集でセル出力する
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, BrightColorRatioA)
                        Case 2
                            '上側の罫線はない
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos - 1, DF_ColPos), ShadowColorRatioA)
                    End Select
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
                ' The right half runs from x to x + Ceiling(w/2) - 1 (110 to 111 for width 3). It
                ' belongs to the diagonal cell above and to the right.
                If (DF_RowPos > 0) AndAlso (DF_ColPos < DAT_ArrayCell.GetUpperBound(1)) Then
                    If OrgMergeAppearance(DF_RowPos - 1, DF_ColPos + 1) <> 0 Then
                        DF_ShadowLine.x1 = DF_RightLinePoints.x1
                        DF_ShadowLine.x2 = DF_RightLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0)) - 1
                        If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                            DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                        End If

                        Select Case OrgMergeAppearance(DF_RowPos - 1, DF_ColPos + 1)
                            Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                                '上側の罫線はある。
                                '上側のセルも直接編集でセル出力する
                                DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, BrightColorRatioA)
                            Case 2
                                '上側の罫線はない
                                DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos - 1, DF_ColPos + 1), ShadowColorRatioA)
                        End Select
                        BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                    End If
                Else
                    ' Without that diagonal cell, the right half is coloured for the cell directly
                    ' above when its setting is 1. The row test keeps index row - 1 inside the
                    ' array.
                    If (DF_RowPos > 0) AndAlso (OrgMergeAppearance(DF_RowPos - 1, DF_ColPos) = 1) Then
                        DF_ShadowLine.x1 = DF_RightLinePoints.x1
                        DF_ShadowLine.x2 = DF_RightLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0)) - 1
                        If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                            DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                        End If
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, BrightColorRatioA)
                        BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                    End If
                End If
            End If

            ' The cap below the bottom end mirrors the one above, using the row below and the
            ' diagonal cell below and to the right. Its trigger is a missing right line below, or
            ' no line at all meeting the bottom end.
            If (PriorityLineA = HV.Vertical AndAlso (DF_RightHas2.Bottom = False)) OrElse _
            ((DF_RightHas2.Bottom Or DF_RightHas2.Left Or DF_RightHas2.Right) = False) Then
                ' The matching cap below the bottom end starts one unit past y2 after removing the
                ' DF_WideLineEndExtra extension.
                DF_ShadowLine.y1 = DF_RightLinePoints.y2 - DF_WideLineEndExtra + 1
                DF_ShadowLine.y2 = DF_ShadowLine.y1
                If (DF_rectStyle.RightWidth > 1) AndAlso (DF_RowPos < DAT_ArrayCell.GetUpperBound(0)) AndAlso (OrgMergeAppearance(DF_RowPos + 1, DF_ColPos) <> 0) Then
                    DF_ShadowLine.x1 = DF_RightLinePoints.x1 - CSng(System.Math.Floor(DF_rectStyle.RightWidth / 2.0))
                    DF_ShadowLine.x2 = DF_RightLinePoints.x1 - 1
                    If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                        DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                    End If

                    Select Case OrgMergeAppearance(DF_RowPos + 1, DF_ColPos)
                        Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                        Case 2
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos + 1, DF_ColPos), BrightColorRatioA)
                    End Select
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
                If (DF_RowPos < DAT_ArrayCell.GetUpperBound(0)) AndAlso (DF_ColPos < DAT_ArrayCell.GetUpperBound(1)) Then
                    If OrgMergeAppearance(DF_RowPos + 1, DF_ColPos + 1) <> 0 Then
                        DF_ShadowLine.x1 = DF_RightLinePoints.x1
                        DF_ShadowLine.x2 = DF_RightLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0)) - 1
                        If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                            DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                        End If

                        Select Case OrgMergeAppearance(DF_RowPos + 1, DF_ColPos + 1)
                            Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                                DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                            Case 2
                                DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos + 1, DF_ColPos + 1), BrightColorRatioA)
                        End Select
                        BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                    End If
                Else
                    ' Without a diagonal cell below-right, the right half falls back to the cell
                    ' directly below when its setting is 1; the last row draws nothing.
                    If (DF_RowPos < DAT_ArrayCell.GetUpperBound(0)) AndAlso (OrgMergeAppearance(DF_RowPos + 1, DF_ColPos) = 1) Then
                        DF_ShadowLine.x1 = DF_RightLinePoints.x1
                        DF_ShadowLine.x2 = DF_RightLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0)) - 1
                        If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                            DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                        End If
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                        BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                    End If
                End If
            End If
        End If

        '線の描画-下（グラデーション設定の影の描画も含む）-------------------------------
        If DF_rectStyle.DrawFlame.Bottom Then
            If DF_rectStyle.BottomWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' This shadow lies on this cell's side of the bottom line, Floor(BottomWidth/2) + 1
            ' above its centre: Bottom = 60 and width 3 give 58.
            If OrgMergeAppearance(DF_RowPos, DF_ColPos) <> 0 Then
                DF_ShadowLine.y1 = DF_BottomLinePoints.y1 - CSng(System.Math.Floor(DF_rectStyle.BottomWidth / 2.0)) - 1
                DF_ShadowLine.y2 = DF_ShadowLine.y1
                ' Its ends stop inside this cell's own left and right lines when present. The left
                ' end is at Left + Ceiling(LeftWidth/2) + 1, and the right end at Right -
                ' Floor(RightWidth/2) - 1.
                If DF_BottomHas1.Top Then
                    DF_ShadowLine.x1 = DF_rectStyle.AreaRectForFlame.Left + CSng(System.Math.Ceiling(DF_rectStyle.LeftWidth / 2.0)) + 1
                Else
                    DF_ShadowLine.x1 = DF_BottomLinePoints.x1
                End If
                If DF_BottomHas2.Top Then
                    DF_ShadowLine.x2 -= CSng(System.Math.Floor(DF_rectStyle.RightWidth / 2.0))
                    DF_ShadowLine.x2 = DF_rectStyle.AreaRectForFlame.Right - CSng(System.Math.Floor(DF_rectStyle.RightWidth / 2.0)) - 1
                Else
                    DF_ShadowLine.x2 = DF_BottomLinePoints.x2 - DF_WideLineEndExtra
                End If
                If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                    DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                End If

                Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos)
                    Case 1
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.BottomColor, BrightColorRatioA)
                    Case 2
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos), ShadowColorRatioA)
                End Select
                BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
            End If

            ' This shadow belongs to the row below and lies just under the pen. The last row has
            ' no such neighbour and instead uses the cell's own Appearance.
            If DF_RowPos < DAT_ArrayCell.GetUpperBound(0) Then
                If OrgMergeAppearance(DF_RowPos + 1, DF_ColPos) <> 0 Then
                    ' The shadow for the row below sits at y + Ceiling(w/2), which is 62 for width
                    ' 3 at 60. Its ends follow the lower cell's left and right lines instead of
                    ' this cell's.
                    DF_ShadowLine.y1 = DF_BottomLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0))
                    DF_ShadowLine.y2 = DF_ShadowLine.y1
                    If DF_BottomHas1.Bottom Then
                        DF_ShadowLine.x1 = DF_rectStyle.AreaRectForFlame.Left + CSng(System.Math.Ceiling(DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).LeftWidth / 2.0)) + 1
                    Else
                        DF_ShadowLine.x1 = DF_BottomLinePoints.x1
                    End If
                    If DF_BottomHas2.Bottom Then
                        DF_ShadowLine.x2 = DF_rectStyle.AreaRectForFlame.Right - CSng(System.Math.Floor(DAT_ArrayCell(DF_RowPos + 1, DF_ColPos).RightWidth / 2.0)) - 1
                    Else
                        DF_ShadowLine.x2 = DF_BottomLinePoints.x2 - DF_WideLineEndExtra
                    End If
                    If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                        DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                    End If

                    Select Case OrgMergeAppearance(DF_RowPos + 1, DF_ColPos)
                        Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.BottomColor, ShadowColorRatioA)
                        Case 2
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos + 1, DF_ColPos), BrightColorRatioA)
                    End Select
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
            Else
                If DF_rectStyle.Appearance = 1 Then
                    DF_ShadowLine.x1 = DF_BottomLinePoints.x1
                    DF_ShadowLine.x2 = DF_BottomLinePoints.x2 - DF_WideLineEndExtra
                    DF_ShadowLine.y1 = DF_BottomLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0))
                    DF_ShadowLine.y2 = DF_ShadowLine.y1
                    If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                        DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                    End If
                    DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.BottomColor, ShadowColorRatioA)
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
            End If

            ' The left-end caps of the bottom line are vertical runs one column left of x1. They
            ' are drawn when nothing meets that end, or under horizontal priority when the left
            ' neighbour has no bottom line. The upper half, y - Floor(w/2) to y - 1, needs a width
            ' above 1 and a left neighbour with a nonzero setting.
            If (PriorityLineA = HV.Horizontal AndAlso (DF_BottomHas1.Left = False)) OrElse _
            ((DF_BottomHas1.Bottom Or DF_BottomHas1.Left Or DF_BottomHas1.Top) = False) Then
                DF_ShadowLine.x1 = DF_BottomLinePoints.x1 - 1
                DF_ShadowLine.x2 = DF_ShadowLine.x1
                If (DF_rectStyle.BottomWidth > 1) AndAlso (DF_ColPos > 0) AndAlso (OrgMergeAppearance(DF_RowPos, DF_ColPos - 1) <> 0) Then
                    DF_ShadowLine.y1 = DF_BottomLinePoints.y1 - CSng(System.Math.Floor(DF_rectStyle.BottomWidth / 2.0))
                    DF_ShadowLine.y2 = DF_BottomLinePoints.y1 - 1
                    If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                        DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                    End If

                    Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos - 1)
                        Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.BottomColor, BrightColorRatioA)
                            '直接編集で書く
                        Case 2
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos - 1), ShadowColorRatioA)

                    End Select
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If

                ' The lower half, y to y + Ceiling(w/2) - 1, belongs to the cell below and to the
                ' left. Width 3 at y = 60 gives 60 to 61.
                If (DF_RowPos < DAT_ArrayCell.GetUpperBound(0)) AndAlso (DF_ColPos > 0) Then
                    If OrgMergeAppearance(DF_RowPos + 1, DF_ColPos - 1) <> 0 Then
                        DF_ShadowLine.y1 = DF_BottomLinePoints.y1
                        DF_ShadowLine.y2 = DF_BottomLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0)) - 1
                        If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                            DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                        End If

                        Select Case OrgMergeAppearance(DF_RowPos + 1, DF_ColPos - 1)
                            Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                                DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.BottomColor, BrightColorRatioA)
                            Case 2
                                DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos + 1, DF_ColPos - 1), ShadowColorRatioA)
                        End Select
                        BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                    End If
                Else
                    ' Without a lower-left cell, a left neighbour with setting 1 colours the lower
                    ' half. In column 0 nothing is drawn here.
                    If (DF_ColPos > 0) AndAlso (OrgMergeAppearance(DF_RowPos, DF_ColPos - 1) = 1) Then
                        DF_ShadowLine.y1 = DF_BottomLinePoints.y1
                        DF_ShadowLine.y2 = DF_BottomLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0)) - 1
                        If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                            DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                        End If
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.BottomColor, BrightColorRatioA)
                        BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                    End If
                End If
            End If
            ' The right end of the bottom line gets the same caps, one column right of the line's
            ' end after removing DF_WideLineEndExtra. The upper half is drawn only for widths above
            ' 1.
            If (PriorityLineA = HV.Horizontal AndAlso (DF_BottomHas2.Right = False)) OrElse _
            ((DF_BottomHas2.Bottom Or DF_BottomHas2.Top Or DF_BottomHas2.Right) = False) Then

                DF_ShadowLine.x1 = DF_BottomLinePoints.x2 - DF_WideLineEndExtra + 1
                DF_ShadowLine.x2 = DF_ShadowLine.x1
                ' Upper half of the right-end cap, for widths above 1. In the last column only the
                ' grid's bottom-right cell, with its own setting of 1, produces it.
                If DF_rectStyle.BottomWidth > 1 Then
                    If DF_ColPos < DAT_ArrayCell.GetUpperBound(1) Then
                        If OrgMergeAppearance(DF_RowPos, DF_ColPos + 1) <> 0 Then
                            DF_ShadowLine.y1 = DF_BottomLinePoints.y1 - CSng(System.Math.Floor(DF_rectStyle.BottomWidth / 2.0))
                            DF_ShadowLine.y2 = DF_BottomLinePoints.y1 - 1
                            If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                                DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                            End If

                            Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos + 1)
                                Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                                    DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                                Case 2
                                    DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos + 1), BrightColorRatioA)
                            End Select
                            BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                        End If
                    Else
                        If (DF_RowPos = DAT_ArrayCell.GetUpperBound(0)) AndAlso (OrgMergeAppearance(DF_RowPos, DF_ColPos) = 1) Then
                            DF_ShadowLine.y1 = DF_BottomLinePoints.y1 - CSng(System.Math.Floor(DF_rectStyle.BottomWidth / 2.0))
                            DF_ShadowLine.y2 = DF_BottomLinePoints.y1 - 1
                            If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                                DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                            End If
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.BottomColor, ShadowColorRatioA)
                            BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                        End If
                    End If
                End If

                ' The lower half comes from the diagonal cell below and to the right. Failing
                ' that, it comes from the right neighbour with setting 1, and in the last column
                ' from the cell's own setting of 1.
                If (DF_RowPos < DAT_ArrayCell.GetUpperBound(0)) AndAlso (DF_ColPos < DAT_ArrayCell.GetUpperBound(1)) Then
                    If OrgMergeAppearance(DF_RowPos + 1, DF_ColPos + 1) <> 0 Then
                        DF_ShadowLine.y1 = DF_BottomLinePoints.y1
                        DF_ShadowLine.y2 = DF_BottomLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0)) - 1
                        If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                            DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                        End If

                        Select Case OrgMergeAppearance(DF_RowPos + 1, DF_ColPos + 1)
                            Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                                If DF_rectStyle.RightWidth Then
                                    DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                                End If
                            Case 2
                                DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos + 1, DF_ColPos + 1), BrightColorRatioA)
                        End Select
                        BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                    End If

                Else
                    If DF_ColPos < DAT_ArrayCell.GetUpperBound(1) Then
                        If OrgMergeAppearance(DF_RowPos, DF_ColPos + 1) = 1 Then
                            DF_ShadowLine.y1 = DF_BottomLinePoints.y1
                            DF_ShadowLine.y2 = DF_BottomLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0)) - 1
                            If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                                DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                            End If
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                            BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                        End If
                    Else
                        If OrgMergeAppearance(DF_RowPos, DF_ColPos) = 1 Then
                            DF_ShadowLine.y1 = DF_BottomLinePoints.y1
                            DF_ShadowLine.y2 = DF_BottomLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0))
                            If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                                DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                            End If
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                            BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                        End If
                    End If
                End If
            End If
        End If


        '線の描画-左(グラデーション設定と影の描画も含む)---------------------------------
        If DF_rectStyle.DrawFlame.Left Then
            '枠の左線の描画
            If DF_rectStyle.LeftWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If

            ' The left line's shadow lies on the cell's own side, at x + Ceiling(LeftWidth/2):
            ' Left = 10 and width 3 give 12. It ends at Ceiling of half the top and bottom widths
            ' when those lines exist, and otherwise follows the left line's endpoints.
            If OrgMergeAppearance(DF_RowPos, DF_ColPos) <> 0 Then
                DF_ShadowLine.x1 = DF_LeftLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.LeftWidth / 2.0))
                DF_ShadowLine.x2 = DF_ShadowLine.x1
                If DF_LeftHas1.Right Then
                    DF_ShadowLine.y1 = DF_rectStyle.AreaRectForFlame.Top + CSng(System.Math.Ceiling(DF_rectStyle.TopWidth / 2.0))
                Else
                    DF_ShadowLine.y1 = DF_LeftLinePoints.y1
                End If
                If DF_LeftHas2.Right Then
                    DF_ShadowLine.y2 = DF_rectStyle.AreaRectForFlame.Bottom - CSng(System.Math.Ceiling(DF_rectStyle.BottomWidth / 2.0))
                Else
                    DF_ShadowLine.y2 = DF_LeftLinePoints.y2 - DF_WideLineEndExtra
                End If
                If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                    DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                End If

                Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos)
                    Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.LeftColor, ShadowColorRatioA)
                    Case 2
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos), BrightColorRatioA)
                        '左線の影の描画部分
                End Select
                BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
            End If

            ' The cap above the left line is drawn only at a free top end. The cap below it
            ' has no such condition and depends only on the row below.
            If (PriorityLineA = HV.Vertical AndAlso (DF_LeftHas1.Top = False)) OrElse _
            ((DF_LeftHas1.Top Or DF_LeftHas1.Right) = False) Then
                ' The top cap spans x1 to x1 + Ceiling(w/2) - 1, one unit above y1, and is
                ' coloured for the row above. For width 1 that is a single point, which the guard
                ' widens to 0.1.
                If (DF_RowPos > 0) AndAlso (OrgMergeAppearance(DF_RowPos - 1, DF_ColPos) <> 0) Then
                    DF_ShadowLine.x1 = DF_LeftLinePoints.x1
                    DF_ShadowLine.x2 = DF_LeftLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.LeftWidth / 2.0)) - 1
                    DF_ShadowLine.y1 = DF_LeftLinePoints.y1 - 1
                    DF_ShadowLine.y2 = DF_ShadowLine.y1
                    If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                        DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                    End If

                    Select Case OrgMergeAppearance(DF_RowPos - 1, DF_ColPos)
                        Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                            '上側の罫線はある。
                            '上側のセルも直接編集でセル出力する
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, BrightColorRatioA)
                        Case 2
                            '上側の罫線はない
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos - 1, DF_ColPos), ShadowColorRatioA)
                    End Select
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
            End If

            ' The bottom cap needs a row below with a nonzero setting; the last row has no
            ' alternative here, unlike the right and bottom passes.
            If (DF_RowPos < DAT_ArrayCell.GetUpperBound(0)) AndAlso (OrgMergeAppearance(DF_RowPos + 1, DF_ColPos) <> 0) Then
                DF_ShadowLine.x1 = DF_LeftLinePoints.x1
                DF_ShadowLine.x2 = DF_LeftLinePoints.x1 + CSng(System.Math.Ceiling(DF_rectStyle.LeftWidth / 2.0)) - 1
                ' The cap sits one unit below the bottom end of the left line after removing the
                ' DF_WideLineEndExtra extension.
                DF_ShadowLine.y1 = DF_LeftLinePoints.y2 - DF_WideLineEndExtra + 1
                DF_ShadowLine.y2 = DF_ShadowLine.y1
                If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                    DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                End If

                Select Case OrgMergeAppearance(DF_RowPos + 1, DF_ColPos)
                    Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                        '下側の罫線はある。
                        '下側のセルも直接編集でセル出力する
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.RightColor, ShadowColorRatioA)
                    Case 2
                        'オブジェクトの背景色で下の線を引く
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos + 1, DF_ColPos), BrightColorRatioA)
                End Select
                BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
            End If
        End If

        '線の描画-上(グラデーション設定の影の描画も含む)---------------------------------
        If DF_rectStyle.DrawFlame.Top Then
            If DF_rectStyle.TopWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If

            ' The top line's shadow sits on the cell's own side, Ceiling(TopWidth/2) below the
            ' line. Top = 20 and width 3 give 22, the same row where the right and left lines
            ' start under horizontal priority.
            If OrgMergeAppearance(DF_RowPos, DF_ColPos) <> 0 Then
                DF_ShadowLine.y1 = DF_TopLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.TopWidth / 2.0))
                DF_ShadowLine.y2 = DF_ShadowLine.y1
                ' Its left end starts one unit past the left line's inner half, at Left +
                ' Ceiling(LeftWidth/2) + 1. Its right end is at Right - Ceiling(RightWidth/2) when
                ' this cell has a right line.
                If DF_TopHas1.Bottom Then
                    DF_ShadowLine.x1 = DF_rectStyle.AreaRectForFlame.Left + CSng(System.Math.Ceiling(DF_rectStyle.LeftWidth / 2.0)) + 1
                Else
                    DF_ShadowLine.x1 = DF_TopLinePoints.x1
                End If
                If DF_TopHas2.Bottom Then
                    DF_ShadowLine.x2 = DF_rectStyle.AreaRectForFlame.Right - CSng(System.Math.Ceiling(DF_rectStyle.RightWidth / 2.0))
                Else
                    DF_ShadowLine.x2 = DF_TopLinePoints.x2 - DF_WideLineEndExtra
                End If
                If DF_ShadowLine.x1 = DF_ShadowLine.x2 Then
                    DF_ShadowLine.x2 = DF_ShadowLine.x2 + 0.1
                End If

                Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos)
                    Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.TopColor, ShadowColorRatioA)
                    Case 2
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos), BrightColorRatioA)
                End Select
                BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
            End If

            If (PriorityLineA = HV.Horizontal AndAlso (DF_TopHas1.Left = False)) OrElse _
            ((DF_TopHas1.Bottom Or DF_TopHas1.Left) = False) Then
                ' The left cap is a vertical run one column left of x1, covering y to y +
                ' Ceiling(w/2) - 1 (20 to 21 for width 3). It needs a left neighbour with a
                ' nonzero setting, and there is no last-column or first-column alternative.
                If (DF_ColPos > 0) AndAlso (OrgMergeAppearance(DF_RowPos, DF_ColPos - 1) <> 0) Then
                    DF_ShadowLine.x1 = DF_TopLinePoints.x1 - 1
                    DF_ShadowLine.x2 = DF_ShadowLine.x1
                    DF_ShadowLine.y1 = DF_TopLinePoints.y1
                    DF_ShadowLine.y2 = DF_TopLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.TopWidth / 2.0)) - 1
                    If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                        DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                    End If

                    Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos - 1)
                        Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.TopColor, BrightColorRatioA)
                        Case 2
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos - 1), ShadowColorRatioA)
                    End Select
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
            End If
            If (PriorityLineA = HV.Horizontal AndAlso (DF_TopHas2.Right = False)) OrElse _
            ((DF_TopHas2.Bottom Or DF_TopHas2.Right) = False) Then
                ' The right cap needs a next column with a nonzero setting; in the last column no
                ' right cap is drawn for the top line.
                If (DF_ColPos < DAT_ArrayCell.GetUpperBound(1)) AndAlso (OrgMergeAppearance(DF_RowPos, DF_ColPos + 1) <> 0) Then
                    ' The right cap sits one column past the top line's end after removing
                    ' DF_WideLineEndExtra.
                    DF_ShadowLine.x1 = DF_TopLinePoints.x2 - DF_WideLineEndExtra + 1
                    DF_ShadowLine.x2 = DF_ShadowLine.x1
                    DF_ShadowLine.y1 = DF_TopLinePoints.y1
                    DF_ShadowLine.y2 = DF_TopLinePoints.y1 + CSng(System.Math.Ceiling(DF_rectStyle.TopWidth / 2.0)) - 1
                    If DF_ShadowLine.y1 = DF_ShadowLine.y2 Then
                        DF_ShadowLine.y2 = DF_ShadowLine.y2 + 0.1
                    End If

                    Select Case OrgMergeAppearance(DF_RowPos, DF_ColPos + 1)
                        Case 1   '2：直接編集属性だけ、1：集約するが直接編集を書く、0：直接編集を無視
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(DF_rectStyle.TopColor, ShadowColorRatioA)
                        Case 2
                            DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(OrgMergeBackColor(DF_RowPos, DF_ColPos + 1), BrightColorRatioA)
                    End Select
                    BGraphics.DrawLine(DF_PenShadow, DF_ShadowLine.x1, DF_ShadowLine.y1, DF_ShadowLine.x2, DF_ShadowLine.y2)
                End If
            End If
        End If


        '線の描画-下---------------------------------------------------------------------
        If DF_rectStyle.DrawFlame.Bottom Then
            ' The main lines are drawn only after every shadow, so each one paints over the shadow
            ' pixels it overlaps. Where they share a corner, later lines cover earlier ones:
            ' bottom first, then right and top, and left last.
            BGraphics.DrawLine(DF_PenBottom, DF_BottomLinePoints.x1, DF_BottomLinePoints.y1, DF_BottomLinePoints.x2, DF_BottomLinePoints.y2)
        End If
        '線の描画-右---------------------------------------------------------------------
        If DF_rectStyle.DrawFlame.Right Then
            BGraphics.DrawLine(DF_PenRight, DF_RightLinePoints.x1, DF_RightLinePoints.y1, DF_RightLinePoints.x2, DF_RightLinePoints.y2)
        End If
        '線の描画-上---------------------------------------------------------------------
        If DF_rectStyle.DrawFlame.Top Then
            BGraphics.DrawLine(DF_PenTop, DF_TopLinePoints.x1, DF_TopLinePoints.y1, DF_TopLinePoints.x2, DF_TopLinePoints.y2)
        End If
        '線の描画-左---------------------------------------------------------------------
        If DF_rectStyle.DrawFlame.Left Then
            BGraphics.DrawLine(DF_PenLeft, DF_LeftLinePoints.x1, DF_LeftLinePoints.y1, DF_LeftLinePoints.x2, DF_LeftLinePoints.y2)
        End If
    End Sub


End Class
End Namespace
