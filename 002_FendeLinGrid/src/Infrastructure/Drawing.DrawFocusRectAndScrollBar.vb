' Draws the focus frame around a selected cell range, lays out the grid's vertical and horizontal
' scroll bars, and runs middle-button panning. DrawFocusRect reads cell rectangles from
' DAT_ArrayCell and fills up to four border strips onto BGraphics. DrawScrollBar pins each bar
' inside DAT_GridFlameStyle.AreaRect, records how many columns and rows are visible, copies range
' and step values from ScrollIndexA, then paints the corner square and, while panning, the pan
' marker at PanCenterLocationA. Ckg_MouseDown starts or ends DrawPan, whose loop moves TopRow and
' LeftCol by the pointer's offset from that marker and calls Draw until PanVisibleA is cleared.
Imports System.Drawing.Imaging
Imports System.Threading

Namespace Infrastructure
Partial Public Class Drawing

    ''' <summary>
    ''' The frame encloses the area from the first cell's top-left to the second cell's
    ''' bottom-right; that combined area is written back through the ByRef DFRRectangleD, and every
    ''' strip of thickness RectLineWidthA is drawn just outside it.
    ''' </summary>
    Friend Sub DrawFocusRect(ByVal CellPosD As CellArea, ByVal FrameShowD As FrameShow, ByVal FlameColor As Color, ByRef DFRRectangleD As Rectangle, ByVal RectLineWidthA As Integer, ByVal FillA As Boolean)

        ' Row1 = -1 means there is no selection, so nothing is drawn and DFRRectangleD keeps the
        ' caller's value.
        If CellPosD.Row1 = -1 Then Exit Sub
        Try
            ' DFRRectangleD is set before the second cell is looked up, so if that lookup fails
            ' with an out-of-range index the caller still gets the first cell's rectangle.
            DFRRectangleD = CKG.DrawingA.DAT_ArrayCell(CellPosD.Row1, CellPosD.Col1).AreaRect
            ' When the bottom-right cell belongs to a merge, its MergeRow/MergeCol are turned into
            ' an array position by PosFromIndex and that cell's rectangle becomes the far corner.
            If CKG.DrawingA.DAT_ArrayCell(CellPosD.Row2, CellPosD.Col2).MergeData.IsMerged Then
                DFRPositionInfo = CKG.KsFunction.PosFromIndex(CKG.DrawingA.DAT_ArrayCell(CellPosD.Row2, CellPosD.Col2).MergeData.MergeRow, CKG.DrawingA.DAT_ArrayCell(CellPosD.Row2, CellPosD.Col2).MergeData.MergeCol)
                DFRRectangleB = CKG.DrawingA.DAT_ArrayCell(DFRPositionInfo.RowPos, DFRPositionInfo.ColPos).AreaRect
            Else
                DFRRectangleB = CKG.DrawingA.DAT_ArrayCell(CellPosD.Row2, CellPosD.Col2).AreaRect
            End If
        Catch ex As Exception
            ' Positions outside the bounds of DAT_ArrayCell end the call without drawing; any
            ' other exception is rethrown unchanged.
            If ex.GetType.Name = "IndexOutOfRangeException" Then
                Exit Sub
            Else
                Throw
            End If
        End Try
        ' One brush serves all strips and is disposed at the end; the corner fill below reuses it
        ' by changing its Color.
        DFRSolidBrush = New SolidBrush(FlameColor)
        ' Only a multi-cell range is stretched: first cell at X=10, Y=20 and last cell with
        ' Right=160, Bottom=60 give Width 150 and Height 40. A single cell keeps its own
        ' rectangle.
        If CellPosD.Row1 <> CellPosD.Row2 OrElse CellPosD.Col1 <> CellPosD.Col2 Then
            DFRRectangleD.Width = DFRRectangleB.Right - DFRRectangleD.Left
            DFRRectangleD.Height = DFRRectangleB.Bottom - DFRRectangleD.Top
        End If

        'top line
        If FrameShowD.FTop Then
            ' Horizontal strips are widened by one line width on each side so they cover the
            ' corners shared with the side strips; Width 100 and line width 2 give a strip 104
            ' wide starting at X = Left - 2.
            DFRRect.Height = RectLineWidthA
            DFRRect.Width = DFRRectangleD.Width + RectLineWidthA * 2
            DFRRect.X = DFRRectangleD.Left - RectLineWidthA
            DFRRect.Y = DFRRectangleD.Top - RectLineWidthA
            BGraphics.FillRectangle(DFRSolidBrush, DFRRect)
        End If
        'left line
        If FrameShowD.FLeft Then
            DFRRect.Width = RectLineWidthA
            DFRRect.Height = DFRRectangleD.Height + RectLineWidthA * 2
            DFRRect.X = DFRRectangleD.Left - RectLineWidthA
            DFRRect.Y = DFRRectangleD.Top - RectLineWidthA
            BGraphics.FillRectangle(DFRSolidBrush, DFRRect)
        End If
        'bottom line
        If FrameShowD.FBottom Then
            DFRRect.Height = RectLineWidthA
            DFRRect.Width = DFRRectangleD.Width + RectLineWidthA * 2
            DFRRect.X = DFRRectangleD.Left - RectLineWidthA
            ' Rectangle.Bottom is one past the last row of the area, so the bottom strip starts
            ' directly below it.
            DFRRect.Y = DFRRectangleD.Bottom
            BGraphics.FillRectangle(DFRSolidBrush, DFRRect)
        End If
        'Right line
        If FrameShowD.FRight Then
            DFRRect.Width = RectLineWidthA
            DFRRect.Height = DFRRectangleD.Height + RectLineWidthA * 2
            ' Rectangle.Right is one past the last column, so the right strip starts directly
            ' beside the area.
            DFRRect.X = DFRRectangleD.Right
            DFRRect.Y = DFRRectangleD.Top - RectLineWidthA
            BGraphics.FillRectangle(DFRSolidBrush, DFRRect)
        End If

        ' With both right and bottom sides shown, two white blocks cut gaps into the right strip
        ' just above the corner and into the bottom strip just left of it, leaving the outer
        ' corner square coloured. Line width 5 gives gaps 3 deep: X=Right, Y=Bottom-3, 5x3, and
        ' X=Right-3, Y=Bottom, 3x5.
        If FillA Then
            If FrameShowD.FRight AndAlso FrameShowD.FBottom Then
                'filing the focus in circular corneres
                DFRSolidBrush.Color = Color.White
                ' The gap depth is the line width capped at 3 pixels.
                If RectLineWidthA > 3 Then
                    DFRTempWidthA = 3
                Else
                    DFRTempWidthA = RectLineWidthA
                End If
                DFRRect.X = DFRRectangleD.Right
                DFRRect.Y = DFRRectangleD.Bottom - DFRTempWidthA
                DFRRect.Height = DFRTempWidthA
                DFRRect.Width = RectLineWidthA
                BGraphics.FillRectangle(DFRSolidBrush, DFRRect)
                DFRRect.X = DFRRectangleD.Right - DFRTempWidthA
                DFRRect.Y = DFRRectangleD.Bottom
                DFRRect.Height = RectLineWidthA
                DFRRect.Width = DFRTempWidthA
                BGraphics.FillRectangle(DFRSolidBrush, DFRRect)
            End If
        End If
        DFRSolidBrush.Dispose()

    End Sub


    ''' <summary>
    ''' The setter only stores the object in AddInForEndOfDrawA; this property gives no way to read
    ''' it back.
    ''' </summary>
    Public WriteOnly Property AddInForEndOfDraw As Object
        Set(ByVal value As Object)
            Me.AddInForEndOfDrawA = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as above, storing into AddInForFirstOfDrawA.
    ''' </summary>
    Public WriteOnly Property AddInForFirstOfDraw As Object
        Set(ByVal value As Object)
            Me.AddInForFirstOfDrawA = value
        End Set
    End Property

    ''' <summary>
    ''' Besides placing the bars, this sets SeenColsA, RightColIndexA, SeenRowsA, BottomRowIndexA
    ''' and AreaRect2 for later use. Each control property is compared before it is assigned, so a
    ''' control is written only when its value actually changes.
    ''' </summary>
    Private Sub DrawScrollBar()
        Dim ScrollBarCornerRect As Rectangle
        Dim DSBRowLineNumer As Integer
        Dim I As Integer, J As Integer, K As Integer
        Dim L As Integer

        ' With no cells both bars are hidden and both flags cleared, so neither the corner square
        ' nor the pan marker is drawn.
        If IsNoCell() Then
            CKG.VScrollBar1.Visible = False
            CKG.HScrollBar1.Visible = False
            DAT_VerticalScrollVisible = False
            DAT_HorizontalScrollVisible = False
            Exit Sub
        End If

        ' While the mouse is over a scroll bar, positions, visible counts and AreaRect2 are left
        ' untouched; the corner square and pan marker below are still drawn from the current
        ' flags.
        If Not Me.IsMouseOnScrollbar Then

            'sets the scrolling parameters
            If Not CKG.DicGrid.EnabledVScroll Then
                DAT_VerticalScrollVisible = False
                CKG.VScrollBar1.Visible = False
            End If
            If Not CKG.DicGrid.EnabledHScroll Then
                DAT_HorizontalScrollVisible = False
                CKG.HScrollBar1.Visible = False
            End If


            If DAT_VerticalScrollVisible Then


                ' The bar is pinned to the right edge of the frame area: AreaRect.Right 500 and
                ' bar width 17 give Left = 500 - 17 + 1 = 484.
                If CKG.VScrollBar1.Top <> DAT_GridFlameStyle.AreaRect.Top Then
                    CKG.VScrollBar1.Top = DAT_GridFlameStyle.AreaRect.Top
                End If
                If CKG.VScrollBar1.Left <> DAT_GridFlameStyle.AreaRect.Right - CKG.VScrollBar1.Width + 1 Then
                    CKG.VScrollBar1.Left = DAT_GridFlameStyle.AreaRect.Right - CKG.VScrollBar1.Width + 1
                End If
                ' When both bars show, the vertical bar is shortened by the horizontal bar's
                ' height so they don't overlap: Top 0, Bottom 300 and height 17 give 284.
                If DAT_HorizontalScrollVisible Then
                    If CKG.VScrollBar1.Height <> DAT_GridFlameStyle.AreaRect.Bottom - CKG.VScrollBar1.Top - CKG.HScrollBar1.Height + 1 Then
                        CKG.VScrollBar1.Height = DAT_GridFlameStyle.AreaRect.Bottom - CKG.VScrollBar1.Top - CKG.HScrollBar1.Height + 1
                    End If
                Else
                    If CKG.VScrollBar1.Height <> DAT_GridFlameStyle.AreaRect.Bottom - CKG.VScrollBar1.Top + 1 Then
                        CKG.VScrollBar1.Height = DAT_GridFlameStyle.AreaRect.Bottom - CKG.VScrollBar1.Top + 1
                    End If
                End If

                ' Scans row 0 from the last column back and stops at the first column whose left
                ' edge lies left of the bar. SeenColsA becomes the count of columns at least
                ' partly visible and RightColIndexA that column's Index. If no column matches,
                ' both keep their previous values.
                For I = DAT_ArrayCell.GetUpperBound(1) To 0 Step -1
                    If DAT_ArrayCell(0, I).AreaRect.Left < CKG.VScrollBar1.Left Then
                        SeenColsA = I + 1
                        RightColIndexA = DAT_ArrayCol(I).Index
                        Exit For
                    End If
                Next

                ' MakeVScrollIndex has to run first so that VScrollMinimum, VScrollMaximum and
                ' RowLineNumber below reflect the current rows.
                Me.ScrollIndexA.MakeVScrollIndex()
                If CKG.VScrollBar1.Minimum <> Me.ScrollIndexA.VScrollMinimum Then
                    CKG.VScrollBar1.Minimum = Me.ScrollIndexA.VScrollMinimum
                End If
                If CKG.VScrollBar1.SmallChange <> Me.VScrollBarSmallChangeA Then
                    CKG.VScrollBar1.SmallChange = Me.VScrollBarSmallChangeA
                End If
                ' Forced small-change mode uses the raw maximum and makes a page click move only
                ' one small step.
                If Me.ScrollBarSmallChangeForceA Then
                    If CKG.VScrollBar1.Maximum <> Me.ScrollIndexA.VScrollMaximum Then
                        CKG.VScrollBar1.Maximum = Me.ScrollIndexA.VScrollMaximum
                    End If
                    If CKG.VScrollBar1.LargeChange <> Me.VScrollBarSmallChangeA Then
                        CKG.VScrollBar1.LargeChange = Me.VScrollBarSmallChangeA
                    End If
                Else
                    ' Variable mode keeps the raw maximum but drops LargeChange to the small step
                    ' near the end.
                    If Me.VariableScrollA Then
                        If CKG.VScrollBar1.Maximum <> Me.ScrollIndexA.VScrollMaximum Then
                            CKG.VScrollBar1.Maximum = Me.ScrollIndexA.VScrollMaximum
                        End If
                        If Me.ScrollIndexA.RowLineNumber(CKG.DicGrid.TopRow) >= Me.ScrollIndexA.VScrollMaximum - VScrollBarLargeChangeA Then
                            If CKG.VScrollBar1.LargeChange <> Me.VScrollBarSmallChangeA Then
                                CKG.VScrollBar1.LargeChange = Me.VScrollBarSmallChangeA
                            End If
                        Else
                            If CKG.VScrollBar1.LargeChange <> Me.VScrollBarLargeChangeA Then
                                CKG.VScrollBar1.LargeChange = Me.VScrollBarLargeChangeA
                            End If
                        End If
                    Else
                        ' A WinForms ScrollBar's Value can only reach Maximum - LargeChange + 1 by
                        ' user scrolling, so adding LargeChange - 1 lets the thumb reach
                        ' VScrollMaximum: max 100 and large change 10 give Maximum 109, still
                        ' reaching 100.
                        If CKG.VScrollBar1.Maximum <> Me.ScrollIndexA.VScrollMaximum + Me.VScrollBarLargeChangeA - 1 Then
                            CKG.VScrollBar1.Maximum = Me.ScrollIndexA.VScrollMaximum + Me.VScrollBarLargeChangeA - 1
                        End If
                        If CKG.VScrollBar1.LargeChange <> Me.VScrollBarLargeChangeA Then
                            CKG.VScrollBar1.LargeChange = Me.VScrollBarLargeChangeA
                        End If
                    End If
                End If

                ' The value is the top row's line number. Any exception, such as a value outside
                ' Minimum..Maximum, is ignored and the bar keeps its previous value.
                Try
                    DSBRowLineNumer = Me.ScrollIndexA.RowLineNumber(CKG.DicGrid.TopRow)
                    If CKG.VScrollBar1.Value <> DSBRowLineNumer Then
                        CKG.VScrollBar1.Value = DSBRowLineNumer
                    End If
                Catch ex As Exception
                End Try
                CKG.VScrollBar1.Visible = DAT_VerticalScrollVisible

                ' Draws the frame's right line with DOF_PenRight at DOF_RightLinePoints, only when
                ' the frame has a right border width.
                If DAT_GridFlameStyle.RightWidth > 0 Then
                    BGraphics.DrawLine(DOF_PenRight, DOF_RightLinePoints.x1, DOF_RightLinePoints.y1, DOF_RightLinePoints.x2, DOF_RightLinePoints.y2)
                End If
            Else


                ' Without a vertical bar, visible columns are measured against the frame's right
                ' edge instead of the bar.
                For L = DAT_ArrayCell.GetUpperBound(1) To 0 Step -1
                    If DAT_ArrayCell(0, L).AreaRect.Left < DAT_GridFlameStyle.AreaRect.Right Then
                        SeenColsA = L + 1
                        RightColIndexA = DAT_ArrayCol(L).Index
                        Exit For
                    End If
                Next

                CKG.VScrollBar1.Visible = False
            End If

            ' Mirrors the vertical case: the bar is pinned to the bottom edge and narrowed by the
            ' vertical bar's width when both show.
            If DAT_HorizontalScrollVisible Then
                If CKG.HScrollBar1.Top <> DAT_GridFlameStyle.AreaRect.Bottom - CKG.HScrollBar1.Height + 1 Then
                    CKG.HScrollBar1.Top = DAT_GridFlameStyle.AreaRect.Bottom - CKG.HScrollBar1.Height + 1
                End If
                If CKG.HScrollBar1.Left <> DAT_GridFlameStyle.AreaRect.Left Then
                    CKG.HScrollBar1.Left = DAT_GridFlameStyle.AreaRect.Left
                End If
                If DAT_VerticalScrollVisible Then
                    If CKG.HScrollBar1.Width <> DAT_GridFlameStyle.AreaRect.Right - CKG.HScrollBar1.Left - CKG.VScrollBar1.Width + 1 Then
                        CKG.HScrollBar1.Width = DAT_GridFlameStyle.AreaRect.Right - CKG.HScrollBar1.Left - CKG.VScrollBar1.Width + 1
                    End If
                Else
                    If CKG.HScrollBar1.Width <> DAT_GridFlameStyle.AreaRect.Right - CKG.HScrollBar1.Left + 1 Then
                        CKG.HScrollBar1.Width = DAT_GridFlameStyle.AreaRect.Right - CKG.HScrollBar1.Left + 1
                    End If
                End If

                ' Scans column 0 from the last row back to find the last row whose top lies above
                ' the bar, giving SeenRowsA and BottomRowIndexA.
                For J = DAT_ArrayCell.GetUpperBound(0) To 0 Step -1
                    If DAT_ArrayCell(J, 0).AreaRect.Top < CKG.HScrollBar1.Top Then
                        SeenRowsA = J + 1
                        BottomRowIndexA = DAT_ArrayRow(J).Index
                        Exit For
                    End If
                Next

                ' MakeHScrollIndex has to run first so that HScrollMinimum, HScrollMaximum and
                ' ColLineNumber are current.
                Me.ScrollIndexA.MakeHScrollIndex()
                If CKG.HScrollBar1.Minimum <> Me.ScrollIndexA.HScrollMinimum Then
                    CKG.HScrollBar1.Minimum = Me.ScrollIndexA.HScrollMinimum
                End If
                If CKG.HScrollBar1.SmallChange <> Me.HScrollBarSmallChangeA Then
                    CKG.HScrollBar1.SmallChange = Me.HScrollBarSmallChangeA
                End If
                ' Same three modes as the vertical bar, driven by LeftCol's line number and the
                ' horizontal step values.
                If Me.ScrollBarSmallChangeForceA Then
                    If CKG.HScrollBar1.Maximum <> Me.ScrollIndexA.HScrollMaximum Then
                        CKG.HScrollBar1.Maximum = Me.ScrollIndexA.HScrollMaximum
                    End If
                    If CKG.HScrollBar1.LargeChange <> Me.HScrollBarSmallChangeA Then
                        CKG.HScrollBar1.LargeChange = Me.HScrollBarSmallChangeA
                    End If
                Else
                    If Me.VariableScrollA Then
                        If CKG.HScrollBar1.Maximum <> Me.ScrollIndexA.HScrollMaximum Then
                            CKG.HScrollBar1.Maximum = Me.ScrollIndexA.HScrollMaximum
                        End If
                        If Me.ScrollIndexA.ColLineNumber(CKG.DicGrid.LeftCol) >= Me.ScrollIndexA.HScrollMaximum - HScrollBarLargeChangeA Then
                            If CKG.HScrollBar1.LargeChange <> Me.HScrollBarSmallChangeA Then
                                CKG.HScrollBar1.LargeChange = Me.HScrollBarSmallChangeA
                            End If
                        Else
                            If CKG.HScrollBar1.LargeChange <> Me.HScrollBarLargeChangeA Then
                                CKG.HScrollBar1.LargeChange = Me.HScrollBarLargeChangeA
                            End If
                        End If
                    Else
                        If CKG.HScrollBar1.Maximum <> Me.ScrollIndexA.HScrollMaximum + Me.HScrollBarLargeChangeA - 1 Then
                            CKG.HScrollBar1.Maximum = Me.ScrollIndexA.HScrollMaximum + Me.HScrollBarLargeChangeA - 1
                        End If
                        If CKG.HScrollBar1.LargeChange <> Me.HScrollBarLargeChangeA Then
                            CKG.HScrollBar1.LargeChange = Me.HScrollBarLargeChangeA
                        End If
                    End If
                End If

                ' The left column's line number becomes Value; any exception is ignored and the
                ' old value is kept.
                Try
                    K = Me.ScrollIndexA.ColLineNumber(CKG.DicGrid.LeftCol)
                    If CKG.HScrollBar1.Value <> K Then
                        CKG.HScrollBar1.Value = K
                    End If
                Catch ex As Exception
                End Try
                CKG.HScrollBar1.Visible = DAT_HorizontalScrollVisible

                ' Draws the frame's bottom line with DOF_PenBottom, only when the frame has a
                ' bottom border width.
                If DAT_GridFlameStyle.BottomWidth > 0 Then
                    BGraphics.DrawLine(DOF_PenBottom, DOF_BottomLinePoints.x1, DOF_BottomLinePoints.y1, DOF_BottomLinePoints.x2, DOF_BottomLinePoints.y2)
                End If
            Else


                ' Without a horizontal bar, visible rows are measured against the frame's bottom
                ' edge.
                For L = DAT_ArrayCell.GetUpperBound(0) To 0 Step -1
                    If DAT_ArrayCell(L, 0).AreaRect.Top < DAT_GridFlameStyle.AreaRect.Bottom Then
                        SeenRowsA = L + 1
                        BottomRowIndexA = DAT_ArrayRow(L).Index
                        Exit For
                    End If
                Next
                CKG.HScrollBar1.Visible = False
            End If

            ' AreaRect2 is the frame area without the bars, each removed one pixel short of its
            ' size: 500x300 with two 17-pixel bars gives 484x284.
            DAT_GridFlameStyle.AreaRect2 = DAT_GridFlameStyle.AreaRect
            If DAT_HorizontalScrollVisible Then DAT_GridFlameStyle.AreaRect2.Height -= (CKG.HScrollBar1.Height - 1)
            If DAT_VerticalScrollVisible Then DAT_GridFlameStyle.AreaRect2.Width -= (CKG.VScrollBar1.Width - 1)

        End If

        ' The square where both bars meet is painted light grey.
        If DAT_HorizontalScrollVisible And DAT_VerticalScrollVisible Then
            ScrollBarCornerRect = New Rectangle(CKG.VScrollBar1.Left, CKG.HScrollBar1.Top, CKG.VScrollBar1.Width, CKG.HScrollBar1.Height)
            BGraphics.FillRectangle(New SolidBrush(Color.FromArgb(237, 237, 237)), ScrollBarCornerRect)
        End If

        ' The marker bitmap is sized like the matching no-move cursor, cleared to pink, given the
        ' cursor image and a black circle, then washed with half-transparent white. The colour
        ' read at pixel (0,0) after that wash is made transparent, so the corner pixel must stay
        ' background for the cut-out to work.
        If PanVisibleA Then
            If DAT_HorizontalScrollVisible And DAT_VerticalScrollVisible Then
                PanTransparentBrush = New SolidBrush(Color.FromArgb(128, 255, 255, 255))
                PanBitmap = New Bitmap(Cursors.NoMove2D.Size.Width, Cursors.NoMove2D.Size.Height, PixelFormat.Format24bppRgb)
                PanGraphics = Graphics.FromImage(PanBitmap)
                PanGraphics.Clear(Color.Pink)
                PanRect.Size = PanBitmap.Size
                Cursors.NoMove2D.Draw(PanGraphics, PanRect)
            ElseIf DAT_HorizontalScrollVisible Then
                PanTransparentBrush = New SolidBrush(Color.FromArgb(128, 255, 255, 255))
                PanBitmap = New Bitmap(Cursors.NoMoveHoriz.Size.Width, Cursors.NoMoveHoriz.Size.Height, PixelFormat.Format24bppRgb)
                PanGraphics = Graphics.FromImage(PanBitmap)
                PanGraphics.Clear(Color.Pink)
                PanRect.Size = PanBitmap.Size
                Cursors.NoMoveHoriz.Draw(PanGraphics, PanRect)
            ElseIf DAT_VerticalScrollVisible Then
                PanTransparentBrush = New SolidBrush(Color.FromArgb(128, 255, 255, 255))
                PanBitmap = New Bitmap(Cursors.NoMoveVert.Size.Width, Cursors.NoMoveVert.Size.Height, PixelFormat.Format24bppRgb)
                PanGraphics = Graphics.FromImage(PanBitmap)
                PanGraphics.Clear(Color.Pink)
                PanRect.Size = PanBitmap.Size
                Cursors.NoMoveVert.Draw(PanGraphics, PanRect)
            Else
                ' With no bars there is nothing to pan, so the marker is not drawn.
                Exit Sub
            End If
            ' The ellipse is one pixel smaller than the bitmap so its outline stays inside it.
            PanPieRect.Height = PanRect.Height - 1
            PanPieRect.Width = PanRect.Width - 1
            PanGraphics.DrawEllipse(Pens.Black, PanPieRect)
            PanGraphics.FillRectangle(PanTransparentBrush, PanRect)
            PanBitmap.MakeTransparent(PanBitmap.GetPixel(0, 0))
            ' The marker is centred on PanCenterLocationA: a 32x32 bitmap at (200,150) is drawn at
            ' (184,134).
            BGraphics.DrawImage(PanBitmap, CSng(PanCenterLocationA.X - PanBitmap.Width / 2), CSng(PanCenterLocationA.Y - PanBitmap.Height / 2))
            PanGraphics.Dispose()
            PanTransparentBrush.Dispose()
            PanBitmap.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' A call either ends panning (panning off, marker already shown, or exitPan) or starts a loop
    ''' that blocks the caller until PanVisibleA turns false, either through a later mouse-down
    ''' handled during DoEvents or because no bars remain.
    ''' </summary>
    Private Sub DrawPan(ByVal e As MouseEventArgs, Optional ByVal exitPan As Boolean = False)
        'Draws the Pan at its center and moves the grid to the position of the pointer
        'if pan is turned on and not visible or exit true  then it returns to normal curser and make pan invisible
        If PanningA = False Or PanVisibleA = True Or exitPan Then
            If PanVisibleA Then CKG.Cursor = Cursors.Default
            PanVisibleA = False
        Else
            Dim DPXOffset As Integer
            Dim DPYOffset As Integer
            Dim DPSpeedFactor As Double
            PanCenterLocationA = e.Location
            PanVisibleA = True

            'Loop to find the direction and speed od pan
            Do
                ' Any runtime error while measuring the pointer or moving the grid jumps to
                ' STOPDRAWPAN and leaves the method at once.
                On Error GoTo STOPDRAWPAN
                'MOVES GRID BASED ON THE POSITION OF POINTER
                'If the choords of pointer is not within the pan circle then it sets grid striping accordingly
                DPXOffset = CKG.PointToClient(Control.MousePosition).X - PanCenterLocationA.X
                DPYOffset = CKG.PointToClient(Control.MousePosition).Y - PanCenterLocationA.Y
                ' VB's And binds tighter than Or, so this reads as (horizontal bar and X outside
                ' ±22) or (vertical bar and Y outside ±22): a 22-pixel dead zone per axis, counted
                ' only for axes that can scroll.
                If DAT_HorizontalScrollVisible And (DPXOffset < -22 Or DPXOffset > 22) _
                         Or DAT_VerticalScrollVisible And (DPYOffset < -22 Or DPYOffset > 22) Then

                    If DAT_HorizontalScrollVisible And DAT_VerticalScrollVisible Then
                        ' With both bars, speed is the straight-line distance divided by (21 -
                        ' PanSpeedA) and the dominant axis gives the direction. Offset (30, -10)
                        ' with PanSpeedA 11 gives 31.6 / 10 = 3.16, so LeftCol grows by 3.
                        DPSpeedFactor = Math.Sqrt(DPXOffset ^ 2 + DPYOffset ^ 2) / (21 - PanSpeedA)
                        If DPXOffset >= 0 And Math.Abs(DPYOffset) <= DPXOffset Then
                            CKG.Cursor = Cursors.PanEast
                            CKG.DicGrid.LeftCol += CInt(DPSpeedFactor)
                        ElseIf DPXOffset < 0 And Math.Abs(DPYOffset) <= Math.Abs(DPXOffset) Then
                            CKG.Cursor = Cursors.PanWest
                            CKG.DicGrid.LeftCol -= CInt(DPSpeedFactor)
                        ElseIf DPYOffset > 0 Then
                            CKG.Cursor = Cursors.PanSouth
                            CKG.DicGrid.TopRow += CInt(DPSpeedFactor)
                        Else
                            CKG.Cursor = Cursors.PanNorth
                            CKG.DicGrid.TopRow -= CInt(DPSpeedFactor)
                        End If
                    Else
                        If DAT_HorizontalScrollVisible Then
                            If DPXOffset >= 0 Then
                                CKG.Cursor = Cursors.PanEast
                            Else
                                CKG.Cursor = Cursors.PanWest
                            End If
                            ' A single axis uses the signed offset, so the sign sets the
                            ' direction: -45 with PanSpeedA 6 gives -3. CInt rounds half to even,
                            ' so 2.5 becomes 2.
                            DPSpeedFactor = CDbl(DPXOffset) / CDbl(21 - PanSpeedA)
                            CKG.DicGrid.LeftCol += CInt(DPSpeedFactor)
                        ElseIf DAT_VerticalScrollVisible Then
                            If DPYOffset >= 0 Then
                                CKG.Cursor = Cursors.PanSouth
                            Else
                                CKG.Cursor = Cursors.PanNorth
                            End If
                            DPSpeedFactor = CDbl(DPYOffset) / CDbl(21 - PanSpeedA)
                            CKG.DicGrid.TopRow += CInt(DPSpeedFactor)
                        Else
                            ' If neither bar is visible any more, panning stops and the grid is
                            ' redrawn once.
                            CKG.Cursor = Cursors.Default
                            PanVisibleA = False
                            On Error GoTo 0
                            Me.Draw()
                            Exit Do
                        End If
                    End If
                Else
                    ' Inside the dead zone the cursor shows the no-move shape for the directions
                    ' that can scroll.
                    If DAT_HorizontalScrollVisible And DAT_VerticalScrollVisible Then
                        CKG.Cursor = Cursors.NoMove2D
                    ElseIf DAT_HorizontalScrollVisible Then
                        CKG.Cursor = Cursors.NoMoveHoriz
                    ElseIf DAT_VerticalScrollVisible Then
                        CKG.Cursor = Cursors.NoMoveVert
                    Else
                        CKG.Cursor = Cursors.Default
                        PanVisibleA = False
                        On Error GoTo 0
                        Me.Draw()
                        Exit Do
                    End If
                End If

                ' Error trapping is off while messages are pumped and the grid redrawn, so errors
                ' there reach the caller. DoEvents lets a mouse-down reach Ckg_MouseDown, which
                ' can clear PanVisibleA and end the loop after one final Draw.
                On Error GoTo 0
                Application.DoEvents()
                If PanVisibleA = False Then
                    Me.Draw()
                    Exit Do
                End If
                Me.Draw()
                On Error GoTo STOPDRAWPAN
                ' A 10 ms pause between steps sets the panning rate together with the speed
                ' factor.
                Thread.Sleep(10)
            Loop
        End If

STOPDRAWPAN:
    End Sub

#Disable Warning BC42105, BC42105, BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' MC_AlreadyMerge holds one pair per column of its second dimension, with the row in slot 0
    ''' and the column in slot 1. A linear search returns True on an exact match and False when the
    ''' table is empty or has no match.
    ''' </summary>
    Private Function MergeAlready(ByVal row As Integer, ByVal col As Integer) As Boolean
        Dim MAIndexA As Integer
        If MC_AlreadyMerge.GetUpperBound(1) = -1 Then
            Return (False)
        End If
        For MAIndexA = 0 To MC_AlreadyMerge.GetUpperBound(1)
            If MC_AlreadyMerge(0, MAIndexA) = row And MC_AlreadyMerge(1, MAIndexA) = col Then
                Return (True)
            End If
        Next
        Return (False)
    End Function
#Enable Warning BC42105, BC42105, BC42105 ' Function doesn't return a value on all code paths

    Friend Sub Ckg_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

        ' The middle button toggles panning on or off through DrawPan; any other button ends
        ' panning via exitPan.
        If e.Button = MouseButtons.Middle Then
            Me.DrawPan(e)
        Else
            Me.DrawPan(e, True)
        End If

    End Sub

End Class
End Namespace
