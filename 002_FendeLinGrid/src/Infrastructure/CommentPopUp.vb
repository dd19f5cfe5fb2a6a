' Runs the floating comment editor for grid cells and, in Printing, the grid's page output.
' ShowByPos checks a cell, closes any open editor, loads the cell's comment and raises
' EnterCommentEditable, which may cancel. Show then sizes and places the host's floating text box
' inside the grid frame, and DrawLine draws an arrow from the cell corner. Hide raises
' ExitCommentEditable, stores the possibly changed text through ValuesA.Comment, hides the box,
' raises ExitedCommentEditable and redraws. MouseMove opens the editor when the pointer sits in a
' small top-right square of a commented cell. Printing prints the grid as is, or tiled over pages
' by scrolling and resizing the host.
Imports System.ComponentModel
Imports FendeLin.Grid.Common

Namespace Infrastructure
    Public Class CommentPopUp
        Private CKG As RaltaLia

        ''' <summary>
        ''' Position of the edited cell in DAT_ArrayCell; Row and Col hold its RowIndex and
        ''' ColIndex, which Hide uses to save the text. All four read -1 after IniData.
        ''' </summary>
        Public ReadOnly Property RowPos As Integer
            Get
                Return ShowRowPos
            End Get
        End Property
        Private ShowRowPos As Integer

        Public ReadOnly Property ColPos As Integer
            Get
                Return ShowColPos
            End Get
        End Property
        Private ShowColPos As Integer

        Public ReadOnly Property Row As Integer
            Get
                Return ShowRow
            End Get
        End Property
        Private ShowRow As Integer

        Public ReadOnly Property Col As Integer
            Get
                Return ShowCol
            End Get
        End Property
        Private ShowCol As Integer

        ''' <summary>
        ''' Arrow colour and width for DrawLine, set only through ArrowColor and ArrowWidth.
        ''' </summary>
        Private LineColorA As Color
        Private LineWidthA As Integer
        ''' <summary>
        ''' Cell rectangle passed to the last Show; DrawLine starts the arrow at its top-right
        ''' corner.
        ''' </summary>
        Private ParentAreaRect As Rectangle


        ''' <summary>指定のセル範囲に近接して表示します。（Func ShowByMouse から呼ばれます。）</summary>
        ''' <param name="AreaRect">指定のセル範囲</param>
        Private Sub Show(AreaRect As Rectangle)

            ' The cursor is reset before the box appears; MouseMove may change it again after this
            ' returns.
            CKG.Cursor = Cursors.Default

            ParentAreaRect = AreaRect

            Dim sz As Size
            ' The box is sized to the measured text plus 40 px in each direction, so text
            ' measuring 100 x 15 gives a 140 x 55 box.
            sz = TextRenderer.MeasureText(CKG.KsFloatingTextBox.TextValue, CKG.KsFloatingTextBox.TextBox.Font)
            CKG.KsFloatingTextBox.Width = sz.Width + 20 + 20
            CKG.KsFloatingTextBox.Height = sz.Height + 20 + 20
            ' The first choice is 10 px right of the cell, level with its top.
            CKG.KsFloatingTextBox.Left = AreaRect.Right + 10
            CKG.KsFloatingTextBox.Top = AreaRect.Top
            ' If that overflows the frame's right edge (less one pixel), the box is pulled left to
            ' fit and moved 10 px above the cell. If that pokes above the frame, it goes 10 px
            ' below the cell, and if it then overflows the bottom, it moves 10 px left of the cell
            ' at the cell's top. If the box then starts left of the frame, it sits at the cell's
            ' right edge when more than 10 px remain to the frame's right, otherwise at the
            ' frame's top-left corner.
            If CKG.KsFloatingTextBox.Left + CKG.KsFloatingTextBox.Width > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - 1 Then
                CKG.KsFloatingTextBox.Left = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - 1 - CKG.KsFloatingTextBox.Width
                CKG.KsFloatingTextBox.Top = AreaRect.Top - CKG.KsFloatingTextBox.Height - 10
                If CKG.KsFloatingTextBox.Top < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Top Then
                    CKG.KsFloatingTextBox.Top = AreaRect.Bottom + 10
                End If
                If CKG.KsFloatingTextBox.Bottom > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - 1 Then
                    CKG.KsFloatingTextBox.Left = AreaRect.Left - 10 - CKG.KsFloatingTextBox.Width
                    CKG.KsFloatingTextBox.Top = AreaRect.Top
                End If
                If CKG.KsFloatingTextBox.Left < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Left Then
                    If CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - AreaRect.Right > 10 Then
                        CKG.KsFloatingTextBox.Left = AreaRect.Right
                        CKG.KsFloatingTextBox.Top = AreaRect.Top
                    Else
                        CKG.KsFloatingTextBox.Left = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Left
                        CKG.KsFloatingTextBox.Top = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Top
                    End If
                End If
            Else
                ' When the right side fits, only vertical overflow is corrected: the bottom first,
                ' then the top, so a box taller than the frame ends up aligned to the frame's top.
                If CKG.KsFloatingTextBox.Bottom > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - 1 Then
                    CKG.KsFloatingTextBox.Top = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - 1 - CKG.KsFloatingTextBox.Height
                End If
                If CKG.KsFloatingTextBox.Top < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Top Then
                    CKG.KsFloatingTextBox.Top = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Top
                End If
            End If
            CKG.KsFloatingTextBox.Show()
            CKG.KsFloatingTextBox.Focus()

            ' DrawLine does nothing while the box is hidden, so it runs after the box has been
            ' shown.
            DrawLine()

        End Sub


        ''' <summary>指定のセルのコメントを編集可能にします。</summary>
        ''' <param name="rowPos">行位置</param>
        ''' <param name="colPos">列位置</param>
        Public Sub ShowByPos(rowPos As Integer, colPos As Integer)

            ' Positions must lie within the upper bounds of DAT_ArrayRow and DAT_ArrayCol, and the
            ' cell must be unmerged.
            If CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0) < rowPos _
                    OrElse rowPos < 0 _
                    OrElse CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0) < colPos _
                    OrElse colPos < 0 _
                    Then

                Throw New InvalidAccessException(CKG.ResMan.GetString("Err041"))
            End If

            If CKG.DrawingA.DAT_ArrayCell(rowPos, colPos).MergeData.IsMerged Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err042"))
            End If

            ' Hide must run before the fields change: it saves the open box's text under the
            ' previous ShowRow and ShowCol, and would otherwise write that text into the new cell.
            Hide()

            ShowRowPos = rowPos
            ShowColPos = colPos

            ShowRow = CKG.DrawingA.DAT_ArrayCell(rowPos, colPos).RowIndex
            ShowCol = CKG.DrawingA.DAT_ArrayCell(rowPos, colPos).ColIndex

            CKG.KsFloatingTextBox.TextValue = CKG.DrawingA.DAT_ArrayCell(ShowRowPos, ShowColPos).Comment
            ' An empty comment is replaced by the resource default text, so the box never opens
            ' blank.
            If CKG.KsFloatingTextBox.TextValue = "" Then
                CKG.KsFloatingTextBox.TextValue = CKG.ResMan.GetString("FloatingTextBox.DefaultValue")
            End If

            'EnterCommentEditable イベント発生
            Dim ECEditableE As New EnterCommentEditableEventArgs(CKG)
            ' Handlers receive the index pair and may set CancelA to stop the editor from opening.
            ECEditableE.RowA = ShowRow
            ECEditableE.ColA = ShowCol
            ECEditableE.CancelA = False
            CKG.OnEnterCommentEditable(Me, ECEditableE)
            'EnterCommentEditable の Cancel が trueだったら
            If ECEditableE.CancelA Then
                ' On cancel, Show is skipped, so the box stays hidden; this Hide acts only if the
                ' box is visible.
                Hide()
                '●ここで呼べばFormがアクティブになり、グリッドがビジーだとキャッチされる（MS-Reversi時）
                Return
            End If


            Show(CKG.DrawingA.DAT_ArrayCell(rowPos, colPos).AreaRect)
        End Sub

        ''' <summary>指定のセルのコメントを表示します。</summary>
        ''' <param name="row">行</param>
        ''' <param name="col">列</param>
        Public Sub ShowByIndex(row As Integer, col As Integer)

            Dim PosInfoA As PositionInfo
            PosInfoA = CKG.KsFunction.PosFromIndex(row, col)

            ' A -1 position from PosFromIndex or a merged result raises the same error before
            ' anything is hidden.
            If PosInfoA.Merge.IsMerged OrElse PosInfoA.RowPos = -1 OrElse PosInfoA.ColPos = -1 Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err043"))
            End If

            ' ShowByPos repeats the checks and the Hide, and overwrites both position fields and
            ' the index pair.
            Hide()
            ShowRowPos = PosInfoA.RowPos
            ShowColPos = PosInfoA.ColPos

            ShowByPos(PosInfoA.RowPos, PosInfoA.ColPos)

        End Sub

        ''' <summary>マウスの位置を基本としてコメントを表示すべき場合にはそのように動作します。</summary>
        ''' <returns>表示操作が行われた場合、true。</returns>
        Private Function ShowByMouse() As Boolean

            ' Nothing opens while the box is already open, while the pointer is on a size
            ' adjuster, or over a cell with an empty comment.
            If CKG.KsFloatingTextBox.Visible _
                    OrElse CKG.MouseA.SizeAdjuster.IsSizeAdjuster _
                    OrElse CKG.DrawingA.DAT_ArrayCell(CKG.MouseA.RowPos, CKG.MouseA.ColPos).Comment = "" _
                    Then

                Return False
            End If

            Dim Over As Integer
            ' Over starts as the smaller side of the rectangle under the pointer and becomes the
            ' size of the hot square: below 3 gives 1, 3 to 6 gives 2, 7 to 9 gives Over minus 5,
            ' and 10 or more gives 5.
            If CKG.MouseA.AreaRectA.Height < CKG.MouseA.AreaRectA.Width Then
                Over = CKG.MouseA.AreaRectA.Height
            Else
                Over = CKG.MouseA.AreaRectA.Width
            End If
            Dim OverInt As Integer = Over

            If OverInt < 3 Then
                Over = 1
            ElseIf 7 > OverInt Then
                Over = 2
            ElseIf 10 > OverInt Then
                Over = Over - 5
            Else
                Over = 5
            End If

            '↓b=セルの底からマウスまでの距離
            'MouseWork.Point は MyBase.PointToClient(Control.MousePosition) で取得されるので、
            'RaltaLia の Top + Left の位置からの座標ということになっている。これが絶対的な基準。
            'c=マウスからセル右端までの距離
            Dim b As Integer
            Dim c As Integer
            ' b is the pointer's distance below the top of AreaRectA plus one, and c is its
            ' distance from the right edge of CellRect; both must be at most Over. In an 80 x 20
            ' cell, Over is 5, so a pointer 3 px below the top (b = 4) and 2 px left of the right
            ' edge (c = 2) opens the editor.
            b = CKG.MouseA.Point.Y - CKG.MouseA.AreaRectA.Top + 1
            c = CKG.MouseA.CellRect.Right - CKG.MouseA.Point.X

            Dim f As Boolean = False

            If Over >= b Then
                If Over >= c Then
                    f = True
                End If
            End If

            If f Then
                ShowByPos(CKG.MouseA.RowPos, CKG.MouseA.ColPos)
                Return True
            End If

            Return False
        End Function


        ''' <summary>内部データを無効化します。</summary>
        Friend Sub IniData()

            ShowRowPos = -1
            ShowColPos = -1
            ShowRow = -1
            ShowCol = -1
        End Sub

        Friend Sub DrawLine()

            If Not CKG.KsFloatingTextBox.Visible Then
                Exit Sub
            End If

            ' The arrow is drawn straight onto the host through CreateGraphics, so it is not
            ' retained; any repaint of that area paints over it.
            Dim g As Graphics = CKG.CreateGraphics

            Dim AC As New System.Drawing.Drawing2D.GraphicsPath()
            ' Cap outline: a triangle 4 units wide at its base with its tip on the line's start
            ' point, which is the cell's top-right corner below, so the arrowhead marks the cell.
            Dim AP() As Point = New Point(2) {}
            AP(0).X = 0
            AP(0).Y = 0
            AP(1).X = -2
            AP(1).Y = -6
            AP(2).X = 2
            AP(2).Y = -6
            AC.AddPolygon(AP)
            Dim c As New System.Drawing.Drawing2D.CustomLineCap(AC, Nothing)
            Dim p As New Pen(LineColorA, LineWidthA)
            p.CustomStartCap = c

            ' When the box lies right of the cell's left edge, the line ends on the box's left
            ' side, otherwise on its right side. It meets the box 4 px below its top when the cell
            ' top is above the box bottom, otherwise 4 px above its bottom.
            If CKG.KsFloatingTextBox.Left > ParentAreaRect.Left Then
                If ParentAreaRect.Top < CKG.KsFloatingTextBox.Bottom Then
                    g.DrawLine(p, ParentAreaRect.Right, ParentAreaRect.Top, CKG.KsFloatingTextBox.Left, CKG.KsFloatingTextBox.Top + 4)
                Else
                    g.DrawLine(p, ParentAreaRect.Right, ParentAreaRect.Top, CKG.KsFloatingTextBox.Left, CKG.KsFloatingTextBox.Bottom - 4)
                End If
            Else
                If ParentAreaRect.Top < CKG.KsFloatingTextBox.Bottom Then
                    g.DrawLine(p, ParentAreaRect.Right, ParentAreaRect.Top, CKG.KsFloatingTextBox.Right, CKG.KsFloatingTextBox.Top + 4)
                Else
                    g.DrawLine(p, ParentAreaRect.Right, ParentAreaRect.Top, CKG.KsFloatingTextBox.Right, CKG.KsFloatingTextBox.Bottom - 4)
                End If
            End If

            p.Dispose()
            c.Dispose()
            AC.Dispose()
            g.Dispose()

        End Sub

        ''' <summary>コメントの編集対象にフォーカスを移動します。</summary>
        Public Sub Focus()

            Try
                CKG.KsFloatingTextBox.Focus()
            Catch ex As System.Exception
                '実行時例外を無視する（focus を置くことが出来ない場合）
            End Try
        End Sub

        ''' <summary>MouseMove たびに呼ばれます。</summary>
        ''' <returns>ShowByMouse したら true。</returns>
        Friend Function MouseMove() As Boolean

            ' ShowByMouse may open the editor as a side effect; the cursor is adjusted only when
            ' it did.
            Dim ShowByMouseResult As Boolean = ShowByMouse()

            'カーソルの形を整える
            If ShowByMouseResult Then

                ' A split cursor appears when the pointer is within SpaceA px left of the box's
                ' left edge, or just past its right edge up to SpaceA - 2 px, and strictly between
                ' its top and bottom - 1; otherwise the cursor is reset. True is returned whenever
                ' this call opened the editor, false otherwise.
                If CKG.MouseA.Point.X >= CKG.KsFloatingTextBox.Left - CKG.MouseA.SizeAdjusterA.SpaceA _
                    AndAlso CKG.MouseA.Point.X < CKG.KsFloatingTextBox.Left _
                    AndAlso CKG.MouseA.Point.Y > CKG.KsFloatingTextBox.Top _
                    AndAlso CKG.MouseA.Point.Y < CKG.KsFloatingTextBox.Bottom - 1 _
                    Then

                    CKG.Cursor = Cursors.VSplit
                    Return True

                ElseIf CKG.MouseA.Point.X <= CKG.KsFloatingTextBox.Right + CKG.MouseA.SizeAdjusterA.SpaceA - 2 _
                        AndAlso CKG.MouseA.Point.X > CKG.KsFloatingTextBox.Right - 1 _
                        AndAlso CKG.MouseA.Point.Y > CKG.KsFloatingTextBox.Top _
                        AndAlso CKG.MouseA.Point.Y < CKG.KsFloatingTextBox.Bottom - 1 _
                        Then

                    CKG.Cursor = Cursors.VSplit
                    Return True

                End If

                CKG.Cursor = Cursors.Default
                Return True

            Else
                Return False
            End If

        End Function

        ''' <summary>コメントらしきものを表示しているときにそれを隠します。</summary>
        Public Sub Hide()

            ' Nothing is raised or saved when the box is already hidden, so extra calls raise no
            ' events.
            If CKG.KsFloatingTextBox.Visible = False Then
                Exit Sub
            End If

            'ExitCommentEditable イベント発生
            Dim ExitCEditableE As New ExitCommentEditableEventArgs(CKG)

            ExitCEditableE.RowA = ShowRow
            ExitCEditableE.ColA = ShowCol
            ' OldValueA is the stored comment of the edited cell and NewValueA is the box text;
            ' handlers of ExitCommentEditable may change NewValueA, and that value is what gets
            ' saved.
            ExitCEditableE.OldValueA = CKG.DrawingA.DAT_ArrayCell(ShowRowPos, ShowColPos).Comment
            ExitCEditableE.NewValueA = CKG.KsFloatingTextBox.TextValue

            CKG.OnExitCommentEditable(Me, ExitCEditableE)

            '●データ保存
            CKG.ValuesA.Comment(ShowRow, ShowCol) = ExitCEditableE.NewValueA

            ' The value is stored under ShowRow and ShowCol before the box hides and before
            ' ExitedCommentEditable is raised; the grid is redrawn last.
            CKG.KsFloatingTextBox.Hide()

            'ExitedCommentEditable イベント発生
            CKG.OnExitedCommentEditable(Me, ExitCEditableE)

            CKG.DrawingA.Draw()
        End Sub

        Friend Sub CommentPopUp_VisibleChanged()

            ' On hiding, the stored cell is cleared and focus returns to TextBoxKeyPreview, with
            ' focus failures ignored.
            If CKG.KsFloatingTextBox.Visible = False Then

                IniData()

                Try
                    CKG.TextBoxKeyPreview.Focus() 'Gridがコメント入力欄にあるフォーカスを取り戻す。
                Catch ex As System.Exception
                    '実行時例外を無視する（focus を置くことが出来ない場合）
                End Try
            End If

        End Sub

        Public Sub New(RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
        End Sub

        Public Property Font As Font
            Get
                Return CKG.KsFloatingTextBox.Font
            End Get
            Set(value As Font)
                CKG.KsFloatingTextBox.Font = value
            End Set
        End Property

        Friend Property CloseButtonVisible As Boolean
            Get
                Return CKG.KsFloatingTextBox.CloseButtonVisible
            End Get
            Set(value As Boolean)
                CKG.KsFloatingTextBox.CloseButtonVisible = value
            End Set
        End Property

        ''' <summary>
        ''' DrawLine reads this on each draw, so a change shows from the next arrow on.
        ''' </summary>
        Public Property ArrowColor As Color
            Get
                Return LineColorA
            End Get
            Set(value As Color)
                LineColorA = value
            End Set
        End Property

        Public Property ArrowWidth As Integer
            Get
                Return LineWidthA
            End Get
            Set(value As Integer)
                LineWidthA = value
            End Set
        End Property

        Public Property Left As Integer
            Get
                Return CKG.KsFloatingTextBox.Left
            End Get
            Set(value As Integer)
                CKG.KsFloatingTextBox.Left = value
            End Set
        End Property

        Public Property Top As Integer
            Get
                Return CKG.KsFloatingTextBox.Top
            End Get
            Set(value As Integer)
                CKG.KsFloatingTextBox.Top = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return CKG.KsFloatingTextBox.Width
            End Get
            Set(value As Integer)
                CKG.KsFloatingTextBox.Width = value
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return CKG.KsFloatingTextBox.Height
            End Get
            Set(value As Integer)
                CKG.KsFloatingTextBox.Height = value
            End Set
        End Property

        Public Property Size As Size
            Get
                Return CKG.KsFloatingTextBox.Size
            End Get
            Set(value As Size)
                CKG.KsFloatingTextBox.Size = value
            End Set
        End Property

        Public Property Location As Point
            Get
                Return CKG.KsFloatingTextBox.Location
            End Get
            Set(value As Point)
                CKG.KsFloatingTextBox.Location = value
            End Set
        End Property

        Public ReadOnly Property Right As Integer
            Get
                Return CKG.KsFloatingTextBox.Right
            End Get
        End Property

        Public ReadOnly Property Bottom As Integer
            Get
                Return CKG.KsFloatingTextBox.Bottom
            End Get
        End Property

        Public ReadOnly Property Visible As Boolean
            Get
                Return CKG.KsFloatingTextBox.Visible
            End Get
        End Property

        Public Property Editable As Boolean
            Get
                ' Editable is the inverse of TextBox1.ReadOnly.
                Return Not CKG.KsFloatingTextBox.TextBox1.ReadOnly
            End Get
            Set(value As Boolean)
                CKG.KsFloatingTextBox.TextBox1.ReadOnly = Not value
            End Set
        End Property

        Public Property Text As String
            Get
                Return CKG.KsFloatingTextBox.TextBox1.Text
            End Get
            Set(value As String)
                CKG.KsFloatingTextBox.TextBox1.Text = value
            End Set
        End Property

        Public ReadOnly Property FloatingTextBox As KsFloatingTextBox
            Get
                Return CKG.KsFloatingTextBox
            End Get
        End Property
    End Class

    ''' <summary>
    ''' 印刷データを提供します。
    ''' </summary>
    Public Class Printing

        ''' <summary>
        ''' Draws the page directly and sets HasMorePages to the caller's value, bypassing the tiled
        ''' mode.
        ''' </summary>
        Public Sub DrawForPrint(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs, HasMorePages As Boolean)
            PrintPageA(sender, e, HasMorePages)
        End Sub
        ''' <summary>印刷対象となる PrintDocument を取得します。</summary>
        Public ReadOnly Property PrintDocument As System.Drawing.Printing.PrintDocument
            Get
                ' Reading this property switches PrintPage to single-page output. Both properties
                ' return the same host document, so the mode is set by whichever property was read
                ' last.
                IsPrintDocumentAll = False
                Return CKG.PrintDocument
            End Get
        End Property
        ''' <summary>すべてのデータを印刷させる PrintDocument を取得します。</summary>
        Public ReadOnly Property PrintDocumentForAll As System.Drawing.Printing.PrintDocument
            Get
                IsPrintDocumentAll = True
                Return CKG.PrintDocument
            End Get
        End Property

        Private CKG As RaltaLia
        ''' <summary>
        ''' IsPrintDocumentAll picks the PrintPage route; IsPrintAll is true only between the first
        ''' and last page of a tiled run.
        ''' </summary>
        Private IsPrintDocumentAll As Boolean

        ''' <summary>開始時の RaltaLia のサイズ</summary>
        Private OrgGridSize As Size

        ''' <summary>開始時のグリッドの左上端</summary>
        Private OrgTopLeft As Point

        ''' <summary>複数ページ時にすべてデータを印刷するさなか？</summary>
        Private IsPrintAll As Boolean

        ''' <summary>直前のセルの右下端</summary>
        Private LastRightBottom As Point

        ''' <summary>直前のセルの左上端</summary>
        Private LastTopLeft As Point

        Public Sub DrawForGraphics(ByRef g As Graphics)
            CKG.DrawingA.DrawForGraphics(g)
        End Sub

        Friend Sub PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)

            If IsPrintDocumentAll Then
                PrintPageAll(sender, e)
            Else
                PrintPageA(sender, e, False)
            End If

        End Sub
        ''' <summary>
        ''' Prints the whole grid as tiles: pages step across the columns first, then move down to
        ''' the next band of rows. Each page scrolls the host, resizes it to the page margins and
        ''' rebuilds the layout data. State carried between events lives in the fields, so pages
        ''' must arrive in order from a single print run.
        ''' </summary>
        Private Sub PrintPageAll(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
            'ページ数は事前にはわからない。そのため、シミュレート手法が使われたりする。
            'しかしこのメソッドが反応する PrintPage イベントはやり直しのシミュレートには反応しないため事前に確定できない。
            'それゆえ、サイズ取得も含めさまざまな計算が必要となり、KsGridのデータの書き換え、元に戻す経過が必要となる。

            'Popupは余計な手間が必要となるので印刷時には表示しない。

            If Not IsPrintAll Then

                '初回のみ、初期化
                '描画を止め、表示状態も消す。要するに、作り変える経過は隠す。
                CKG.DrawingA.NeverDraw = True
                ' On the first page, drawing and display are suspended, the size and scroll
                ' indices are saved in OrgGridSize and OrgTopLeft, and scrolling starts at the
                ' first non-fixed row and column.
                CKG.Visible = False

                '元の RaltaLia のサイズ
                OrgGridSize = CKG.Size

                OrgTopLeft.X = CKG.DicGrid.LeftCol
                OrgTopLeft.Y = CKG.DicGrid.TopRow

                IsPrintAll = True

                '描画範囲すべてを反映させる。
                CKG.DicGrid.TopRow = CKG.DicGrid.FixedRows
                CKG.DicGrid.LeftCol = CKG.DicGrid.FixedCols

            Else

                ' If the last page did not reach column Cols - 1, the next page keeps the same top
                ' row and starts at the next visible column. Otherwise it moves to the next
                ' visible row after the last printed one and back to the first non-fixed column.
                If LastRightBottom.X <> CKG.DicGrid.Cols - 1 Then
                    CKG.DicGrid.TopRow = LastTopLeft.Y
                    CKG.DicGrid.LeftCol = CKG.KsFunction.NextVisibleCol(LastRightBottom.X)

                Else
                    CKG.DicGrid.TopRow = CKG.KsFunction.NextVisibleRow(LastRightBottom.Y)
                    CKG.DicGrid.LeftCol = CKG.DicGrid.FixedCols

                End If

            End If
            ' Top-left indices of this page, reused for the next page in the same band of rows.
            LastTopLeft.Y = CKG.DicGrid.TopRow
            LastTopLeft.X = CKG.DicGrid.LeftCol

            '描画エリアを大きめに設定することで描画判断を甘くしている
            CKG.Size = e.MarginBounds.Size '印刷領域を超えている場合、描画しないので、印刷領域より小さい必要がある。
            ' The host takes the margin size, so MakeData lays out only what fits the page.
            CKG.DrawingA.MakeData()


            '*********サイズ調整
            If CKG.Height < CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)).LocationPlusSize Then
                ' If the last laid-out row ends beyond the host height, it is cut off, so the
                ' height shrinks to the end of the row before it and that row becomes the last
                ' printed; otherwise the height fits the last row exactly. With a 900 px page and
                ' rows ending at 870 and 930, the height becomes 870. Columns are trimmed the same
                ' way.
                CKG.Height = CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0) - 1).LocationPlusSize
                LastRightBottom.Y = CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0) - 1).Index
            Else
                CKG.Height = CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)).LocationPlusSize
                LastRightBottom.Y = CKG.DrawingA.DAT_ArrayRow(CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0)).Index
            End If
            If CKG.Width < CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)).LocationPlusSize Then
                CKG.Width = CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0) - 1).LocationPlusSize
                LastRightBottom.X = CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0) - 1).Index
            Else
                CKG.Width = CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)).LocationPlusSize
                LastRightBottom.X = CKG.DrawingA.DAT_ArrayCol(CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0)).Index
            End If


            '描画
            PrintPageA(sender, e, e.HasMorePages)

            ' The run ends once the last printed column and row reach RightEndCol and
            ' BottomEndRow. Scroll position, drawing, visibility and size are then restored, and
            ' IsPrintAll is cleared so the next run starts afresh.
            If LastRightBottom.X >= CKG.FocusingA.RightEndCol _
                AndAlso LastRightBottom.Y >= CKG.FocusingA.BottomEndRow _
                Then

                '印刷終了

                e.HasMorePages = False
                CKG.DicGrid.TopRow = OrgTopLeft.Y
                CKG.DicGrid.LeftCol = OrgTopLeft.X

                '描画再開
                CKG.DrawingA.NeverDraw = False
                CKG.Visible = True

                'サイズを戻す
                Me.CKG.Size = OrgGridSize

                IsPrintAll = False

                Exit Sub
            End If

            ' Otherwise another page is requested, and the next event continues from the Last
            ' fields.
            e.HasMorePages = True

        End Sub
        Private Sub PrintPageA(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs, HasMorePages As Boolean)

            ' PrintPageAll passes e.HasMorePages here and then sets it itself afterwards.
            CKG.DrawingA.DrawForPrint(e)
            e.HasMorePages = HasMorePages

        End Sub


        Public Sub New(RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
        End Sub

    End Class
End Namespace
