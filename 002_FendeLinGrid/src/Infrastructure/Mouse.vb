' Tracks the mouse over the grid control and turns its events into hit-test results, cursor
' shapes, row and column resizing, range selection by dragging, wheel and auto-scrolling,
' scroll-bar tips and the right-click menu. GetNewData is the central step: the handlers call it
' first, and it refreshes the pointer position, the out-of-range side, the cell indices and
' positions, the border under the pointer and the cursor. The nested SizeAdjusterClass and
' DragClass then read that state through their Mouse reference. A resize starts on a left press
' only when an earlier move has already set a split cursor; each move then redraws it, and mouse
' up ends it with before and after resize events. A drag records a start cell on press and updates
' its end cell while the pointer stays inside the grid; while the pointer is outside, a timer
' scrolls one row or column per tick.
Option Strict On
Option Explicit On

Namespace Infrastructure
''' <summary>
''' Holds the latest hit-test state in private fields that the public properties read back, so those
''' values describe the pointer as of the last GetNewData call rather than its live position.
''' </summary>
Public Class Mouse

    ''' <summary>
    ''' Resizes one row or column by dragging its border: Start picks the row or column from the
    ''' border under the pointer and raises the cancellable before-resize event, Draw applies the
    ''' new size on each mouse move, and Finish redraws and raises the after-resize event.
    ''' </summary>
    Public Class SizeAdjusterClass
        Private CKG As RaltaLia
        Private CMouse As Mouse
        Private CKGDrawing As Drawing
        ''' <summary>
        ''' Pixel tolerance around cell borders; GetNewData treats a pointer within this many pixels
        ''' of a cell edge, or of the outer edge of the last row or column, as being on that border.
        ''' </summary>
        Friend SpaceA As Integer
        ''' <summary>
        ''' Pen width, colour and dash style below are used only when DrawWithResizing is False, to
        ''' draw the guide lines in Draw.
        ''' </summary>
        Private LineWidthA As Integer = 1
        Private LineColorA As Color = Color.Black
        Private LineDashStyleA As Drawing2D.DashStyle = Drawing2D.DashStyle.DashDotDot
        ''' <summary>
        ''' Upper limit for a dragged size, as a fraction of the grid area; 0.9 caps a column at 90%
        ''' of the area's right edge.
        ''' </summary>
        Private MaximumWidthRatioA As Double = 0.9
        ''' <summary>
        ''' True from an accepted Start until Finish; while set, GetNewData skips its out-of-range
        ''' test and Start will not begin a second resize.
        ''' </summary>
        Friend IsSizeAdjuster As Boolean
        Private GraphicA As Graphics
        Private PenA As Pen
        ''' <summary>
        ''' Positions into the copied size array, the border taken at start and the pointer point at
        ''' start.
        ''' </summary>
        Private Structure SaCell
            Friend RowPos As Integer
            Friend ColPos As Integer
            Friend OnFlameLine As FramePosition
            Friend MousePoint As Point
        End Structure
        ''' <summary>
        ''' WCOriginData is fixed at Start; ChangedData starts equal to it and moves to an earlier
        ''' row or column when the pointer is dragged past the origin's leading edge, so Draw knows
        ''' which sizes to restore when the pointer comes back.
        ''' </summary>
        Private WCOriginData, ChangedData As SaCell
        ''' <summary>
        ''' Pointer position for the current Draw pass after clamping to the grid area.
        ''' </summary>
        Private NewMousePointA As Point
        Private TipData As Integer
        ' A copy taken at Start: redraws during the drag rewrite the drawing's own array.
        Private DAT_ArrayAC As Drawing.RCDat()
        ''' <summary>
        ''' When True each move redraws the whole grid at the new size; when False the grid is
        ''' redrawn and two guide lines mark the original and the current border.
        ''' </summary>
        Private DrawWithResizingA As Boolean
        Public Property DrawWithResizing() As Boolean
            Get
                DrawWithResizing = DrawWithResizingA
            End Get
            Set(ByVal Value As Boolean)
                DrawWithResizingA = Value
            End Set
        End Property
        Private Split As HV
        Private e As ResizeEventArgs
        ''' <summary>
        ''' Stored as a fraction but exposed as a whole percentage: setting 75 stores 0.75 and
        ''' reading returns CInt(0.75 * 100) = 75; values outside 0 to 100 throw an
        ''' ArgumentException with a resource message.
        ''' </summary>
        Public Property MaximumWidthRatio() As Integer
            Get
                Return CInt(MaximumWidthRatioA * 100)
            End Get
            Set(ByVal Value As Integer)
                If Value > 100 OrElse Value < 0 Then
                    Throw New System.ArgumentException(CKG.ResMan.GetString("Err009"))
                End If
                MaximumWidthRatioA = Value / 100
            End Set
        End Property
        Public Property LineWidth() As Integer
            Get
                Return LineWidthA
            End Get
            Set(ByVal Value As Integer)
                LineWidthA = Value
            End Set
        End Property
        Public Property LineColor() As Color
            Get
                Return LineColorA
            End Get
            Set(ByVal Value As Color)
                LineColorA = Value
            End Set
        End Property
        Public Property LineDashStyle() As Drawing2D.DashStyle
            Get
                Return LineDashStyleA
            End Get
            Set(ByVal Value As Drawing2D.DashStyle)
                LineDashStyleA = Value
            End Set
        End Property
        Public Property Space() As Integer
            Get
                Return SpaceA
            End Get
            Set(ByVal Value As Integer)
                SpaceA = Value
            End Set
        End Property
        ''' <summary>
        ''' Scratch values for the Draw passes; each pass assigns them before reading them.
        ''' </summary>
        Private TempSize, TempSize2, LoopI As Integer
        ''' <summary>
        ''' OneTime marks the first collapsed row or column inside one loop; IsSizeAdjusterDrawing
        ''' keeps a second Draw pass from starting while one is running.
        ''' </summary>
        Private OneTime, IsSizeAdjusterDrawing As Boolean
        ''' <summary>
        ''' Starts a resize only when none is active, the floating text box is hidden and the cursor
        ''' already shows a split shape set by ChangeCursor; MouseDown calls GetNewData first, so
        ''' SourceRowPos, SourceColPos and OnFlameLineA describe the pressed point.
        ''' </summary>
        Friend Sub Start()
            If Not IsSizeAdjuster Then
                ' With the floating text box visible a press only resets the cursor, and no resize
                ' begins.
                If CKG.KsFloatingTextBox.Visible Then
                    CKG.Cursor = Cursors.Default
                ElseIf CKG.Cursor = Cursors.HSplit OrElse _
                    CKG.Cursor = Cursors.VSplit Then
                    ' An HSplit cursor resizes a row and a VSplit cursor a column; the matching
                    ' size array is copied so the starting sizes stay available for every Draw of
                    ' this drag.
                    IsSizeAdjuster = True
                    Select Case CKG.Cursor
                        Case Cursors.HSplit
                            Split = HV.Horizontal
                            DAT_ArrayAC = CType(CKG.DrawingA.DAT_ArrayRow.Clone(), Drawing.RCDat())
                        Case Cursors.VSplit
                            Split = HV.Vertical
                            DAT_ArrayAC = CType(CKG.DrawingA.DAT_ArrayCol.Clone(), Drawing.RCDat())
                    End Select
                    WCOriginData.OnFlameLine = CMouse.OnFlameLineA
                    WCOriginData.MousePoint = CMouse.PointA
                    With WCOriginData
                        ' Maps the border to the row or column whose far edge it is: a top or left
                        ' border belongs to the previous position, a bottom or right border to the
                        ' current one. A source position of -1 means the pointer was in the band
                        ' past the last row or column, so the last position is used; a top border
                        ' on position 4 resizes position 3.
                        Select Case .OnFlameLine
                            Case FramePosition.Top
                                If CMouse.SourceRowPos = -1 Then
                                    .RowPos = CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)
                                Else
                                    .RowPos = CMouse.SourceRowPos - 1
                                End If
                            Case FramePosition.Bottom
                                .RowPos = CMouse.SourceRowPos
                            Case FramePosition.Left
                                If CMouse.SourceColPos = -1 Then
                                    .ColPos = CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)
                                Else
                                    .ColPos = CMouse.SourceColPos - 1
                                End If
                            Case FramePosition.Right
                                .ColPos = CMouse.SourceColPos
                        End Select
                    End With
                    ' No earlier position has been collapsed yet.
                    ChangedData = WCOriginData
                    ' Places the size tip 16 pixels above the pointer, or 16 pixels below it when
                    ' that would pass the control's top; then 16 pixels to its right, or to its
                    ' left when the tip's right side would come within 20 pixels of the grid
                    ' area's right edge.
                    CKG.LabelTip.Top = CMouse.PointA.Y - CKG.LabelTip.Height - 16
                    If CKG.LabelTip.Top < 0 Then
                        CKG.LabelTip.Top = CMouse.PointA.Y + 16
                    End If
                    CKG.LabelTip.Left = CMouse.PointA.X + 16
                    If CKG.LabelTip.Left + CKG.LabelTip.Width > CKG.DrawingA. _
                        DAT_GridFlameStyle.AreaRect.Right - 20 Then
                        CKG.LabelTip.Left = CMouse.PointA.X - CKG.LabelTip.Width - 16
                    End If
                    ' The event carries the grid indices converted from the chosen positions plus
                    ' the direction, and handlers may set Cancel.
                    e = New ResizeEventArgs(CKG)
                    CKG.Functions.IndexFromPosition(WCOriginData.RowPos, WCOriginData.ColPos, e.RowA, e.ColA)
                    e.SplitA = Split
                    e.CanCancelA = True
                    e.CancelA = False
                    CKG.OnBeforeCellResize(Me, e)
                    ' A cancelled resize clears the flag and resets the cursor, so the following
                    ' moves and the mouse up do nothing in this class.
                    If e.CancelA Then
                        IsSizeAdjuster = False
                        CKG.Cursor = Cursors.Default
                        Exit Sub
                    End If
                    ' Before any movement the tip shows the current size, for example C5, the
                    ' localized width label and 80.
                    Select Case Split
                        Case HV.Vertical
                            CKG.LabelTip.Text = "C" + CKGDrawing.DAT_ArrayCol(WCOriginData.ColPos).Index.ToString + " " + CKG.ResMan.GetString("Tip.Width") + " : " + CKGDrawing.DAT_ArrayCol(WCOriginData.ColPos).Size.ToString
                        Case HV.Horizontal
                            CKG.LabelTip.Text = "R" + CKGDrawing.DAT_ArrayRow(WCOriginData.RowPos).Index.ToString + " " + CKG.ResMan.GetString("Tip.Height") + " : " + CKGDrawing.DAT_ArrayRow(WCOriginData.RowPos).Size.ToString
                    End Select
                    ' Text and position are set either way; the tip is only shown when
                    ' SizeAdjusterTipVisible is True.
                    If CMouse.SizeAdjusterTipVisibleA Then
                        CKG.LabelTip.Show()
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Ends a resize on mouse up: hides the tip, redraws the grid at the sizes Draw applied,
        ''' then raises the after-resize event with cancelling turned off. Clearing the stored event
        ''' arguments means a second call raises nothing.
        ''' </summary>
        Public Sub Finish()
            If IsSizeAdjuster Then
                IsSizeAdjuster = False
                CKG.LabelTip.Hide()
                CKGDrawing.Draw()
                If Not e Is Nothing Then
                    e.CanCancelA = False 'この文が無いと中身が残る。
                    e.CancelA = False
                    CKG.OnAfterCellResize(Me, e)
                    e = Nothing
                End If
            End If
        End Sub
        ''' <summary>
        ''' Applies the size for the current pointer position on each mouse move during a resize. It
        ''' always starts from the sizes copied at Start plus the total pointer offset, not from the
        ''' size left by the previous move, so clamping on one move does not carry into the next.
        ''' </summary>
        Friend Sub Draw()
            If IsSizeAdjuster AndAlso Not IsSizeAdjusterDrawing Then
                IsSizeAdjusterDrawing = True
                NewMousePointA = CMouse.PointA
                Select Case Split
                    Case HV.Vertical
                        ' Clamps the pointer to 0 through the area's right edge minus one, so
                        ' dragging outside the grid still gives a bounded size.
                        If NewMousePointA.X > CKGDrawing.DAT_GridFlameStyle.AreaRect2.Right - 1 Then
                            NewMousePointA.X = CKGDrawing.DAT_GridFlameStyle.AreaRect2.Right - 1
                        End If
                        If NewMousePointA.X < 0 Then
                            NewMousePointA.X = 0
                        End If
                        ' Pointer at or right of the origin column's left edge: only the origin
                        ' column changes.
                        If DAT_ArrayAC(WCOriginData.ColPos).Location <= NewMousePointA.X Then
                            ' If an earlier move collapsed columns to the left, every column from
                            ' the changed one to the origin gets its copied width back before the
                            ' origin is resized alone.
                            If ChangedData.ColPos < WCOriginData.ColPos Then
                                For LoopI = ChangedData.ColPos To WCOriginData.ColPos
                                    CKG.Col(DAT_ArrayAC(LoopI).Index).Width = DAT_ArrayAC(LoopI).Size
                                Next
                                ChangedData = WCOriginData
                            End If
                            ' New width is the copied width plus the horizontal pointer offset.
                            ' Example: copied width 80, start X 200, current X 230 gives 110; with
                            ' an area right edge of 600 and ratio 0.9 anything over 540 becomes
                            ' 540, and a negative result becomes 0.
                            TempSize = DAT_ArrayAC(WCOriginData.ColPos).Size + NewMousePointA.X - WCOriginData.MousePoint.X
                            If TempSize > CKGDrawing.DAT_GridFlameStyle.AreaRect2.Right * MaximumWidthRatioA Then
                                TempSize = CInt(CKGDrawing.DAT_GridFlameStyle.AreaRect2.Right * MaximumWidthRatioA)
                            End If
                            If TempSize < 0 Then
                                TempSize = 0
                            End If
                            CKG.Col(DAT_ArrayAC(WCOriginData.ColPos).Index).Width = TempSize
                            CKG.LabelTip.Text = "C" + DAT_ArrayAC(WCOriginData.ColPos).Index.ToString + " " + CKG.ResMan.GetString("Tip.Width") + " : " + TempSize.ToString
                        Else
                            ' Pointer left of the origin column: each column up to the origin
                            ' whose left edge is at or right of the pointer collapses to width 0,
                            ' the column before the first of them becomes the one being resized,
                            ' and columns left of the pointer get their copied widths back.
                            OneTime = False
                            TempSize2 = 0
                            For LoopI = 0 To WCOriginData.ColPos
                                If DAT_ArrayAC(LoopI).Location >= NewMousePointA.X Then
                                    If Not OneTime Then
                                        ChangedData.ColPos = LoopI - 1
                                        OneTime = True
                                    End If
                                    TempSize2 += DAT_ArrayAC(LoopI).Size
                                    CKG.Col(DAT_ArrayAC(LoopI).Index).Width = 0
                                Else
                                    CKG.Col(DAT_ArrayAC(LoopI).Index).Width = DAT_ArrayAC(LoopI).Size
                                End If
                            Next
                            If ChangedData.ColPos >= 0 Then
                                ' The resized column absorbs whatever leftward movement the
                                ' collapsed columns did not. Example: columns at 0, 50 and 100,
                                ' each 50 wide, origin column 2 grabbed at X 150, pointer at 90:
                                ' column 2 collapses (TempSize2 = 50), and column 1 gets 50 - (150
                                ' - 90 - 50) = 40, so it ends at 90 under the pointer.
                                TempSize = DAT_ArrayAC(ChangedData.ColPos).Size - (WCOriginData.MousePoint.X - NewMousePointA.X - TempSize2)
                                If TempSize < 0 Then
                                    TempSize = 0
                                End If
                                CKG.Col(DAT_ArrayAC(ChangedData.ColPos).Index).Width = TempSize
                                CKG.LabelTip.Text = "C" + DAT_ArrayAC(ChangedData.ColPos).Index.ToString + " " + CKG.ResMan.GetString("Tip.Width") + " : " + TempSize.ToString
                            Else
                                ' No column lies left of the pointer, for instance at X 0 with the
                                ' first column at 0, so every column up to the origin is collapsed
                                ' and the tip shows width 0.
                                ChangedData.ColPos = 0
                                CKG.LabelTip.Text = "C0 " + CKG.ResMan.GetString("Tip.Width") + " : " + "0"
                            End If
                        End If
                    Case HV.Horizontal
                        ' Rows follow the same steps as columns with Y, the area height and the
                        ' copied row sizes; the lower clamp is the area height minus one.
                        If NewMousePointA.Y > CKGDrawing.DAT_GridFlameStyle.AreaRect2.Height - 1 Then
                            NewMousePointA.Y = CKGDrawing.DAT_GridFlameStyle.AreaRect2.Height - 1
                        End If
                        If NewMousePointA.Y < 0 Then
                            NewMousePointA.Y = 0
                        End If
                        If DAT_ArrayAC(WCOriginData.RowPos).Location <= NewMousePointA.Y Then
                            If ChangedData.RowPos < WCOriginData.RowPos Then
                                For LoopI = ChangedData.RowPos To WCOriginData.RowPos
                                    CKG.Row(DAT_ArrayAC(LoopI).Index).Height = DAT_ArrayAC(LoopI).Size
                                Next
                                ChangedData = WCOriginData
                            End If
                            ' Example: copied height 20, start Y 100, current Y 85 gives 5; a
                            ' result over the area height times the ratio is capped, and one below
                            ' 0 becomes 0.
                            TempSize = DAT_ArrayAC(WCOriginData.RowPos).Size + NewMousePointA.Y - WCOriginData.MousePoint.Y
                            If TempSize > CKGDrawing.DAT_GridFlameStyle.AreaRect2.Height * MaximumWidthRatioA Then
                                TempSize = CInt(CKGDrawing.DAT_GridFlameStyle.AreaRect2.Height * MaximumWidthRatioA)
                            End If
                            If TempSize < 0 Then
                                TempSize = 0
                            End If
                            CKG.Row(DAT_ArrayAC(WCOriginData.RowPos).Index).Height = TempSize
                            CKG.LabelTip.Text = "R" + CKGDrawing.DAT_ArrayRow(WCOriginData.RowPos).Index.ToString + " " + CKG.ResMan.GetString("Tip.Height") + " : " + TempSize.ToString
                        Else
                            ' Rows whose top is at or below the pointer collapse to height 0, and
                            ' the row above the first of them takes the remaining offset.
                            OneTime = False
                            TempSize2 = 0
                            For LoopI = 0 To WCOriginData.RowPos
                                If DAT_ArrayAC(LoopI).Location >= NewMousePointA.Y Then
                                    If Not OneTime Then
                                        ChangedData.RowPos = LoopI - 1
                                        OneTime = True
                                    End If
                                    TempSize2 += DAT_ArrayAC(LoopI).Size
                                    CKG.Row(DAT_ArrayAC(LoopI).Index).Height = 0
                                Else
                                    CKG.Row(DAT_ArrayAC(LoopI).Index).Height = DAT_ArrayAC(LoopI).Size
                                End If
                            Next
                            If ChangedData.RowPos >= 0 Then
                                ' Example: rows at 0, 20 and 40, each 20 high, origin row 2
                                ' grabbed at Y 60, pointer at 35: row 2 collapses, and row 1 gets
                                ' 20 - (60 - 35 - 20) = 15, so it ends at 35.
                                TempSize = DAT_ArrayAC(ChangedData.RowPos).Size - (WCOriginData.MousePoint.Y - NewMousePointA.Y - TempSize2)
                                If TempSize < 0 Then
                                    TempSize = 0
                                End If
                                CKG.Row(DAT_ArrayAC(ChangedData.RowPos).Index).Height = TempSize
                                CKG.LabelTip.Text = "R" + DAT_ArrayAC(ChangedData.RowPos).Index.ToString + " " + CKG.ResMan.GetString("Tip.Height") + " : " + TempSize.ToString
                            Else
                                ChangedData.RowPos = 0
                                CKG.LabelTip.Text = "R0 " + CKG.ResMan.GetString("Tip.Height") + " : " + "0"
                            End If
                        End If
                End Select
                ' Refresh repaints the tip at once so its text keeps pace with the pointer.
                CKG.LabelTip.Refresh()
                If DrawWithResizingA Then
                    CKGDrawing.Draw()
                Else

                    ' The grid is redrawn first, then the guide lines are painted onto a new
                    ' Graphics from the control; the lines are not stored, so the next redraw
                    ' removes them.
                    CKG.DrawingA.ReDraw()
                    GraphicA = CKG.CreateGraphics
                    PenA = New Pen(LineColorA, LineWidthA)
                    PenA.DashStyle = LineDashStyleA
                    Select Case Split
                        Case HV.Vertical
                            ' One line follows the clamped pointer and the other stays at the
                            ' pointer position recorded at Start, each spanning the full grid
                            ' area.
                            GraphicA.DrawLine(PenA, NewMousePointA.X, CKG.DrawingA.DAT_GridFlameStyle.AreaRect.Top, _
                                NewMousePointA.X, CKG.DrawingA.DAT_GridFlameStyle.AreaRect.Bottom)
                            GraphicA.DrawLine(PenA, WCOriginData.MousePoint.X, CKG.DrawingA.DAT_GridFlameStyle.AreaRect.Top, _
                                WCOriginData.MousePoint.X, CKG.DrawingA.DAT_GridFlameStyle.AreaRect.Bottom)
                        Case HV.Horizontal
                            GraphicA.DrawLine(PenA, CKG.DrawingA.DAT_GridFlameStyle.AreaRect.Left, NewMousePointA.Y, _
                                CKG.DrawingA.DAT_GridFlameStyle.AreaRect.Right, NewMousePointA.Y)
                            GraphicA.DrawLine(PenA, CKG.DrawingA.DAT_GridFlameStyle.AreaRect.Left, WCOriginData.MousePoint.Y, _
                                CKG.DrawingA.DAT_GridFlameStyle.AreaRect.Right, WCOriginData.MousePoint.Y)
                    End Select

                    ' Pen and Graphics are created and disposed on every move.
                    PenA.Dispose()
                    GraphicA.Dispose()
                End If
                IsSizeAdjusterDrawing = False
            End If
        End Sub
        ''' <summary>
        ''' Keeps the drawing object read here in CKGDrawing; other lines read CKG.DrawingA at the
        ''' time they run.
        ''' </summary>
        Friend Sub New(ByVal RaltaLiaA As RaltaLia, _
            ByVal MouseA As Mouse)
            CKG = RaltaLiaA
            CKGDrawing = CKG.DrawingA
            CMouse = MouseA
        End Sub
        'GCセル高さ設定クラス終了。
    End Class
    '// ---------------------------------
    '// マウスドラッグについて問い合わせます。
    Public Class DragClass
        Private CKG As RaltaLia
        Private CMouse As Mouse
        ''' <summary>
        ''' True from an accepted Start until Finish; while set, MouseMove updates the end cell and
        ''' selects the range, and GetNewData leaves the cursor unchanged.
        ''' </summary>
        Friend DragingA As Boolean
        ''' <summary>
        ''' The Start and End fields hold the pointer state copied from the Mouse at press time and
        ''' at the last in-grid move.
        ''' </summary>
        Friend StartCursorA As Cursor
        Friend StartPointA As Point
        Friend StartRowIndexA, StartColIndexA As Integer
        Friend StartOnFlameLineA As FramePosition
        Friend StartMergeDataA As MergeInfo
        Friend StartCellRectA As Rectangle
        Friend EndCursorA As Cursor
        Friend EndPointA As Point
        Friend EndRowIndexA, EndColIndexA As Integer
        Friend EndOnFlameLineA As FramePosition
        Friend EndMergeDataA As MergeInfo
        Friend EndCellRectA As Rectangle
        'ドラッグ中にマウスがグリッド外に出た場合、次の移動の為にタイマーがかかっていがドラッグ枠外である場合の待ち時間を設定できます。単位=ミリ秒
        Friend TimerIntervalA As Integer
        Public Property TimerInterval() As Integer
            Get
                Return TimerIntervalA
            End Get
            Set(ByVal Value As Integer)
                TimerIntervalA = Value
            End Set
        End Property

        'ドラッグの開始時クライアント座標を返します。
        Public ReadOnly Property StartPoint() As Point
            Get
                Return StartPointA
            End Get
        End Property
        'ドラッグの開始時に位置するセルの行インデックスを返します。
        Public ReadOnly Property StartRowIndex() As Integer
            Get
                Return StartRowIndexA
            End Get
        End Property
        'ドラッグの開始時に位置するセルの列インデックスを返します。
        Public ReadOnly Property StartColIndex() As Integer
            Get
                Return StartColIndexA
            End Get
        End Property
        'ドラッグの開始時にカーソルがセルの枠上にある場合のセル上の辺を返します。
        Public ReadOnly Property StartOnFlameLine() As FramePosition
            Get
                Return StartOnFlameLineA
            End Get
        End Property
        'ドラッグの開始時にマウスを指しているセルのクライアント座標上の位置(X座標 , Y座標 , 横幅 , 高さ)を返します。
        Public ReadOnly Property StartCellRect() As Rectangle
            Get
                Return StartCellRectA
            End Get
        End Property
        'ドラッグの終了時に位置するセルの行インデックスを返します。
        Public ReadOnly Property EndRowIndex() As Integer
            Get
                Return EndRowIndexA
            End Get
        End Property
        'ドラッグの終了時に位置するセルの列インデックスを返します。
        Public ReadOnly Property EndColIndex() As Integer
            Get
                Return EndColIndexA
            End Get
        End Property
        'ドラッグの終了時にカーソルがセルの枠上にある場合のセル上の辺を返します。
        Public ReadOnly Property EndOnFlameLine() As FramePosition
            Get
                Return EndOnFlameLineA
            End Get
        End Property
        'ドラッグの終了時にマウスを指しているセルのクライアント座標上の位置(X座標 , Y座標 , 横幅 , 高さ)を返します。
        Public ReadOnly Property EndCellRect() As Rectangle
            Get
                Return EndCellRectA
            End Get
        End Property

        '//マウスドラッグ開始
        Friend Sub Start()
            ' A drag begins only when the current cursor is the default arrow.
            If System.Windows.Forms.Cursor.Current = Cursors.Default Then
                DragingA = True
                StartCursorA = CKG.Cursor
                StartPointA = CMouse.PointA
                StartRowIndexA = CMouse.RowIndexA
                StartColIndexA = CMouse.ColIndexA
                StartOnFlameLineA = CMouse.OnFlameLineA
                StartMergeDataA = CMouse.MergeDataA
                StartCellRectA = CMouse.AreaRectA
                ' End values start equal to Start values, so a press and release without moving
                ' describes a single cell.
                EndCursorA = StartCursorA
                EndPointA = StartPointA
                EndRowIndexA = StartRowIndexA
                EndColIndexA = StartColIndexA
                EndOnFlameLineA = StartOnFlameLineA
                EndMergeDataA = StartMergeDataA
                EndCellRectA = StartCellRectA
            End If
        End Sub
        '//ドラッグ中のマウス位置を取得
        Friend Sub Update()
            ' End values change only while the pointer is inside the grid and on a cell; outside,
            ' they keep the last in-grid cell, and the drag timer moves the end row or column
            ' while it scrolls.
            If DragingA AndAlso CMouse.OutOfRangeA = OutOfRangePos.InRect AndAlso _
                CMouse.RowIndexA <> -1 AndAlso CMouse.ColIndexA <> -1 Then
                EndCursorA = CKG.Cursor
                EndPointA = CMouse.PointA
                EndRowIndexA = CMouse.RowIndexA
                EndColIndexA = CMouse.ColIndexA
                EndOnFlameLineA = CMouse.OnFlameLineA
                EndMergeDataA = CMouse.MergeDataA
                EndCellRectA = CMouse.AreaRectA
            End If
        End Sub
        '//マウスドラッグ終了
        Public Sub Finish()
            ' A final Update records the release point if it lies on a cell; then the drag flag
            ' and the auto-scroll timer are turned off.
            Update()
            DragingA = False
            CKG.TimerDrag.Enabled = False
        End Sub
        Friend Sub New(ByVal RaltaLiaA As RaltaLia, _
            ByVal MouseA As Mouse)
            CKG = RaltaLiaA
            CMouse = MouseA
        End Sub
    End Class
    '//ドラッグクラスここまで
    '// ---------------------------------
    '// 指定座標のインデックスを返します。
    Public Sub IndexFromMousePosition(ByVal MousePositionX As Integer, ByVal MousePositionY As Integer, ByRef rowIndex As Integer, ByRef colIndex As Integer)
        ' Packs the two coordinates into a point for the overload below, which treats it as a
        ' screen point.
        Dim MousePosition As Point
        MousePosition.X = MousePositionX
        MousePosition.Y = MousePositionY
        IndexFromMousePosition(MousePosition, rowIndex, colIndex)
    End Sub
    ''' <summary>
    ''' Converts a screen point to client coordinates and returns the grid row and column indices of
    ''' the cell there, or -1 for both when the point is past the last drawn row or column. It
    ''' searches the drawing's position arrays, so only drawn cells can be found.
    ''' </summary>
    Public Sub IndexFromMousePosition(ByVal MousePosition As Point, ByRef rowIndex As Integer, ByRef colIndex As Integer)
        Dim SourceRowPos As Integer = -1
        Dim SourceColPos As Integer = -1
        Dim RowPos, ColPos As Integer
        'クライアント座標を取り出す
        MousePosition = CKG.PointToClient(MousePosition)
        ' The first position whose end plus one exceeds the coordinate wins. Example: rows ending
        ' at 19 and 39 give row 0 for Y 19 and row 1 for Y 20.
        For RowPos = 0 To CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)
            If CKG.DrawingA.DAT_ArrayRow(RowPos).LocationPlusSize + 1 > MousePosition.Y Then
                SourceRowPos = RowPos
                Exit For
            End If
        Next
        For ColPos = 0 To CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)
            If CKG.DrawingA.DAT_ArrayCol(ColPos).LocationPlusSize + 1 > MousePosition.X Then
                SourceColPos = ColPos
                Exit For
            End If
        Next
        If SourceRowPos = -1 OrElse SourceColPos = -1 Then
            rowIndex = -1
            colIndex = -1
            Exit Sub
        End If
        ' The cell at the hit position supplies its own row and column index, which turns a drawn
        ' position into a grid index.
        rowIndex = CKG.DrawingA.DAT_ArrayCell(SourceRowPos, SourceColPos).RowIndex
        colIndex = CKG.DrawingA.DAT_ArrayCell(SourceRowPos, SourceColPos).ColIndex
    End Sub
    ''' <summary>
    ''' Grid indices of the cell under the pointer, -1 when off any cell; RowPosA and ColPosA hold
    ''' positions in the drawing arrays instead.
    ''' </summary>
    Private RowIndexA, ColIndexA As Integer
    ''' <summary>
    ''' Set on each press on a grid with cells, so the next MouseMove is skipped once and clears it.
    ''' </summary>
    Private FlgSafeContextMenuStripErrorA As Boolean
    Private CKG As RaltaLia
    ''' <summary>
    ''' Helpers created in the constructor; both read this object's private hit-test fields through
    ''' their Mouse reference.
    ''' </summary>
    Friend DragA As Mouse.DragClass
    Friend SizeAdjusterA As SizeAdjusterClass
    ''' <summary>
    ''' Which borders may be dragged; ChangeCursor shows split cursors for rows only, columns only,
    ''' both or none.
    ''' </summary>
    Private ResizingA As ResizingMethods
    Private CanShowCellToolTipA As Boolean
    ''' <summary>
    ''' Pointer position in client coordinates, read in GetNewData.
    ''' </summary>
    Private PointA As Point
    ''' <summary>
    ''' Visible rows moved per wheel event; the default is one.
    ''' </summary>
    Friend MouseWheelSpeedA As Integer = 1
    ' マウスボタンが押されているかどうかを返します。
    Private ButtonsA As MouseButtons
    Friend ScrollByDragA As Boolean = True
    ' Shift、Ctrl、および Alt キーのうちどれが押されているかを返します。
    Private ModifierKeysA As Keys
    ''' <summary>
    ''' Raw positions found by the hit test before any merge adjustment, -1 when the pointer is past
    ''' the last row or column; Start and ChangeCursor use them to pick the border's row or column.
    ''' </summary>
    Private SourceRowPos, SourceColPos As Integer
    ''' <summary>
    ''' Position of the cell under the pointer, moved to the merge's first position for merged
    ''' cells; -1 when off any cell.
    ''' </summary>
    Private RowPosA, ColPosA As Integer
    Private OnFlameLineA As FramePosition
    Private MergeDataA As MergeInfo
    ''' <summary>
    ''' Client rectangle of the cell at RowPosA and ColPosA; it keeps its previous value when the
    ''' pointer leaves the cells.
    ''' </summary>
    Friend AreaRectA As Rectangle
    Private ScrollBarTipVisibleA, SizeAdjusterTipVisibleA As Boolean
    Private OutOfRangeA As OutOfRangePos
    'コンテキストメニューで行を増やす項目を表示します。
    Friend UseContextAddRowA As Boolean = True
    'コンテキストメニューで列を増やす項目を表示します。
    Friend UseContextAddColA As Boolean = True
    'コンテキストメニューで行を削除する項目を表示します。
    Friend UseContextDelRowA As Boolean = True
    'コンテキストメニューで列を削除する項目を表示します。
    Friend UseContextDelColA As Boolean = True
    'コンテキストメニューでコメントを追加または変更する項目を表示します。
    Friend UseContextAddCommentA As Boolean = True
    'コンテキストメニューでコメントを削除する項目を表示します。
    Friend UseContextDelCommentA As Boolean = True
    'コンテキストメニューを表示するならTrueです。
    Friend UseContextMenuA As Boolean = True
    Private GridRight, GridBottom As Integer
    Private PositionFromIndexA As PositionInfo
    ''' <summary>
    ''' Cell indices seen by the previous MouseMove, so the cell-change event fires only when the
    ''' cell changes.
    ''' </summary>
    Private LastRowIndexForMouseMove As Integer
    Private LastColIndexForMouseMove As Integer
    ''' <summary>
    ''' Caller-supplied items placed first in the right-click menu.
    ''' </summary>
    Private ContextMenuItemsA As ContextMenuItem()
    ''' <summary>
    ''' Handles each mouse move: refreshes the hit-test state, lets an active resize redraw, extends
    ''' an active drag and raises the cell-change event. Resize and drag both read the same
    ''' GetNewData result.
    ''' </summary>
    Friend Sub Ckg_MouseMove(sender As Object, e As MouseEventArgs)
        ' With no cells there is nothing to hit-test, so the mouse handlers return at once.
        If Me.CKG.DrawingA.IsNoCell Then
            Exit Sub
        End If
        ' The first move after a press is dropped and the flag cleared; MouseDown already ran
        ' GetNewData for that point.
        If FlgSafeContextMenuStripErrorA Then
            FlgSafeContextMenuStripErrorA = False
            Exit Sub
        End If
        GetNewData()
        SizeAdjusterA.Draw()
        If DragA.DragingA Then
            DragA.Update()
            ' Leaving the grid during a drag starts the auto-scroll timer with the configured
            ' interval; coming back inside stops it and selects the range from the start cell to
            ' the current end cell.
            If OutOfRangeA <> OutOfRangePos.InRect Then
                CKG.TimerDrag.Interval = DragA.TimerIntervalA
                CKG.TimerDrag.Enabled = True
            Else
                CKG.TimerDrag.Enabled = False
                CKG.FocusingA.SetFocusByMouse( _
                    DragA.StartRowIndexA, _
                    DragA.StartColIndexA, _
                    DragA.EndRowIndexA, _
                    DragA.EndColIndexA)
            End If
        End If

        If LastRowIndexForMouseMove <> RowIndexA OrElse LastColIndexForMouseMove <> ColIndexA Then
            Dim CEA As New CellEventArgs
            CEA.LastRowA = LastRowIndexForMouseMove
            CEA.LastColA = LastColIndexForMouseMove
            CEA.NewRowA = RowIndexA
            CEA.NewColA = ColIndexA
            LastRowIndexForMouseMove = RowIndexA
            LastColIndexForMouseMove = ColIndexA
            CKG.OnMouseMoveCell(Me, CEA)
            ' Shows the tool tip of the cell under the pointer when allowed and the pointer is on
            ' a cell; an empty tip text or any other case hides it.
            If CanShowCellToolTipA AndAlso RowPosA > -1 AndAlso ColPosA > -1 Then
                CKG.CellToolTipA.Text = CKG.DrawingA.DAT_ArrayCell(RowPosA, ColPosA).ToolTip
                If CKG.CellToolTipA.Text <> "" Then
                    CKG.CellToolTipA.ShowByPos(RowPosA, ColPosA)
                Else
                    CKG.CellToolTipA.Hide()
                End If
            Else
                CKG.CellToolTipA.Hide()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Set True by MouseUp and reset by MouseDown; because GetNewData pumps messages, a release can
    ''' be handled in the middle of MouseDown and set it again.
    ''' </summary>
    Private FLGMouseUp As Boolean
    ''' <summary>
    ''' Refreshes all pointer state. It first lets pending window messages run through
    ''' Application.DoEvents, then reads the pointer in client coordinates, the buttons and the
    ''' modifier keys, finds the cell and border under the pointer and, unless a pan, resize or drag
    ''' is active, sets the cursor.
    ''' </summary>
    Public Sub GetNewData()
        'マウスの情報を更新します。
        System.Windows.Forms.Application.DoEvents()
        PointA = CKG.PointToClient(Control.MousePosition)
        ButtonsA = Control.MouseButtons
        ModifierKeysA = Control.ModifierKeys
        ' Reset before the hit test so they stay -1 on every early exit.
        SourceRowPos = -1
        SourceColPos = -1
        Dim RowPos, ColPos As Integer
        ' During a resize the out-of-range test is skipped so the pointer may leave the grid
        ' without ending the resize; Draw clamps the position instead.
        If Not SizeAdjusterA.IsSizeAdjuster Then
            OutOfRangeA = OutOfRangePos.InRect
            ' X is tested first and Y second, so a pointer both left of and above the area reports
            ' TopOver; Right - 1 and Bottom - 1 are the last pixels still in range.
            Select Case PointA.X
                Case Is < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Left
                    OutOfRangeA = OutOfRangePos.LeftOver
                Case Is > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - 1
                    OutOfRangeA = OutOfRangePos.RightOver
            End Select
            Select Case PointA.Y
                Case Is < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Top
                    OutOfRangeA = OutOfRangePos.TopOver
                Case Is > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - 1
                    OutOfRangeA = OutOfRangePos.BottomOver
            End Select
            ' Outside the area every index and position becomes -1, the border is none, the merge
            ' data is cleared and the cursor resets.
            If OutOfRangeA <> OutOfRangePos.InRect Then
                '// RowIndex,ColIndex,RowPos,ColPosにはー1を、OnFlameLineにはNotFrameを、
                '// MergeStateにはWithNotFrameIsMergeをセットする。
                RowIndexA = -1
                ColIndexA = -1
                RowPosA = -1
                ColPosA = -1
                CKG.Cursor = Cursors.Default
                OnFlameLineA = FramePosition.NotFrame
                MergeDataA = Nothing
                Exit Sub
            End If
        End If
        ' Same hit test as IndexFromMousePosition, on client coordinates.
        For RowPos = 0 To CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)
            If CKG.DrawingA.DAT_ArrayRow(RowPos).LocationPlusSize + 1 > PointA.Y Then
                SourceRowPos = RowPos
                Exit For
            End If
        Next
        For ColPos = 0 To CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)
            If CKG.DrawingA.DAT_ArrayCol(ColPos).LocationPlusSize + 1 > PointA.X Then
                SourceColPos = ColPos
                Exit For
            End If
        Next
        ' Past the last row or column: indices become -1, and unless a pan, resize or drag is
        ' active the two bands just beyond the grid are checked.
        If SourceRowPos = -1 OrElse _
            SourceColPos = -1 Then
            RowIndexA = -1
            ColIndexA = -1
            RowPosA = -1
            ColPosA = -1
            If Not CKG.DrawingA.PanVisibleA AndAlso _
               Not SizeAdjusterA.IsSizeAdjuster AndAlso _
                Not DragA.DragingA Then
                If Not CKG.DrawingA.IsNoCell Then
                    ' Within Space + 1 pixels below the last row and left of the last column's
                    ' end, when that row allows resizing: reported as a top border with
                    ' SourceRowPos -1, which ChangeCursor and Start both turn into the last row's
                    ' bottom edge.
                    If CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow. _
                            GetUpperBound(0)).UserResizing AndAlso _
                        CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)).LocationPlusSize < PointA.Y AndAlso _
                        CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)).LocationPlusSize + SizeAdjusterA.SpaceA + 1 >= PointA.Y AndAlso _
                        CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)).LocationPlusSize > PointA.X Then
                        OnFlameLineA = FramePosition.Top
                        ChangeCursor()
                    Else
                        ' The same band right of the last column and above the last row's end is
                        ' reported as a left border for the last column.
                        If CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol. _
                                GetUpperBound(0)).UserResizing AndAlso _
                            CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)).LocationPlusSize < PointA.X AndAlso _
                            CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)).LocationPlusSize + SizeAdjusterA.SpaceA + 1 >= PointA.X AndAlso _
                            CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)).LocationPlusSize > PointA.Y Then
                            OnFlameLineA = FramePosition.Left
                            ChangeCursor()
                        Else
                            CKG.Cursor = Cursors.Default
                            OnFlameLineA = FramePosition.NotFrame
                            '// MergeStateには「WithNotFrameIsMerged」をセットする。
                            MergeDataA = Nothing
                        End If
                    End If
                Else
                    CKG.Cursor = Cursors.Default
                    OnFlameLineA = FramePosition.NotFrame
                    '// MergeStateには「WithNotFrameIsMerged」をセットする。
                    MergeDataA = Nothing
                End If
            End If
        Else
            ' The hit cell supplies the merge data and grid indices; for a merged cell
            ' PosFromIndex moves the position to the merge's first position, and AreaRectA is read
            ' from the cell there.
            Try
                MergeDataA = CKG.DrawingA.DAT_ArrayCell(SourceRowPos, SourceColPos).MergeData
                RowIndexA = CKG.DrawingA.DAT_ArrayCell(SourceRowPos, SourceColPos).RowIndex
                ColIndexA = CKG.DrawingA.DAT_ArrayCell(SourceRowPos, SourceColPos).ColIndex
                If MergeDataA.IsMerged Then
                    PositionFromIndexA = CKG.KsFunction.PosFromIndex(RowIndexA, ColIndexA)
                    RowPosA = PositionFromIndexA.RowPos
                    ColPosA = PositionFromIndexA.ColPos
                Else
                    RowPosA = SourceRowPos
                    ColPosA = SourceColPos
                End If
                AreaRectA = CKG.DrawingA.DAT_ArrayCell(RowPosA, ColPosA).AreaRect
                ' With no pan, resize or drag active the comment popup gets the move first; if it
                ' returns True the border and cursor keep their previous values.
                If Not CKG.DrawingA.PanVisibleA AndAlso _
                    Not SizeAdjusterA.IsSizeAdjuster AndAlso _
                    Not DragA.DragingA Then
                    If CKG.CommentPopUpA.MouseMove Then
                        Exit Sub
                    End If
                End If
                ' Border detection within Space pixels of the cell rectangle, tested left, right,
                ' top, bottom, so near a corner the side border wins. Example: Space 3, rectangle
                ' left 100 and top 40, pointer at (102, 41) gives Left.
                If AreaRectA.Left + SizeAdjusterA.SpaceA >= PointA.X Then
                    OnFlameLineA = FramePosition.Left
                ElseIf AreaRectA.Right - SizeAdjusterA.SpaceA <= PointA.X Then
                    OnFlameLineA = FramePosition.Right
                ElseIf AreaRectA.Top + SizeAdjusterA.SpaceA >= PointA.Y Then
                    OnFlameLineA = FramePosition.Top
                ElseIf AreaRectA.Bottom - SizeAdjusterA.SpaceA <= PointA.Y Then
                    OnFlameLineA = FramePosition.Bottom
                Else
                    OnFlameLineA = FramePosition.NotFrame
                End If
            Catch ex As Exception
                ' An index outside the drawing arrays is absorbed and the fields set before it
                ' keep their new values; any other exception is rethrown.
                If ex.GetType.Name = "IndexOutOfRangeException" Then
                    '// キャッチします。
                Else
                    Throw 'Throwを書き、例外を投げなおし下位の例外を表示します。
                End If
            End Try
            ' The cursor is held while a pan, resize or drag runs, so a split cursor stays for the
            ' whole resize.
            If Not CKG.DrawingA.PanVisibleA AndAlso _
                Not SizeAdjusterA.IsSizeAdjuster AndAlso _
                Not DragA.DragingA Then
                ChangeCursor()

            End If
        End If

    End Sub
    ''' <summary>
    ''' Sets the cursor from the Resizing mode, the border under the pointer and whether that row or
    ''' column allows user resizing; a top or left border means the previous position's far edge, a
    ''' bottom or right border the current position's.
    ''' </summary>
    Private Sub ChangeCursor()
        ' Any runtime error, such as reading position -1 when a top border lies on the first row,
        ' jumps to L0 and sets the default cursor.
        On Error GoTo L0
        ' Nothing is resizable while the mode is None or a comment popup is shown.
        If ResizingA = ResizingMethods.None OrElse _
            CKG.CommentPopUpA.Visible Then
            CKG.Cursor = Cursors.Default
            Exit Sub
        End If
        Select Case ResizingA
            Case ResizingMethods.Both
                Select Case OnFlameLineA
                    Case FramePosition.Top
                        ' SourceRowPos -1 comes from the band below the last row, so the last
                        ' row's own setting decides.
                        If SourceRowPos = -1 Then
                            If CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)).UserResizing Then
                                CKG.Cursor = Cursors.HSplit
                                Exit Sub
                            Else
                                CKG.Cursor = Cursors.Default
                                Exit Sub
                            End If
                        End If
                        ' The row above must allow resizing, and RowPosA must be past position 0,
                        ' which for a merged cell is its first position.
                        If CKG.DrawingA.DAT_ArrayRow(SourceRowPos - 1).UserResizing Then
                            If RowPosA > 0 Then
                                CKG.Cursor = Cursors.HSplit
                                Exit Sub
                            Else
                                CKG.Cursor = Cursors.Default
                                Exit Sub
                            End If
                        End If
                        CKG.Cursor = Cursors.Default
                    ' A bottom border resizes the row under the pointer.
                    Case FramePosition.Bottom
                        If CKG.DrawingA.DAT_ArrayRow(SourceRowPos).UserResizing Then
                            CKG.Cursor = Cursors.HSplit
                            Exit Sub
                        Else
                            CKG.Cursor = Cursors.Default
                            Exit Sub
                        End If
                    ' Left and right borders mirror top and bottom for columns, with the VSplit
                    ' cursor.
                    Case FramePosition.Left
                        If SourceColPos = -1 Then
                            If CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)).UserResizing Then
                                CKG.Cursor = Cursors.VSplit
                                Exit Sub
                            Else
                                CKG.Cursor = Cursors.Default
                                Exit Sub
                            End If
                        End If
                        If CKG.DrawingA.DAT_ArrayCol(SourceColPos - 1).UserResizing Then
                            If ColPosA > 0 Then
                                CKG.Cursor = Cursors.VSplit
                                Exit Sub
                            Else
                                CKG.Cursor = Cursors.Default
                                Exit Sub
                            End If
                        Else
                            CKG.Cursor = Cursors.Default
                        End If
                    Case FramePosition.Right
                        If CKG.DrawingA.DAT_ArrayCol(SourceColPos).UserResizing Then
                            CKG.Cursor = Cursors.VSplit
                            Exit Sub
                        Else
                            CKG.Cursor = Cursors.Default
                            Exit Sub
                        End If
                    Case Else
                        CKG.Cursor = Cursors.Default
                End Select
            ' Rows mode handles only top and bottom borders; side borders get the default cursor.
            Case ResizingMethods.Rows
                Select Case OnFlameLineA
                    Case FramePosition.Top
                        If SourceRowPos = -1 Then
                            If CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)).UserResizing Then
                                CKG.Cursor = Cursors.HSplit
                                Exit Sub
                            Else
                                CKG.Cursor = Cursors.Default
                                Exit Sub
                            End If
                        End If
                        If CKG.DrawingA.DAT_ArrayRow(SourceRowPos - 1).UserResizing Then
                            If RowPosA > 0 Then
                                CKG.Cursor = Cursors.HSplit
                                Exit Sub
                            Else
                                CKG.Cursor = Cursors.Default
                                Exit Sub
                            End If
                        End If
                        CKG.Cursor = Cursors.Default
                    Case FramePosition.Bottom
                        If CKG.DrawingA.DAT_ArrayRow(SourceRowPos).UserResizing Then
                            CKG.Cursor = Cursors.HSplit
                            Exit Sub
                        End If
                        CKG.Cursor = Cursors.Default
                    Case Else
                        CKG.Cursor = Cursors.Default
                End Select
            ' Columns mode handles only left and right borders.
            Case ResizingMethods.Columns
                Select Case OnFlameLineA
                    Case FramePosition.Left
                        If SourceColPos = -1 Then
                            If CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)).UserResizing Then
                                CKG.Cursor = Cursors.VSplit
                                Exit Sub
                            Else
                                CKG.Cursor = Cursors.Default
                                Exit Sub
                            End If
                        End If
                        If CKG.DrawingA.DAT_ArrayCol(SourceColPos - 1).UserResizing Then
                            If ColPosA > 0 Then
                                CKG.Cursor = Cursors.VSplit
                                Exit Sub
                            Else
                                CKG.Cursor = Cursors.Default
                                Exit Sub
                            End If
                        Else
                            CKG.Cursor = Cursors.Default
                        End If
                    Case FramePosition.Right
                        If CKG.DrawingA.DAT_ArrayCol(SourceColPos).UserResizing Then
                            CKG.Cursor = Cursors.VSplit
                            Exit Sub
                        Else
                            CKG.Cursor = Cursors.Default
                            Exit Sub
                        End If
                    Case Else
                        CKG.Cursor = Cursors.Default
                End Select
        End Select
        Exit Sub
L0:     CKG.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Creates the resize and drag helpers, each holding a reference back to this object.
    ''' </summary>
    Friend Sub New(ByVal RaltaLiaA As RaltaLia)
        CKG = RaltaLiaA
        SizeAdjusterA = New SizeAdjusterClass(CKG, Me)
        DragA = New Mouse.DragClass(CKG, Me)
    End Sub
    ''' <summary>
    ''' Handles a press: refreshes the hit-test state, then a left press tries a resize and a drag
    ''' and moves focus to the pressed cell, and a right press rebuilds and shows the context menu.
    ''' </summary>
    Friend Sub Ckg_MouseDown(sender As Object, e As MouseEventArgs)
        FLGMouseUp = False
        If Me.CKG.DrawingA.IsNoCell Then
            Exit Sub
        End If
        ' Set before GetNewData, so the next MouseMove is skipped even when DoEvents inside
        ' GetNewData dispatches it.
        FlgSafeContextMenuStripErrorA = True
        GetNewData()
        Select Case e.Button
            Case System.Windows.Forms.MouseButtons.Left
                ' GetNewData pumps pending messages, so a release already handled there has set
                ' FLGMouseUp and no resize or drag starts for this press.
                If Not FLGMouseUp Then
                    FLGMouseUp = False
                    ' Resize is tried before drag; each checks the cursor on its own.
                    SizeAdjusterA.Start()
                    DragA.Start()
                End If
                ' Focus moves to the pressed cell on every left press, with -1 indices when the
                ' press is off the cells.
                CKG.FocusingA.SetFocusByMouse(RowIndexA, ColIndexA)
            Case System.Windows.Forms.MouseButtons.Right

                ' The menu appears only when it is enabled and some range has focus; a right press
                ' outside the focused range first moves focus to the pressed cell, while one
                ' inside keeps the range.
                If UseContextMenuA AndAlso CKG.FocusingA.IsFocused Then
                    If CKG.FocusingA.IndexForPos.Row1 > Row OrElse _
                    CKG.FocusingA.IndexForPos.Row2 < Row OrElse _
                    CKG.FocusingA.IndexForPos.Col1 > Col OrElse _
                    CKG.FocusingA.IndexForPos.Col2 < Col Then
                        CKG.FocusingA.SetFocusByMouse(RowIndexA, ColIndexA)
                    End If
                    Dim k As Integer
                    ' Every item shares one click handler and is told apart by its Name; the menu
                    ' is rebuilt from scratch on each right press.
                    Dim ev As New EventHandler(AddressOf CKG.OnContextMenuStrip_Click)
                    CKG.ContextMenuStrip1.Items.Clear()
                    ' Caller items come first, each with its text, image, name and transparent
                    ' colour.
                    If Not ContextMenuItemsA Is Nothing AndAlso ContextMenuItemsA.GetUpperBound(0) >= 0 Then
                        For k = 0 To ContextMenuItemsA.GetUpperBound(0)
                            CKG.ContextMenuStrip1.Items.Add(ContextMenuItemsA(k).Text, ContextMenuItemsA(k).BitMap, ev)
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = ContextMenuItemsA(k).Name
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = ContextMenuItemsA(k).ImageTransparentColor
                            If Not CKG.FocusingA.IsFocused Then
                                CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                            End If
                        Next
                    End If
                    ' A separator goes before the edit items only when something precedes them and
                    ' at least one edit item follows.
                    If CKG.ContextMenuStrip1.Items.Count > 0 AndAlso _
                        (CKG.FocusingA.Use_AutoAdjustA Or _
                        CKG.FocusingA.UseKey_Ctrl_XA Or _
                        CKG.FocusingA.UseKey_Ctrl_CA Or _
                        CKG.FocusingA.UseKey_Ctrl_VA) Then
                        CKG.ContextMenuStrip1.Items.Add("-", Nothing, ev)
                    End If
                    If CKG.FocusingA.Use_AutoAdjustA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.Adjust"), My.Resources.AutoAdjust, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "Adjust"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        If Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    If CKG.FocusingA.UseKey_Ctrl_XA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.Cut"), My.Resources.Cut, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "Cut"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        If Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    If CKG.FocusingA.UseKey_Ctrl_CA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.Copy"), My.Resources.Copy, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "Copy"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        If Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    If CKG.FocusingA.UseKey_Ctrl_VA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.Paste"), My.Resources.Paste, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "Paste"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        ' Paste is disabled when the clipboard holds no text and no internal cut
                        ' or copy is pending.
                        If Not CKG.ClipboardA.ContainsText AndAlso _
                            CKG.FocusingA.CutCopyData.IsCutCopy = Focusing.CutCopyRect.CutCopy.none Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    ' Later separators are added only when the last item is not already one, so
                    ' two never stand together.
                    If CKG.ContextMenuStrip1.Items.Count > 0 AndAlso CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Text <> "-" AndAlso _
                        (UseContextAddRowA Or UseContextAddColA Or UseContextDelRowA Or UseContextDelColA) Then
                        CKG.ContextMenuStrip1.Items.Add("-", Nothing, ev)
                    End If
                    If UseContextAddRowA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.InsertRow"), My.Resources.AddRow, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "AddRow"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        If Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    If UseContextAddColA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.InsertColumn"), My.Resources.AddCol, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "AddCol"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        If Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    If UseContextDelRowA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.DeleteRow"), My.Resources.DelRow, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "DelRow"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        If Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    If UseContextDelColA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.DeleteColumn"), My.Resources.DelCol, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "DelCol"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        If Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    If CKG.ContextMenuStrip1.Items.Count > 0 AndAlso CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Text <> "-" AndAlso _
                        (UseContextAddCommentA Or UseContextDelCommentA) Then
                        CKG.ContextMenuStrip1.Items.Add("-", Nothing, ev)
                    End If
                    If UseContextAddCommentA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.InsertComment"), My.Resources.Comment, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "Comment"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        ' Comment items need exactly one focused cell; a range wider or taller
                        ' than one cell disables them.
                        If CKG.FocusingA.IndexForPos.Row1 <> CKG.FocusingA.IndexForPos.Row2 OrElse _
                        CKG.FocusingA.IndexForPos.Col1 <> CKG.FocusingA.IndexForPos.Col2 OrElse _
                        Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    If UseContextDelCommentA Then
                        CKG.ContextMenuStrip1.Items.Add(CKG.ResMan.GetString("ContextMenu.DeleteComment"), My.Resources.DelComment, ev)
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Name = "DelComment"
                        CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).ImageTransparentColor = Color.Magenta
                        If CKG.FocusingA.IndexForPos.Row1 <> CKG.FocusingA.IndexForPos.Row2 OrElse _
                        CKG.FocusingA.IndexForPos.Col1 <> CKG.FocusingA.IndexForPos.Col2 OrElse _
                        Not CKG.FocusingA.IsFocused Then
                            CKG.ContextMenuStrip1.Items(CKG.ContextMenuStrip1.Items.Count - 1).Enabled = False
                        End If
                    End If
                    ' The menu is shown at the press point only when it holds at least one item.
                    If CKG.ContextMenuStrip1.Items.Count > 0 Then
                        CKG.ContextMenuStrip1.Show(CKG, e.Location)
                    End If
                End If

                'マウスボタンからコンテキストメニューをポップアップします。
        End Select

    End Sub
    ''' <summary>
    ''' Handles a release: marks it for the check in MouseDown, then ends any resize and any drag;
    ''' DragA.Finish also turns off the auto-scroll timer.
    ''' </summary>
    Friend Sub Ckg_MouseUp(sender As Object, e As MouseEventArgs)
        If Me.CKG.DrawingA.IsNoCell Then
            Exit Sub
        End If
        FLGMouseUp = True
        SizeAdjusterA.Finish()
        DragA.Finish()
    End Sub
    ''' <summary>
    ''' Scrolls vertically by MouseWheelSpeed visible rows per wheel event, only when vertical
    ''' scrolling is enabled and the scroll bar is visible.
    ''' </summary>
    Friend Sub Ckg_MouseWheel(sender As Object, e As MouseEventArgs)
        If Me.CKG.DrawingA.IsNoCell Then
            Exit Sub
        End If
        Dim LeftScrollRow, X As Integer
        If CKG.Grid.VScrollBarEnabled AndAlso CKG.VScrollBar1.Visible = True Then
            ' A negative delta steps forward through visible rows and a positive one backward; a
            ' speed of 0 or less leaves TopRow as it was.
            If e.Delta < 0 Then
                LeftScrollRow = CKG.DicGrid.TopRow
                For X = 1 To MouseWheelSpeedA
                    LeftScrollRow = CKG.KsFunction.NextVisibleRow(LeftScrollRow)
                Next
            Else
                LeftScrollRow = CKG.DicGrid.TopRow
                For X = 1 To MouseWheelSpeedA
                    LeftScrollRow = CKG.KsFunction.PreviewVisibleRow(LeftScrollRow)
                Next
            End If
            ' The top row is set once after all steps, followed by one redraw.
            CKG.DicGrid.TopRow = LeftScrollRow
            CKG.DrawingA.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Runs while a drag is outside the grid: each tick scrolls one visible row or column toward
    ''' the side the pointer left by, redraws, moves the drag end to the newly shown edge and
    ''' reselects the range. The timer stops at a limit or once the pointer is back in range.
    ''' </summary>
    Friend Sub Ckg_TimerDrag_Tick(sender As Object, e As EventArgs)
        'ドラッグ中にマウスが範囲外に出た場合に、自動的にスクロールするならTrue。
        If ScrollByDragA Then
            Select Case OutOfRangeA
                Case OutOfRangePos.TopOver
                    If CKG.DicGrid.VScrollBarEnabled = False Then
                        Exit Sub
                    End If
                    ' Stops at the first non-fixed row; otherwise the end row becomes the new top
                    ' row.
                    If CKG.DicGrid.TopRow <= CKG.DicGrid.FixedRows Then
                        CKG.TimerDrag.Enabled = False
                    Else
                        CKG.DicGrid.TopRow = CKG.KsFunction.PreviewVisibleRow(CKG.DicGrid.TopRow)
                        CKG.DrawingA.Draw()
                        CKG.MouseA.DragA.EndRowIndexA = CKG.DicGrid.TopRow
                        CKG.FocusingA.SetFocusByMouse( _
                            CKG.MouseA.DragA.StartRowIndexA, _
                            CKG.MouseA.DragA.StartColIndexA, _
                            CKG.MouseA.DragA.EndRowIndexA, _
                            CKG.MouseA.DragA.EndColIndexA)
                    End If
                Case OutOfRangePos.BottomOver
                    If CKG.DicGrid.VScrollBarEnabled = False Then
                        Exit Sub
                    End If
                    ' Stops once the top row reaches the last row; the redraw runs before
                    ' BottomRow is read so it reflects the scrolled view.
                    If CKG.DicGrid.TopRow >= CKG.DicGrid.Rows - 1 Then
                        CKG.TimerDrag.Enabled = False
                    Else
                        CKG.DicGrid.TopRow = CKG.KsFunction.NextVisibleRow(CKG.DicGrid.TopRow)
                        CKG.DrawingA.Draw()
                        CKG.MouseA.DragA.EndRowIndexA = CKG.DrawingA.BottomRow
                        CKG.FocusingA.SetFocusByMouse( _
                            CKG.MouseA.DragA.StartRowIndexA, _
                            CKG.MouseA.DragA.StartColIndexA, _
                            CKG.MouseA.DragA.EndRowIndexA, _
                            CKG.MouseA.DragA.EndColIndexA)
                    End If
                Case OutOfRangePos.LeftOver
                    If CKG.DicGrid.HScrollBarEnabled = False Then
                        Exit Sub
                    End If
                    ' Columns mirror rows: stop at the first non-fixed column or at the last
                    ' column, and take LeftCol or RightCol as the end column.
                    If CKG.DicGrid.LeftCol <= CKG.DicGrid.FixedCols Then
                        CKG.TimerDrag.Enabled = False
                    Else
                        CKG.DicGrid.LeftCol = CKG.KsFunction.PreviewVisibleCol(CKG.DicGrid.LeftCol)
                        CKG.DrawingA.Draw()
                        CKG.MouseA.DragA.EndColIndexA = CKG.DicGrid.LeftCol
                        CKG.FocusingA.SetFocusByMouse( _
                            CKG.MouseA.DragA.StartRowIndexA, _
                            CKG.MouseA.DragA.StartColIndexA, _
                            CKG.MouseA.DragA.EndRowIndexA, _
                            CKG.MouseA.DragA.EndColIndexA)
                    End If
                Case OutOfRangePos.RightOver
                    If CKG.DicGrid.HScrollBarEnabled = False Then
                        Exit Sub
                    End If
                    If CKG.DicGrid.LeftCol >= CKG.DicGrid.Cols - 1 Then
                        CKG.TimerDrag.Enabled = False
                    Else
                        CKG.DicGrid.LeftCol = CKG.KsFunction.NextVisibleCol(CKG.DicGrid.LeftCol)
                        CKG.DrawingA.Draw()
                        CKG.MouseA.DragA.EndColIndexA = CKG.DrawingA.RightCol
                        CKG.FocusingA.SetFocusByMouse( _
                            CKG.MouseA.DragA.StartRowIndexA, _
                            CKG.MouseA.DragA.StartColIndexA, _
                            CKG.MouseA.DragA.EndRowIndexA, _
                            CKG.MouseA.DragA.EndColIndexA)
                    End If
                ' Back inside the grid the timer stops.
                Case Else
                    CKG.TimerDrag.Enabled = False
            End Select
        End If
    End Sub
    ''' <summary>
    ''' When scroll-bar thumb moves do not redraw the grid, the capture change at the end of a thumb
    ''' drag applies the bar's value once: ScrollIndexA maps it to a column or row, which becomes
    ''' the left column or top row, and the grid is drawn.
    ''' </summary>
    Friend Sub ScrollBar1_MouseCaptureChanged(sender As Object, e As EventArgs, _
        ByVal HvForEvents As HV)
        If Not CKG.DrawWithScrollingA Then
            Select Case HvForEvents
                Case HV.Horizontal
                    CKG.LeftCol = CKG.DrawingA.ScrollIndexA.Col(CKG.HScrollBar1.Value)
                Case HV.Vertical
                    CKG.TopRow = CKG.DrawingA.ScrollIndexA.Row(CKG.VScrollBar1.Value)
            End Select
            CKG.Draw()
        End If
    End Sub
    ''' <summary>
    ''' Entering a scroll bar resets the cursor, refreshes the pointer state and prepares a
    ''' value/maximum tip beside the bar.
    ''' </summary>
    Friend Sub ScrollBar1_MouseEnter(sender As Object, e As EventArgs, _
        ByVal HvForEvents As HV)
        'スクロールバー上にマウスがある時にマウスカーソルはイメージをデフォルトに設定します。
        'マウス情報を更新します。
        CKG.Cursor = Cursors.Default
        GetNewData()
        Select Case HvForEvents
            Case HV.Horizontal
                ' Horizontal bar: tip at the pointer's X, pulled left so it ends at the vertical
                ' bar's left edge, and sitting just above the horizontal bar.
                LabelTip.Text = CKG.HScrollBar1.Value.ToString & "/" & CKG.DrawingA.ScrollIndexA.HScrollMaximum.ToString
                LabelTip.Left = CKG.PointToClient(Control.MousePosition).X
                If LabelTip.Left > CKG.VScrollBar1.Left - LabelTip.Width Then
                    LabelTip.Left = CKG.VScrollBar1.Left - LabelTip.Width
                End If
                LabelTip.Top = CKG.HScrollBar1.Top - LabelTip.Height
            Case HV.Vertical
                ' Vertical bar: tip at the pointer's Y, no lower than just above the horizontal
                ' bar, and 10 pixels left of the vertical bar.
                LabelTip.Text = CKG.VScrollBar1.Value.ToString & "/" & CKG.DrawingA.ScrollIndexA.VScrollMaximum.ToString
                LabelTip.Top = CKG.PointToClient(Control.MousePosition).Y
                If LabelTip.Top > CKG.HScrollBar1.Top - LabelTip.Height Then
                    LabelTip.Top = CKG.HScrollBar1.Top - LabelTip.Height
                End If
                LabelTip.Left = CKG.VScrollBar1.Left - LabelTip.Width - 10
        End Select
        ' Text and position are set every time, but the tip is shown only when ScrollBarTipVisible
        ' is True.
        If ScrollBarTipVisibleA Then
            CKG.LabelTip.Show()
        End If
    End Sub
    ''' <summary>
    ''' Hides the shared tip label, the same label the resize tip uses.
    ''' </summary>
    Friend Sub ScrollBar1_MouseLeave(sender As Object, e As EventArgs)
        LabelTip.Hide()
    End Sub
    'ドラッグ中にマウスがグリッド外に出た場合に、自動的にスクロールするならTrue。
    Public Property ScrollByDrag() As Boolean
        Get
            Return ScrollByDragA
        End Get
        Set(ByVal Value As Boolean)
            ScrollByDragA = Value
        End Set
    End Property
    'スクロールバーにマウスがある時にツールチップを表示するならTrueです。
    Public Property ScrollBarTipVisible() As Boolean
        Get
            Return ScrollBarTipVisibleA
        End Get
        Set(ByVal Value As Boolean)
            ScrollBarTipVisibleA = Value
        End Set
    End Property
    'セルの大きさを変更するときにツールチップを表示するならTrueです。
    Public Property SizeAdjusterTipVisible() As Boolean
        Get
            Return SizeAdjusterTipVisibleA
        End Get
        Set(ByVal Value As Boolean)
            SizeAdjusterTipVisibleA = Value
        End Set
    End Property
    'マウスホイールでのスクロール行数を設定します。
    Public Property MouseWheelSpeed() As Integer
        Get
            Return MouseWheelSpeedA
        End Get
        Set(ByVal Value As Integer)
            MouseWheelSpeedA = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, MouseMove shows a cell's tool tip text as the pointer enters it.
    ''' </summary>
    Public Property CanShowCellToolTip() As Boolean
        Get
            Return CanShowCellToolTipA
        End Get
        Set(ByVal Value As Boolean)
            CanShowCellToolTipA = Value
        End Set
    End Property
    Public ReadOnly Property CellToolTip() As CellToolTip
        Get
            Return CKG.CellToolTipA
        End Get
    End Property
    ' コメントポップアップオブジェクトを返します。
    Public ReadOnly Property CommentPopUp() As CommentPopUp
        Get
            Return CKG.CommentPopUpA
        End Get
    End Property
    'セルの大きさを変更するときに縦横サイズを示す為に表示するツールチップを取得します。
    Public ReadOnly Property LabelTip() As Label
        Get
            Return CKG.LabelTip
        End Get
    End Property
    ''' <summary>
    ''' Borders allowed to be dragged; ChangeCursor reads this on each hit test.
    ''' </summary>
    Public Property Resizing() As ResizingMethods
        Get
            Return ResizingA
        End Get
        Set(ByVal Value As ResizingMethods)
            ResizingA = Value
        End Set
    End Property
    ''' <summary>
    ''' Side of the grid area the pointer was past at the last GetNewData, or InRect; a resize
    ''' leaves it unchanged.
    ''' </summary>
    Public ReadOnly Property OutOfRange() As OutOfRangePos
        Get
            Return OutOfRangeA
        End Get
    End Property
    Public ReadOnly Property CellRect() As Rectangle
        Get
            Return AreaRectA
        End Get
    End Property
    ''' <summary>
    ''' Client coordinates from the last GetNewData, not the live pointer.
    ''' </summary>
    Public ReadOnly Property Point() As Point
        Get
            Return PointA
        End Get
    End Property
    Public ReadOnly Property Buttons() As MouseButtons
        Get
            Return ButtonsA
        End Get
    End Property
    Public ReadOnly Property ModifierKeys() As Keys
        Get
            Return ModifierKeysA
        End Get
    End Property
    'マウスカーソルを返します。
    Public ReadOnly Property Cursor() As Cursor
        Get
            Return CKG.Cursor
        End Get
    End Property
    ''' <summary>
    ''' Drawing position of the cell under the pointer, the merge's first position for merged cells,
    ''' or -1.
    ''' </summary>
    Public ReadOnly Property RowPos() As Integer
        Get
            Return RowPosA
        End Get
    End Property
    Public ReadOnly Property ColPos() As Integer
        Get
            Return ColPosA
        End Get
    End Property
    ''' <summary>
    ''' Grid row and column indices of the cell under the pointer, or -1; MouseDown compares them
    ''' with the focused range.
    ''' </summary>
    Public ReadOnly Property Row() As Integer
        Get
            Return RowIndexA
        End Get
    End Property
    Public ReadOnly Property Col() As Integer
        Get
            Return ColIndexA
        End Get
    End Property
    'マウスポインタの位置に応じたフレーム線上の位置を返します。
    Public ReadOnly Property OnFlameLine() As FramePosition
        Get
            Return OnFlameLineA
        End Get
    End Property
    Public ReadOnly Property MergeOrMerged() As Boolean
        Get
            Return MergeDataA.IsMergeOrMerged
        End Get
    End Property
    Public ReadOnly Property SizeAdjuster() As SizeAdjusterClass
        Get
            Return SizeAdjusterA
        End Get
    End Property
    Public ReadOnly Property Drag() As DragClass
        Get
            Return DragA
        End Get
    End Property
    ''' <summary>
    ''' Items set here go at the top of the menu on the next right press; Nothing or an empty array
    ''' adds none.
    ''' </summary>
    Public Property ContextMenuItems As ContextMenuItem()
        Get
            Return ContextMenuItemsA
        End Get
        Set(value As ContextMenuItem())
            ContextMenuItemsA = value
        End Set
    End Property

End Class
End Namespace
'マウス関連終了
