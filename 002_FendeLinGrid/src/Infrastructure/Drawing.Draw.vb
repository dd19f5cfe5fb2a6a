' Renders the grid into an off-screen buffer for the screen, straight onto the control in design
' mode, or onto a printer page or a caller's Graphics. Each entry point points BGraphics at its
' target and then calls DrawBase. DrawBase creates the shared pens and brushes, builds frame data
' and runs the first add-in hook. It then paints the wallpaper, evaluates formulas, builds cell
' data and draws the cells, frame, focus, scroll bars, margins and end add-in hook before
' disposing the pens. DrawWallPaper and DrawIcon are helpers that fill shared rectangle fields and
' draw onto BGraphics. IsNowDrawing and NeverDrawA keep screen painting from running while a paint
' is already underway, or while printing or export has changed the grid's size and colors.
Option Strict On
Imports FendeLin.Grid.CustomControl
Imports System.Drawing.Drawing2D
Imports FendeLin.Grid.DataProvider
Imports System.Drawing.Printing
Imports FendeLin.Grid.Infrastructure

Namespace Infrastructure
Partial Public Class Drawing

#Region "Fields"

#End Region '======================================================================================Fields

#Region "Properties"

    ' 描画先とするcovas を取得します

    '描画用バッファを取得します。( バッファを取得後この変数を{Dispose}してはいけません. ）
    '描画用バッファに関連づけられたグラフィック

    '描画中の時、True

    '垂直スクロールバーが表示されているか
    '水平スクロールバーが表示されているか

#End Region '======================================================================================Properties

