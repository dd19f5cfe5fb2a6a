' Keeps one grid control's focus range, in-cell editors and cut/copy marquee in step with mouse
' and keyboard input. Clicks enter through SetFocusByMouse, and keys through KeyDown, KeyPress and
' KeyUp, which shape a target range by FocusingMethod and SelectionMethod and pass it to SetFocus.
' SetFocus raises the cancellable before-change event, checks bounds and focusability, and commits
' any open editor. It then widens the range over merged blocks, trims it to visible lines, stores
' it in IndexForPosA, redraws and raises the after-change event. CalcFocusForDraw and Draw turn
' that stored range into array positions, header tints, frames and editor placement, while
' SetValueEditer fills an editor and HideEditer commits or discards it. Cut and Copy record a
' CutCopyRect and start the blink timer; Paste reads the clipboard and clears a cut source, and
' ExitCutCopy ends the marquee.
Option Strict On
Option Explicit On

Namespace Infrastructure
    ''' <summary>
    ''' Tracks focus for one RaltaLia in two coordinate systems: grid indices (IndexForPosA and the
    ''' Main*IndexA fields) and DAT_ArrayCell positions (CellPos and the Main*PosA fields). -1 means
    ''' no focus, or that the focus is off screen. It also drives the in-cell editors and the
    ''' cut/copy marquee.
    ''' </summary>
    Public Class Focusing
#Region "Define"
        ''' <summary>
        ''' Scratch rectangle in grid indices that SetFocus grows until no merged block crosses its
        ''' border. Row1/Col1 is the top-left corner and Row2/Col2 the bottom-right corner once a
        ''' block has been resolved; the other members are not read by the expansion.
        ''' </summary>
        Private Structure MergeRect
            Friend Row1 As Integer
            Friend Col1 As Integer
            Friend Row2 As Integer
            Friend Col2 As Integer
            Friend IsMerge As Boolean
            Friend RowPos1 As Integer
            Friend ColPos1 As Integer
        End Structure
        ''' <summary>
        ''' Per axis, remembers which edge of the selection the last Shift+arrow moved, so
        ''' AdjustSelect knows whether the next key grows or shrinks the range. KeyUp resets both
        ''' axes to none when Shift is released, so each Shift session starts without a chosen edge.
        ''' </summary>
        Private Enum Direction
            none
            N
            E
            S
            W
        End Enum

        ''' <summary>
        ''' Pending cut or copy: the kind of operation plus the source range in grid indices.
        ''' CutCopy stores Row2/Col2 as returned by GetMergeEndCell, so the recorded far corner
        ''' already includes the end of a merged block there.
        ''' </summary>
        Friend Structure CutCopyRect
            Friend Enum CutCopy
                none
                Cut
                Copy
            End Enum
            Friend IsCutCopyA As CutCopy
            Friend Row1 As Integer
            Friend Col1 As Integer
            Friend Row2 As Integer
            Friend Col2 As Integer
            ''' <summary>
            ''' Setting none also resets all four coordinates to -1, so a cleared record never
            ''' carries a stale source range; setting Cut or Copy leaves the coordinates unchanged,
            ''' and CutCopy fills them right after.
            ''' </summary>
            Friend Property IsCutCopy As CutCopy
                Get
                    Return IsCutCopyA
                End Get
                Set(value As CutCopy)
                    IsCutCopyA = value
                    ' Only the none case touches the range; the constructor relies on this to
                    ' start every coordinate at -1.
                    If IsCutCopyA = CutCopy.none Then
                        Row1 = -1
                        Row2 = -1
                        Col1 = -1
                        Col2 = -1
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Packs the four coordinates into a CellArea so Draw can pass the cut/copy range
            ''' through the same CalcFocusArea mapping that the focus range uses.
            ''' </summary>
            Friend Function CutCopyArea() As CellArea
                Dim ReturnA As CellArea
                ReturnA.Row1 = Row1
                ReturnA.Row2 = Row2
                ReturnA.Col1 = Col1
                ReturnA.Col2 = Col2
                Return ReturnA
            End Function
        End Structure
#End Region

#Region "Variable"
        ''' <summary>
        ''' Re-entrancy guard for KeyDown: set on entry and cleared at the ExitSub label, so a key
        ''' that arrives while an earlier one is still being handled, for example during
        ''' Application.DoEvents inside SetFocus, is dropped.
        ''' </summary>
        Private IsNowKeyDown As Boolean
        ''' <summary>
        ''' One-shot flag: ShowEditer returns at once and clears it when it finds it set. KeyDown
        ''' sets it before an Enter-driven MoveCell and clears it afterwards.
        ''' </summary>
        Private IsKillKeyPress As Boolean
        ''' <summary>
        ''' When True, SetFocus rejects a range that contains a non-focusable cell, row or column.
        ''' Callers that build a range from visible extents or from their own scan set it False just
        ''' before calling SetFocus; SetFocus sets it back to True on its early exits, cancel, range
        ''' errors and when it finds it False, so the override lasts one call.
        ''' </summary>
        Private CheckCanFocusA As Boolean = True
        ''' <summary>
        ''' Cursor saved while a long scan shows the wait cursor, so it can be put back afterwards.
        ''' </summary>
        Private TempCursor As Cursor
        ''' <summary>
        ''' Owning grid control; every dictionary lookup, editor control, timer and event raised
        ''' here goes through it.
        ''' </summary>
        Private CKG As RaltaLia
        ''' <summary>
        ''' Drawing object of the owner, used to redraw and to read and recolor the on-screen cell
        ''' array DAT_ArrayCell.
        ''' </summary>
        Private CKG_Drawing As Drawing

        ''' <summary>
        ''' Whether Draw paints the cut/copy frame. StartCutCopy sets it, TimerBlinking flips it on
        ''' every tick to make the frame blink, and ExitCutCopy clears it.
        ''' </summary>
        Private IsDrawCutCopyRectA As Boolean
        ''' <summary>
        ''' Decides when editors open. With EnterEditableByFocus, SetFocus fills the editor whenever
        ''' a single cell is focused; with EnterEditableByDoubleClickAndDirect, a typed character or
        ''' an IME process key opens it from KeyPress or KeyDown.
        ''' </summary>
        Private EnterEditableMethodA As EnterEditableMethods
        ''' <summary>
        ''' Focus frame appearance handed to DrawFocusRect. RectBackColorA also tints the cells of
        ''' the range other than the main cell in CalcFocusForDraw, and the line width and fill are
        ''' reused for the cut/copy frame.
        ''' </summary>
        Friend RectFlameColorA As Color
        Friend RectBackColorA As Color
        Friend RectLineWidthA As Integer
        Friend UpdateOnLeaveA As Boolean
        Private FillA As Boolean
        ''' <summary>
        ''' Focus mode that shapes every range: ByAlone a single cell, ByRange any rectangle, ByRow
        ''' and ByCol the spanned rows or columns across all visible lines, the Alone variants a
        ''' single row or column, and None no focus at all from mouse input.
        ''' </summary>
        Private FocusingA As FocusingMethods
        ''' <summary>
        ''' Controls which header clicks select: ByRowByColumn lets row and column header clicks
        ''' select lines, and WithSelectAll also lets the top-left corner select everything.
        ''' </summary>
        Private LineSelectionA As SelectionMethods
        ''' <summary>
        ''' When these switches are on, SetValueEditer copies the cell's back color, fore color or
        ''' font onto the editor control before it is shown.
        ''' </summary>
        Private ReflectionBackColorA As Boolean
        Private ReflectionForeColorA As Boolean
        Private ReflectionFontA As Boolean

        ''' <summary>
        ''' Cell type of the cell whose editor was last filled. DrawEditer and HideEditer both
        ''' dispatch on it, so it has to stay unchanged between SetValueEditer and HideEditer.
        ''' </summary>
        Private CellTypeNow As CellTypes
        ''' <summary>
        ''' Set by SetValueEditer once an editor has been loaded and cleared first thing in
        ''' HideEditer; DrawEditer only places an editor while it is True, so a redraw after closing
        ''' cannot reopen it.
        ''' </summary>
        Private IsShowEditerFlgA As Boolean
        ''' <summary>
        ''' Type of the editor last placed on screen, None after HideEditer. KeyPress reads it after
        ''' ShowEditer to decide where to put the typed character.
        ''' </summary>
        Private ShowEditerTypesA As CellTypes
        ''' <summary>
        ''' Where Enter moves the focus. The Cr and CrLf variants also decide what MoveCell does
        ''' when there is no further cell in that direction.
        ''' </summary>
        Private MovingDirectionOfFocusA As MovingDirectionFocus
        ''' <summary>
        ''' Header highlighting: when enabled, CalcFocusForDraw paints the fixed header cells
        ''' alongside the focused range in these colors.
        ''' </summary>
        Private SelectedRowHeaderA As Boolean
        Private SelectedColHeaderA As Boolean
        Private SelectedRowHeaderColorA As Color
        Private SelectedColHeaderColorA As Color

        ''' <summary>
        ''' Grid index of the main cell: the origin of the merged block containing the first
        ''' requested corner, or that cell itself; -1 when there is no focus.
        ''' </summary>
        Private MainRowIndexA As Integer = -1
        Private MainColIndexA As Integer = -1
        ''' <summary>
        ''' Main cell before the latest SetFocus. MoveCell uses the previous column or row to come
        ''' back to the same line after passing through a merged block.
        ''' </summary>
        Private LastMainRowIndexA As Integer = -1
        Private LastMainColIndexA As Integer = -1
        ''' <summary>
        ''' Focused range in grid indices after merge expansion and trimming to visible lines; Row1
        ''' = -1 means no focus, which IsFocused tests.
        ''' </summary>
        Private IndexForPosA As CellArea

        ''' <summary>
        ''' Main cell as a DAT_ArrayCell position, recomputed by CalcFocusForDraw; -1 when the main
        ''' cell is not on screen, which makes every ShowEditer* method hide its editor.
        ''' </summary>
        Private MainRowPosA As Integer = -1
        Private MainColPosA As Integer = -1
        ''' <summary>
        ''' Focused range clipped to DAT_ArrayCell positions; Row1 = -1 when nothing of it is on
        ''' screen, which IsFocusVisible tests.
        ''' </summary>
        Private CellPos As CellArea
        ''' <summary>
        ''' Copy of CellPos taken just before the focus changes.
        ''' </summary>
        Private LastCellPos As CellArea
        ''' <summary>
        ''' Corners as last accepted by SetFocus, after any handler rewrite and before merge
        ''' expansion. A repeated call with the same four values and showInRect False returns
        ''' without events or redraw.
        ''' </summary>
        Private LastCellInput As CellArea

        ''' <summary>
        ''' Which sides of the focus frame to draw; a side is turned off when the range runs past
        ''' that edge of the visible area.
        ''' </summary>
        Private FrameShowA As FrameShow
        ''' <summary>
        ''' Frame rectangle in control coordinates handed to DrawFocusRect; Rect shifts it by the
        ''' control's Left and Top.
        ''' </summary>
        Private DFRRectangleA As Rectangle

        ''' <summary>
        ''' Re-entrancy guard for SetFocus: a call made while another is running, for example from a
        ''' focus-change handler or a redraw, is dropped. Every exit of SetFocus, including the
        ''' throwing ones, has to clear it or all later focus changes would be ignored.
        ''' </summary>
        Private IsNowSetingFocus As Boolean

        Private EditersRow As Integer 'もとはButtonLeft.Row/Col等でプロパティだったが、現在のモードが入力不可のとき参照してはならないため、別途保持する変数が必要になった。
        Private EditersCol As Integer

        ''' <summary>
        ''' Edge last moved by Shift+Up/Down (N or S) and by Shift+Left/Right (W or E); none until
        ''' the first Shift+arrow after Shift is pressed.
        ''' </summary>
        Private AdjustSelectDirNS As Direction
        Private AdjustSelectDirEW As Direction

        Private SFBM_row1, SFBM_row2, SFBM_col1, SFBM_col2 As Integer
        ''' <summary>
        ''' Sorted corners of the requested range, smaller index first, used only for the
        ''' focusability scan in SetFocus; the focus itself keeps the caller's order.
        ''' </summary>
        Private SFMnewRow1 As Integer
        Private SFMnewRow2 As Integer
        Private SFMnewCol1 As Integer
        Private SFMnewCol2 As Integer

#End Region
#Region "InsideVariable"
        ''' <summary>
        ''' Color of the blinking cut/copy frame drawn by Draw.
        ''' </summary>
        Friend CutCopyFlameColorA As Color
        ''' <summary>
        ''' Per-key switches checked at the start of each KeyDown branch; a False switch sends that
        ''' key straight to ExitSub with no effect.
        ''' </summary>
        Friend UseKey_Ctrl_AA As Boolean = True
        Friend UseKey_Ctrl_XA As Boolean = True
        Friend UseKey_Ctrl_CA As Boolean = True
        Friend UseKey_Ctrl_VA As Boolean = True

        Friend UseKey_Ctrl_UpA As Boolean = True
        Friend UseKey_Ctrl_DownA As Boolean = True
        Friend UseKey_Ctrl_LeftA As Boolean = True
        Friend UseKey_Ctrl_RightA As Boolean = True

        Friend UseKey_Ctrl_Shift_UpA As Boolean = True
        Friend UseKey_Ctrl_Shift_DownA As Boolean = True
        Friend UseKey_Ctrl_Shift_LeftA As Boolean = True
        Friend UseKey_Ctrl_Shift_RightA As Boolean = True

        Friend UseKey_Shift_UpA As Boolean = True
        Friend UseKey_Shift_DownA As Boolean = True
        Friend UseKey_Shift_LeftA As Boolean = True
        Friend UseKey_Shift_RightA As Boolean = True


        Friend UseKey_UpA As Boolean = True
        Friend UseKey_DownA As Boolean = True
        Friend UseKey_LeftA As Boolean = True
        Friend UseKey_RightA As Boolean = True
        Friend UseKey_DeleteA As Boolean = True
        Friend UseKey_HomeA As Boolean = True
        Friend UseKey_EndA As Boolean = True
        Friend UseKey_PageUpA As Boolean = True
        Friend UseKey_PageDownA As Boolean = True
        Friend UseKey_F4A As Boolean = True
        ''' <summary>
        ''' Current cut/copy record; none when no marquee is pending. SetValueEditer and direct
        ''' typing do not open an editor while it is set, and Paste reads it to clear a cut source.
        ''' </summary>
        Friend CutCopyData As CutCopyRect
        Friend Use_AutoAdjustA As Boolean = True
#End Region

#Region "Property"
        'ユーザからの、属性の設定を行うためのProperty
        Public Property UpdateOnLeave() As Boolean
            Get
                Return UpdateOnLeaveA
            End Get
            Set(ByVal value As Boolean)
                UpdateOnLeaveA = value
            End Set
        End Property
        Public Property CheckCanFocus As Boolean
            Get
                Return CheckCanFocusA
            End Get
            Set(value As Boolean)
                CheckCanFocusA = value
            End Set
        End Property

        Public Property SelectedRowHeaderColor As Color
            Get
                Return SelectedRowHeaderColorA
            End Get
            Set(value As Color)
                SelectedRowHeaderColorA = value
            End Set
        End Property

        Public Property SelectedColHeaderColor As Color
            Get
                Return SelectedColHeaderColorA
            End Get
            Set(value As Color)
                SelectedColHeaderColorA = value
            End Set
        End Property

        Public Property SelectedColHeader As Boolean
            Get
                Return SelectedColHeaderA
            End Get
            Set(value As Boolean)
                SelectedColHeaderA = value
            End Set
        End Property

        Public Property SelectedRowHeader As Boolean
            Get
                Return SelectedRowHeaderA
            End Get
            Set(value As Boolean)
                SelectedRowHeaderA = value
            End Set
        End Property

        Public ReadOnly Property ShowEditerTypes As CellTypes
            Get
                Return ShowEditerTypesA
            End Get
        End Property

        Public Property Editable As Boolean
            Get
                ' True while any one of the three editor controls is visible, regardless of which
                ' cell it belongs to.
                Return CKG.ComboBoxEditer.Visible OrElse CKG.TextBoxEditer.Visible OrElse CKG.CheckBoxEditer.Visible
            End Get
            Set(value As Boolean)
                ' Setting True fills and shows the editor for the focused cell; setting False
                ' closes it with update requested, so the ExitEditable handler decides whether the
                ' value is written.
                If value Then
                    ShowEditer()
                Else
                    HideEditer(True)
                End If
            End Set
        End Property

        Friend ReadOnly Property IndexForPos As CellArea
            Get
                Return IndexForPosA
            End Get
        End Property

#End Region
#Region "InsideProperty"
        ''' <summary>
        ''' Interval of the owner's blink timer, in milliseconds as for a Windows Forms Timer; the
        ''' cut/copy frame flips once per tick.
        ''' </summary>
        Public Property BlinkingInterval() As Integer
            Get
                Return CKG.TimerBlinking.Interval
            End Get
            Set(ByVal value As Integer)
                CKG.TimerBlinking.Interval = value
            End Set
        End Property

        Public Property CutCopyFlameColor As Color
            Get
                Return CutCopyFlameColorA
            End Get
            Set(value As Color)
                CutCopyFlameColorA = value
            End Set
        End Property

        Public Property MovingDirectionOfFocus As MovingDirectionFocus
            Get
                Return MovingDirectionOfFocusA
            End Get
            Set(value As MovingDirectionFocus)
                MovingDirectionOfFocusA = value
            End Set
        End Property

        Public Property EnterEditableMethod() As EnterEditableMethods
            Get
                Return EnterEditableMethodA
            End Get
            Set(ByVal value As EnterEditableMethods)
                EnterEditableMethodA = value
            End Set
        End Property

        Public Property ReflectionFont() As Boolean
            Get
                Return ReflectionFontA
            End Get
            Set(ByVal value As Boolean)
                ReflectionFontA = value
            End Set
        End Property

        Public Property ReflectionBackColor() As Boolean
            Get
                Return ReflectionBackColorA
            End Get
            Set(ByVal value As Boolean)
                ReflectionBackColorA = value
            End Set
        End Property

        Public Property ReflectionForeColor() As Boolean
            Get
                Return ReflectionForeColorA
            End Get
            Set(ByVal value As Boolean)
                ReflectionForeColorA = value
            End Set
        End Property

        Public ReadOnly Property EditerTextBox As TextBox
            Get
                Return CKG.TextBoxEditer
            End Get
        End Property

        Public ReadOnly Property EditerCheckBox As CheckBox
            Get
                Return CKG.CheckBoxEditer
            End Get
        End Property

        Public ReadOnly Property EditerComboBox As ComboBox
            Get
                Return CKG.ComboBoxEditer
            End Get
        End Property

        Public Property SelectionMethod As SelectionMethods
            Get
                Return LineSelectionA
            End Get
            Set(value As SelectionMethods)
                LineSelectionA = value
            End Set
        End Property

        Public Property FocusingMethod As FocusingMethods
            Get
                Return FocusingA
            End Get
            Set(value As FocusingMethods)
                FocusingA = value
            End Set
        End Property

        'フォーカスをしめす矩形の属性用
        Public Property Fill() As Boolean
            Get
                Return FillA
            End Get
            Set(ByVal value As Boolean)
                FillA = value
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Return RectBackColorA
            End Get
            Set(ByVal value As Color)
                RectBackColorA = value
            End Set
        End Property

        Public Property FlameColor() As Color
            Get
                Return RectFlameColorA
            End Get
            Set(ByVal value As Color)
                RectFlameColorA = value
            End Set
        End Property

        Public Property FlameWidth() As Integer
            Get
                Return RectLineWidthA
            End Get
            Set(ByVal value As Integer)
                RectLineWidthA = value
            End Set
        End Property

        ''' <summary>
        ''' True when at least part of the focus range lies on screen, that is when the last
        ''' CalcFocusForDraw left a position in CellPos.
        ''' </summary>
        Public ReadOnly Property IsFocusVisible() As Boolean
            Get
                ' CellPos.Row1 alone decides, since CalcFocusArea sets all four positions to -1
                ' together.
                If CellPos.Row1 = -1 Then
                    IsFocusVisible = False
                Else
                    IsFocusVisible = True
                End If
            End Get
        End Property

        ''' <summary>
        ''' True when a focus range exists, whether or not it is currently scrolled into view.
        ''' </summary>
        Public ReadOnly Property IsFocused() As Boolean
            Get
                If IndexForPosA.Row1 = -1 Then
                    IsFocused = False
                Else
                    IsFocused = True
                End If
            End Get

        End Property


        ''' <summary>
        ''' Focus frame in the parent's coordinates. Throws InvalidAccessException with a resource
        ''' message when no part of the focus is on screen.
        ''' </summary>
        Public ReadOnly Property Rect() As Rectangle
            Get
                If Not IsFocusVisible Then
                    Throw New InvalidAccessException(CKG.ResMan.GetString("Err032"))
                End If

                ' The frame is kept relative to the control, so the control's own Left and Top are
                ' added.
                Dim rectA As Rectangle = DFRRectangleA
                rectA.X += CKG.Left
                rectA.Y += CKG.Top
                Return rectA
            End Get
        End Property

        ''' <summary>
        ''' Main focus row. When the main cell is covered by a merge, the block's MergeRow is
        ''' returned instead of the raw index; Col does the same with MergeCol.
        ''' </summary>
        Public ReadOnly Property Row() As Integer
            Get
                Dim MergeInfoA = CKG.DicMerge.GetValue(MainRowIndexA, MainColIndexA)
                If MergeInfoA.IsMerged Then
                    Return MergeInfoA.MergeRow
                End If
                Return MainRowIndexA
            End Get
        End Property

        Public ReadOnly Property Col() As Integer
            Get
                Dim MergeInfoA = CKG.DicMerge.GetValue(MainRowIndexA, MainColIndexA)
                If MergeInfoA.IsMerged Then
                    Return MergeInfoA.MergeCol
                End If
                Return MainColIndexA
            End Get
        End Property

        ''' <summary>
        ''' First corner of the range mapped through the merge table like Row; Col1, Row2 and Col2
        ''' do the same for their corners. SetFocus reads these before and after a change to fill
        ''' the event arguments.
        ''' </summary>
        Public ReadOnly Property Row1() As Integer
            Get
                Dim MergeInfoA = CKG.DicMerge.GetValue(IndexForPosA.Row1, IndexForPosA.Col1)
                If MergeInfoA.IsMerged Then
                    Return MergeInfoA.MergeRow
                End If
                Return IndexForPosA.Row1
            End Get
        End Property


        Public ReadOnly Property Col1() As Integer
            Get
                Dim MergeInfoA = CKG.DicMerge.GetValue(IndexForPosA.Row1, IndexForPosA.Col1)
                If MergeInfoA.IsMerged Then
                    Return MergeInfoA.MergeCol
                End If
                Return IndexForPosA.Col1
            End Get
        End Property

        Public ReadOnly Property Row2() As Integer
            Get
                Dim MergeInfoA = CKG.DicMerge.GetValue(IndexForPosA.Row2, IndexForPosA.Col2)
                If MergeInfoA.IsMerged Then
                    Return MergeInfoA.MergeRow
                End If
                Return IndexForPosA.Row2
            End Get
        End Property

        Public ReadOnly Property Col2() As Integer
            Get
                Dim MergeInfoA = CKG.DicMerge.GetValue(IndexForPosA.Row2, IndexForPosA.Col2)
                If MergeInfoA.IsMerged Then
                    Return MergeInfoA.MergeCol
                End If
                Return IndexForPosA.Col2
            End Get
        End Property

        ''' <summary>
        ''' DAT_ArrayCell positions matching Row/Col and the four corners; -1 when that part of the
        ''' focus is off screen.
        ''' </summary>
        Public ReadOnly Property RowPos() As Integer
            Get
                Return MainRowPosA
            End Get

        End Property

        Public ReadOnly Property ColPos() As Integer
            Get
                Return MainColPosA
            End Get
        End Property

        Public ReadOnly Property RowPos1() As Integer
            Get
                Return CellPos.Row1
            End Get
        End Property

        Public ReadOnly Property ColPos1() As Integer
            Get
                Return CellPos.Col1
            End Get
        End Property

        Public ReadOnly Property RowPos2() As Integer
            Get
                Return CellPos.Row2
            End Get
        End Property

        Public ReadOnly Property ColPos2() As Integer
            Get
                Return CellPos.Col2
            End Get
        End Property
#End Region

#Region "Public Functions"
        'マウス操作によってフォーカスが設定される時に呼ばれる関数
        Friend Sub SetFocusByMouse(ByVal row As Integer, ByVal col As Integer)
            ' A single click is handled as a drag that starts and ends on the same cell.
            SetFocusByMouse(row, col, row, col)
        End Sub

        ''' <summary>
        ''' Turns a click or drag, given as grid indices of its start and end cells, into a focus
        ''' range. A corner in the fixed rows or columns makes it a header click, which
        ''' SelectionMethod and FocusingMethod may widen to whole visible rows or columns; body
        ''' clicks are shaped by FocusingMethod alone. Every exception from SetFocus is swallowed,
        ''' so a click on a non-focusable or hidden target just leaves the focus unchanged.
        ''' </summary>
        Friend Sub SetFocusByMouse(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            ' Ignores clicks that missed a cell (-1), lie past the last row or column, or happen
            ' while a row or column border is being resized.
            If -1 = row1 OrElse -1 = col1 OrElse -1 = row2 OrElse -1 = col2 OrElse CKG.MouseA.SizeAdjusterA.IsSizeAdjuster OrElse CKG.DicGrid.Rows <= row1 OrElse CKG.DicGrid.Cols <= col1 OrElse CKG.DicGrid.Rows <= row2 OrElse CKG.DicGrid.Cols <= col2 Then
                Exit Sub
            End If

            ' Any corner inside the fixed area means the click or drag touched a header.
            If CKG.DicGrid.FixedRows > row1 OrElse CKG.DicGrid.FixedCols > col1 OrElse CKG.DicGrid.FixedRows > row2 OrElse CKG.DicGrid.FixedCols > col2 Then
                ' Top-left corner: only WithSelectAll reacts, and only in range, row and column
                ' modes, by selecting every visible body row and column. CheckCanFocusA is turned
                ' off so hidden or non-focusable lines inside that full extent do not reject the
                ' selection.
                If row1 < CKG.DicGrid.FixedRows AndAlso col1 < CKG.DicGrid.FixedCols Then
                    'クリックされたところが左上に固定された行、列であるとき。
                    Select Case LineSelectionA
                        Case SelectionMethods.WithSelectAll
                            'フォーカス対象が行や列ではあり得ない時

                            Select Case FocusingA
                                Case FocusingMethods.ByRange, FocusingMethods.ByRow, FocusingMethods.ByCol

                                    row1 = TopEndVisibleRow()
                                    row2 = BottomEndVisibleRow()
                                    col1 = LeftEndVisibleCol()
                                    col2 = RightEndVisibleCol()

                                    If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                                        Try
                                            CheckCanFocusA = False
                                            SetFocus(row1, col1, row2, col2)
                                        Catch ex As Exception
                                            Exit Sub
                                        End Try
                                    End If
                            End Select

                    End Select
                ElseIf row1 < CKG.DicGrid.FixedRows AndAlso col1 >= CKG.DicGrid.FixedCols AndAlso col2 >= CKG.DicGrid.FixedCols Then
                    'クリックされたところが上に固定された行か、列両方が列ヘッダ行内に収まっている。
                    Select Case LineSelectionA
                        ' Column header click or drag (first row in the fixed rows, both columns
                        ' in the body): selects columns col1..col2 from the first to the last
                        ' visible row. Row modes ignore it, ByColAlone keeps only the column where
                        ' the drag ended, and cell modes do nothing.
                        Case SelectionMethods.ByRowByColumn, SelectionMethods.WithSelectAll
                            Select Case FocusingA
                                Case FocusingMethods.ByRow, FocusingMethods.ByRowAlone
                                    Exit Sub 'フォーカスの対象が行単位の時、ここの処理は行わない
                                Case FocusingMethods.ByRange, FocusingMethods.ByCol
                                    row1 = TopEndVisibleRow()
                                    row2 = BottomEndVisibleRow()
                                    If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                                        Try
                                            SetFocus(row1, col1, row2, col2)
                                        Catch ex As Exception
                                            Exit Sub
                                        End Try
                                    End If
                                Case FocusingMethods.ByColAlone
                                    row1 = TopEndVisibleRow()
                                    row2 = BottomEndVisibleRow()
                                    If -1 <> row1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                                        Try
                                            SetFocus(row1, col2, row2, col2)
                                        Catch ex As Exception
                                            Exit Sub
                                        End Try
                                    End If
                            End Select
                    End Select
                ElseIf col1 < CKG.DicGrid.FixedCols AndAlso row1 >= CKG.DicGrid.FixedRows AndAlso row2 >= CKG.DicGrid.FixedRows Then
                    'クリックされたところが左に固定された列かそのヘッダー内であるとき  
                    Select Case LineSelectionA
                        ' Row header click or drag: selects rows row1..row2 across all visible
                        ' columns. ByRowAlone keeps only the row where the drag ended; every other
                        ' mode, including the column and single-cell modes, ignores the click.
                        Case SelectionMethods.ByRowByColumn, SelectionMethods.WithSelectAll
                            Select Case FocusingA
                                Case FocusingMethods.ByRow, FocusingMethods.ByRange
                                    col1 = LeftEndVisibleCol()
                                    col2 = RightEndVisibleCol()
                                    If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                                        Try
                                            SetFocus(row1, col1, row2, col2)
                                        Catch ex As Exception
                                            Exit Sub
                                        End Try
                                    End If
                                Case FocusingMethods.ByRowAlone
                                    col1 = LeftEndVisibleCol()
                                    col2 = RightEndVisibleCol()
                                    If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> col2 Then
                                        Try
                                            SetFocus(row2, col1, row2, col2)
                                        Catch ex As Exception
                                            Exit Sub
                                        End Try
                                    End If
                                Case Else
                                    Exit Sub
                            End Select
                    End Select
                End If
            Else
                ' Body click or drag: ByAlone takes only the end cell, ByRange the dragged
                ' rectangle, ByRow and ByCol every spanned line, and the Alone variants the single
                ' line under the end point.
                Select Case FocusingA
                    Case FocusingMethods.None
                        Exit Sub
                    Case FocusingMethods.ByAlone
                        If row2 >= CKG.DicGrid.FixedRows AndAlso col2 >= CKG.DicGrid.FixedCols AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                            Try
                                SetFocus(row2, col2, row2, col2)
                            Catch ex As Exception
                                Exit Sub
                            End Try
                        End If

                    Case FocusingMethods.ByRange
                        If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                            Try
                                SetFocus(row1, col1, row2, col2)
                            Catch ex As Exception
                                Exit Sub
                            End Try

                        End If

                    Case FocusingMethods.ByRow
                        ' Row and column modes stretch the range to the first and last visible
                        ' column or row, so the stored range always covers the full visible width
                        ' of its lines.
                        If row1 >= CKG.DicGrid.FixedRows AndAlso row2 >= CKG.DicGrid.FixedRows Then
                            col1 = LeftEndVisibleCol()
                            col2 = RightEndVisibleCol()
                            If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                                Try
                                    SetFocus(row1, col1, row2, col2)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        End If
                    Case FocusingMethods.ByCol
                        If col1 >= CKG.DicGrid.FixedCols AndAlso col2 >= CKG.DicGrid.FixedCols Then
                            row1 = TopEndVisibleRow()
                            row2 = BottomEndVisibleRow()
                            If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                                Try
                                    SetFocus(row1, col1, row2, col2)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        End If
                    Case FocusingMethods.ByRowAlone
                        If row2 >= CKG.DicGrid.FixedRows Then
                            col1 = LeftEndVisibleCol()
                            col2 = RightEndVisibleCol()
                            If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                                Try
                                    SetFocus(row2, col1, row2, col2)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        End If
                    Case FocusingMethods.ByColAlone
                        If col2 >= CKG.DicGrid.FixedCols Then
                            row1 = TopEndVisibleRow()
                            row2 = BottomEndVisibleRow()
                            If -1 <> row1 AndAlso -1 <> col1 AndAlso -1 <> row2 AndAlso -1 <> col2 Then
                                Try
                                    SetFocus(row1, col2, row2, col2)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        End If
                End Select
            End If
        End Sub

        ''' <summary>
        ''' All -1 is the sentinel that SetFocus treats as clearing the focus; the before and after
        ''' events are still raised.
        ''' </summary>
        Public Sub SetNoFocus()
            SetFocus(-1, -1, -1, -1)
        End Sub

        ''' <summary>
        ''' Single-cell form. It checks the cell against the body area first and throws
        ''' InvalidAccessException for a fixed or out-of-range row or column, before any event is
        ''' raised.
        ''' </summary>
        Public Sub SetFocus(newRow As Integer, newCol As Integer, Optional showInRect As Boolean = False)
            If newRow < CKG.DicGrid.FixedRows OrElse newRow >= CKG.DicGrid.Rows Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err035"))
            End If
            If newCol < CKG.DicGrid.FixedCols OrElse newCol >= CKG.DicGrid.Cols Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err038"))
            End If
            SetFocus(newRow, newCol, newRow, newCol, showInRect)
        End Sub

        ''' <summary>
        ''' Central focus setter that every keyboard and mouse path ends in. Order: re-entrancy and
        ''' repeat checks, BeforeFocusChange (cancellable, may rewrite the target), bounds check,
        ''' focusability scan, editor commit, then either clearing the focus or expanding over
        ''' merges and trimming hidden lines, optional scrolling, redraw, IME mode, and
        ''' AfterFocusChange. Bounds and focusability failures throw InvalidAccessException, a
        ''' hidden target ArgumentException.
        ''' </summary>
        Public Sub SetFocus(ByVal newRow1 As Integer, ByVal newCol1 As Integer, ByVal newRow2 As Integer, ByVal newCol2 As Integer, Optional showInRect As Boolean = False)
            Dim cancelA As Boolean
            Dim eventArgsA As CellChangeEventArgs = Nothing
            Dim needEventArgs As Boolean = True

            ' A nested call is dropped silently; CheckCanFocusA is reset so a caller's one-call
            ' override cannot carry over to the next call.
            If IsNowSetingFocus Then
                CheckCanFocusA = True
                Exit Sub
            End If

            IsNowSetingFocus = True

            ' Same four corners as the last accepted call: without showInRect nothing would
            ' change, so it returns with no events. With showInRect the call still runs to scroll
            ' the focus into view, but no events are raised because the focus does not move.
            If LastCellInput.Row1 = newRow1 AndAlso LastCellInput.Col1 = newCol1 AndAlso
               LastCellInput.Row2 = newRow2 AndAlso LastCellInput.Col2 = newCol2 Then
                If showInRect = False Then
                    IsNowSetingFocus = False
                    CheckCanFocusA = True
                    Exit Sub
                Else
                    needEventArgs = False
                End If
            End If

            ' Before-change arguments carry the requested corners and the current merge-mapped
            ' ones. NewRowA and NewColA stay -1 because the main cell is only known after merges
            ' are resolved.
            If needEventArgs Then
                eventArgsA = New CellChangeEventArgs(CKG)
                eventArgsA.NewRowA = -1
                eventArgsA.NewRow1A = newRow1
                eventArgsA.NewRow2A = newRow2
                eventArgsA.NewColA = -1
                eventArgsA.NewCol1A = newCol1
                eventArgsA.NewCol2A = newCol2
                eventArgsA.ShowInRectA = showInRect
                eventArgsA.LastRowA = Row
                eventArgsA.LastRow1A = Row1
                eventArgsA.LastRow2A = Row2
                eventArgsA.LastColA = Col
                eventArgsA.LastCol1A = Col1
                eventArgsA.LastCol2A = Col2
                eventArgsA.IsVisibleA = False
                eventArgsA.CancelA = False
                eventArgsA.CanCancelA = True

                CKG.OnBeforeFocusChange(Me, eventArgsA)

                ' A handler that sets Cancel leaves focus, editor and drawing exactly as they
                ' were.
                If eventArgsA.CancelA Then
                    IsNowSetingFocus = False
                    CheckCanFocusA = True
                    Exit Sub
                End If
                'In case that the value of eventArgs is changed by user who create an eventHandler 
                newRow1 = eventArgsA.NewRow1A
                newRow2 = eventArgsA.NewRow2A
                newCol1 = eventArgsA.NewCol1A
                newCol2 = eventArgsA.NewCol2A
                showInRect = eventArgsA.ShowInRectA
            End If
            ' The all -1 sentinel skips the bounds checks; any other corner must lie in the body
            ' area. With one fixed row and ten rows, newRow1 = 0 or 10 throws, while 1 through 9
            ' pass.
            If Not (-1 = newRow1 AndAlso -1 = newCol1 AndAlso -1 = newRow2 AndAlso -1 = newCol2) Then
                If newRow1 < CKG.DicGrid.FixedRows OrElse newRow1 >= CKG.DicGrid.Rows Then
                    IsNowSetingFocus = False
                    CheckCanFocusA = True
                    Throw New InvalidAccessException(CKG.ResMan.GetString("Err036"))
                End If

                If newCol1 < CKG.DicGrid.FixedCols OrElse newCol1 >= CKG.DicGrid.Cols Then
                    IsNowSetingFocus = False
                    CheckCanFocusA = True
                    Throw New InvalidAccessException(CKG.ResMan.GetString("Err039"))
                End If

                If newRow2 < CKG.DicGrid.FixedRows OrElse newRow2 >= CKG.DicGrid.Rows Then
                    IsNowSetingFocus = False
                    CheckCanFocusA = True
                    Throw New InvalidAccessException(CKG.ResMan.GetString("Err037"))
                End If

                If newCol2 < CKG.DicGrid.FixedCols OrElse newCol2 >= CKG.DicGrid.Cols Then
                    IsNowSetingFocus = False
                    CheckCanFocusA = True
                    Throw New InvalidAccessException(CKG.ResMan.GetString("Err040"))
                End If

            End If

            ' Focusability scan, skipped when a caller turned CheckCanFocusA off. The corners are
            ' sorted first so a drag from bottom-right to top-left scans the same cells: rows 7..3
            ' give SFMnewRow1 = 3 and SFMnewRow2 = 7.
            If CheckCanFocusA Then
                If newRow1 <= newRow2 Then
                    SFMnewRow1 = newRow1
                    SFMnewRow2 = newRow2
                Else
                    SFMnewRow1 = newRow2
                    SFMnewRow2 = newRow1
                End If
                If newCol1 <= newCol2 Then
                    SFMnewCol1 = newCol1
                    SFMnewCol2 = newCol2
                Else
                    SFMnewCol1 = newCol2
                    SFMnewCol2 = newCol1
                End If

                ' The focusability entry checked depends on the mode: each cell of the rectangle
                ' in cell modes, each column in column modes, each row in row modes. Mode None
                ' leaves here, so with the check on, a None grid keeps its focus, sentinel
                ' included.
                Select Case FocusingA
                    Case FocusingMethods.ByAlone, FocusingMethods.ByRange
                        Dim iTemp As Integer
                        Dim iTemp2 As Integer
                        Dim WaitCursorShown As Boolean = False

                        ' Large scans show the wait cursor first. ABSif0then1 turns a zero span
                        ' into 1, so one row across columns 0..59999 gives 1 * 59999 > 50000 and
                        ' triggers it; DoEvents lets the cursor change appear before the loop.
                        If ABSif0then1(SFMnewRow2 - SFMnewRow1) * ABSif0then1(SFMnewCol2 - SFMnewCol1) > 50000 Then
                            TempCursor = CKG.Cursor
                            CKG.Cursor = Cursors.WaitCursor
                            Application.DoEvents()
                            WaitCursorShown = True
                        End If

                        For iTemp = SFMnewRow1 To SFMnewRow2
                            For iTemp2 = SFMnewCol1 To SFMnewCol2
                                ' Negative indices come only from the -1 sentinel and are skipped.
                                ' The first non-focusable cell aborts the whole change with
                                ' InvalidAccessException after restoring the cursor; no focus
                                ' state has been modified yet at this point.
                                If iTemp >= 0 AndAlso iTemp2 >= 0 AndAlso
                                   CKG.DicCanFocus.GetValue(iTemp, iTemp2, CellKind.Cell) = False Then
                                    IsNowSetingFocus = False
                                    If WaitCursorShown Then
                                        CKG.Cursor = TempCursor
                                    End If
                                    Throw New InvalidAccessException(CKG.ResMan.GetString("Err033"))
                                End If
                            Next
                        Next

                        If WaitCursorShown Then
                            CKG.Cursor = TempCursor
                            Application.DoEvents()
                        End If

                    Case FocusingMethods.ByCol, FocusingMethods.ByColAlone
                        Dim iTemp As Integer
                        Dim WaitCursorShown As Boolean = False

                        If ABSif0then1(SFMnewCol2 - SFMnewCol1) > 50000 Then
                            TempCursor = CKG.Cursor
                            CKG.Cursor = Cursors.WaitCursor
                            Application.DoEvents()
                            WaitCursorShown = True
                        End If

                        For iTemp = SFMnewCol1 To SFMnewCol2
                            If iTemp >= 0 AndAlso
                               CKG.DicCanFocus.GetValue(-1, iTemp, CellKind.Column) = False Then
                                IsNowSetingFocus = False
                                If WaitCursorShown Then
                                    CKG.Cursor = TempCursor
                                End If
                                Throw New InvalidAccessException(CKG.ResMan.GetString("Err033"))
                            End If
                        Next

                        If WaitCursorShown Then
                            CKG.Cursor = TempCursor
                            Application.DoEvents()
                        End If

                    Case FocusingMethods.ByRow, FocusingMethods.ByRowAlone
                        Dim iTemp As Integer
                        Dim WaitCursorShown As Boolean = False

                        If ABSif0then1(SFMnewRow2 - SFMnewRow1) > 50000 Then
                            TempCursor = CKG.Cursor
                            CKG.Cursor = Cursors.WaitCursor
                            Application.DoEvents()
                            WaitCursorShown = True
                        End If

                        For iTemp = SFMnewRow1 To SFMnewRow2
                            If iTemp >= 0 AndAlso
                               CKG.DicCanFocus.GetValue(iTemp, -1, CellKind.Row) = False Then
                                IsNowSetingFocus = False
                                If WaitCursorShown Then
                                    CKG.Cursor = TempCursor
                                End If
                                Throw New InvalidAccessException(CKG.ResMan.GetString("Err033"))
                            End If
                        Next

                        If WaitCursorShown Then
                            CKG.Cursor = TempCursor
                            Application.DoEvents()
                        End If

                    Case FocusingMethods.None
                        IsNowSetingFocus = False
                        Exit Sub

                End Select

            Else
                ' The override applies to this one call only.
                CheckCanFocusA = True
            End If

            ' Any open editor is closed with update requested before the focus moves, so its value
            ' is committed against the old main cell. LastCellInput then records the accepted
            ' corners for the repeat check.
            HideEditer(True)
            LastCellInput.Row1 = newRow1
            LastCellInput.Col1 = newCol1
            LastCellInput.Row2 = newRow2
            LastCellInput.Col2 = newCol2

            'フォーカスを設定しないチェックがOKであれば、フォーカスをセットする。
            If -1 = newRow1 AndAlso -1 = newCol1 AndAlso -1 = newRow2 AndAlso -1 = newCol2 Then
                ' Clearing: keep the old main cell and screen range, set every index to -1 and
                ' redraw. The after-event then reports -1 for every coordinate, cannot be
                ' cancelled, and reports visibility from CellPos after the redraw.
                LastCellPos = CellPos
                LastMainRowIndexA = MainRowIndexA
                LastMainColIndexA = MainColIndexA
                MainRowIndexA = -1
                MainColIndexA = -1
                IndexForPosA.Row1 = -1
                IndexForPosA.Col1 = -1
                IndexForPosA.Row2 = -1
                IndexForPosA.Col2 = -1
                CKG_Drawing.Draw()
                IsNowSetingFocus = False

                If needEventArgs Then
                    eventArgsA.NewRowA = -1
                    eventArgsA.NewRow1A = -1
                    eventArgsA.NewRow2A = -1
                    eventArgsA.NewColA = -1
                    eventArgsA.NewCol1A = -1
                    eventArgsA.NewCol2A = -1
                    eventArgsA.ShowInRectA = showInRect
                    eventArgsA.CancelA = False
                    eventArgsA.CanCancelA = False

                    If CellPos.Row1 = -1 Then
                        eventArgsA.IsVisibleA = False
                    Else
                        eventArgsA.IsVisibleA = True
                    End If

                    CKG.OnAfterFocusChange(Me, eventArgsA)
                End If
            Else

                ' Merge expansion. Merge1 starts as the block of the first corner: a covered cell
                ' (IsMerged) jumps to its origin MergeRow/MergeCol and spans
                ' MergeOrgDown/MergeOrgRight; an origin (IsMerge) spans MergeDown/MergeRight.
                ' Example: clicking (5,3) inside a block at (4,2) with MergeOrgDown 2 and
                ' MergeOrgRight 1 gives rows 4..6, columns 2..3.
                Dim Merge1 As MergeRect
                Dim Merge2 As MergeRect
                Merge1.Row1 = newRow1
                Merge1.Col1 = newCol1
                Merge2.Row1 = newRow2
                Merge2.Col1 = newCol2
                Dim MergeInfoA = CKG.DicMerge.GetValue(Merge1.Row1, Merge1.Col1)
                If MergeInfoA.IsMerged Then
                    Merge1.Row1 = MergeInfoA.MergeRow
                    Merge1.Col1 = MergeInfoA.MergeCol
                    Merge1.Row2 = Merge1.Row1 + MergeInfoA.MergeOrgDown
                    Merge1.Col2 = Merge1.Col1 + MergeInfoA.MergeOrgRight
                ElseIf MergeInfoA.IsMerge Then
                    Merge1.Row2 = Merge1.Row1 + MergeInfoA.MergeDown
                    Merge1.Col2 = Merge1.Col1 + MergeInfoA.MergeRight
                Else
                    Merge1.Row2 = Merge1.Row1
                    Merge1.Col2 = Merge1.Col1
                End If
                ' The main cell is fixed here, as the first corner's block origin, before Merge1
                ' grows; Row and Col therefore always name a block origin or a plain cell.
                LastMainRowIndexA = MainRowIndexA
                LastMainColIndexA = MainColIndexA
                MainRowIndexA = Merge1.Row1
                MainColIndexA = Merge1.Col1

                Dim iTemp1, iTemp2, iTemp3, iTemp4 As Integer

                Dim flgA As Boolean

                ' Grows Merge1 until no block crosses its border: each pass resolves Merge2 to its
                ' whole block and takes the union, then checks the border cells of Merge1. A block
                ' that sticks out becomes the next Merge2, and the loop repeats until a pass finds
                ' none.
                Do

                    MergeInfoA = CKG.DicMerge.GetValue(Merge2.Row1, Merge2.Col1)
                    If MergeInfoA.IsMerged Then
                        Merge2.Row1 = MergeInfoA.MergeRow
                        Merge2.Col1 = MergeInfoA.MergeCol
                        Merge2.Row2 = Merge2.Row1 + MergeInfoA.MergeOrgDown
                        Merge2.Col2 = Merge2.Col1 + MergeInfoA.MergeOrgRight
                    ElseIf MergeInfoA.IsMerge Then
                        Merge2.Row2 = Merge2.Row1 + MergeInfoA.MergeDown
                        Merge2.Col2 = Merge2.Col1 + MergeInfoA.MergeRight
                    Else
                        Merge2.Row2 = Merge2.Row1
                        Merge2.Col2 = Merge2.Col1
                    End If
                    If Merge1.Row1 > Merge2.Row1 Then
                        Merge1.Row1 = Merge2.Row1
                    End If
                    If Merge1.Col1 > Merge2.Col1 Then
                        Merge1.Col1 = Merge2.Col1
                    End If
                    If Merge1.Row2 < Merge2.Row2 Then
                        Merge1.Row2 = Merge2.Row2
                    End If
                    If Merge1.Col2 < Merge2.Col2 Then
                        Merge1.Col2 = Merge2.Col2
                    End If

                    flgA = False

                    ' Only border cells are tested, because a block that crosses the border must
                    ' contain at least one border cell.
                    For iTemp1 = Merge1.Row1 To Merge1.Row2
                        For iTemp2 = Merge1.Col1 To Merge1.Col2
                            If iTemp1 = Merge1.Row1 OrElse iTemp1 = Merge1.Row2 OrElse
                               iTemp2 = Merge1.Col1 OrElse iTemp2 = Merge1.Col2 Then

                                MergeInfoA = CKG.DicMerge.GetValue(iTemp1, iTemp2)
                                If MergeInfoA.IsMerge Then
                                    ' An origin on the border whose block reaches past Row2 or
                                    ' Col2: its far corner becomes Merge2, and the next pass
                                    ' resolves that covered cell back to the whole block.
                                    If Merge1.Row2 < iTemp1 + MergeInfoA.MergeDown OrElse Merge1.Col2 < iTemp2 + MergeInfoA.MergeRight Then
                                        Merge2.Row1 = iTemp1 + MergeInfoA.MergeDown
                                        Merge2.Col1 = iTemp2 + MergeInfoA.MergeRight
                                        flgA = True
                                        Exit For
                                    End If
                                ElseIf MergeInfoA.IsMerged Then
                                    iTemp3 = MergeInfoA.MergeRow
                                    iTemp4 = MergeInfoA.MergeCol
                                    ' A covered cell on the border whose block starts above or
                                    ' left of Merge1, or ends below or right of it: the block
                                    ' origin becomes Merge2.
                                    If Merge1.Row1 > iTemp3 OrElse Merge1.Col1 > iTemp4 OrElse
                                       Merge1.Row2 < iTemp3 + MergeInfoA.MergeOrgDown OrElse Merge1.Col2 < iTemp4 + MergeInfoA.MergeOrgRight Then
                                        Merge2.Row1 = iTemp3
                                        Merge2.Col1 = iTemp4
                                        flgA = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        If flgA Then
                            Exit For
                        End If

                    Next
                Loop While flgA
                'Mergeされている部分を含む、大きなフォーカス矩形が作りあげられたので、フォーカスを設定する行をセル位置から配列位置に変換する。
                IndexForPosA.Row1 = Merge1.Row1
                IndexForPosA.Col1 = Merge1.Col1
                IndexForPosA.Row2 = Merge1.Row2
                IndexForPosA.Col2 = Merge1.Col2
                ' A single-cell request keeps only the main cell as the range, even when it heads
                ' a merged block; the block itself is drawn by the merge logic.
                If newRow1 = newRow2 AndAlso newCol1 = newCol2 Then
                    IndexForPosA.Row2 = IndexForPosA.Row1
                    IndexForPosA.Col2 = IndexForPosA.Col1

                    Dim PosA As PositionInfo
                    PosA = CKG.KsFunction.PosFromIndex(newRow1, newCol1)
                    ' The requested cell must sit on a visible row and column; otherwise the view
                    ' is redrawn and ArgumentException is thrown, with the focus indices already
                    ' replaced by this point.
                    If PosA.OutOfRow = OutOfRangePos.Hidden OrElse PosA.OutOfCol = OutOfRangePos.Hidden Then
                        CKG_Drawing.Draw()
                        IsNowSetingFocus = False
                        Throw New ArgumentException(CKG.ResMan.GetString("Err012"))
                    End If
                    ' With EnterEditableByFocus the editor is loaded here so the coming redraw can
                    ' show it. An IndexOutOfRangeException, matched by type name, is swallowed;
                    ' any other exception releases the re-entrancy guard and propagates.
                    Try
                        If EnterEditableMethodA = EnterEditableMethods.EnterEditableByFocus Then
                            SetValueEditer()
                        End If
                    Catch ex As Exception
                        If ex.GetType.Name = "IndexOutOfRangeException" Then
                            'データがセットされていない状態。
                        Else
                            IsNowSetingFocus = False
                            Throw
                        End If
                    End Try
                Else
                    'フォーカスの起点と終点から、その間にあるセルに再度フォーカスを設定する。
                    Dim FoundVisibleLine As Boolean
                    ' Multi-cell range: each side moves inward to the nearest visible row or
                    ' column, so the stored range starts and ends on visible lines. Rows 3..8 with
                    ' rows 3 and 8 hidden become 4..7. If a side finds nothing visible,
                    ' ArgumentException is thrown after a redraw.
                    Dim iTemp As Integer
                    FoundVisibleLine = False
                    For iTemp = IndexForPosA.Row1 To IndexForPosA.Row2
                        If CKG.DicVisible.GetValue(iTemp, -1, CellKind.Row) = True Then
                            IndexForPosA.Row1 = iTemp
                            FoundVisibleLine = True
                            Exit For
                        End If
                    Next
                    If FoundVisibleLine = False Then
                        CKG_Drawing.Draw()
                        IsNowSetingFocus = False
                        Throw New ArgumentException(CKG.ResMan.GetString("Err012"))
                    End If
                    FoundVisibleLine = False
                    For iTemp = IndexForPosA.Row2 To IndexForPosA.Row1 Step -1
                        If CKG.DicVisible.GetValue(iTemp, -1, CellKind.Row) = True Then
                            IndexForPosA.Row2 = iTemp
                            FoundVisibleLine = True
                            Exit For
                        End If
                    Next
                    If FoundVisibleLine = False Then
                        CKG_Drawing.Draw()
                        IsNowSetingFocus = False
                        Throw New ArgumentException(CKG.ResMan.GetString("Err012"))
                    End If
                    FoundVisibleLine = False
                    For iTemp = IndexForPosA.Col1 To IndexForPosA.Col2
                        If CKG.DicVisible.GetValue(-1, iTemp, CellKind.Column) = True Then
                            IndexForPosA.Col1 = iTemp
                            FoundVisibleLine = True
                            Exit For
                        End If
                    Next
                    If FoundVisibleLine = False Then
                        CKG_Drawing.Draw()
                        IsNowSetingFocus = False
                        Throw New ArgumentException(CKG.ResMan.GetString("Err012"))
                    End If
                    FoundVisibleLine = False
                    For iTemp = IndexForPosA.Col2 To IndexForPosA.Col1 Step -1
                        If CKG.DicVisible.GetValue(-1, iTemp, CellKind.Column) = True Then
                            IndexForPosA.Col2 = iTemp
                            FoundVisibleLine = True
                            Exit For
                        End If
                    Next
                    If FoundVisibleLine = False Then
                        CKG_Drawing.Draw()
                        IsNowSetingFocus = False
                        Throw New ArgumentException(CKG.ResMan.GetString("Err012"))
                    End If
                End If
                ' With showInRect the view scrolls so the main cell shows: above or left of the
                ' view it becomes the top row or left column; below or right, CellBottomEndTopRow
                ' and CellRigthEndLeftCol pick the top row or left column that brings the far edge
                ' of its merged block on screen.
                LastCellPos = CellPos
                If showInRect Then
                    Dim PosisionA As PositionInfo
                    PosisionA = CKG.KsFunction.PosFromIndex(MainRowIndexA, MainColIndexA)
                    Dim mergeDownA = CKG.DicMerge.GetValue(MainRowIndexA, MainColIndexA).MergeDown
                    Dim mergeRightA = CKG.DicMerge.GetValue(MainRowIndexA, MainColIndexA).MergeRight
                    Select Case PosisionA.OutOfRow
                        Case OutOfRangePos.TopOver
                            CKG.DicGrid.TopRow = MainRowIndexA
                        Case OutOfRangePos.BottomOver
                            CKG.DicGrid.TopRow = CellBottomEndTopRow(MainRowIndexA + mergeDownA)
                    End Select
                    Select Case PosisionA.OutOfCol
                        Case OutOfRangePos.LeftOver
                            CKG.DicGrid.LeftCol = MainColIndexA
                        Case OutOfRangePos.RightOver
                            CKG.DicGrid.LeftCol = CellRigthEndLeftCol(MainColIndexA + mergeRightA)
                    End Select
                End If

                ' Redraw with the new range, then set the key receiver's IME mode from the main
                ' cell's DAT_ArrayCell entry: Inherit uses the control's mode unless that is
                ' NoControl, NoControl restores LastImeModeA, any other mode is applied as is.
                ' Errors, such as the main position being -1 when it is off screen, are ignored.
                CKG_Drawing.Draw()
                Try
                    Select Case CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ImeMode
                        Case ImeMode.Inherit
                            If CKG.ImeMode = ImeMode.NoControl Then
                                CKG.TextBoxKeyPreview.ImeMode = CKG.LastImeModeA
                            Else
                                CKG.TextBoxKeyPreview.ImeMode = CKG.ImeMode
                            End If
                        Case ImeMode.NoControl
                            CKG.TextBoxKeyPreview.ImeMode = CKG.LastImeModeA
                        Case Else
                            CKG.TextBoxKeyPreview.ImeMode = CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ImeMode
                    End Select
                Catch ex As Exception
                End Try

                ' The guard is released before the after-event so a handler may set the focus
                ' again. The reported values are read back through Row, Col and the corners, so
                ' they reflect merge expansion and trimming rather than the request.
                IsNowSetingFocus = False
                If needEventArgs Then
                    eventArgsA.NewRowA = Row
                    eventArgsA.NewRow1A = Row1
                    eventArgsA.NewRow2A = Row2
                    eventArgsA.NewColA = Col
                    eventArgsA.NewCol1A = Col1
                    eventArgsA.NewCol2A = Col2

                    eventArgsA.CancelA = False
                    eventArgsA.CanCancelA = False

                    If CellPos.Row1 = -1 Then
                        eventArgsA.IsVisibleA = False
                    Else
                        eventArgsA.IsVisibleA = True
                    End If
                    CKG.OnAfterFocusChange(Me, eventArgsA)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Absolute value, except that 0 maps to 1 so a span of zero still counts as one line when
        ''' sizing a scan: -4 gives 4, 7 gives 7, 0 gives 1.
        ''' </summary>
        Private Function ABSif0then1(ByVal val As Integer) As Integer
            Select Case val
                Case Is > 0
                    Return val
                Case 0
                    Return 1
                Case Is < 0
                    Return 0 - val
            End Select
            Throw New InvalidOperationException("An unexpected error has occured.")
        End Function

        ''' <summary>
        ''' Left column that puts column col at the right edge of the body. Starting with the body
        ''' width minus the fixed columns, it subtracts visible widths from col leftwards and stops
        ''' once the rest is smaller than the current width. Body 300, fixed 50, widths 100: 250,
        ''' then 150, then 50 &lt; 100 at col-1, so col-1 is returned and two columns fill 200 of
        ''' the 250 pixels.
        ''' </summary>
        Private Function CellRigthEndLeftCol(ByVal col As Integer) As Integer
            Dim sumA As Integer = CKG_Drawing.DAT_GridFlameStyle.AreaRect2.Width
            Dim iTempA As Integer
            Dim widthA As Integer

            For iTempA = 0 To CKG.DicGrid.FixedCols - 1
                sumA -= CKG.DicWidth.GetValue(-1, iTempA, CellKind.Column)
            Next
            For iTempA = col To 0 Step -1 'General Columns
                widthA = CKG.DicWidth.GetValue(-1, iTempA, CellKind.Column)
                If CKG.Col(iTempA).Visible Then
                    sumA -= widthA
                    If sumA < widthA Then
                        Exit For
                    End If
                End If
            Next

            Return iTempA
        End Function

        ''' <summary>
        ''' Top row that puts row at the bottom edge, worked the same way with heights and row
        ''' visibility; it stops at row 0, so the result is never negative. Body 200, one fixed row
        ''' of 20, rows of 30: 180, 150, 120, 90, 60, 30, then 0 &lt; 30 on the sixth row, so row -
        ''' 5 is returned.
        ''' </summary>
        Private Function CellBottomEndTopRow(ByVal row As Integer) As Integer
            Dim sumA As Integer = CKG_Drawing.DAT_GridFlameStyle.AreaRect2.Height
            Dim iTempA As Integer
            Dim heightA As Integer

            For iTempA = 0 To CKG.DicGrid.FixedRows - 1
                sumA -= CKG.DicHeight.GetValue(iTempA, -1, CellKind.Row)
            Next
            For iTempA = row To 0 Step -1 'General Rows
                heightA = CKG.DicHeight.GetValue(iTempA, -1, CellKind.Row)
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) Then
                    sumA -= heightA
                    If sumA < heightA Then
                        Exit For
                    End If
                End If
                If iTempA = 0 Then
                    Exit For
                End If
            Next
            Return iTempA
        End Function

        ''' <summary>
        ''' Paints the focus frame from CellPos and, while the marquee is in its on phase, maps the
        ''' cut/copy range through CalcFocusArea into local values and frames it in
        ''' CutCopyFlameColorA. The main position computed for the marquee is discarded. The editor
        ''' is placed last, after both frames.
        ''' </summary>
        Friend Sub Draw() 'すでに記録されているFocus_RowとFocus_Columnを元に枠を描く。また実際に入力可能なエリアの座標をセットする。
            CKG_Drawing.DrawFocusRect(CellPos, FrameShowA, RectFlameColorA, DFRRectangleA, RectLineWidthA, FillA)
            'フォーカス枠と、入力可能な部分の枠を描く

            If IsDrawCutCopyRectA Then
                Dim CutCopyFocusArea As CellArea
                Dim LastMainRowPosA, LastMainColPosA As Integer
                Dim LastFrameShowA As FrameShow
                Dim LastDFRRectangleA As Rectangle
                CalcFocusArea(CutCopyData.CutCopyArea, CutCopyFocusArea, LastMainRowPosA, LastMainColPosA, LastFrameShowA)
                CKG_Drawing.DrawFocusRect(CutCopyFocusArea, LastFrameShowA, CutCopyFlameColorA, LastDFRRectangleA, RectLineWidthA, FillA)
            End If

            DrawEditer()

        End Sub

        ''' <summary>
        ''' Recomputes the on-screen focus, main position and frame sides from IndexForPosA, then
        ''' recolors DAT_ArrayCell: cells of the range other than the main cell take RectBackColorA,
        ''' and header cells alongside the range take the selected header colors.
        ''' </summary>
        Friend Sub CalcFocusForDraw()
            CalcFocusArea(IndexForPosA, CellPos, MainRowPosA, MainColPosA, FrameShowA)

            If IndexForPosA.Row1 <> -1 Then
                Dim iTemp1, iTemp2 As Integer
                Dim iTemp3, iTemp4, iTemp5, iTemp6 As Integer

                With CellPos
                    If .Row1 <> -1 AndAlso .Row2 <> -1 AndAlso
                       .Col1 <> -1 AndAlso .Col2 <> -1 Then
                        For iTemp1 = .Row1 To .Row2
                            For iTemp2 = .Col1 To .Col2
                                ' Only entries that already carry a back color are recolored, so
                                ' Color.Empty entries stay empty; the main cell keeps its own
                                ' color to stand out from the rest of the range.
                                If Not CKG_Drawing.DAT_ArrayCell(iTemp1, iTemp2).BackColor = Color.Empty Then
                                    If Not (iTemp1 = MainRowPosA AndAlso iTemp2 = MainColPosA) Then
                                        CKG_Drawing.DAT_ArrayCell(iTemp1, iTemp2).BackColor = RectBackColorA
                                    End If
                                End If
                            Next

                        Next
                    End If

                End With
                ' Array positions of the merge-mapped first and last corners, looked up in
                ' DAT_DicIndexToPosition; a value of -1 means that corner is not on screen.
                iTemp3 = CKG.DrawingA.DAT_DicIndexToPosition.GetValue(Row1, Col1).RowPos
                iTemp4 = CKG.DrawingA.DAT_DicIndexToPosition.GetValue(Row1, Col1).ColPos
                iTemp5 = CKG.DrawingA.DAT_DicIndexToPosition.GetValue(Row2, Col2).RowPos
                iTemp6 = CKG.DrawingA.DAT_DicIndexToPosition.GetValue(Row2, Col2).ColPos

                With CKG
                    ' Column header tint, skipped in row modes. If one end of the range is off
                    ' screen the span is completed to array column FixedCols or to the last array
                    ' column; a range starting left of the view and ending at array column 6 tints
                    ' header columns FixedCols..6 in every fixed row.
                    If .FixedRows > 0 AndAlso SelectedColHeaderA AndAlso
                   (FocusingA <> FocusingMethods.ByRow AndAlso FocusingA <> FocusingMethods.ByRowAlone) Then
                        If iTemp4 = -1 AndAlso iTemp6 > -1 Then
                            iTemp4 = CKG.DicGrid.FixedCols
                        ElseIf iTemp4 > -1 AndAlso iTemp6 = -1 Then
                            iTemp6 = CKG_Drawing.DAT_ArrayCell.GetUpperBound(1)
                        End If
                        If iTemp4 > -1 Then

                            For iTemp1 = 0 To CKG.FixedRows - 1
                                For iTemp2 = iTemp4 To iTemp6
                                    CKG_Drawing.DAT_ArrayCell(iTemp1, iTemp2).BackColor = SelectedColHeaderColorA
                                Next
                            Next
                        End If
                    End If
                    ' Row header tint, skipped in column modes, works the same way on rows: a
                    ' missing end is completed to array row FixedRows or the last array row, and
                    ' every fixed column is tinted.
                    If .FixedCols > 0 AndAlso SelectedRowHeaderA AndAlso
                   (FocusingA <> FocusingMethods.ByCol AndAlso FocusingA <> FocusingMethods.ByColAlone) Then
                        If iTemp3 = -1 AndAlso iTemp5 > -1 Then
                            iTemp3 = CKG.DicGrid.FixedRows
                        ElseIf iTemp3 > -1 AndAlso iTemp5 = -1 Then
                            iTemp5 = CKG_Drawing.DAT_ArrayCell.GetUpperBound(0)
                        End If
                        If iTemp3 > -1 Then
                            For iTemp1 = iTemp3 To iTemp5
                                For iTemp2 = 0 To CKG.FixedCols - 1
                                    CKG_Drawing.DAT_ArrayCell(iTemp1, iTemp2).BackColor = SelectedRowHeaderColorA
                                Next
                            Next
                        End If
                    End If

                End With
            End If
        End Sub

        ''' <summary>
        ''' Maps a range in grid indices to DAT_ArrayCell positions and picks which frame sides to
        ''' draw. A corner past the top or left is clamped to the first body position with that side
        ''' hidden; past the bottom or right, to the last array position. When both corners are past
        ''' the same edge, nothing is on screen and all positions become -1.
        ''' </summary>
        Private Sub CalcFocusArea(IndexForPosC As CellArea, ByRef CellPosC As CellArea, ByRef MainRowPosC As Integer, ByRef MainColPosC As Integer, ByRef FrameShowC As FrameShow)
            ' No range: every position is -1 and no side is drawn.
            If IndexForPosC.Row1 = -1 Then
                CellPosC.Row1 = -1
                CellPosC.Col1 = -1
                CellPosC.Row2 = -1
                CellPosC.Col2 = -1
                MainRowPosC = -1
                MainColPosC = -1
                FrameShowC.FBottom = False
                FrameShowC.FLeft = False
                FrameShowC.FRight = False
                FrameShowC.FTop = False
                Exit Sub
            Else
                FrameShowC.FBottom = True
                FrameShowC.FLeft = True
                FrameShowC.FRight = True
                FrameShowC.FTop = True
            End If

            Dim PositionInfoA As PositionInfo
            ' This is the focus main cell even when CalcFocusArea is called for the cut/copy
            ' range. With no focus (-1) while the cut/copy frame is drawn there is none to place.
            If MainRowIndexA = -1 Then
                MainRowPosC = -1
                MainColPosC = -1
            Else
                PositionInfoA = CKG.KsFunction.PosFromIndex(MainRowIndexA, MainColIndexA)
                MainRowPosC = PositionInfoA.RowPos
                MainColPosC = PositionInfoA.ColPos
            End If

            Dim FocusTopLeftPosA As PositionInfo
            Dim FocusBottomRightPosA As PositionInfo
            ' PosFromIndex supplies each corner's array position together with whether it lies off
            ' screen on each axis.
            FocusTopLeftPosA = CKG.KsFunction.PosFromIndex(IndexForPosC.Row1, IndexForPosC.Col1)
            FocusBottomRightPosA = CKG.KsFunction.PosFromIndex(IndexForPosC.Row2, IndexForPosC.Col2)
            CellPosC.Row1 = FocusTopLeftPosA.RowPos
            CellPosC.Col1 = FocusTopLeftPosA.ColPos

            Select Case FocusTopLeftPosA.OutOfRow
                Case OutOfRangePos.TopOver
                    CellPosC.Row1 = CKG.DicGrid.FixedRows
                    FrameShowC.FTop = False
                Case OutOfRangePos.BottomOver
                    CellPosC.Row1 = CKG_Drawing.DAT_ArrayCell.GetUpperBound(0)
                    FrameShowC.FBottom = False
            End Select

            Select Case FocusTopLeftPosA.OutOfCol
                Case OutOfRangePos.LeftOver
                    CellPosC.Col1 = CKG.DicGrid.FixedCols
                    FrameShowC.FLeft = False
                Case OutOfRangePos.RightOver
                    CellPosC.Col1 = CKG_Drawing.DAT_ArrayCell.GetUpperBound(1)
                    FrameShowC.FRight = False
            End Select

            CellPosC.Row2 = FocusBottomRightPosA.RowPos
            CellPosC.Col2 = FocusBottomRightPosA.ColPos

            ' For the far corner, being past the same edge as the top-left corner means the whole
            ' range is off screen on that side; otherwise the corner is clamped and that frame
            ' side dropped.
            Select Case FocusBottomRightPosA.OutOfRow
                Case OutOfRangePos.TopOver
                    If FocusTopLeftPosA.OutOfRow = OutOfRangePos.TopOver Then
                        CellPosC.Row1 = -1
                        CellPosC.Col1 = -1
                        CellPosC.Row2 = -1
                        CellPosC.Col2 = -1
                    Else
                        CellPosC.Row2 = CKG.DicGrid.FixedRows
                        FrameShowC.FTop = False
                    End If

                Case OutOfRangePos.BottomOver
                    If FocusTopLeftPosA.OutOfRow = OutOfRangePos.BottomOver Then
                        CellPosC.Row1 = -1
                        CellPosC.Col1 = -1
                        CellPosC.Row2 = -1
                        CellPosC.Col2 = -1
                    Else
                        CellPosC.Row2 = CKG_Drawing.DAT_ArrayCell.GetUpperBound(0)
                        FrameShowC.FBottom = False
                    End If

            End Select

            Select Case FocusBottomRightPosA.OutOfCol
                Case OutOfRangePos.LeftOver
                    If FocusTopLeftPosA.OutOfCol = OutOfRangePos.LeftOver Then
                        CellPosC.Row1 = -1
                        CellPosC.Col1 = -1
                        CellPosC.Row2 = -1
                        CellPosC.Col2 = -1
                    Else
                        CellPosC.Col2 = CKG.DicGrid.FixedCols
                        FrameShowC.FLeft = False
                    End If

                Case OutOfRangePos.RightOver
                    If FocusTopLeftPosA.OutOfCol = OutOfRangePos.RightOver Then
                        CellPosC.Row1 = -1
                        CellPosC.Col1 = -1
                        CellPosC.Row2 = -1
                        CellPosC.Col2 = -1
                    Else
                        CellPosC.Col2 = CKG_Drawing.DAT_ArrayCell.GetUpperBound(1)
                        FrameShowC.FRight = False
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Loads the editor for the focused cell and redraws so DrawEditer can place and show it.
        ''' When IsKillKeyPress is set, it clears the flag and does nothing else.
        ''' </summary>
        Public Sub ShowEditer()

            If IsKillKeyPress Then
                IsKillKeyPress = False
                Exit Sub
            End If
            SetValueEditer()

            CKG_Drawing.Draw()
        End Sub
#End Region
#Region "Friend Functions"

        ''' <summary>
        ''' Loads, but does not show, the editor for the main focus cell. With no focus or a
        ''' non-editable cell any open editor is closed instead, and nothing is loaded while a cut
        ''' or copy is pending. The control is chosen by cell type and given the cell's value plus,
        ''' per the Reflection switches, its colors and font.
        ''' </summary>
        Private Sub SetValueEditer()

            ' Row and Col are the merge-mapped main cell, so a merged block is always edited
            ' through its origin.
            If Me.Row < 0 OrElse Me.Col < 0 Then
                HideEditer(True)
                Exit Sub
            End If
            If CKG.DicEditable.GetValue(Me.Row, Me.Col, CellKind.Cell) = False Then
                HideEditer(True)
                Exit Sub
            End If
            If CutCopyData.IsCutCopy = CutCopyRect.CutCopy.none Then
                CellTypeNow = CType(CKG.DicCellType.GetValue(Me.Row, Me.Col, CellKind.Cell), CellTypes)
                Select Case CellTypeNow
                    Case CellTypes.TextBox
                        If ReflectionBackColorA Then
                            CKG.TextBoxEditer.BackColor = CKG.DicBackColor.GetValue(Me.Row, Me.Col, CellKind.Cell)
                        End If
                        If ReflectionForeColorA Then
                            CKG.TextBoxEditer.ForeColor = CKG.DicForeColor.GetValue(Me.Row, Me.Col, CellKind.Cell)
                        End If
                        If ReflectionFontA Then
                            CKG.TextBoxEditer.Font = CKG.DicFont.GetValue(Me.Row, Me.Col, CellKind.Cell)
                        End If
                        ' The cell's StringAlignment indexes this array: Near (0) maps to Left,
                        ' Center (1) to Center and Far (2) to Right.
                        CKG.TextBoxEditer.TextAlign = {HorizontalAlignment.Left, HorizontalAlignment.Center, HorizontalAlignment.Right}(CKG.DicStringFormat.GetValue(Me.Row, Me.Col, CellKind.Cell).Alignment)

                        ' Multi-line cells get a vertical scroll bar; the same flag decides in
                        ' KeyPress whether Enter commits the editor.
                        If CKG.DicMultiLine.GetValue(Me.Row, Me.Col, CellKind.Cell) Then
                            CKG.TextBoxEditer.ScrollBars = ScrollBars.Vertical
                        Else
                            CKG.TextBoxEditer.ScrollBars = ScrollBars.None
                        End If
                        CKG.TextBoxEditer.Text = CKG.DicValue.GetValue(Me.Row, Me.Col)
                    Case CellTypes.CheckBox
                        ' Check box values are strings: "0" means unchecked, an empty value
                        ' indeterminate and anything else checked; HideEditer writes them back as
                        ' "0", "" and "-1".
                        Select Case CKG.DicValue.GetValue(Me.Row, Me.Col)
                            Case "0"
                                CKG.CheckBoxEditer.CheckState = CheckState.Unchecked
                            Case ""
                                CKG.CheckBoxEditer.CheckState = CheckState.Indeterminate
                            Case Else
                                CKG.CheckBoxEditer.CheckState = CheckState.Checked
                        End Select
                        CKG.CheckBoxEditer.Text = Nothing
                        CKG.CheckBoxEditer.FlatStyle = FlatStyle.Standard
                    ' Both drop-down types share the combo box and differ only in DropDownStyle:
                    ' DropDown allows free text, DropDownList only the listed items.
                    Case CellTypes.DropDown, CellTypes.DropDownList
                        If CellTypeNow = CellTypes.DropDown Then
                            CKG.ComboBoxEditer.DropDownStyle = ComboBoxStyle.DropDown
                        Else
                            CKG.ComboBoxEditer.DropDownStyle = ComboBoxStyle.DropDownList
                        End If
                        If ReflectionBackColorA Then
                            CKG.ComboBoxEditer.BackColor = CKG.DicBackColor.GetValue(Me.Row, Me.Col, CellKind.Cell)
                        End If
                        ' A label behind the combo box, sized to the whole value area, takes the
                        ' same back color so the cell looks filled around the shorter combo box.
                        CKG.LabelComboBack.BackColor = CKG.ComboBoxEditer.BackColor
                        CKG.LabelComboBack.SendToBack()
                        If ReflectionForeColorA Then
                            CKG.ComboBoxEditer.ForeColor = CKG.DicForeColor.GetValue(Me.Row, Me.Col, CellKind.Cell)
                        End If
                        If ReflectionFontA Then
                            CKG.ComboBoxEditer.Font = CKG.DicFont.GetValue(Me.Row, Me.Col, CellKind.Cell)
                        End If
                        ' The item list is rebuilt for each cell; any error while adding the
                        ' cell's items is ignored and the combo box is left empty.
                        CKG.ComboBoxEditer.Items.Clear()
                        Try
                            CKG.ComboBoxEditer.Items.AddRange(CKG.DicComboItem.GetValue(Me.Row, Me.Col, CellKind.Cell))
                        Catch ex As Exception
                        End Try
                        CKG.ComboBoxEditer.Text = CKG.DicValue.GetValue(Me.Row, Me.Col)
                        CKG.ComboBoxEditer.FlatStyle = FlatStyle.Standard
                End Select
                ' Only after a successful load may DrawEditer show the editor.
                IsShowEditerFlgA = True
            End If

        End Sub

        ''' <summary>
        ''' Shows the loaded editor for the current type. ShowEditerTypesA is recorded even when the
        ''' editor ends up hidden because its cell is off screen or too small.
        ''' </summary>
        Private Sub DrawEditer()

            If IsShowEditerFlgA = False Then Exit Sub
            Select Case CellTypeNow
                Case CellTypes.TextBox
                    ShowEditerTextBox()
                Case CellTypes.CheckBox
                    ShowEditerCheckBox()
                Case CellTypes.DropDownList, CellTypes.DropDown
                    ShowEditerComboBox()
            End Select
            ShowEditerTypesA = CellTypeNow

        End Sub

        ''' <summary>
        ''' Places the combo box over the main cell's value area, which must be at least as tall and
        ''' as wide as the combo box's height; otherwise both controls are hidden. It is 17 pixels
        ''' wider than the area and vertically centred: area height 30 and combo height 21 give
        ''' CInt(4.5) = 4 under banker's rounding.
        ''' </summary>
        Private Sub ShowEditerComboBox()
            If MainRowPosA < 0 OrElse MainColPosA < 0 Then
                CKG.LabelComboBack.Hide()
                CKG.ComboBoxEditer.Hide()
                Exit Sub
            End If
            Dim VARect As Rectangle = CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect

            If Not (VARect.Height < CKG.ComboBoxEditer.Height OrElse VARect.Width < CKG.ComboBoxEditer.Height) Then
                CKG.LabelComboBack.SetBounds(VARect.Left, VARect.Top, VARect.Width, VARect.Height)

                If VARect.Right + 15 + 2 > CKG_Drawing.DAT_GridFlameStyle.AreaRect2.Right Then
                    '右端が画面より大きく外れる場合、スクロールバーを含めて、画面の右端に収まらないなら幅を縮める。
                    VARect.Width -= VARect.Right + 15 + 2 - CKG_Drawing.DAT_GridFlameStyle.AreaRect2.Right
                End If

                ' EditersRow and EditersCol record which cell the editor belongs to, for
                ' ExitEditable. EnterEditable is raised before anything is shown; a cancel resets
                ' them to -1 and closes the editor.
                Dim EnterEditableA As New EnterEditableEventArgs(CKG)
                EnterEditableA.CellTypeA = CellTypeNow
                EnterEditableA.RowA = Me.Row
                EnterEditableA.ColA = Me.Col
                EnterEditableA.CancelA = False
                EditersRow = EnterEditableA.Row
                EditersCol = EnterEditableA.Col

                CKG.OnEnterEditable(Me, EnterEditableA)

                If EnterEditableA.CancelA Then
                    EditersRow = -1
                    EditersCol = -1
                    HideEditer(True)
                    Exit Sub
                End If

                CKG.ComboBoxEditer.SetBounds(VARect.Left, VARect.Top + CInt((VARect.Height - CKG.ComboBoxEditer.Height) / 2), VARect.Width + 15 + 2, CKG.ComboBoxEditer.Height)

                ' Only the combo box stays enabled among the editors, and focus errors are
                ' ignored.
                CKG.LabelComboBack.SendToBack()
                CKG.LabelComboBack.Show()
                CKG.TextBoxEditer.Enabled = False
                CKG.CheckBoxEditer.Enabled = False
                CKG.ComboBoxEditer.Enabled = True
                CKG.ComboBoxEditer.Show()

                Try
                    CKG.ComboBoxEditer.Focus()
                Catch ex As Exception
                End Try
            Else
                CKG.LabelComboBack.Hide()
                CKG.ComboBoxEditer.Hide()
            End If
        End Sub
        ''' <summary>
        ''' Same sequence for the text box: value area trimmed to the body's right edge,
        ''' EnterEditable with cancel, then bounds, alignment from the cell's StringAlignment,
        ''' enable, show and focus. Unlike the combo box there is no minimum size.
        ''' </summary>
        Private Sub ShowEditerTextBox()
            If MainRowPosA < 0 OrElse MainColPosA < 0 Then
                CKG.TextBoxEditer.Hide()
                Exit Sub
            End If
            Dim VARect As Rectangle = CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect
            If VARect.Right > CKG_Drawing.DAT_GridFlameStyle.AreaRect2.Right Then
                VARect.Width -= VARect.Right - CKG_Drawing.DAT_GridFlameStyle.AreaRect2.Right
            End If

            Dim EnterEditableA As New EnterEditableEventArgs(CKG)
            EnterEditableA.CellTypeA = CellTypeNow
            EnterEditableA.RowA = Me.Row
            EnterEditableA.ColA = Me.Col
            EnterEditableA.CancelA = False
            EditersRow = EnterEditableA.Row
            EditersCol = EnterEditableA.Col

            CKG.OnEnterEditable(Me, EnterEditableA)

            If EnterEditableA.CancelA Then
                EditersRow = -1
                EditersCol = -1
                HideEditer(True)
                Exit Sub
            End If

            CKG.TextBoxEditer.SetBounds(VARect.Left, VARect.Top, VARect.Width, VARect.Height)

            Select Case CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).StringAlignment
                Case StringAlignment.Center
                    CKG.TextBoxEditer.TextAlign = HorizontalAlignment.Center
                Case StringAlignment.Far
                    CKG.TextBoxEditer.TextAlign = HorizontalAlignment.Right
                Case StringAlignment.Near
                    CKG.TextBoxEditer.TextAlign = HorizontalAlignment.Left
            End Select
            CKG.TextBoxEditer.Enabled = True
            CKG.CheckBoxEditer.Enabled = False
            CKG.ComboBoxEditer.Enabled = False
            CKG.TextBoxEditer.Show()
            Try
                CKG.TextBoxEditer.Focus()
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' The check box is a fixed 13-pixel square centred in the value area. It is shown only
        ''' when the area's smaller side exceeds 13 and the box's right edge lies inside the body;
        ''' otherwise EnterEditable is not raised. A 40 x 20 area at (100, 50) gives X = 100 +
        ''' CInt(13.5) = 114 and Y = 50 + CInt(3.5) = 54.
        ''' </summary>
        Private Sub ShowEditerCheckBox()
            If MainRowPosA < 0 OrElse MainColPosA < 0 Then
                CKG.CheckBoxEditer.Hide()
                Exit Sub
            End If
            Dim EditerSize As Integer
            If CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect.Width > CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect.Height Then
                EditerSize = CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect.Height
            Else
                EditerSize = CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect.Width
            End If

            Dim EditerArea As Rectangle
            If EditerSize > 13 Then
                EditerArea.X = CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect.Left + CInt(((CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect.Width) - 13) / 2)
                EditerArea.Y = CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect.Top + CInt(((CKG_Drawing.DAT_ArrayCell(MainRowPosA, MainColPosA).ValueAreaRect.Height) - 13) / 2)
                EditerArea.Width = 13
                EditerArea.Height = 13

                If EditerArea.Right <= CKG_Drawing.DAT_GridFlameStyle.AreaRect2.Right Then

                    Dim EnterEditableA As New EnterEditableEventArgs(CKG)
                    EnterEditableA.CellTypeA = CellTypeNow
                    EnterEditableA.RowA = Me.Row
                    EnterEditableA.ColA = Me.Col
                    EnterEditableA.CancelA = False
                    EditersRow = EnterEditableA.Row
                    EditersCol = EnterEditableA.Col

                    CKG.OnEnterEditable(Me, EnterEditableA)

                    If EnterEditableA.CancelA Then
                        EditersRow = -1
                        EditersCol = -1
                        HideEditer(True)
                        Exit Sub
                    End If

                    CKG.CheckBoxEditer.SetBounds(EditerArea.X, EditerArea.Y, EditerArea.Width, EditerArea.Height)
                    CKG.TextBoxEditer.Enabled = False
                    CKG.CheckBoxEditer.Enabled = True
                    CKG.ComboBoxEditer.Enabled = False
                    CKG.CheckBoxEditer.Show()
                    Try
                        CKG.CheckBoxEditer.Focus()
                    Catch ex As Exception
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Closes the open editor. The show flag is cleared first, and with no editor visible it
        ''' stops there. Otherwise ExitEditable reports old and new values, its handler may change
        ''' Update and the new value, the value is written if Update stays set, the control is
        ''' hidden, then ExitedEditable is raised and the grid redrawn.
        ''' </summary>
        Public Sub HideEditer(ByVal update As Boolean)

            IsShowEditerFlgA = False

            If Editable = False Then Exit Sub

            ' The update argument is only the default; the handler's UpdateA decides whether the
            ' value is written back.
            Dim ExitEditableA As New ExitEditableEventArgs(CKG)
            ExitEditableA.CellTypeA = CellTypeNow
            ExitEditableA.RowA = EditersRow
            ExitEditableA.ColA = EditersCol
            ExitEditableA.Update = update
            ' The old value is read from the current main cell, while RowA and ColA report the
            ' cell the editor was opened for.
            ExitEditableA.OldValueA = CKG.ValuesA.ValueString(Me.Row, Me.Col)

            Select Case CellTypeNow
                Case CellTypes.TextBox
                    ExitEditableA.NewValueA = CKG.TextBoxEditer.Text
                Case CellTypes.DropDown, CellTypes.DropDownList
                    ExitEditableA.NewValueA = CKG.ComboBoxEditer.Text
                Case CellTypes.CheckBox
                    Select Case CKG.CheckBoxEditer.CheckState
                        Case CheckState.Checked
                            ExitEditableA.NewValueA = "-1"
                        Case CheckState.Unchecked
                            ExitEditableA.NewValueA = "0"
                        Case CheckState.Indeterminate
                            ExitEditableA.NewValueA = ""
                    End Select
            End Select

            ' A handler may rewrite NewValueA, and the rewritten value is the one stored.
            CKG.OnExitEditable(Me, ExitEditableA)

            ShowEditerTypesA = CellTypes.None
            Select Case CellTypeNow
                Case CellTypes.TextBox
                    HideEditerTextBox(ExitEditableA.UpdateA, ExitEditableA.NewValueA)
                Case CellTypes.CheckBox
                    HideEditerCheckBox(ExitEditableA.UpdateA, ExitEditableA.NewValueA)
                Case CellTypes.DropDown, CellTypes.DropDownList
                    HideEditerComboBox(ExitEditableA.UpdateA, ExitEditableA.NewValueA)
            End Select
            ' Windows moves the focus off a hidden editor, Mono leaves it there: the grid's key
            ' receiver takes it back, so the next keys reach the grid.
            If CKG.ContainsFocus Then CKG.TextBoxKeyPreview.Focus()

            ' Pending messages are processed before the editor's cell is cleared and
            ' ExitedEditable is raised.
            Application.DoEvents()

            EditersRow = -1
            EditersCol = -1

            CKG.OnExitedEditable(Me, ExitEditableA)

            CKG_Drawing.Draw()
        End Sub

        Private Sub HideEditerComboBox(ByVal update As Boolean, ByVal newValue As String)
            If update Then
                CKG.ValuesA.ValueString(Me.Row, Me.Col) = newValue
            End If
            CKG.LabelComboBack.Hide()
            CKG.ComboBoxEditer.Hide()
        End Sub
        Private Sub HideEditerTextBox(ByVal update As Boolean, ByVal newValue As String)
            If update Then
                CKG.ValuesA.ValueString(Me.Row, Me.Col) = newValue
            End If
            CKG.TextBoxEditer.Hide()
        End Sub

        Private Sub HideEditerCheckBox(ByVal update As Boolean, ByVal newValue As String)
            If update Then
                CKG.ValuesA.ValueString(Me.Row, Me.Col) = newValue
            End If
            CKG.CheckBoxEditer.Hide()
        End Sub


#End Region

#Region "Clipboard"
        'クリップボード
        Public Sub Cut(ByVal row1 As Integer, ByVal col1 As Integer)
            ' Single-cell overloads pass the cell as both corners.
            CutCopy(row1, col1, row1, col1, CutCopyRect.CutCopy.Cut)
        End Sub

        Public Sub Cut(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            CutCopy(row1, col1, row2, col2, CutCopyRect.CutCopy.Cut)
        End Sub

        Public Sub Copy(ByVal row1 As Integer, ByVal col1 As Integer)
            CutCopy(row1, col1, row1, col1, CutCopyRect.CutCopy.Copy)
        End Sub

        Public Sub Copy(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            CutCopy(row1, col1, row2, col2, CutCopyRect.CutCopy.Copy)
        End Sub

        ''' <summary>
        ''' Validates the range, raises Cut or Copy, takes the far corner through GetMergeEndCell,
        ''' records the range in CutCopyData, writes it to the clipboard and starts the blinking
        ''' frame. Nothing is removed here; for a cut the source is cleared by the next Paste.
        ''' </summary>
        Private Sub CutCopy(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal CutCopyA As CutCopyRect.CutCopy)

            ' An invalid range throws before any event or clipboard change.
            If CKG.ValuesA.IsInvalidAccess(row1, col1, row2, col2) Then
                Throw New InvalidAccessException(CKG.ValuesA.IsInvalidAccessErrMessage)
            End If
            Dim Row2A, Col2A As Integer
            Dim CKGArgsA As New CellsEventArgs(row1, col1, row2, col2)

            'この行で表示領域(左上、右下)の行が入りメモリの場合の処理
            Select Case CutCopyA
                Case CutCopyRect.CutCopy.Cut
                    CKG.OnClipboard_Cut(Me, CKGArgsA)
                Case CutCopyRect.CutCopy.Copy
                    CKG.OnClipboard_Copy(Me, CKGArgsA)
            End Select

            ' Row2A and Col2A come from GetMergeEndCell for the far corner, and the recorded and
            ' copied range uses them instead of row2 and col2.
            CKG.Functions.GetMergeEndCell(row2, col2, Row2A, Col2A)

            CutCopyData.IsCutCopy = CutCopyA
            CutCopyData.Row1 = row1
            CutCopyData.Row2 = Row2A
            CutCopyData.Col1 = col1
            CutCopyData.Col2 = Col2A

            CKG.ClipboardA.ToClipboard(row1, col1, Row2A, Col2A)


            StartCutCopy()
        End Sub
        Friend Sub CutCopy(ByVal CutCopyCellAreaA As CellArea, ByVal CutCopyA As CutCopyRect.CutCopy)
            CutCopy(CutCopyCellAreaA.Row1, CutCopyCellAreaA.Col1, CutCopyCellAreaA.Row2, CutCopyCellAreaA.Col2, CutCopyA)
        End Sub

        Public Sub Paste(ByVal row1 As Integer, ByVal col1 As Integer)
            Paste(row1, col1, row1, col1)
        End Sub

        ''' <summary>
        ''' Pastes the clipboard into the range. It does nothing while an editor is open and throws
        ''' InvalidAccessException for an invalid range. If the clipboard no longer holds this
        ''' grid's data, the pending marquee is ended first. After a cut, the recorded source is
        ''' cleared once the data has been placed; then the grid redraws and Paste is raised.
        ''' </summary>
        Public Sub Paste(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            If Editable Then
                Exit Sub
            End If

            If CKG.ValuesA.IsInvalidAccess(row1, col1, row2, col2) Then
                Throw New InvalidAccessException(CKG.ValuesA.IsInvalidAccessErrMessage)
            End If

            If CKG.ClipboardA.IsMyClipboard = False Then
                ExitCutCopy(True)
            End If

            ' A single target cell and a range call FromClipBoard with different flags.
            If row1 = row2 AndAlso col1 = col2 Then
                CKG.ClipboardA.FromClipBoard(row1, col1, row2, col2, True, True, False)
            Else
                CKG.ClipboardA.FromClipBoard(row1, col1, row2, col2, True, False, False)
            End If

            ' A cut source is cleared only here, after the paste, so a cut that is never pasted
            ' leaves its cells intact.
            If CutCopyData.IsCutCopy = CutCopyRect.CutCopy.Cut Then
                CKG.ClipboardA.DeleteForCut(CutCopyData.Row1, CutCopyData.Col1, CutCopyData.Row2, CutCopyData.Col2, False)
            End If

            CKG_Drawing.Draw()
            Dim CKGArgsA As New CellsEventArgs(row1, col1, row2, col2)

            CKG.OnClipboard_Paste(Me, CKGArgsA)

        End Sub
        Friend Sub Paste(ByVal CutCopyCellAreaA As CellArea)
            Paste(CutCopyCellAreaA.Row1, CutCopyCellAreaA.Col1, CutCopyCellAreaA.Row2, CutCopyCellAreaA.Col2)
        End Sub

        ''' <summary>
        ''' Turns the frame on and starts the timer; each tick of TimerBlinking then flips it.
        ''' </summary>
        Private Sub StartCutCopy()
            IsDrawCutCopyRectA = True

            CKG_Drawing.Draw()

            CKG.TimerBlinking.Enabled = True
        End Sub

        ''' <summary>
        ''' Stops blinking, hides the frame or redraws anyway when forceDraw is set, clears the
        ''' clipboard only while it still holds this grid's data, raises ClipboardExit and resets
        ''' CutCopyData. In the first branch the event sees the recorded range; in the second the
        ''' reset comes first, so it sees -1.
        ''' </summary>
        Public Sub ExitCutCopy(ByVal forceDraw As Boolean)

            CKG.TimerBlinking.Enabled = False

            If True = IsDrawCutCopyRectA OrElse forceDraw Then

                IsDrawCutCopyRectA = False

                CKG_Drawing.Draw()

            End If

            Dim CKGArgsA As CellsEventArgs
            If CKG.ClipboardA.IsMyClipboard = True Then

                CKG.ClipboardA.Clear()

                CKGArgsA = New CellsEventArgs(CutCopyData.Row1, CutCopyData.Col1, CutCopyData.Row2, CutCopyData.Col2)
                CKG.OnClipboard_Exit(Me, CKGArgsA)

                CutCopyData.IsCutCopy = CutCopyRect.CutCopy.none

            Else
                CutCopyData.IsCutCopy = CutCopyRect.CutCopy.none
                CKGArgsA = New CellsEventArgs(CutCopyData.Row1, CutCopyData.Col1, CutCopyData.Row2, CutCopyData.Col2)
                CKG.OnClipboard_Exit(Me, CKGArgsA)
            End If

        End Sub
#End Region
#Region "KeyDownProcess"
        ''' <summary>
        ''' Shift+arrow grows or shrinks the selection one line at a time. The first key on an axis
        ''' fixes which edge moves; the same key keeps moving that edge outward and the opposite key
        ''' moves it back. Single-cell and no-focus modes ignore Shift+arrows, and any SetFocus
        ''' error ends the step quietly.
        ''' </summary>
        Private Sub AdjustSelect(ByVal KeyCode As Keys)

            Dim IsMergedA As MergeInfo 'Merge関連
            Select Case FocusingA
                Case FocusingMethods.None, FocusingMethods.ByAlone, FocusingMethods.ByRowAlone, FocusingMethods.ByColAlone
                    Exit Sub
            End Select

            Select Case KeyCode
                Case Keys.Up
                    ' Top edge active or first key: Row1 moves to the next visible row above.
                    ' nextA False means focusability is not checked here; SetFocus checks the
                    ' whole range.
                    Select Case AdjustSelectDirNS
                        Case Direction.none, Direction.N
                            Dim NewRow1 As Integer
                            NewRow1 = UpCell(Me.Row1, Me.Col1, IsMergedA, False)
                            If NewRow1 = -1 Then
                                Exit Sub
                            Else
                                AdjustSelectDirNS = Direction.N
                                Try
                                    SetFocus(NewRow1, Me.Col1, Me.Row2, Me.Col2, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If

                        Case Direction.S
                            ' Up while the bottom edge is active shrinks from the bottom; a range
                            ' one row tall switches the direction to N and grows upward instead.
                            If Me.Row1 = Me.Row2 Then
                                Dim NewRow1 As Integer
                                NewRow1 = UpCell(Me.Row1, Me.Col1, IsMergedA, False)
                                If NewRow1 <> -1 Then
                                    AdjustSelectDirNS = Direction.N
                                    Try
                                        SetFocus(NewRow1, Me.Col1, Me.Row2, Me.Col2, True)
                                    Catch ex As Exception
                                        Exit Sub
                                    End Try
                                End If
                            Else
                                ' Row2 walks up to the origin row of any merged block on the
                                ' bottom row within the selected columns, and past hidden rows,
                                ' then steps one row above. Rows 3..8, row 8 in a block starting
                                ' at row 7, row 6 visible: NewRow becomes 7, then 6, giving rows
                                ' 3..6.
                                Dim NewRow As Integer
                                Dim flgA As Boolean
                                NewRow = Me.Row2
                                Do
                                    If NewRow < CKG.DicGrid.FixedRows Then
                                        Exit Sub
                                    End If
                                    flgA = False
                                    For Col As Integer = Me.Col1 To Me.Col2
                                        IsMergedA = CKG.DicMerge.GetValue(NewRow, Col)
                                        If IsMergedA.MergeRow > 0 AndAlso IsMergedA.MergeRow <> NewRow Then
                                            NewRow = IsMergedA.MergeRow
                                            flgA = True
                                            Exit For
                                        End If
                                    Next
                                    If flgA Then
                                        Continue Do
                                    Else
                                        If CKG.DicVisible.GetValue(NewRow - 1, -1, CellKind.Row) Then
                                            Exit Do
                                        Else
                                            NewRow -= 1
                                            Continue Do
                                        End If
                                    End If
                                Loop

                                NewRow -= 1
                                If NewRow >= CKG.DicGrid.FixedRows Then
                                    Try
                                        SetFocus(Me.Row1, Me.Col1, NewRow, Me.Col2, True)
                                    Catch ex As Exception
                                        Exit Sub
                                    End Try
                                End If
                            End If
                        Case Else
                            Exit Sub
                    End Select
                Case Keys.Down
                    Select Case AdjustSelectDirNS
                        ' Bottom edge active or first key: Row2 moves to the next visible row
                        ' below, starting beyond the end of a merged block at the corner.
                        Case Direction.none, Direction.S
                            Dim NewRow2 As Integer
                            NewRow2 = DownCell(Me.Row2, Me.Col2, IsMergedA, False)

                            If NewRow2 <> -1 Then
                                AdjustSelectDirNS = Direction.S
                                Try
                                    SetFocus(Me.Row1, Me.Col1, NewRow2, Me.Col2, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If

                        Case Direction.N
                            If Me.Row1 = Me.Row2 Then
                                Dim NewRow2 As Integer
                                NewRow2 = DownCell(Me.Row2, Me.Col2, IsMergedA, False)

                                If NewRow2 <> -1 Then
                                    AdjustSelectDirNS = Direction.S
                                    Try
                                        SetFocus(Me.Row1, Me.Col1, NewRow2, Me.Col2, True)
                                    Catch ex As Exception
                                        Exit Sub
                                    End Try
                                End If
                            Else
                                ' Down while the top edge is active shrinks from the top: Row1
                                ' first steps past every merged block touching it within the
                                ' selected columns, then moves to the next visible row below.
                                ' Leaving the grid while stepping ends the key without change.
                                Dim NewRow As Integer
                                NewRow = Me.Row1
                                Dim flgA As Boolean
                                Do
                                    flgA = False
                                    For Col As Integer = Me.Col1 To Me.Col2
                                        IsMergedA = CKG.DicMerge.GetValue(NewRow, Col)
                                        If IsMergedA.MergeDown > 0 OrElse (IsMergedA.MergeRow > 0 AndAlso IsMergedA.MergeRow + IsMergedA.MergeOrgDown > NewRow) Then
                                            flgA = True
                                            Exit For
                                        End If
                                    Next
                                    If flgA = False Then
                                        Exit Do
                                    End If
                                    If IsMergedA.MergeDown > 0 Then
                                        NewRow += IsMergedA.MergeDown
                                    ElseIf IsMergedA.MergeRow > 0 Then
                                        NewRow = IsMergedA.MergeRow + IsMergedA.MergeOrgDown
                                    Else
                                        NewRow += 1
                                    End If
                                    If NewRow > CKG.DicGrid.Rows - 1 Then
                                        Exit Sub
                                    End If
                                Loop
                                Do
                                    NewRow += 1
                                    If NewRow <= CKG.DicGrid.Rows - 1 Then
                                        If CKG.DicVisible.GetValue(NewRow, -1, CellKind.Row) = False Then
                                            Continue Do
                                        End If
                                        Try
                                            SetFocus(NewRow, Me.Col1, Me.Row2, Me.Col2, True)
                                        Catch ex As Exception
                                            Exit Sub
                                        End Try
                                    End If
                                    Exit Do
                                Loop
                            End If
                        Case Else
                            Exit Sub
                    End Select
                ' Left and Right mirror Up and Down on columns, using AdjustSelectDirEW and the
                ' column merge values.
                Case Keys.Left
                    Select Case AdjustSelectDirEW
                        Case Direction.none, Direction.W
                            Dim NewCol1 As Integer
                            NewCol1 = LeftCell(Me.Row1, Me.Col1, IsMergedA, False)
                            If NewCol1 <> -1 Then
                                AdjustSelectDirEW = Direction.W
                                Try
                                    SetFocus(Me.Row1, NewCol1, Me.Row2, Me.Col2, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If

                        Case Direction.E
                            If Me.Col1 = Me.Col2 Then
                                Dim NewCol1 As Integer
                                NewCol1 = LeftCell(Me.Row1, Me.Col1, IsMergedA, False)
                                If NewCol1 <> -1 Then
                                    AdjustSelectDirEW = Direction.W
                                    Try
                                        SetFocus(Me.Row1, NewCol1, Me.Row2, Me.Col2, True)
                                    Catch ex As Exception
                                        Exit Sub
                                    End Try
                                End If
                            Else
                                Dim NewCol As Integer
                                NewCol = Me.Col2
                                Dim flgA As Boolean
                                Do
                                    If NewCol < CKG.DicGrid.FixedCols Then
                                        Exit Sub
                                    End If
                                    flgA = False
                                    For Row As Integer = Me.Row1 To Me.Row2
                                        IsMergedA = CKG.DicMerge.GetValue(Row, NewCol)
                                        If IsMergedA.MergeCol > 0 AndAlso IsMergedA.MergeCol <> NewCol Then
                                            NewCol = IsMergedA.MergeCol
                                            flgA = True
                                            Exit For
                                        End If
                                    Next
                                    If flgA Then
                                        Continue Do
                                    Else
                                        If CKG.DicVisible.GetValue(-1, NewCol - 1, CellKind.Column) Then
                                            Exit Do
                                        Else
                                            NewCol -= 1
                                            Continue Do
                                        End If
                                    End If

                                Loop
                                NewCol -= 1
                                If NewCol >= CKG.DicGrid.FixedCols Then
                                    Try
                                        SetFocus(Me.Row1, Me.Col1, Me.Row2, NewCol, True)
                                    Catch ex As Exception
                                        Exit Sub
                                    End Try
                                End If
                            End If
                        Case Else
                            Exit Sub
                    End Select

                Case Keys.Right
                    Select Case AdjustSelectDirEW
                        Case Direction.none, Direction.E
                            Dim NewCol2 As Integer
                            NewCol2 = RightCell(Me.Row2, Me.Col2, IsMergedA, False)
                            If NewCol2 <> -1 Then
                                AdjustSelectDirEW = Direction.E
                                Try
                                    SetFocus(Me.Row1, Me.Col1, Me.Row2, NewCol2, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If

                        Case Direction.W
                            If Me.Col1 = Me.Col2 Then
                                Dim NewCol2 As Integer
                                NewCol2 = RightCell(Me.Row2, Me.Col2, IsMergedA, False)
                                If NewCol2 <> -1 Then
                                    AdjustSelectDirEW = Direction.E
                                    Try
                                        SetFocus(Me.Row1, Me.Col1, Me.Row2, NewCol2, True)
                                    Catch ex As Exception
                                        Exit Sub
                                    End Try
                                End If
                            Else
                                Dim NewCol As Integer
                                NewCol = Me.Col1
                                Dim flgA As Boolean
                                Do
                                    flgA = False
                                    For Row As Integer = Me.Row1 To Me.Row2
                                        IsMergedA = CKG.DicMerge.GetValue(Row, NewCol)
                                        If IsMergedA.MergeRight > 0 OrElse (IsMergedA.MergeCol > 0 AndAlso IsMergedA.MergeCol + IsMergedA.MergeOrgRight > NewCol) Then
                                            flgA = True
                                            Exit For
                                        End If
                                    Next
                                    If flgA = False Then
                                        Exit Do
                                    End If
                                    If IsMergedA.MergeRight > 0 Then
                                        NewCol += IsMergedA.MergeRight
                                    ElseIf IsMergedA.MergeCol > 0 Then
                                        NewCol = IsMergedA.MergeCol + IsMergedA.MergeOrgRight
                                    Else
                                        NewCol += 1
                                    End If
                                    If NewCol > CKG.DicGrid.Cols - 1 Then
                                        Exit Sub
                                    End If
                                Loop

                                Do
                                    NewCol += 1
                                    If NewCol <= CKG.DicGrid.Cols - 1 Then
                                        If CKG.DicVisible.GetValue(-1, NewCol, CellKind.Column) = False Then
                                            Continue Do
                                        End If
                                        Try
                                            SetFocus(Me.Row1, NewCol, Me.Row2, Me.Col2, True)
                                        Catch ex As Exception
                                            Exit Sub
                                        End Try
                                    End If
                                    Exit Do
                                Loop
                            End If
                        Case Else
                            Exit Sub
                    End Select
            End Select

        End Sub


        ''' <summary>
        ''' Ctrl+Shift+arrow extends from the main row or column toward the grid edge and stops
        ''' before the first line containing a hidden or non-focusable cell, keeping the current
        ''' width. Only ByRange, ByRow with Up/Down and ByCol with Left/Right react. CheckCanFocusA
        ''' is turned off because this scan has already checked the cells.
        ''' </summary>
        Private Sub SelectToEnd(ByVal KeyCode As Keys)
            Dim NewEnd As Integer
            Dim x As Integer, y As Integer
            Select Case FocusingA
                Case FocusingMethods.ByRange
                    Select Case KeyCode
                        Case Keys.Up
                            NewEnd = -1
                            Dim HitBlockedCell As Boolean = False
                            ' Main row 100, one fixed row and columns 2..4 give (100 - 1) * 3 =
                            ' 297 cells, far below the 50000 threshold, so no wait cursor is
                            ' shown.
                            If (Me.Row - CKG.DicGrid.FixedRows) * ((Col2 - Col1) + 1) > 50000 Then
                                TempCursor = CKG.Cursor
                                CKG.Cursor = Cursors.WaitCursor
                                Application.DoEvents()
                            End If
                            ' Rows are scanned upward from just above the main row; NewEnd keeps
                            ' the last row whose cells in Col1..Col2 are all visible and
                            ' focusable. If the row directly above already fails, NewEnd stays -1
                            ' and the focus is left alone.
                            For x = Me.Row - 1 To CKG.DicGrid.FixedRows Step -1
                                For y = Col1 To Col2
                                    If CKG.DicVisible.GetValue(x, y, CellKind.Cell) = False OrElse CKG.DicCanFocus.GetValue(x, y, CellKind.Cell) = False Then
                                        HitBlockedCell = True
                                        Exit For
                                    End If
                                Next
                                If HitBlockedCell Then
                                    Exit For
                                Else
                                    NewEnd = x
                                End If
                            Next
                            CKG.Cursor = TempCursor
                            Application.DoEvents()
                            If NewEnd = -1 Then
                                Exit Sub
                            Else

                                Try
                                    CheckCanFocusA = False
                                    ' The range runs from the main row to NewEnd; SetFocus accepts
                                    ' the reversed order.
                                    SetFocus(Me.Row, Col1, NewEnd, Col2)
                                Catch ex As Exception
                                    Exit Sub
                                End Try

                            End If
                        Case Keys.Down
                            NewEnd = -1
                            Dim HitBlockedCell As Boolean = False
                            If (CKG.DicGrid.Rows - Me.Row) * ((Col2 - Col1) + 1) > 50000 Then
                                TempCursor = CKG.Cursor
                                CKG.Cursor = Cursors.WaitCursor
                                Application.DoEvents()
                            End If
                            For x = Me.Row + 1 To CKG.DicGrid.Rows - 1
                                For y = Col1 To Col2
                                    If CKG.DicVisible.GetValue(x, y, CellKind.Cell) = False OrElse CKG.DicCanFocus.GetValue(x, y, CellKind.Cell) = False Then
                                        HitBlockedCell = True
                                        Exit For
                                    End If
                                Next
                                If HitBlockedCell Then
                                    Exit For
                                Else
                                    NewEnd = x
                                End If
                            Next
                            CKG.Cursor = TempCursor
                            Application.DoEvents()
                            If NewEnd = -1 Then
                                Exit Sub
                            Else

                                Try
                                    CheckCanFocusA = False
                                    SetFocus(Me.Row, Col1, NewEnd, Col2)
                                Catch ex As Exception
                                    Exit Sub
                                End Try

                            End If
                        Case Keys.Left
                            NewEnd = -1
                            Dim HitBlockedCell As Boolean = False
                            If (Me.Col - CKG.DicGrid.FixedCols) * ((Row2 - Row1) + 1) > 50000 Then
                                TempCursor = CKG.Cursor
                                CKG.Cursor = Cursors.WaitCursor
                                Application.DoEvents()
                            End If
                            ' Left and Right scan columns the same way across rows Row1..Row2 and
                            ' keep the current rows.
                            For y = Me.Col - 1 To CKG.DicGrid.FixedCols Step -1
                                For x = Row1 To Row2
                                    If CKG.DicVisible.GetValue(x, y, CellKind.Cell) = False OrElse CKG.DicCanFocus.GetValue(x, y, CellKind.Cell) = False Then
                                        HitBlockedCell = True
                                        Exit For
                                    End If
                                Next
                                If HitBlockedCell Then
                                    Exit For
                                Else
                                    NewEnd = y
                                End If
                            Next
                            CKG.Cursor = TempCursor
                            Application.DoEvents()
                            If NewEnd = -1 Then
                                Exit Sub
                            Else

                                Try
                                    CheckCanFocusA = False
                                    SetFocus(Row1, Me.Col, Row2, NewEnd)
                                Catch ex As Exception
                                    Exit Sub
                                End Try

                            End If
                        Case Keys.Right
                            NewEnd = -1
                            Dim HitBlockedCell As Boolean = False
                            If (CKG.DicGrid.Cols - Me.Col) * ((Row2 - Row1) + 1) > 50000 Then
                                TempCursor = CKG.Cursor
                                CKG.Cursor = Cursors.WaitCursor
                                Application.DoEvents()
                            End If
                            For y = Me.Col + 1 To CKG.DicGrid.Cols - 1
                                For x = Row1 To Row2
                                    If CKG.DicVisible.GetValue(x, y, CellKind.Cell) = False OrElse CKG.DicCanFocus.GetValue(x, y, CellKind.Cell) = False Then
                                        HitBlockedCell = True
                                        Exit For
                                    End If
                                Next
                                If HitBlockedCell Then
                                    Exit For
                                Else
                                    NewEnd = y
                                End If
                            Next
                            CKG.Cursor = TempCursor
                            Application.DoEvents()
                            If NewEnd = -1 Then
                                Exit Sub
                            Else

                                Try
                                    CheckCanFocusA = False
                                    SetFocus(Row1, Me.Col, Row2, NewEnd)
                                Catch ex As Exception
                                    Exit Sub
                                End Try

                            End If
                    End Select
                ' Row mode checks whole-row visibility and focusability instead of each cell, and
                ' only Up and Down react.
                Case FocusingMethods.ByRow
                    '時間もかかるし、上のFor文と連携するよりは…。
                    Select Case KeyCode
                        Case Keys.Up
                            NewEnd = -1
                            If Me.Row - CKG.DicGrid.FixedRows > 50000 Then
                                TempCursor = CKG.Cursor
                                CKG.Cursor = Cursors.WaitCursor
                                Application.DoEvents()
                            End If
                            For x = Me.Row - 1 To CKG.DicGrid.FixedRows Step -1
                                If CKG.DicVisible.GetValue(x, -1, CellKind.Row) = False OrElse CKG.DicCanFocus.GetValue(x, -1, CellKind.Row) = False Then
                                    Exit For
                                End If
                                NewEnd = x
                            Next
                            CKG.Cursor = TempCursor
                            Application.DoEvents()
                            If NewEnd = -1 Then
                                Exit Sub
                            Else
                                Try
                                    CheckCanFocusA = False
                                    SetFocus(Me.Row, Col1, NewEnd, Col2)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If

                        Case Keys.Down
                            NewEnd = -1
                            If CKG.DicGrid.Rows - Me.Row > 50000 Then
                                TempCursor = CKG.Cursor
                                CKG.Cursor = Cursors.WaitCursor
                                Application.DoEvents()
                            End If
                            For x = Me.Row + 1 To CKG.DicGrid.Rows - 1
                                If CKG.DicVisible.GetValue(x, -1, CellKind.Row) = False OrElse CKG.DicCanFocus.GetValue(x, -1, CellKind.Row) = False Then
                                    Exit For
                                End If
                                NewEnd = x
                            Next
                            CKG.Cursor = TempCursor
                            Application.DoEvents()

                            If NewEnd = -1 Then
                                Exit Sub
                            Else
                                Try
                                    CheckCanFocusA = False
                                    SetFocus(Me.Row, Col1, NewEnd, Col2)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Else
                            Exit Sub
                    End Select
                ' Column mode checks whole-column entries, and only Left and Right react.
                Case FocusingMethods.ByCol
                    Select Case KeyCode
                        Case Keys.Left
                            NewEnd = -1
                            If Me.Col - CKG.DicGrid.FixedCols > 50000 Then
                                TempCursor = CKG.Cursor
                                CKG.Cursor = Cursors.WaitCursor
                                Application.DoEvents()
                            End If
                            For x = Me.Col - 1 To CKG.DicGrid.FixedCols Step -1
                                If CKG.DicVisible.GetValue(-1, x, CellKind.Column) = False OrElse CKG.DicCanFocus.GetValue(-1, x, CellKind.Column) = False Then
                                    Exit For
                                End If
                                NewEnd = x
                            Next
                            CKG.Cursor = TempCursor
                            Application.DoEvents()

                            If NewEnd = -1 Then
                                Exit Sub
                            Else
                                Try
                                    CheckCanFocusA = False
                                    SetFocus(Row1, Me.Col, Row2, NewEnd)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If

                        Case Keys.Right
                            NewEnd = -1
                            If CKG.DicGrid.Cols - Me.Col > 50000 Then
                                TempCursor = CKG.Cursor
                                CKG.Cursor = Cursors.WaitCursor
                                Application.DoEvents()
                            End If
                            For x = Me.Col + 1 To CKG.DicGrid.Cols - 1
                                If CKG.DicVisible.GetValue(-1, x, CellKind.Column) = False OrElse CKG.DicCanFocus.GetValue(-1, x, CellKind.Column) = False Then
                                    Exit For
                                End If
                                NewEnd = x
                            Next
                            CKG.Cursor = TempCursor
                            Application.DoEvents()

                            If NewEnd = -1 Then
                                Exit Sub
                            Else

                                Try
                                    CheckCanFocusA = False
                                    SetFocus(Row1, Me.Col, Row2, NewEnd)
                                Catch ex As Exception
                                    Exit Sub
                                End Try

                            End If

                        Case Else
                            Exit Sub
                    End Select
                Case Else
                    Exit Sub
            End Select

        End Sub
        ''' <summary>
        ''' Ctrl+arrow, Home and End jump to the first or last visible, focusable cell in the
        ''' current column or row in cell modes, or to the first or last such row or column in line
        ''' modes, scrolling it into view. Keys that do not fit the mode do nothing.
        ''' </summary>
        Private Sub MoveEnd(ByVal KeyCode As Keys)

            Dim NewFocus As Integer

            Select Case FocusingA
                Case FocusingMethods.ByAlone, FocusingMethods.ByRange

                    Select Case KeyCode
                        Case Keys.Up
                            NewFocus = TopEndCell(Me.Col)
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(NewFocus, Me.Col, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Down
                            NewFocus = BottomEndCell(Me.Col)
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(NewFocus, Me.Col, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Left
                            NewFocus = LeftEndCell(Me.Row)
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(Me.Row, NewFocus, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Right
                            NewFocus = RightEndCell(Me.Row)
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(Me.Row, NewFocus, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                    End Select

                Case FocusingMethods.ByRow, FocusingMethods.ByRowAlone
                    Select Case KeyCode
                        Case Keys.Up
                            NewFocus = TopEndRow()
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(NewFocus, LeftEndVisibleCol(), NewFocus, RightEndVisibleCol(), True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Down
                            NewFocus = BottomEndRow()
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(NewFocus, LeftEndVisibleCol(), NewFocus, RightEndVisibleCol(), True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                    End Select
                Case FocusingMethods.ByCol, FocusingMethods.ByColAlone
                    Select Case KeyCode
                        Case Keys.Left
                            NewFocus = LeftEndCol()
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(TopEndVisibleRow(), NewFocus, BottomEndVisibleRow(), NewFocus, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Right
                            NewFocus = RightEndCol()
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(TopEndVisibleRow(), NewFocus, BottomEndVisibleRow(), NewFocus, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                    End Select
            End Select


        End Sub

        Private Sub MoveCell(ByVal KeyCode As Keys)

            Dim NewFocus As Integer
            Dim NewFocus2 As Integer
            Dim IsMergedA As MergeInfo


            ' Without a visible focus the arrows scroll the view by one row or column instead of
            ' moving the focus.
            If IsFocusVisible = False Then
                Select Case KeyCode
                    Case Keys.Up
                        CKG.DicGrid.TopRow -= 1
                    Case Keys.Down
                        CKG.DicGrid.TopRow += 1
                    Case Keys.Right
                        CKG.DicGrid.LeftCol += 1
                    Case Keys.Left
                        CKG.DicGrid.LeftCol -= 1
                End Select
                CKG_Drawing.Draw()
                Exit Sub
            End If

            ' In cell modes the next visible, focusable cell comes from UpCell, DownCell, LeftCell
            ' or RightCell, which also return the merge info of the current cell for the column or
            ' row choice below.
            Select Case FocusingA
                Case FocusingMethods.ByAlone, FocusingMethods.ByRange
                    Select Case KeyCode
                        Case Keys.Up
                            NewFocus = UpCell(Me.Row, Me.Col, IsMergedA, True)
                            NewFocus2 = Me.Col
                            If NewFocus <> -1 Then
                                Try
                                    ' When the current cell heads a block spanning rows and the
                                    ' previous main column lies within its columns, that column is
                                    ' reused, so moving through a wide merged cell returns to
                                    ' where the focus came from. Otherwise a block spanning
                                    ' columns uses the first visible column of its span.
                                    If IsMergedA.MergeDown > 0 AndAlso LastMainColIndexA >= NewFocus2 AndAlso LastMainColIndexA <= NewFocus2 + IsMergedA.MergeRight Then
                                        SetFocus(NewFocus, LastMainColIndexA, True)
                                    Else
                                        If IsMergedA.MergeRight > 0 Then
                                            For ColA As Integer = NewFocus2 To NewFocus2 + IsMergedA.MergeRight
                                                If CKG.DicVisible.GetValue(-1, ColA, CellKind.Column) = True Then
                                                    NewFocus2 = ColA
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        SetFocus(NewFocus, NewFocus2, True)
                                    End If

                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Down
                            NewFocus = DownCell(Me.Row, Me.Col, IsMergedA, True)
                            NewFocus2 = Me.Col
                            ' No cell below: DownCr jumps to the top of the same column; DownCrLf
                            ' moves one column right without drawing and then to the top, unless
                            ' the focus is already on the last row and column. The other settings
                            ' leave the focus where it is.
                            If NewFocus = -1 Then
                                Select Case MovingDirectionOfFocus
                                    Case MovingDirectionFocus.DownCr
                                        MoveEnd(Keys.Up)
                                        Exit Sub
                                    Case MovingDirectionFocus.DownCrLf
                                        If Me.Row = BottomEndRow() AndAlso Me.Col = RightEndCol() Then
                                            Exit Sub
                                        Else
                                            CKG_Drawing.NeverDraw = True
                                            MoveCell(Keys.Right)
                                            CKG_Drawing.NeverDraw = False
                                            MoveEnd(Keys.Up)
                                            Exit Sub
                                        End If
                                End Select
                            Else
                                Try
                                    If IsMergedA.MergeDown > 0 AndAlso LastMainColIndexA >= NewFocus2 AndAlso LastMainColIndexA <= NewFocus2 + IsMergedA.MergeRight Then
                                        SetFocus(NewFocus, LastMainColIndexA, True)
                                    Else
                                        If IsMergedA.MergeRight > 0 Then
                                            For ColA As Integer = NewFocus2 To NewFocus2 + IsMergedA.MergeRight
                                                If CKG.DicVisible.GetValue(-1, ColA, CellKind.Column) = True Then
                                                    NewFocus2 = ColA
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        SetFocus(NewFocus, NewFocus2, True)
                                    End If
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If

                        Case Keys.Left
                            NewFocus2 = Me.Row
                            NewFocus = LeftCell(Me.Row, Me.Col, IsMergedA, True)
                            If NewFocus <> -1 Then
                                Try
                                    ' Left and Right mirror this choice with rows: the previous
                                    ' main row is reused inside a block spanning columns,
                                    ' otherwise the first visible row of a row span.
                                    If IsMergedA.MergeRight > 0 AndAlso LastMainRowIndexA >= NewFocus2 AndAlso LastMainRowIndexA <= NewFocus2 + IsMergedA.MergeDown Then
                                        SetFocus(LastMainRowIndexA, NewFocus, True)
                                    Else
                                        If IsMergedA.MergeDown > 0 Then
                                            For RowA As Integer = NewFocus2 To NewFocus2 + IsMergedA.MergeDown
                                                If CKG.DicVisible.GetValue(RowA, -1, CellKind.Row) = True Then
                                                    NewFocus2 = RowA
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        SetFocus(NewFocus2, NewFocus, True)
                                    End If

                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Right
                            NewFocus2 = Me.Row
                            NewFocus = RightCell(Me.Row, Me.Col, IsMergedA, True)
                            ' No cell to the right: RightCr jumps to the first column of the same
                            ' row; RightCrLf moves one row down and then to the first column,
                            ' except on the last row and column.
                            If NewFocus = -1 Then
                                Select Case MovingDirectionOfFocus
                                    Case MovingDirectionFocus.RightCr
                                        MoveEnd(Keys.Left)
                                        Exit Sub
                                    Case MovingDirectionFocus.RightCrLf
                                        If Me.Row = BottomEndRow() AndAlso Me.Col = RightEndCol() Then
                                            Exit Sub
                                        Else
                                            CKG_Drawing.NeverDraw = True
                                            MoveCell(Keys.Down)
                                            CKG_Drawing.NeverDraw = False
                                            MoveEnd(Keys.Left)
                                            Exit Sub
                                        End If
                                End Select
                            Else
                                Try
                                    If IsMergedA.MergeRight > 0 AndAlso LastMainRowIndexA >= NewFocus2 AndAlso LastMainRowIndexA <= NewFocus2 + IsMergedA.MergeDown Then
                                        SetFocus(LastMainRowIndexA, NewFocus, True)
                                    Else
                                        If IsMergedA.MergeDown > 0 Then
                                            For RowA As Integer = NewFocus2 To NewFocus2 + IsMergedA.MergeDown
                                                If CKG.DicVisible.GetValue(RowA, -1, CellKind.Row) = True Then
                                                    NewFocus2 = RowA
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        SetFocus(NewFocus2, NewFocus, True)
                                    End If
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                    End Select
                ' Row modes move to the next visible, focusable row and span it across all visible
                ' columns; Left and Right do nothing.
                Case FocusingMethods.ByRow, FocusingMethods.ByRowAlone
                    Select Case KeyCode
                        Case Keys.Up
                            NewFocus = UpNextRow(Me.Row)
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(NewFocus, LeftEndVisibleCol(), NewFocus, RightEndVisibleCol(), True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Down
                            NewFocus = DownNextRow(Me.Row)
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(NewFocus, LeftEndVisibleCol(), NewFocus, RightEndVisibleCol(), True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Else
                            Exit Sub
                    End Select
                ' Column modes move to the next visible, focusable column, spanning all visible
                ' rows; Up and Down do nothing.
                Case FocusingMethods.ByCol, FocusingMethods.ByColAlone
                    Select Case KeyCode
                        Case Keys.Left
                            NewFocus = LeftNextCol(Me.Col)
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(TopEndVisibleRow(), NewFocus, BottomEndVisibleRow(), NewFocus, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Keys.Right
                            NewFocus = RightNextCol(Me.Col)
                            If NewFocus <> -1 Then
                                Try
                                    SetFocus(TopEndVisibleRow(), NewFocus, BottomEndVisibleRow(), NewFocus, True)
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            End If
                        Case Else
                            Exit Sub
                    End Select
                Case Else
                    Exit Sub
            End Select


        End Sub

        ''' <summary>
        ''' First visible body row, or -1 when every body row is hidden; BottomEndVisibleRow,
        ''' RightEndVisibleCol and LeftEndVisibleCol scan the same way from the other edges.
        ''' </summary>
        Friend Function TopEndVisibleRow() As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            Dim retA As Integer = CKG.DicGrid.FixedRows
            For iTempA = retA To CKG.DicGrid.Rows - 1
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next
            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function

        Friend Function BottomEndVisibleRow() As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = CKG.DicGrid.Rows - 1
            For iTempA = retA To CKG.DicGrid.FixedRows Step -1
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function

        Friend Function RightEndVisibleCol() As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            Dim retA As Integer = CKG.DicGrid.Cols - 1
            For iTempA = retA To CKG.DicGrid.FixedCols Step -1
                If CKG.DicVisible.GetValue(-1, iTempA, CellKind.Column) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function

        Friend Function LeftEndVisibleCol() As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = CKG.DicGrid.FixedCols
            For iTempA = retA To CKG.DicGrid.Cols - 1
                If CKG.DicVisible.GetValue(-1, iTempA, CellKind.Column) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function


        ''' <summary>
        ''' Like TopEndVisibleRow, but the row must also be focusable as a row; the other *EndRow
        ''' and *EndCol functions pair visibility with row or column focusability the same way.
        ''' </summary>
        Friend Function TopEndRow() As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            Dim retA As Integer = CKG.DicGrid.FixedRows
            For iTempA = retA To CKG.DicGrid.Rows - 1
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) = True AndAlso CKG.DicCanFocus.GetValue(iTempA, -1, CellKind.Row) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next
            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function

        Friend Function BottomEndRow() As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = CKG.DicGrid.Rows - 1
            For iTempA = retA To CKG.DicGrid.FixedRows Step -1
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) = True AndAlso CKG.DicCanFocus.GetValue(iTempA, -1, CellKind.Row) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function

        Friend Function RightEndCol() As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = CKG.DicGrid.Cols - 1
            For iTempA = retA To CKG.DicGrid.FixedCols Step -1
                If CKG.DicVisible.GetValue(-1, iTempA, CellKind.Column) = True AndAlso CKG.DicCanFocus.GetValue(-1, iTempA, CellKind.Column) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function

        Friend Function LeftEndCol() As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = CKG.DicGrid.FixedCols
            For iTempA = retA To CKG.DicGrid.Cols - 1
                If CKG.DicVisible.GetValue(-1, iTempA, CellKind.Column) AndAlso CKG.DicCanFocus.GetValue(-1, iTempA, CellKind.Column) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function


        ''' <summary>
        ''' Nearest row above Row that is visible and focusable as a row; fixed rows are never
        ''' returned, so -1 means the focus is already on the topmost usable row.
        ''' </summary>
        Friend Function UpNextRow(ByVal Row As Integer) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = Row - 1
            For iTempA = retA To CKG.DicGrid.FixedRows Step -1
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) AndAlso CKG.DicCanFocus.GetValue(iTempA, -1, CellKind.Row) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If

        End Function
        ''' <summary>
        ''' Nearest row below that is visible and row-focusable, or -1 at the bottom.
        ''' </summary>
        Friend Function DownNextRow(ByVal Row As Integer) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = Row + 1
            For iTempA = retA To CKG.DicGrid.Rows - 1
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) AndAlso CKG.DicCanFocus.GetValue(iTempA, -1, CellKind.Row) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' Nearest column to the right that is visible and column-focusable, or -1 at the right
        ''' edge.
        ''' </summary>
        Friend Function RightNextCol(ByVal Col As Integer) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = Col + 1
            For iTempA = retA To CKG.DicGrid.Cols - 1
                If CKG.DicVisible.GetValue(-1, iTempA, CellKind.Column) AndAlso CKG.DicCanFocus.GetValue(-1, iTempA, CellKind.Column) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If

        End Function
        ''' <summary>
        ''' Nearest column to the left that is visible and column-focusable; -1 if none.
        ''' </summary>
        Friend Function LeftNextCol(ByVal Col As Integer) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = Col - 1
            For iTempA = retA To CKG.DicGrid.FixedCols Step -1
                If CKG.DicVisible.GetValue(-1, iTempA, CellKind.Column) AndAlso CKG.DicCanFocus.GetValue(-1, iTempA, CellKind.Column) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' First row in column col whose cell is visible and focusable; BottomEndCell, RightEndCell
        ''' and LeftEndCell use the same per-cell test from the other edges.
        ''' </summary>
        Friend Function TopEndCell(ByVal col As Integer) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            Dim retA As Integer = CKG.DicGrid.FixedRows

            For iTempA = retA To CKG.DicGrid.Rows - 1
                If CKG.DicVisible.GetValue(iTempA, col, CellKind.Cell) AndAlso CKG.DicCanFocus.GetValue(iTempA, col, CellKind.Cell) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next
            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function
        Friend Function BottomEndCell(ByVal col As Integer) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = CKG.DicGrid.Rows - 1
            For iTempA = retA To CKG.DicGrid.FixedRows Step -1
                If CKG.DicVisible.GetValue(iTempA, col, CellKind.Cell) AndAlso CKG.DicCanFocus.GetValue(iTempA, col, CellKind.Cell) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function
        Friend Function RightEndCell(ByVal row As Integer) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = CKG.DicGrid.Cols - 1
            For iTempA = retA To CKG.DicGrid.FixedCols Step -1
                If CKG.DicVisible.GetValue(row, iTempA, CellKind.Cell) AndAlso CKG.DicCanFocus.GetValue(row, iTempA, CellKind.Cell) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function
        Friend Function LeftEndCell(ByVal row As Integer) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            Dim retA As Integer = CKG.DicGrid.FixedCols
            For iTempA = retA To CKG.DicGrid.Cols - 1
                If CKG.DicVisible.GetValue(row, iTempA, CellKind.Cell) AndAlso CKG.DicCanFocus.GetValue(row, iTempA, CellKind.Cell) = True Then
                    retA = iTempA
                    flgA = True
                    Exit For
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function


        ''' <summary>
        ''' Next visible row above Row, judged by whole-row visibility. With nextA True the cell in
        ''' column Col must also be focusable; with False any visible row will do, leaving the check
        ''' to SetFocus. ReturnMerge receives the merge info of the starting cell.
        ''' </summary>
        Friend Function UpCell(ByVal Row As Integer, ByVal Col As Integer, ByRef ReturnMerge As MergeInfo, ByVal nextA As Boolean) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            ReturnMerge = CKG.DicMerge.GetValue(Row, Col)
            Dim retA As Integer = Row - 1
            For iTempA = retA To CKG.DicGrid.FixedRows Step -1
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) Then
                    If nextA = False OrElse CKG.DicCanFocus.GetValue(iTempA, Col, CellKind.Cell) Then
                        retA = iTempA
                        flgA = True
                        Exit For
                    End If
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' Same as UpCell downward, except that the search starts past the end of a merged block at
        ''' the start: an origin at row 4 with MergeDown 2 starts at row 7, so the move leaves the
        ''' block instead of landing inside it.
        ''' </summary>
        Friend Function DownCell(ByVal Row As Integer, ByVal Col As Integer, ByRef ReturnMerge As MergeInfo, ByVal nextA As Boolean) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            ReturnMerge = CKG.DicMerge.GetValue(Row, Col)
            Dim retA As Integer
            If ReturnMerge.MergeDown > 0 Then
                retA = Row + ReturnMerge.MergeDown + 1
            Else
                retA = Row + 1
            End If

            For iTempA = retA To CKG.DicGrid.Rows - 1
                If CKG.DicVisible.GetValue(iTempA, -1, CellKind.Row) Then
                    If nextA = False OrElse CKG.DicCanFocus.GetValue(iTempA, Col, CellKind.Cell) Then
                        retA = iTempA
                        flgA = True
                        Exit For
                    End If
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' Column counterpart of DownCell: it starts past MergeRight, tests whole-column
        ''' visibility, and with nextA tests the cell in Row.
        ''' </summary>
        Friend Function RightCell(ByVal Row As Integer, ByVal Col As Integer, ByRef ReturnMerge As MergeInfo, ByVal nextA As Boolean) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            ReturnMerge = CKG.DicMerge.GetValue(Row, Col)
            Dim retA As Integer
            If ReturnMerge.MergeRight > 0 Then
                retA = Col + ReturnMerge.MergeRight + 1
            Else
                retA = Col + 1
            End If

            For iTempA = retA To CKG.DicGrid.Cols - 1
                If CKG.DicVisible.GetValue(-1, iTempA, CellKind.Column) Then
                    If nextA = False OrElse CKG.DicCanFocus.GetValue(Row, iTempA, CellKind.Cell) Then
                        retA = iTempA
                        flgA = True
                        Exit For
                    End If
                End If
            Next

            If flgA Then
                Return retA
            Else
                Return -1
            End If

        End Function
        ''' <summary>
        ''' Column counterpart of UpCell: the nearest visible column to the left, optionally
        ''' requiring the cell in Row to be focusable.
        ''' </summary>
        Friend Function LeftCell(ByVal Row As Integer, ByVal Col As Integer, ByRef ReturnMerge As MergeInfo, ByVal nextA As Boolean) As Integer
            Dim flgA As Boolean = False
            Dim iTempA As Integer
            flgA = False
            ReturnMerge = CKG.DicMerge.GetValue(Row, Col)
            Dim retA As Integer = Col - 1
            For iTempA = retA To CKG.DicGrid.FixedCols Step -1
                If CKG.DicVisible.GetValue(-1, iTempA, CellKind.Column) Then
                    If nextA = False OrElse CKG.DicCanFocus.GetValue(Row, iTempA, CellKind.Cell) Then
                        retA = iTempA
                        flgA = True
                        Exit For
                    End If
                End If
            Next
            If flgA Then
                Return retA
            Else
                Return -1
            End If
        End Function
#End Region

#Region "Initilize"

        ''' <summary>
        ''' Every coordinate starts at -1 (no focus, nothing on screen, no earlier request), and
        ''' clearing the cut/copy record also sets its range to -1.
        ''' </summary>
        Friend Sub New(ByVal RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
            CKG_Drawing = CKG.DrawingA
            IndexForPosA.Row1 = -1
            IndexForPosA.Col1 = -1
            IndexForPosA.Row2 = -1
            IndexForPosA.Col2 = -1
            CellPos.Row1 = -1
            CellPos.Col1 = -1
            CellPos.Row2 = -1
            CellPos.Col2 = -1
            LastCellPos.Row1 = -1
            LastCellPos.Col1 = -1
            LastCellPos.Row2 = -1
            LastCellPos.Col2 = -1
            LastCellInput.Row1 = -1
            LastCellInput.Col1 = -1
            LastCellInput.Row2 = -1
            LastCellInput.Col2 = -1

            CutCopyData.IsCutCopy = CutCopyRect.CutCopy.none
        End Sub

#End Region
#Region "Event"

        ''' <summary>
        ''' A double-click ends any pending cut or copy, then opens the editor in the single-cell
        ''' and range modes.
        ''' </summary>
        Friend Sub DoubleClick()
            If CKG.DrawingA.IsNoCell Then Exit Sub
            ExitCutCopy(False)

            Select Case FocusingA
                Case FocusingMethods.ByAlone, FocusingMethods.ByRange
                    ShowEditer()
            End Select
        End Sub

        ''' <summary>
        ''' Releasing Shift ends the current Shift+arrow session, so the next one picks its moving
        ''' edge afresh.
        ''' </summary>
        Friend Sub KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            If CKG.DrawingA.IsNoCell Then Exit Sub

            If e.KeyCode = Keys.ShiftKey OrElse e.KeyCode = Keys.Shift Then
                AdjustSelectDirNS = Direction.none
                AdjustSelectDirEW = Direction.none
            End If
        End Sub

        ''' <summary>
        ''' Control characters other than Backspace (8), line feed (10), Enter (13) and Escape (27)
        ''' are swallowed. With an editor open, Enter commits unless the cell is multi-line, and
        ''' Escape discards. With no editor and direct entry enabled, a typed character opens an
        ''' editable cell's editor in cell modes.
        ''' </summary>
        Friend Sub KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

            If CKG.DrawingA.IsNoCell Then Exit Sub

            If Asc(e.KeyChar) < 32 AndAlso 0 <= Asc(e.KeyChar) AndAlso Asc(e.KeyChar) <> 8 AndAlso Asc(e.KeyChar) <> 10 AndAlso Asc(e.KeyChar) <> 13 AndAlso Asc(e.KeyChar) <> 27 Then
                e.Handled = True
                Exit Sub

            Else
                If IsFocusVisible = False Then
                    Exit Sub 'フォーカス枠が表示されていない
                End If

                If Editable Then
                    Dim keyCharA As Integer = Asc(e.KeyChar)
                    ' In a multi-line cell Enter is left unhandled and the editor stays open.
                    If keyCharA = 13 Then
                        If CKG.DicMultiLine.GetValue(Me.Row, Me.Col, CellKind.Cell) = False Then
                            e.Handled = True
                            HideEditer(True)
                            Exit Sub
                        Else
                            Exit Sub
                        End If
                    ElseIf keyCharA = 27 Then
                        e.Handled = True
                        HideEditer(False)
                        Exit Sub
                    End If
                    Exit Sub
                Else
                    ' Direct entry requires a focus, no pending cut or copy, an editable cell and
                    ' EnterEditableByDoubleClickAndDirect.
                    If Me.Row >= 0 AndAlso Me.Col >= 0 AndAlso CutCopyData.IsCutCopy = CutCopyRect.CutCopy.none AndAlso CKG.DicEditable.GetValue(Me.Row, Me.Col, CellKind.Cell) = True AndAlso EnterEditableMethodA = EnterEditableMethods.EnterEditableByDoubleClickAndDirect Then
                        If FocusingA <> FocusingMethods.ByAlone AndAlso FocusingA <> FocusingMethods.ByRange Then
                            Exit Sub
                        End If
                        Dim CellType = CType(CKG.DicCellType.GetValue(Me.Row, Me.Col, CellKind.Cell), CellTypes)

                        Select Case CellType
                            Case CellTypes.TextBox, CellTypes.DropDown
                                Select Case Asc(e.KeyChar)
                                    Case 8, 27
                                        Exit Sub
                                End Select
                                ShowEditer()
                                Select Case ShowEditerTypesA
                                    Case CellTypes.TextBox
                                        ' Enter opens the editor with the existing text; any other
                                        ' character replaces the text, and the caret goes to the
                                        ' end.
                                        If Not Asc(e.KeyChar) = 13 Then
                                            CKG.TextBoxEditer.Text = e.KeyChar
                                        End If
                                        CKG.TextBoxEditer.SelectionStart = CKG.TextBoxEditer.Text.Length
                                    Case CellTypes.DropDown
                                        If Not Asc(e.KeyChar) = 13 Then
                                            CKG.ComboBoxEditer.Text = e.KeyChar
                                        End If
                                        CKG.ComboBoxEditer.SelectionStart = CKG.ComboBoxEditer.Text.Length
                                End Select
                            ' A drop-down list opens only on Space, since typed text cannot go
                            ' into it.
                            Case CellTypes.DropDownList
                                If Not Asc(e.KeyChar) = 32 Then
                                    Exit Sub
                                Else
                                    ShowEditer()
                                End If

                            Case CellTypes.CheckBox
                                If Asc(e.KeyChar) = 32 Then
                                    ShowEditer()
                                    ' The editor is loaded with the cell's current state and then
                                    ' toggled; indeterminate becomes checked.
                                    Select Case CKG.CheckBoxEditer.CheckState
                                        Case CheckState.Checked
                                            CKG.CheckBoxEditer.CheckState = CheckState.Unchecked
                                        Case CheckState.Unchecked
                                            CKG.CheckBoxEditer.CheckState = CheckState.Checked
                                        Case CheckState.Indeterminate
                                            CKG.CheckBoxEditer.CheckState = CheckState.Checked
                                    End Select
                                End If
                        End Select
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Dispatches keys by modifier: Ctrl+Shift to SelectToEnd; Ctrl to select all, clipboard
        ''' and MoveEnd; Shift to AdjustSelect; no modifier to MoveCell, paging, Delete, F4, Escape
        ''' and Enter. ProcessKey, an IME key, opens the editor as typing does. Every path ends at
        ''' ExitSub, which releases the re-entrancy flag.
        ''' </summary>
        Friend Sub KeyDown(ByVal sender As Object, ByRef e As KeyEventArgs)


            Dim DestEditer As Boolean

            ' フォーカスを設定するときに、グリッドの移動が行われるため、KeyPressと同様の処理になる。
            If CKG.DrawingA.IsNoCell Then Exit Sub
            If IsNowKeyDown Then
                Exit Sub
            Else
                IsNowKeyDown = True
            End If

            If e.Shift AndAlso e.Control Then
                Select Case e.KeyCode
                    Case Keys.Up
                        If Not UseKey_Ctrl_Shift_UpA Then
                            GoTo ExitSub
                        End If
                    Case Keys.Down
                        If Not UseKey_Ctrl_Shift_DownA Then
                            GoTo ExitSub
                        End If
                    Case Keys.Left
                        If Not UseKey_Ctrl_Shift_LeftA Then
                            GoTo ExitSub
                        End If
                    Case Keys.Right
                        If Not UseKey_Ctrl_Shift_RightA Then
                            GoTo ExitSub
                        End If
                End Select
                ' Errors from the Ctrl+Shift extension are swallowed so a blocked move is silent.
                Try
                    SelectToEnd(e.KeyCode)
                Catch ex As Exception
                End Try
            ElseIf e.Control Then
                Select Case e.KeyCode
                    Case Keys.A
                        If Not UseKey_Ctrl_AA Then
                            GoTo ExitSub
                        End If
                        Try
                            CheckCanFocusA = False
                            ' Select all uses the visible extents and skips the focusability
                            ' check.
                            SetFocus(TopEndVisibleRow(), LeftEndVisibleCol(), BottomEndVisibleRow(), RightEndVisibleCol())
                        Catch ex As Exception
                        End Try
                    Case Keys.X
                        If Not UseKey_Ctrl_XA Then
                            GoTo ExitSub
                        End If
                        Try
                            ' Clipboard keys act on the merge-mapped corners; errors are swallowed
                            ' and the key is marked handled.
                            CutCopy(Me.Row1, Me.Col1, Me.Row2, Me.Col2, CutCopyRect.CutCopy.Cut)
                        Catch ex As Exception
                        End Try
                        e.Handled = True
                    Case Keys.C

                        If Not UseKey_Ctrl_CA Then
                            GoTo ExitSub
                        End If
                        Try
                            CutCopy(Me.Row1, Me.Col1, Me.Row2, Me.Col2, CutCopyRect.CutCopy.Copy)
                        Catch ex As Exception
                        End Try
                        e.Handled = True
                    Case Keys.V

                        If Not UseKey_Ctrl_VA Then
                            GoTo ExitSub
                        End If
                        Try
                            Paste(Me.Row1, Me.Col1, Me.Row2, Me.Col2)
                        Catch ex As Exception
                        End Try
                        e.Handled = True
                    Case Keys.Up
                        If Not UseKey_Ctrl_UpA Then
                            GoTo ExitSub
                        End If
                        MoveEnd(e.KeyCode)
                    Case Keys.Down
                        If Not UseKey_Ctrl_DownA Then
                            GoTo ExitSub
                        End If
                        MoveEnd(e.KeyCode)
                    Case Keys.Left
                        If Not UseKey_Ctrl_LeftA Then
                            GoTo ExitSub
                        End If
                        MoveEnd(e.KeyCode)
                    Case Keys.Right
                        If Not UseKey_Ctrl_RightA Then
                            GoTo ExitSub
                        End If
                        MoveEnd(e.KeyCode)
                End Select
            ElseIf e.Shift Then
                Select Case e.KeyCode
                    Case Keys.Up
                        If Not UseKey_Shift_UpA Then
                            GoTo ExitSub
                        End If
                        AdjustSelect(e.KeyCode)
                    Case Keys.Down
                        If Not UseKey_Shift_DownA Then
                            GoTo ExitSub
                        End If
                        AdjustSelect(e.KeyCode)
                    Case Keys.Left
                        If Not UseKey_Shift_LeftA Then
                            GoTo ExitSub
                        End If
                        AdjustSelect(e.KeyCode)
                    Case Keys.Right
                        If Not UseKey_Shift_RightA Then
                            GoTo ExitSub
                        End If
                        AdjustSelect(e.KeyCode)
                    ' An IME process key with Shift opens the editor under the same rules as the
                    ' unmodified case below.
                    Case Keys.ProcessKey
                        If EnterEditableMethodA <> EnterEditableMethods.EnterEditableByDoubleClickAndDirect Then
                            GoTo ExitSub
                        End If
                        If Me.Row < 0 OrElse Me.Col < 0 Then
                            DestEditer = True
                        End If
                        If CutCopyData.IsCutCopy <> CutCopyRect.CutCopy.none Then
                            DestEditer = True
                        End If
                        If CKG.DicEditable.GetValue(Me.Row, Me.Col, CellKind.Cell) = False Then
                            DestEditer = True
                        End If
                        If DestEditer OrElse (FocusingA <> FocusingMethods.ByAlone AndAlso FocusingA <> FocusingMethods.ByRange) Then
                            GoTo ExitSub
                        End If
                        Select Case CKG.TextBoxKeyPreview.ImeMode
                            Case ImeMode.Inherit, ImeMode.NoControl, ImeMode.On, ImeMode.Hiragana, ImeMode.Katakana, ImeMode.KatakanaHalf, ImeMode.AlphaFull, ImeMode.Alpha, ImeMode.HangulFull, ImeMode.Hangul, ImeMode.OnHalf
                                ShowEditer()
                            Case Else
                                GoTo ExitSub
                        End Select
                    Case Else
                        GoTo ExitSub
                End Select

            Else
                Select Case e.KeyCode
                    ' Enter moves right or down per MovingDirectionOfFocus, with IsKillKeyPress
                    ' held only for the duration of the move.
                    Case Keys.Enter
                        Select Case MovingDirectionOfFocusA
                            Case MovingDirectionFocus.RightCr, MovingDirectionFocus.RightCrLf, MovingDirectionFocus.Right
                                IsKillKeyPress = True
                                MoveCell(Keys.Right)
                            Case MovingDirectionFocus.DownCr, MovingDirectionFocus.DownCrLf, MovingDirectionFocus.Down
                                IsKillKeyPress = True
                                MoveCell(Keys.Down)
                        End Select
                        IsKillKeyPress = False
                    Case Keys.Escape
                        ' Escape ends any pending cut or copy and closes the editor without
                        ' writing its value.
                        ExitCutCopy(False)
                        HideEditer(False)
                    Case Keys.Delete
                        If Not UseKey_DeleteA Then
                            GoTo ExitSub
                        End If
                        Dim x As Integer, y As Integer
                        ' Delete clears from the first corner to the end of any merged block at
                        ' the far corner, then redraws.
                        CKG.Functions.GetMergeEndCell(Me.Row2, Me.Col2, x, y)
                        CKG.ValuesA.DeleteValue(Me.Row1, Me.Col1, x, y, False)
                        CKG_Drawing.Draw()
                    Case Keys.F4
                        If Not UseKey_F4A Then
                            GoTo ExitSub
                        End If
                        Select Case FocusingA
                            Case FocusingMethods.ByAlone, FocusingMethods.ByRange
                                ShowEditer()
                        End Select
                    Case Keys.Up
                        If Not UseKey_UpA Then
                            GoTo ExitSub
                        End If
                        MoveCell(e.KeyCode)
                    Case Keys.Down
                        If Not UseKey_DownA Then
                            GoTo ExitSub
                        End If
                        MoveCell(e.KeyCode)
                    Case Keys.Left
                        If Not UseKey_LeftA Then
                            GoTo ExitSub
                        End If
                        MoveCell(e.KeyCode)
                    Case Keys.Right
                        If Not UseKey_RightA Then
                            GoTo ExitSub
                        End If
                        MoveCell(e.KeyCode)
                    Case Keys.Home
                        If Not UseKey_HomeA Then
                            GoTo ExitSub
                        End If
                        MoveEnd(Keys.Left)
                    Case Keys.End
                        If Not UseKey_EndA Then
                            GoTo ExitSub
                        End If
                        MoveEnd(Keys.Right)
                    Case Keys.PageUp
                        If Not UseKey_PageUpA Then
                            GoTo ExitSub
                        End If
                        ' PageUp sums the fixed rows' height, then adds visible rows upward from
                        ' TopRow until a screen height is reached. Screen 300, fixed 20, rows of
                        ' 40, top row 50: 60, 100, …, 300 at row 44, so 44 becomes TopRow. If it
                        ' stops at TopRow itself, PreviewVisibleRow supplies the new top.
                        Dim sum As Integer
                        Dim i As Integer
                        For i = 0 To CKG.DicGrid.FixedRows - 1
                            sum += CKG.DicHeight.GetValue(i, -1, CellKind.Row)
                        Next
                        For i = CKG.DicGrid.TopRow To CKG.DicGrid.FixedRows Step -1
                            If CKG.DicVisible.GetValue(i, -1, CellKind.Row) Then
                                sum += CKG.DicHeight.GetValue(i, -1, CellKind.Row)
                            End If
                            If sum >= CKG_Drawing.DAT_GridFlameStyle.AreaRect2.Height Then
                                Exit For
                            End If
                        Next
                        If i = CKG.DicGrid.TopRow Then
                            i = CKG.KsFunction.PreviewVisibleRow(i)
                        End If
                        CKG.DicGrid.TopRow = i
                        CKG_Drawing.Draw()
                    Case Keys.PageDown
                        If Not UseKey_PageDownA Then
                            GoTo ExitSub
                        End If
                        ' PageDown makes the drawing's BottomRow the new top row; if that equals
                        ' the current top, NextVisibleRow supplies it instead.
                        Dim result As Integer
                        result = CKG_Drawing.BottomRow
                        If result > CKG.DicGrid.Rows - 1 Then
                            result = CKG.DicGrid.Rows - 4
                        End If
                        If result = CKG.DicGrid.TopRow Then
                            result = CKG.KsFunction.NextVisibleRow(result)
                        End If
                        CKG.DicGrid.TopRow = result
                        CKG_Drawing.Draw()
                    Case Keys.ProcessKey
                        If EnterEditableMethodA <> EnterEditableMethods.EnterEditableByDoubleClickAndDirect Then
                            GoTo ExitSub
                        End If
                        If Me.Row < 0 OrElse Me.Col < 0 Then
                            DestEditer = True
                        End If
                        If CutCopyData.IsCutCopy <> CutCopyRect.CutCopy.none Then
                            DestEditer = True
                        End If
                        If CKG.DicEditable.GetValue(Me.Row, Me.Col, CellKind.Cell) = False Then
                            DestEditer = True
                        End If
                        If DestEditer Then
                            GoTo ExitSub
                        End If
                        If FocusingA <> FocusingMethods.ByAlone AndAlso FocusingA <> FocusingMethods.ByRange Then
                            GoTo ExitSub
                        End If

                        Select Case CKG.TextBoxKeyPreview.ImeMode
                            Case ImeMode.Inherit, ImeMode.NoControl, ImeMode.On, ImeMode.Hiragana, ImeMode.Katakana, ImeMode.KatakanaHalf, ImeMode.AlphaFull, ImeMode.Alpha, ImeMode.HangulFull, ImeMode.Hangul, ImeMode.OnHalf
                                ' When the key comes from a visible DropDown-style combo box,
                                ' KeyDown releases its flag and returns instead of reopening the
                                ' editor.
                                If sender.GetType.Name = "ComboBox" AndAlso CType(sender, ComboBox).DropDownStyle = ComboBoxStyle.DropDown And CType(sender, ComboBox).Visible Then
                                    IsNowKeyDown = False
                                    Exit Sub
                                End If
                                ShowEditer()
                            Case Else
                                GoTo ExitSub
                        End Select

                    Case Else
                        GoTo ExitSub
                End Select
            End If
' Single exit for the dispatch above: clearing the flag here lets the next key through.
ExitSub:
            IsNowKeyDown = False
        End Sub

        ''' <summary>
        ''' Each tick flips the cut/copy frame while the clipboard still holds this grid's data;
        ''' once it no longer does, the marquee is ended.
        ''' </summary>
        Friend Sub TimerBlinking()
            If CKG.ClipboardA.IsMyClipboard Then
                IsDrawCutCopyRectA = Not IsDrawCutCopyRectA

                CKG_Drawing.Draw()
            Else
                ExitCutCopy(False)
            End If
        End Sub

#End Region




    End Class

End Namespace
