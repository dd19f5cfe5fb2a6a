' A user control that wraps a multiline text box in a rounded border strip, which can be dotted,
' with eight resize handles and an optional close button. While the text box has focus, Draw
' paints the border, handles and close button with CreateGraphics and stores their hit rectangles
' in HandleRects. The mouse handlers on the border strip use those rectangles to pick a cursor,
' and then to move or resize the control while a button is held. When the text box loses focus,
' the control saves its full bounds in MyRect and shrinks to just the text box area; regaining
' focus restores those bounds. The text box's events are re-raised as TextBox-prefixed events of
' this control.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.CompilerServices

''' <summary>
''' 浮動テキストボックスのコントロールクラス
''' </summary>
<ToolboxBitmap(GetType(KsFloatingTextBox), "KsFloatingTextBoxIcon")>
Public Class KsFloatingTextBox

    ''' <summary>枠線の色</summary>
    Private BorderColorA As Color = Color.Black
    ''' <summary>枠線の幅</summary>
    Private BorderWidthA As Integer = 1
    ''' <summary>枠と内部の高枠までの色</summary>
    Private BorderAreaColorA As Color = Color.WhiteSmoke
    ''' <summary>角丸めの角度</summary>
    Private RadiusA As Single = 10
    ''' <summary>枠と内部の高枠までの幅</summary>
    Private BorderAreaWidthA As Integer = 10
    ''' <summary>枠と内部の高枠までのビットマップ</summary>
    Private DotTileBitmap As Image
    ''' <summary>枠と内部の高枠をドットで描画するか</summary>
    Private IsDotA As Boolean = True
    ''' <summary>マウスの左ボタンが押された位置の座標</summary>
    Private MouseDownPositionA As Point
    ''' <summary>マウスカーソルの座標</summary>
    Private MousePositionA As Point
    ''' <summary>ハンドルのRectangle</summary>
    Private HandleRects(8) As System.Drawing.Rectangle
    ''' <summary>
    ''' Index into HandleRects of the part under the cursor: 0 to 7 are the resize handles clockwise from
    ''' top-left, 8 is the close button, and -1 means none, so a drag moves the control.
    ''' </summary>
    Private MouseRectPositionA As Integer
    ''' <summary>フローチャート図形をリサイズするかどうか</summary>
    Private IsResizeing As Boolean
    ''' <summary>フローチャート図形の以前の大きさ</summary>
    Private OldRect As Rectangle
    ''' <summary>枠と内部の高枠までのドットの色</summary>
    Private DotColorA As Color = Color.Black
    ''' <summary>閉じるボタンを表示するか</summary>
    Private CloseButtonVisibleA As Boolean

    ''' <summary>
    ''' Full bounds saved by TextBox1_LostFocus just before the control shrinks to the text box, and
    ''' put back by TextBox1_GotFocus.
    ''' </summary>
    Private MyRect As Rectangle
    ''' <summary>
    ''' True only between a shrink in TextBox1_LostFocus and the next restore in TextBox1_GotFocus;
    ''' a visibility change also clears it, so the saved bounds are then not reapplied.
    ''' </summary>
    Private IsLostFocus As Boolean

    ''' <summary>閉じるボタンを表示するかを、取得または設定します。</summary>
    Public Property CloseButtonVisible() As Boolean
        Get
            Return CloseButtonVisibleA
        End Get
        Set(value As Boolean)
            ' Setters here and below only store the value; nothing is repainted until the next
            ' Draw, which runs on Paint, on focus or during a drag.
            CloseButtonVisibleA = value
        End Set
    End Property

    ''' <summary>境界線とテキストボックスまでのドットの色を、取得または設定します。</summary>
    <Description("境界線とテキストボックスまでのドットの色を、取得または設定します。")>
    Public Property DotColor() As Color
        Get
            Return DotColorA
        End Get
        Set(value As Color)
            ' Read by CreateBitMap, which rebuilds the dot tile on every Draw, so a new color
            ' shows at the next repaint.
            DotColorA = value
        End Set
    End Property

    ''' <summary>境界線とテキストボックスまでの幅をドット表示するかを、取得または設定します。</summary>
    <DefaultValue(True)>
    <Description("境界線とテキストボックスまでの幅をドット表示するかを、取得または設定します。")>
    Public Property DrawDot() As Boolean
        Get
            Return IsDotA
        End Get
        Set(value As Boolean)
            IsDotA = value
        End Set
    End Property

    ''' <summary>境界線の色を取得または設定します。</summary>
    <Description("境界線の色を、取得または設定します。")>
    Public Property BorderColor() As Color
        Get
            Return BorderColorA
        End Get
        Set(value As Color)
            BorderColorA = value
        End Set
    End Property

    ''' <summary>境界線の幅を、取得または設定します。</summary>
    <DefaultValue(1)> <Description("境界線の幅を、取得または設定します。")>
    Public Property BorderWidth() As Integer
        Get
            Return BorderWidthA
        End Get
        Set(value As Integer)
            ' Besides the stroke width, this value sets the inset of the rounded outline in Draw
            ' (see the offset calculation there).
            BorderWidthA = value
        End Set
    End Property

    ''' <summary>境界線とテキストボックスまでの幅を、取得または設定します。</summary>
    <DefaultValue(10)> <Description("境界線とテキストボックスまでの幅を、取得または設定します。")>
    Public Property BorderAreaWidth() As Integer
        Get
            Return BorderAreaWidthA
        End Get
        Set(value As Integer)
            ' Drives the text box inset on all four sides and the close button's size and
            ' position; with 10, the close button is 8×8 pixels.
            BorderAreaWidthA = value
        End Set
    End Property

    ''' <summary>境界線とテキストボックスまでの色を、取得または設定します。</summary>
    <Description("境界線とテキストボックスまでの色を、取得または設定します。")>
    Public Property BorderAreaColor() As Color
        Get
            Return BorderAreaColorA
        End Get
        Set(value As Color)
            BorderAreaColorA = value
        End Set
    End Property

    ''' <summary>テキストボックスを、取得します。</summary>
    <Description("テキストボックスを、取得します。")>
    Public ReadOnly Property TextBox() As TextBox
        Get
            ' Exposes the inner control itself, so callers can reach text box members that this
            ' class does not wrap.
            Return TextBox1
        End Get
    End Property

    ''' <summary>テキストボックスのテキストを、取得または設定します。</summary>
    <Description("テキストボックスのテキストを、取得または設定します。")>
    Public Property TextValue() As String
        Get
            Return TextBox1.Text
        End Get
        Set(value As String)
            TextBox1.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Insets the text box by BorderAreaWidth on every side so the border strip is left around it;
    ''' for a 200×100 control with width 10, the text box is 180×80 at (10,10). Draw repeats this on
    ''' each paint.
    ''' </summary>
    Private Sub KsFloatingTextBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' テキスト ボックスのサイズを設定する

        TextBox1.Top = BorderAreaWidthA
        TextBox1.Left = BorderAreaWidthA
        TextBox1.Width = Width - BorderAreaWidthA * 2
        TextBox1.Height = Height - BorderAreaWidthA * 2

    End Sub

    ''' <summary>
    ''' Mouse events on the control itself only arrive from the border strip, because the text box
    ''' receives its own. A click hides the control only when it lands inside the close button
    ''' rectangle that Draw last stored.
    ''' </summary>
    Private Sub KsFloatingTextBox_MouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick

        ' 閉じるボタンが押された時だけ非表示にする

        MouseDownPositionA = PointToClient(MousePosition)
        ' Until Draw has placed the close button, HandleRects(8) is an empty rectangle, so Top <= Y <
        ' Bottom cannot hold and no click hides the control.
        If HandleRects(8).Top <= MouseDownPositionA.Y AndAlso HandleRects(8).Bottom > MouseDownPositionA.Y AndAlso
            HandleRects(8).Left <= MouseDownPositionA.X AndAlso HandleRects(8).Right > MouseDownPositionA.X Then

            ' 図形をリサイズしない
            IsResizeing = False

            ' 図形を非表示にする
            Hide()

        End If

    End Sub

    Private Sub KsFloatingTextBox_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown

        ' The press point in client coordinates is the reference for every drag delta in
        ' MouseMove. OldRect keeps the size at the press, for the right and bottom edge cases.
        ' IsResizeing marks that a drag is under way, for moving as well as resizing.
        MouseDownPositionA = PointToClient(MousePosition)

        ' 図形の大きさを記録する
        OldRect = DisplayRectangle
        ' 図形をリサイズする
        IsResizeing = True

    End Sub

    ''' <summary>
    ''' Works in two modes. With no button held, it finds which handle is under the cursor and sets
    ''' the cursor shape. During a drag, it moves or resizes the control using the handle chosen
    ''' before the press.
    ''' </summary>
    Private Sub KsFloatingTextBox_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove

        ' テキストボックスコントロールがフォーカスを持っていなければ処理しない

        If Not TextBox1.Focused Then
            ' An unfocused control has no handles drawn and has been shrunk to the text box, so
            ' hovering and dragging are ignored.
            Return
        End If

        MousePositionA = PointToClient(MousePosition)

        ' 図形をリサイズするかどうかで処理を分ける
        If Not IsResizeing Then

            ' ハンドルの位置が決定していない場合は図形の変形ではなく移動と判断する

            Dim I As Integer
            ' The hit test runs only while no drag is under way, so the part found on the last
            ' hover before MouseDown stays fixed for the whole drag. If rectangles overlap, the
            ' highest matching index wins.
            MouseRectPositionA = -1 ' 当たっていない

            ' ハンドルの上にマウスカーソルが来ているかを調べる
            For I = 0 To 8
                If HandleRects(I).Top <= MousePositionA.Y AndAlso HandleRects(I).Bottom > MousePositionA.Y AndAlso
                    HandleRects(I).Left <= MousePositionA.X AndAlso HandleRects(I).Right > MousePositionA.X Then

                    MouseRectPositionA = I

                End If
            Next I

            ' マウスカーソルを変更する
            Select Case MouseRectPositionA
                ' Opposite corners and opposite sides share one cursor shape: 0 and 4 are the
                ' top-left and bottom-right corners, 2 and 6 the top-right and bottom-left.
                Case -1 ' 図形を移動
                    Cursor = Cursors.SizeAll
                Case 0, 4
                    Cursor = Cursors.SizeNWSE
                Case 1, 5
                    Cursor = Cursors.SizeNS
                Case 2, 6
                    Cursor = Cursors.SizeNESW
                Case 3, 7
                    Cursor = Cursors.SizeWE
                ' Only index 8, the close button, reaches here; when it is hidden its stale
                ' rectangle just gives the move cursor.
                Case Else
                    If CloseButtonVisibleA Then
                        Cursor = Cursors.Default
                    Else
                        Cursor = Cursors.SizeAll
                    End If
            End Select
        Else

            ' ハンドルが決定している場合

            Select Case MouseRectPositionA

                ' Because the control moves with the cursor, the cursor's client position returns
                ' to the press point after each step, so each event adds only the latest delta.
                ' Pressing at (20,15) and moving 5 pixels right gives client X 25, so Left grows
                ' by 5 and the cursor is back at (20,15).
                Case -1 ' 図形を移動

                    ' 現在の図形の位置を計算し直す
                    Top += MousePositionA.Y - MouseDownPositionA.Y
                    Left += MousePositionA.X - MouseDownPositionA.X

                    ' 再び図形の範囲を示すRegion構造体を作成する
                    Draw()

                ' The top and left edges follow the cursor like a move, so the incremental delta
                ' is applied to Top and Left. The same amount is subtracted from Height and Width,
                ' which keeps the bottom and right edges in place.
                Case 0  ' 上中左
                    Top += MousePositionA.Y - MouseDownPositionA.Y
                    Height += MouseDownPositionA.Y - MousePositionA.Y
                    Left += MousePositionA.X - MouseDownPositionA.X
                    Width += MouseDownPositionA.X - MousePositionA.X

                    ' Refresh repaints synchronously, which runs Draw through Paint, so the old
                    ' frame is cleared before the new handle rectangles are stored.
                    Refresh()

                    Draw()

                Case 1  ' 上中央
                    Top += MousePositionA.Y - MouseDownPositionA.Y
                    Height += MouseDownPositionA.Y - MousePositionA.Y

                    Refresh()

                    '再び図形の範囲を示すRegion構造体を作成する
                    Draw()

                ' This case mixes both methods: the top edge moves with the cursor and uses the
                ' incremental delta, while the left edge stays put, so Width is taken from OldRect
                ' plus the total delta since the press.
                Case 2  ' 上中右
                    Top += MousePositionA.Y - MouseDownPositionA.Y
                    Height += MouseDownPositionA.Y - MousePositionA.Y
                    Width = OldRect.Width + MousePositionA.X - MouseDownPositionA.X

                    Refresh()

                    Draw()

                ' The control's origin does not move here, so the cursor's client X keeps growing
                ' from the press point and Width is recomputed from OldRect each time. With
                ' OldRect width 200, a press at X 198 and the cursor at X 230, Width becomes 232.
                Case 3  ' 中右
                    Width = OldRect.Width + MousePositionA.X - MouseDownPositionA.X

                    Refresh()

                    Draw()

                Case 4  ' 下中右
                    Width = OldRect.Width + MousePositionA.X - MouseDownPositionA.X
                    Height = OldRect.Height + MousePositionA.Y - MouseDownPositionA.Y

                    Refresh()

                    Draw()

                Case 5  ' 下中央
                    Height = OldRect.Height + MousePositionA.Y - MouseDownPositionA.Y

                    Refresh()

                    Draw()

                ' The bottom edge uses the total delta from OldRect, and the left edge uses the
                ' incremental delta as in case 7.
                Case 6  ' 下中左
                    Height = OldRect.Height + MousePositionA.Y - MouseDownPositionA.Y
                    Left += MousePositionA.X - MouseDownPositionA.X
                    Width += MouseDownPositionA.X - MousePositionA.X

                    Refresh()

                    Draw()

                Case 7  ' 中左
                    Left += MousePositionA.X - MouseDownPositionA.X
                    Width += MouseDownPositionA.X - MousePositionA.X

                    Refresh()

                    Draw()
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Ends the drag; the next MouseMove goes back to hit testing.
    ''' </summary>
    Private Sub KsFloatingTextBox_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        ' 図形をリサイズしない
        IsResizeing = False
    End Sub

    ''' <summary>
    ''' Draw gets its own Graphics rather than e.Graphics, so it can also be called directly from
    ''' the mouse and focus handlers.
    ''' </summary>
    Private Sub KsFloatingTextBox_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        Draw()
    End Sub

    Private Sub Draw()
        ' The control is drawn only while the text box has focus, so an unfocused instance shows
        ' the plain text box with no border.
        If Not TextBox1.Focused Then Return

        Dim ControlGraphics As Graphics = CreateGraphics()

        Dim Pen As New Pen(BorderColorA, BorderWidthA)
        ' This keeps the stroke inside the control's bounds. A width of 1 gives 0.5 + 1 = 1.5, so
        ' the outline rectangle is (1.5, 1.5, Width-3, Height-3); a width of 2 gives 1 + 0 = 1.
        Dim offset As Single = Pen.Width / 2 + Pen.Width Mod 2
        Dim rect As RectangleF = New RectangleF(offset, offset, Width - offset * 2, Height - offset * 2)
        Dim brush As Brush = New SolidBrush(BorderAreaColorA)

        FillRoundedRectangle(ControlGraphics, Pen, brush, rect, RadiusA)

        ' The inset is reapplied on every draw, so the text box follows each resize made during a
        ' drag.
        TextBox1.Top = BorderAreaWidthA
        TextBox1.Left = BorderAreaWidthA
        TextBox1.Width = Width - BorderAreaWidthA * 2
        TextBox1.Height = Height - BorderAreaWidthA * 2

        ' ハンドルの描画

        '【左上】
        HandleRects(0) = New Rectangle(TextBox1.Left - 8, TextBox1.Top - 8, 7, 7)
        ' Handles are 7×7 pixels. Left and top handles start 8 pixels before the text box edge;
        ' right and bottom handles start at TextBox1.Right or Bottom, the first pixel past the
        ' text box. With an inset of 10, handle 0 is at (2,2).
        ControlGraphics.DrawEllipse(Pens.Black, HandleRects(0))
        ControlGraphics.FillEllipse(Brushes.White, HandleRects(0))

        '【上中央】
        HandleRects(1) = New Rectangle(CInt(TextBox1.Left + (TextBox1.Width - 7) / 2), TextBox1.Top - 8, 7, 7)
        ' Centers the handle on the edge: with Left 10 and Width 180, 10 + 173/2 = 96.5, and CInt
        ' rounds half to even, giving 96.
        ControlGraphics.DrawEllipse(Pens.Black, HandleRects(1))
        ControlGraphics.FillEllipse(Brushes.White, HandleRects(1))

        '【右上】
        HandleRects(2) = New Rectangle(TextBox1.Right, TextBox1.Top - 8, 7, 7)
        ControlGraphics.DrawEllipse(Pens.Black, HandleRects(2))
        ControlGraphics.FillEllipse(Brushes.White, HandleRects(2))

        '【右中央】
        HandleRects(3) = New Rectangle(TextBox1.Right, CInt(TextBox1.Top + (TextBox1.Height - 7) / 2), 7, 7)
        ControlGraphics.DrawEllipse(Pens.Black, HandleRects(3))
        ControlGraphics.FillEllipse(Brushes.White, HandleRects(3))

        '【右下】
        HandleRects(4) = New Rectangle(TextBox1.Right, TextBox1.Bottom, 7, 7)
        ControlGraphics.DrawEllipse(Pens.Black, HandleRects(4))
        ControlGraphics.FillEllipse(Brushes.White, HandleRects(4))

        '【下中央】
        HandleRects(5) = New Rectangle(CInt(TextBox1.Left + (TextBox1.Width - 7) / 2), TextBox1.Bottom, 7, 7)
        ControlGraphics.DrawEllipse(Pens.Black, HandleRects(5))
        ControlGraphics.FillEllipse(Brushes.White, HandleRects(5))

        '【左下】
        HandleRects(6) = New Rectangle(TextBox1.Left - 8, TextBox1.Bottom, 7, 7)
        ControlGraphics.DrawEllipse(Pens.Black, HandleRects(6))
        ControlGraphics.FillEllipse(Brushes.White, HandleRects(6))

        '【中央左】
        HandleRects(7) = New Rectangle(TextBox1.Left - 8, CInt(TextBox1.Top + (TextBox1.Height - 7) / 2), 7, 7)
        ControlGraphics.DrawEllipse(Pens.Black, HandleRects(7))
        ControlGraphics.FillEllipse(Brushes.White, HandleRects(7))

        '【閉じるボタン】

        If CloseButtonVisibleA Then

            Dim Pen2 As New Pen(Color.White, 2)  ' 線色

            ' Placed in the top border strip, two inset widths in from the right edge; for Width
            ' 200 and inset 10 this is (170,1,8,8). HandleRects(8) is written only here, so it
            ' keeps its last value while the button is hidden.
            HandleRects(8) = New Rectangle(Width - BorderAreaWidthA * 3, 1, BorderAreaWidthA - 2, BorderAreaWidthA - 2)

            ControlGraphics.FillRectangle(Brushes.Red, HandleRects(8))

            ' Two white diagonals, inset one pixel, draw the X of the close glyph on the red
            ' square.
            ControlGraphics.DrawLine(Pen2, HandleRects(8).X + 1, HandleRects(8).Y + 1, HandleRects(8).Right - 2, HandleRects(8).Bottom - 2)
            ControlGraphics.DrawLine(Pen2, HandleRects(8).X + 1, HandleRects(8).Bottom - 2, HandleRects(8).Right - 2, HandleRects(8).Y + 1)
        End If

        ' The Graphics comes from CreateGraphics, so it is disposed here instead of by the paint
        ' pipeline.
        ControlGraphics.Dispose()
    End Sub

    ''' <summary>
    ''' The radius is used as the width and height of each corner arc's bounding box, so RadiusA 10
    ''' gives corners curved with a 5 pixel radius. The caller's smoothing and pixel offset modes
    ''' are saved first and put back at the end.
    ''' </summary>
    Private Sub FillRoundedRectangle(ByVal graphics As Graphics, ByVal pen As Pen, ByVal backBrush As Brush, ByVal rect As RectangleF, ByVal radius As Single)
        Dim OriginalSmoothingMode As SmoothingMode = graphics.SmoothingMode
        Dim OriginalPixelOffsetMode As PixelOffsetMode = graphics.PixelOffsetMode
        graphics.SmoothingMode = SmoothingMode.AntiAlias
        graphics.PixelOffsetMode = PixelOffsetMode.HighQuality
        Dim Path As New GraphicsPath With {
            .FillMode = FillMode.Winding
        }
        ' Arcs run clockwise from top-right, and GraphicsPath joins consecutive arcs with straight
        ' lines to form the sides.
        Path.AddArc(rect.Right - radius, rect.Top, radius, radius, 270, 90)
        Path.AddArc(rect.Right - radius, rect.Bottom - radius, radius, radius, 0, 90)
        Path.AddArc(rect.Left, rect.Bottom - radius, radius, radius, 90, 90)
        Path.AddArc(rect.Left, rect.Top, radius, radius, 180, 90)
        ' The path is never closed with CloseFigure, so repeating the first arc adds the line from
        ' the top-left corner back to the top-right; without it, DrawPath would leave the top edge
        ' missing. FillPath closes the figure on its own.
        Path.AddArc(rect.Right - radius, rect.Top, radius, radius, 270, 90)
        graphics.DrawPath(pen, Path)
        graphics.FillPath(backBrush, Path)
        If IsDotA Then

            ' The tile is rebuilt on every call, so a DotColor change shows on the next draw.
            ' Wrapped in a tiled TextureBrush, it lays a dot every 3 pixels in both directions
            ' over the solid fill.
            CreateBitMap()
            Dim DotBrush As New TextureBrush(DotTileBitmap) With {
                .WrapMode = WrapMode.Tile
            }

            graphics.FillPath(DotBrush, Path)
        End If
        graphics.SmoothingMode = OriginalSmoothingMode
        graphics.PixelOffsetMode = OriginalPixelOffsetMode
        Path.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the 3×3 pattern tile for the dotted border strip.
    ''' </summary>
    Private Sub CreateBitMap()
        Dim Pen As New Pen(DotColorA, 1)
        Dim G As Graphics
        ' A new 32bpp ARGB bitmap starts fully transparent, so only the dot covers BorderAreaColor
        ' when the tile is used.
        DotTileBitmap = New Bitmap(3, 3, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        G = Graphics.FromImage(DotTileBitmap)
        ' A line this short marks only a dot near the tile's top-left corner.
        G.DrawLine(Pen, 0, 0, 0.5F, 0.5F)
        G.Dispose()
    End Sub

    ''' <summary>
    ''' Undoes the shrink from the last focus loss, then draws the frame and handles right away,
    ''' since painting is skipped while unfocused.
    ''' </summary>
    Private Sub TextBox1_GotFocus(sender As Object, e As EventArgs) Handles TextBox1.GotFocus

        ' Restores only when the shrink happened since the last restore or visibility change;
        ' otherwise the current bounds stay.
        If IsLostFocus Then
            Top = MyRect.Top
            Left = MyRect.Left
            Height = MyRect.Height
            Width = MyRect.Width
            IsLostFocus = False
        End If

        Draw()

        ' Puts the caret after the last character.
        TextBox1.SelectionStart = TextBox1.Text.Length

        RaiseEvent TextBoxGotFocus(sender, e)

    End Sub

    ''' <summary>
    ''' Saves the full bounds, then turns the control into just the text box's area, with the text
    ''' at the same screen spot. A control at (100,50) sized 200×100 with inset 10 becomes (110,60)
    ''' sized 180×80, with the text box at (0,0).
    ''' </summary>
    Private Sub TextBox1_LostFocus(sender As Object, e As EventArgs) Handles TextBox1.LostFocus

        MyRect.Height = Height
        MyRect.Width = Width
        MyRect.X = Left
        MyRect.Y = Top
        IsLostFocus = True

        ' Uses the text box's offset and size before they change; they are set to 0 only after the
        ' control has been resized.
        Top += TextBox1.Top
        Left += TextBox1.Left
        Width = TextBox1.Width
        Height = TextBox1.Height

        ' The text box now fills the shrunk control; Draw or Load insets it again after focus
        ' returns.
        TextBox1.Top = 0
        TextBox1.Left = 0

        RaiseEvent TextBoxLostFocus(sender, e)

    End Sub

    ''' <summary>
    ''' Sets up the inner text box after the designer initialization.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        ' テキストボックスを初期化する

        With TextBox1
            .Visible = True
            .BackColor = Color.LightYellow
            ' Multiline lets the text box take the arbitrary heights that Load and Draw assign; a
            ' single-line text box keeps a font-based height.
            .Multiline = True
        End With

    End Sub

#Region "イベント"

    ''' <summary>
    ''' テキストボックスがクリックされたときに発生します。
    ''' </summary>
    Event TextBoxClick As EventHandler
    ''' <summary>
    ''' テキストボックスがダブルクリックされたときに発生します。
    ''' </summary>
    Event TextBoxDoubleClick As EventHandler
    ''' <summary>
    ''' テキストボックスで項目がドロップされたときに発生します。
    ''' </summary>
    Event TextBoxDragDrop As DragEventHandler
    ''' <summary>
    ''' テキストボックスで項目が、テキストボックスの境界内にドラッグされたときに発生します。
    ''' </summary>
    Event TextBoxDragEnter As DragEventHandler
    ''' <summary>
    ''' テキストボックスで項目が、テキストボックスの境界外にドラッグされたときに発生します。
    ''' </summary>
    Event TextBoxDragLeave As EventHandler
    ''' <summary>
    ''' テキストボックスで項目が、テキストボックスの境界をドラッグされたときに発生します。
    ''' </summary>
    Event TextBoxDragOver As DragEventHandler
    ''' <summary>
    ''' テキストボックスコントロールにフォーカスが移ると発生します。
    ''' </summary>
    Event TextBoxEnter As EventHandler
    ''' <summary>
    ''' テキストボックスでドラッグアンドドロップの操作中に発生します。
    ''' <para>提供するフィードバックによって表示されるマウスポインタの種類が決まります。</para>
    ''' </summary>
    Event TextBoxGiveFeedback As GiveFeedbackEventHandler
    ''' <summary>
    ''' コントロールがフォーカスを受け取ると発生します。
    ''' </summary>
    Event TextBoxGotFocus As EventHandler
    ''' <summary>
    ''' 再描画領域が無効化 (計算) されたときに発生します。
    ''' </summary>
    Event TextBoxInvalidated As InvalidateEventHandler
    ''' <summary>
    ''' テキスト ボックスでキーを押すと発生します。
    ''' </summary>
    Event TextBoxKeyDown As KeyEventHandler
    ''' <summary>
    ''' テキスト ボックスでキーが押されると発生します。
    ''' </summary>
    Event TextBoxKeyPress As KeyPressEventHandler
    ''' <summary>
    ''' テキスト ボックスでキーが離されると発生します。
    ''' </summary>
    Event TextBoxKeyUp As KeyEventHandler
    ''' <summary>
    ''' コントロールからフォーカスが離れると発生します。
    ''' </summary>
    Event TextBoxLeave As EventHandler
    ''' <summary>
    ''' コントロールがフォーカスを失ったときに発生します。
    ''' </summary>
    Event TextBoxLostFocus As EventHandler
    ''' <summary>
    ''' TextBoxBase.Modifiedプロパティの値が変わると発生します。
    ''' </summary>
    Event TextBoxModifiedChanged As EventHandler
    ''' <summary>
    ''' コントロールがマウスのキャプチャを失ったときに発生します。
    ''' </summary>
    Event TextBoxMouseCaptureChanged As EventHandler
    ''' <summary>
    ''' テキストボックスコントロールがクリックされるとき発生します。
    ''' </summary>
    Event TextBoxMouseClick As MouseEventHandler
    ''' <summary>
    ''' テキストボックスコントロールがダブルクリックされるときに発生します。
    ''' </summary>
    Event TextBoxMouseDoubleClick As MouseEventHandler
    ''' <summary>
    ''' テキストボックス上でマウスボタンが押されたときに発生します。
    ''' </summary>
    Event TextBoxMouseDown As MouseEventHandler
    ''' <summary>
    ''' テキストボックスコントロールにマウスポインタが入ると発生します。
    ''' </summary>
    Event TextBoxMouseEnter As EventHandler
    ''' <summary>
    ''' マウスカーソルがコントロール上に留まったときに発生します。
    ''' </summary>
    Event TextBoxMouseHover As EventHandler
    ''' <summary>
    ''' コントロールからマウスポインタが離れると発生します。
    ''' </summary>
    Event TextBoxMouseLeave As EventHandler
    ''' <summary>
    ''' マウスポインタがテキストボックスコントロール上にあるときに発生します。
    ''' </summary>
    Event TextBoxMouseMove As MouseEventHandler
    ''' <summary>
    ''' テキストボックス上でマウスボタンが離されたときに発生します。
    ''' </summary>
    Event TextBoxMouseUp As MouseEventHandler
    ''' <summary>
    ''' コントロールがフォーカスを持ち、マウスホイールが回転したときに発生します。
    ''' </summary>
    Event TextBoxMouseWheel As MouseEventHandler
    ''' <summary>
    ''' テキスト ボックスでキーを押すと発生します。
    ''' </summary>
    Event TextBoxPreviewKeyDown As PreviewKeyDownEventHandler
    ''' <summary>
    ''' テキストボックスでドラッグアンドドロップの操作中に、ドラッグの続行可否を決めるクエリが必要なときに発生します。
    ''' <para>提供する情報に基づき、ドラッグの続行が判定されます。</para>
    ''' </summary>
    Event TextBoxQueryContinueDrag As QueryContinueDragEventHandler
    ''' <summary>
    ''' TextBoxBase.Textプロパティの値が変わると発生します。
    ''' </summary>
    Event TextBoxTextChanged As EventHandler

#End Region

    ''' <summary>
    ''' Each handler from here on re-raises one text box event unchanged, passing the inner text box
    ''' as sender, not this control.
    ''' </summary>
    Private Sub TextBox1_Click(sender As Object, e As EventArgs) Handles TextBox1.Click
        RaiseEvent TextBoxClick(sender, e)
    End Sub

    Private Sub TextBox1_DoubleClick(sender As Object, e As EventArgs) Handles TextBox1.DoubleClick
        RaiseEvent TextBoxDoubleClick(sender, e)
    End Sub

    Private Sub TextBox1_DragDrop(sender As Object, e As DragEventArgs) Handles TextBox1.DragDrop
        RaiseEvent TextBoxDragDrop(sender, e)
    End Sub

    Private Sub TextBox1_DragEnter(sender As Object, e As DragEventArgs) Handles TextBox1.DragEnter
        RaiseEvent TextBoxDragEnter(sender, e)
    End Sub

    Private Sub TextBox1_DragLeave(sender As Object, e As EventArgs) Handles TextBox1.DragLeave
        RaiseEvent TextBoxDragLeave(sender, e)
    End Sub

    Private Sub TextBox1_DragOver(sender As Object, e As DragEventArgs) Handles TextBox1.DragOver
        RaiseEvent TextBoxDragOver(sender, e)
    End Sub

    Private Sub TextBox1_Enter(sender As Object, e As EventArgs) Handles TextBox1.Enter
        RaiseEvent TextBoxEnter(sender, e)
    End Sub

    Private Sub TextBox1_GiveFeedback(sender As Object, e As GiveFeedbackEventArgs) Handles TextBox1.GiveFeedback
        RaiseEvent TextBoxGiveFeedback(sender, e)
    End Sub

    Private Sub TextBox1_Invalidated(sender As Object, e As InvalidateEventArgs) Handles TextBox1.Invalidated
        RaiseEvent TextBoxInvalidated(sender, e)
    End Sub

    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        RaiseEvent TextBoxKeyDown(sender, e)
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        RaiseEvent TextBoxKeyPress(sender, e)
    End Sub

    Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyUp
        RaiseEvent TextBoxKeyUp(sender, e)
    End Sub

    Private Sub TextBox1_Leave(sender As Object, e As EventArgs) Handles TextBox1.Leave
        RaiseEvent TextBoxLeave(sender, e)
    End Sub

    Private Sub TextBox1_ModifiedChanged(sender As Object, e As EventArgs) Handles TextBox1.ModifiedChanged
        RaiseEvent TextBoxModifiedChanged(sender, e)
    End Sub

    Private Sub TextBox1_MouseCaptureChanged(sender As Object, e As EventArgs) Handles TextBox1.MouseCaptureChanged
        RaiseEvent TextBoxMouseCaptureChanged(sender, e)
    End Sub

    Private Sub TextBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles TextBox1.MouseClick
        RaiseEvent TextBoxMouseClick(sender, e)
    End Sub

    Private Sub TextBox1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles TextBox1.MouseDoubleClick
        RaiseEvent TextBoxMouseDoubleClick(sender, e)
    End Sub

    Private Sub TextBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles TextBox1.MouseDown
        RaiseEvent TextBoxMouseDown(sender, e)
    End Sub

    Private Sub TextBox1_MouseEnter(sender As Object, e As EventArgs) Handles TextBox1.MouseEnter
        RaiseEvent TextBoxMouseEnter(sender, e)
    End Sub

    Private Sub TextBox1_MouseHover(sender As Object, e As EventArgs) Handles TextBox1.MouseHover
        RaiseEvent TextBoxMouseHover(sender, e)
    End Sub

    Private Sub TextBox1_MouseLeave(sender As Object, e As EventArgs) Handles TextBox1.MouseLeave
        RaiseEvent TextBoxMouseLeave(sender, e)
    End Sub

    Private Sub TextBox1_MouseMove(sender As Object, e As MouseEventArgs) Handles TextBox1.MouseMove
        RaiseEvent TextBoxMouseMove(sender, e)
    End Sub

    Private Sub TextBox1_MouseUp(sender As Object, e As MouseEventArgs) Handles TextBox1.MouseUp
        RaiseEvent TextBoxMouseUp(sender, e)
    End Sub

    Private Sub TextBox1_MouseWheel(sender As Object, e As MouseEventArgs) Handles TextBox1.MouseWheel
        RaiseEvent TextBoxMouseWheel(sender, e)
    End Sub

    Private Sub TextBox1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TextBox1.PreviewKeyDown
        RaiseEvent TextBoxPreviewKeyDown(sender, e)
    End Sub

    Private Sub TextBox1_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles TextBox1.QueryContinueDrag
        RaiseEvent TextBoxQueryContinueDrag(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        RaiseEvent TextBoxTextChanged(sender, e)
    End Sub

    ''' <summary>
    ''' A visibility change, such as the close button's Hide, clears the pending restore, so the
    ''' next focus gain keeps the current bounds instead of MyRect.
    ''' </summary>
    Private Sub KsFloatingTextBox2_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        IsLostFocus = False

    End Sub

End Class