#Region "Private Methods"

    ''' <summary>
    ''' Paints WallPaper inside FlameRect on BGraphics according to the position mode; with no image
    ''' nothing is drawn. DWP_Rect is the destination and DWP_ImageRect the source region in image
    ''' pixels, both kept at class level rather than per call.
    ''' </summary>
    Private Sub DrawWallPaper(ByVal FlameRect As RectangleF, ByVal WallPaper As Image, ByVal WallPaperMethod As WallPaperPositions)
        If WallPaper Is Nothing Then
            Return
        End If
        Select Case WallPaperMethod
            Case WallPaperPositions.CenterAdjust
                ' Compares aspect ratios as height over width. An image at least as tall, relative
                ' to the frame, fills the full height and is centered across; otherwise it fills
                ' the width and is centered down. Example: a 200x100 frame and a 100x100 image
                ' give 1.0 >= 0.5, so a 100x100 box at X = Left + 50.
                If 1.0 * WallPaper.Size.Height / WallPaper.Size.Width >= FlameRect.Height / FlameRect.Width Then
                    DWP_Rect.Height = FlameRect.Height
                    DWP_Rect.Width = CInt(WallPaper.Size.Width * (FlameRect.Height / WallPaper.Size.Height))
                    DWP_Rect.Y = FlameRect.Top
                    DWP_Rect.X = CInt((FlameRect.Width - DWP_Rect.Width) / 2 + FlameRect.Left)
                Else
                    DWP_Rect.Width = FlameRect.Width
                    DWP_Rect.Height = CInt(WallPaper.Size.Height * (FlameRect.Width / WallPaper.Size.Width))
                    DWP_Rect.X = FlameRect.Left
                    DWP_Rect.Y = CInt((FlameRect.Height - DWP_Rect.Height) / 2 + FlameRect.Top)
                End If
                BGraphics.DrawImage(WallPaper, DWP_Rect)

            Case WallPaperPositions.Center
                ' Draws the image at its own pixel size. Where the frame is smaller than the
                ' image, the frame edge is kept and the middle of the image is cut out; where the
                ' frame is larger, the image is centered in it.
                DWP_Rect = FlameRect
                If FlameRect.Height > WallPaper.Size.Height Then DWP_Rect.Height = WallPaper.Size.Height
                If FlameRect.Width > WallPaper.Size.Width Then DWP_Rect.Width = WallPaper.Size.Width
                ' Source and destination share width and height, so pixels map one to one and
                ' nothing is scaled.
                DWP_ImageRect = DWP_Rect
                If DWP_Rect.Height < WallPaper.Size.Height Then
                    ' Example: a 100-pixel-high frame over a 300-pixel-high image takes 100 source
                    ' rows starting at row 100, the middle third.
                    DWP_ImageRect.Y = (WallPaper.Size.Height - DWP_Rect.Height) / 2
                Else
                    ' Equal heights also land here and give an offset of zero from Top.
                    DWP_Rect.Y = (FlameRect.Height - DWP_Rect.Height) / 2 + FlameRect.Top
                    DWP_ImageRect.Y = 0
                End If
                If DWP_Rect.Width < WallPaper.Size.Width Then
                    DWP_ImageRect.X = (WallPaper.Size.Width - DWP_Rect.Width) / 2
                Else
                    DWP_Rect.X = (FlameRect.Width - DWP_Rect.Width) / 2 + FlameRect.Left
                    DWP_ImageRect.X = 0
                End If
                BGraphics.DrawImage(WallPaper, DWP_Rect, DWP_ImageRect, GraphicsUnit.Pixel)

            Case WallPaperPositions.Tile
                ' Lays copies row by row from the frame's top-left. Tiles that reach the right or
                ' bottom edge are shortened and take the image's top-left part, so nothing spills
                ' past the frame. Example: a 250-wide frame and a 100-wide image give tiles 100,
                ' 100 and 50 wide.
                DWP_TotalHight = 0
                Do
                    DWP_TotalWidth = 0
                    Do
                        If FlameRect.Height - DWP_TotalHight < WallPaper.Size.Height Then
                            DWP_Rect.Height = FlameRect.Height - DWP_TotalHight
                        Else
                            DWP_Rect.Height = WallPaper.Size.Height
                        End If
                        If FlameRect.Width - DWP_TotalWidth < WallPaper.Size.Width Then
                            DWP_Rect.Width = FlameRect.Width - DWP_TotalWidth
                        Else
                            DWP_Rect.Width = WallPaper.Size.Width
                        End If
                        DWP_ImageRect = DWP_Rect
                        DWP_ImageRect.Y = 0
                        DWP_ImageRect.X = 0
                        DWP_Rect.X = DWP_TotalWidth + FlameRect.Left
                        DWP_Rect.Y = DWP_TotalHight + FlameRect.Top
                        BGraphics.DrawImage(WallPaper, DWP_Rect, DWP_ImageRect, GraphicsUnit.Pixel)
                        ' Advancing by the drawn width makes the last, shortened tile end exactly
                        ' at the frame edge, which ends the inner loop. Both loops test at the
                        ' bottom, so a frame of zero width or height still passes through them
                        ' with zero-sized tiles.
                        DWP_TotalWidth += DWP_Rect.Width
                    Loop Until DWP_TotalWidth >= FlameRect.Width
                    ' Every tile in a row has the same height, so the last tile's height is the
                    ' row's height.
                    DWP_TotalHight += DWP_Rect.Height
                Loop Until DWP_TotalHight >= FlameRect.Height
            Case WallPaperPositions.Original
                ' Draws the image unscaled at the frame's top-left, cropped to the frame starting
                ' from the image's own top-left corner.
                DWP_Rect = FlameRect
                If DWP_Rect.Height > WallPaper.Size.Height Then DWP_Rect.Height = WallPaper.Size.Height
                If DWP_Rect.Width > WallPaper.Size.Width Then DWP_Rect.Width = WallPaper.Size.Width
                DWP_ImageRect = DWP_Rect
                DWP_ImageRect.Y = 0
                DWP_ImageRect.X = 0
                BGraphics.DrawImage(WallPaper, DWP_Rect, DWP_ImageRect, GraphicsUnit.Pixel)
            Case WallPaperPositions.Stretch
                ' Scales the image to the whole frame, ignoring its aspect ratio.
                DWP_Rect = FlameRect
                BGraphics.DrawImage(WallPaper, FlameRect)
        End Select
    End Sub

    ''' <summary>
    ''' Picks an icon square for the cell, draws it at the left of ValueAreaRect and returns its
    ''' width, so the caller can offset what follows. Fit modes take the shorter side of the area
    ''' and round it down to the nearest step, up to the mode's own largest step. Example: a 40x30
    ''' area under ResizeOriginSize gives 30, so a 24-pixel icon.
    ''' </summary>
    Private Function DrawIcon(ByRef rectStyle As RectangleStyle, ByRef ValueAreaRect As Rectangle) As Integer
        ' The size mode is looked up per cell. Fixed modes use their size whatever the area, so a
        ' large icon can run past the value area; resize modes depend on the area and stop at
        ' their own largest step.
        Select Case CKG.DicIconSize.GetValue(rectStyle.RowIndex, rectStyle.ColIndex, CellKind.Cell)
            Case IconSizes.FixOriginSize
                DI_IconRect.Height = rectStyle.Icon.Height
            Case IconSizes.Fix16
                DI_IconRect.Height = 16
            Case IconSizes.Fix24
                DI_IconRect.Height = 24
            Case IconSizes.Fix32
                DI_IconRect.Height = 32
            Case IconSizes.Fix48
                DI_IconRect.Height = 48
            Case IconSizes.Fix72
                DI_IconRect.Height = 72
            Case IconSizes.Fix96
                DI_IconRect.Height = 96
            Case IconSizes.Fix128
                DI_IconRect.Height = 128
            Case IconSizes.Fix192
                DI_IconRect.Height = 192
            Case IconSizes.Fix256
                DI_IconRect.Height = 256
            Case IconSizes.ResizeOriginSize
                ' Takes the shorter side of the area; on a square area both sides give the same
                ' value.
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    ' Below 8 the side itself is used, which the drawing step further down treats
                    ' as too small for a real icon.
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Is < 32
                        DI_IconRect.Height = 24
                    Case Is < 48
                        DI_IconRect.Height = 32
                    Case Is < 72
                        DI_IconRect.Height = 48
                    Case Is < 96
                        DI_IconRect.Height = 72
                    Case Is < 128
                        DI_IconRect.Height = 96
                    Case Is < 192
                        DI_IconRect.Height = 128
                    Case Is < 256
                        DI_IconRect.Height = 192
                    Case Else
                        DI_IconRect.Height = 256
                End Select
                ' Only ResizeOriginSize also limits the size to the icon's own height, so that mode never
                ' enlarges a small icon.
                If DI_IconRect.Height > rectStyle.Icon.Size.Height Then
                    DI_IconRect.Height = rectStyle.Icon.Size.Height
                End If
            Case IconSizes.Resize16
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                ' Example: a 40x12 area gives a shorter side of 12, which falls in the below-16
                ' step, so an 8-pixel icon.
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Else
                        DI_IconRect.Height = 16
                End Select
            Case IconSizes.Resize24
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Else
                        DI_IconRect.Height = 24
                End Select
            Case IconSizes.Resize32
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Is < 32
                        DI_IconRect.Height = 24
                    Case Else
                        DI_IconRect.Height = 32
                End Select
            Case IconSizes.Resize48
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Is < 32
                        DI_IconRect.Height = 24
                    Case Is < 48
                        DI_IconRect.Height = 32
                    Case Else
                        DI_IconRect.Height = 48
                End Select
            Case IconSizes.Resize72
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Is < 32
                        DI_IconRect.Height = 24
                    Case Is < 48
                        DI_IconRect.Height = 32
                    Case Is < 72
                        DI_IconRect.Height = 48
                    Case Else
                        DI_IconRect.Height = 72
                End Select
            Case IconSizes.Resize96
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Is < 32
                        DI_IconRect.Height = 24
                    Case Is < 48
                        DI_IconRect.Height = 32
                    Case Is < 72
                        DI_IconRect.Height = 48
                    Case Is < 96
                        DI_IconRect.Height = 72
                    Case Else
                        DI_IconRect.Height = 96
                End Select
            Case IconSizes.Resize128
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Is < 32
                        DI_IconRect.Height = 24
                    Case Is < 48
                        DI_IconRect.Height = 32
                    Case Is < 72
                        DI_IconRect.Height = 48
                    Case Is < 96
                        DI_IconRect.Height = 72
                    Case Is < 128
                        DI_IconRect.Height = 96
                    Case Else
                        DI_IconRect.Height = 128
                End Select
            Case IconSizes.Resize192
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Is < 32
                        DI_IconRect.Height = 24
                    Case Is < 48
                        DI_IconRect.Height = 32
                    Case Is < 72
                        DI_IconRect.Height = 48
                    Case Is < 96
                        DI_IconRect.Height = 72
                    Case Is < 128
                        DI_IconRect.Height = 96
                    Case Is < 192
                        DI_IconRect.Height = 128
                    Case Else
                        DI_IconRect.Height = 192
                End Select
            Case IconSizes.Resize256
                If ValueAreaRect.Height > ValueAreaRect.Width Then
                    DI_Hw = ValueAreaRect.Width
                Else
                    DI_Hw = ValueAreaRect.Height
                End If
                Select Case DI_Hw
                    Case Is < 8
                        DI_IconRect.Height = DI_Hw
                    Case Is < 16
                        DI_IconRect.Height = 8
                    Case Is < 24
                        DI_IconRect.Height = 16
                    Case Is < 32
                        DI_IconRect.Height = 24
                    Case Is < 48
                        DI_IconRect.Height = 32
                    Case Is < 72
                        DI_IconRect.Height = 48
                    Case Is < 96
                        DI_IconRect.Height = 72
                    Case Is < 128
                        DI_IconRect.Height = 96
                    Case Is < 192
                        DI_IconRect.Height = 128
                    Case Is < 256
                        DI_IconRect.Height = 192
                    Case Else
                        DI_IconRect.Height = 256
                End Select
        End Select

        ' The icon is square and left-aligned. It is vertically centered when the area is taller;
        ' otherwise it starts at the top and may extend below the area. CInt rounds halves to
        ' even: a 31-high area and a 24-pixel icon give CInt(3.5) = 4, so Y = Top + 4.
        DI_IconRect.X = ValueAreaRect.Left
        DI_IconRect.Width = DI_IconRect.Height
        If ValueAreaRect.Height > DI_IconRect.Height Then
            DI_IconRect.Y = CInt((ValueAreaRect.Height - DI_IconRect.Height) / 2) + ValueAreaRect.Top
        Else
            DI_IconRect.Y = ValueAreaRect.Top
        End If
        ' Heights of 8 or more draw the icon; 4 to 7 draw a small marker instead; 3 or less draw
        ' nothing but still return that height as the width.
        If DI_IconRect.Height >= 8 Then
            ' A new bitmap is made from the icon on every draw and disposed right after it is
            ' scaled into the square.
            Using DI_Bitmap As Bitmap = rectStyle.Icon.ToBitmap()
                BGraphics.DrawImage(DI_Bitmap, DI_IconRect)
            End Using
        ElseIf DI_IconRect.Height > 3 Then  '描画領域が狭い時
            ' The 3x3 marker is centered in the whole value area, not in the icon square, and the
            ' caller receives 3 as the width.
            DI_IconRect.X = ValueAreaRect.Left + CInt((ValueAreaRect.Width - 3) / 2)
            DI_IconRect.Y = ValueAreaRect.Top + CInt((ValueAreaRect.Height - 3) / 2)
            DI_IconRect.Height = 3
            DI_IconRect.Width = DI_IconRect.Height
            ' DI_SolidBrush exists only between its creation and disposal in DrawBase, so DrawIcon
            ' must be called from within a DrawBase pass.
            DI_SolidBrush.Color = Color.FromArgb(115, 194, 115)
            BGraphics.FillRectangle(Me.DI_SolidBrush, DI_IconRect)
            DI_IconRect.Height = 5
        End If
        Return DI_IconRect.Width
    End Function

#End Region '======================================================================================Private Methods

#Region "Internal Methods"

    ''' <summary>
    ''' Draws the grid onto one printed page. For the duration it gives the grid the page size, the
    ''' page margins and a white background, then restores them even if drawing fails.
    ''' </summary>
    Friend Sub DrawForPrint(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Size and Color are structures, so the saved copies are unaffected by the changes below;
        ' the margins are put back as the object held before.
        Dim SaveMargin = MarginsA
        Dim saveSize As Size = CKG.Size
        Dim saveBackColor As Color = CKG.BackColor

        CKG.BackColor = System.Drawing.Color.White
        CKG.Size = e.PageBounds.Size
        MarginsA = e.PageSettings.Margins

        ' While set, Draw returns at once, so no screen paint can run while the grid has page
        ' dimensions.
        NeverDrawA = True

        ' BGraphics is not restored afterwards; Draw assigns it from a fresh buffer before each
        ' screen paint.
        BGraphics = e.Graphics
        BGraphics.Clear(System.Drawing.Color.White)
        ' True leaves out focus and scroll bars. A formula error is passed on after the grid is
        ' put back.
        Try
            DrawBase(True)
            ' White strips over the right and bottom margins hide cells that run past the
            ' printable area; each strip starts half a pixel inside its margin line.
            BGraphics.FillRectangle(Brushes.White, New RectangleF(e.PageBounds.Size.Width - e.PageSettings.Margins.Right - 0.5F, 0, e.PageSettings.Margins.Right, e.PageBounds.Size.Height))
            BGraphics.FillRectangle(Brushes.White, New RectangleF(0, e.PageBounds.Size.Height - e.PageSettings.Margins.Bottom - 0.5F, e.PageBounds.Size.Width, e.PageSettings.Margins.Bottom))
        Finally
            NeverDrawA = False

            CKG.BackColor = saveBackColor
            CKG.Size = saveSize
            MarginsA = SaveMargin
        End Try
    End Sub


    ''' <summary>
    ''' Draws onto any Graphics the caller supplies with a white background, but keeps the grid's
    ''' current size and margins; focus and scroll bars are left out.
    ''' </summary>
    Friend Sub DrawForGraphics(ByRef g As Graphics)
        Dim saveSize As Size = CKG.Size
        Dim saveBackColor As Color = CKG.BackColor

        CKG.BackColor = System.Drawing.Color.White

        NeverDrawA = True

        BGraphics = g
        BGraphics.Clear(System.Drawing.Color.White)
        Try
            ' An exception from drawing passes to the caller after the flag, background and size
            ' are restored.
            DrawBase(True)
        Finally
            NeverDrawA = False
            CKG.BackColor = saveBackColor
            CKG.Size = saveSize
        End Try
    End Sub

#End Region '======================================================================================Internal Methods

#Region "Public Methods"

    ''' <summary>
    ''' Draws directly onto the control without a buffer, including focus and scroll bars. Any error
    ''' in creating the surface or drawing is swallowed, and the surface is then disposed.
    ''' </summary>
    Public Sub DrawForDesignMode()
        Try
            BGraphics = CKG.CreateGraphics
            BGraphics.Clear(CKG.BackColor)
            DrawBase(False)
        Catch ex As Exception
        End Try
        ' Disposal sits in its own Try so it runs even when drawing failed; BGraphics stays
        ' disposed until the next entry point assigns a new surface.
        Try
            BGraphics.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Paints the grid into an off-screen buffer and copies it to the control in one step.
    ''' </summary>
    Public Sub Draw()
        ' The guards run in order: a paint already in progress, a control with no area, and
        ' drawing suspended for printing or export.
        If IsNowDrawing Then Return
        If CKG.Height <= 0 OrElse CKG.Width <= 0 Then Return
        If NeverDrawA Then Return
        IsNowDrawing = True

        ' The previous frame's buffer and surface are kept until now so ReDraw can show that frame
        ' again; they are released only when a new frame replaces them.
        If Not IsNothing(BufferedG) Then BufferedG.Dispose()
        If Not IsNothing(GraphicA) Then GraphicA.Dispose()

        Try
            GraphicA = CKG.CreateGraphics
            BufferedG = BufferedGContext.Allocate(GraphicA, CKG.DisplayRectangle)
            BGraphics = BufferedG.Graphics
        Catch ex As Exception
            ' Clearing the flag on failure keeps later calls from being refused for good.
            IsNowDrawing = False
            Return
        End Try

        BGraphics.Clear(CKG.BackColor)
        Try
            DrawBase(False)
        Catch
            ' The flag is cleared before rethrowing so the next Draw is not refused.
            IsNowDrawing = False
            Throw
        End Try

        ' Render copies the finished buffer to the control; failures here are ignored.
        Try : BufferedG.Render() : Catch ex As Exception : End Try
        ' Pending messages are processed while IsNowDrawing is still True, so any Draw they
        ' trigger returns immediately. This step is skipped while the mouse is over a scroll bar.
        If IsMouseOnScrollbar = False Then Application.DoEvents()

        ' Handlers of this event run before the flag clears, so a Draw called from them does
        ' nothing.
        CKG.OnDrawn(Me, New EventArgs())
        IsNowDrawing = False
    End Sub

    ''' <summary>
    ''' Does the actual drawing for every entry point onto whatever BGraphics currently is; forPrint
    ''' leaves out focus and scroll bars.
    ''' </summary>
    Private Sub DrawBase(ByVal forPrint As Boolean)
        ' Pens and brushes are created with an empty color for this pass only. Users such as
        ' DrawIcon set a color before drawing, and all of them are disposed at the end.
        DF_PenTop = New System.Drawing.Pen(System.Drawing.Color.Empty, 1)
        DF_PenBottom = New System.Drawing.Pen(System.Drawing.Color.Empty, 1)
        DF_PenLeft = New System.Drawing.Pen(System.Drawing.Color.Empty, 1)
        DF_PenRight = New System.Drawing.Pen(System.Drawing.Color.Empty, 1)
        DOF_PenBottom = New System.Drawing.Pen(System.Drawing.Color.Empty, 1)
        DOF_PenRight = New System.Drawing.Pen(System.Drawing.Color.Empty, 1)
        DF_PenShadow = New System.Drawing.Pen(System.Drawing.Color.Empty, 1)
        DC_SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Empty)
        DC_Pen = New Pen(Color.Empty, 1)
        DI_SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Empty)

        ' Frame data comes first because its area rectangle bounds the wallpaper. The
        ' first-of-draw add-in runs before the wallpaper, so a wallpaper can be painted over what
        ' the add-in drew inside the frame.
        Me.MakeDataForOuterFrame()
        Me.ExecuteAddInForFirstOfDraw()
        DrawWallPaper(DAT_GridFlameStyle.AreaRect, CKG.DicGrid.WallPaperA, CKG.DicGrid.WallPaperMethodA)

        If CKG.DicGrid.Rows > 0 AndAlso CKG.DicGrid.Cols > 0 Then
            ' Formula evaluation runs on every paint, before cell data is built and drawn.
            CalculationA.CalculateAll()
            MakeDataForCell()
            ' Focus is worked out only for the screen; printing and export skip it.
            If forPrint = False Then CKG.FocusingA.CalcFocusForDraw()
            DrawCells()
        Else
            ' With no rows or columns, the layout arrays become empty (upper bound -1) and both
            ' scroll bars are marked hidden, so later steps see no cells.
            ReDim Preserve DAT_ArrayRow(-1)
            ReDim Preserve DAT_ArrayCol(-1)
            ReDim DAT_ArrayCell(-1, -1)
            DAT_VerticalScrollVisible = False
            DAT_HorizontalScrollVisible = False
        End If

        ' The outer frame is drawn after the cells, over their edges. Focus and scroll bars follow
        ' only on screen and when cells exist, and the end add-in runs last so it draws on top of
        ' everything.
        Me.DrawOuterFrame(DAT_GridFlameStyle)
        If Me.IsNoCell = False AndAlso forPrint = False Then
            CKG.FocusingA.Draw()
            Me.DrawScrollBar()
        End If
        Me.DrawMarginsOutArea()
        Me.ExecuteAddInForEndOfDraw()
        DF_PenTop.Dispose()
        DF_PenLeft.Dispose()
        DF_PenRight.Dispose()
        DF_PenBottom.Dispose()
        DOF_PenBottom.Dispose()
        DOF_PenRight.Dispose()
        DF_PenShadow.Dispose()
        DC_SolidBrush.Dispose()
        DC_Pen.Dispose()
        DI_SolidBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the end-of-draw add-in only when one is set; any exception it throws is swallowed so a
    ''' failing add-in cannot stop the paint.
    ''' </summary>
    Private Sub ExecuteAddInForEndOfDraw()
        If AddInForEndOfDrawA Is Nothing Then Return
        Try
            CKG.ExecuteAddInA.AddInForEndOfDraw(BGraphics)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same handling as the end-of-draw hook, but called before the wallpaper and cells are drawn.
    ''' </summary>
    Private Sub ExecuteAddInForFirstOfDraw()
        If AddInForFirstOfDrawA Is Nothing Then Return
        Try
            CKG.ExecuteAddInA.AddInForFirstOfDraw(BGraphics)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds frame and cell layout data without drawing, in the same order DrawBase uses.
    ''' </summary>
    Friend Sub MakeData()
        MakeDataForOuterFrame()
        MakeDataForCell()
    End Sub

    ''' <summary>
    ''' Shows the last buffered frame again without rebuilding it. Before the first Draw there is no
    ''' buffer, and the resulting error is ignored, as is any other.
    ''' </summary>
    Public Sub ReDraw()
        If NeverReDrawA Then Return
        Try : BufferedG.Render() : Catch ex As Exception : End Try
    End Sub

#End Region '======================================================================================Public Methods

End Class
End Namespace
