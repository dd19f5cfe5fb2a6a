' Holds the grid's drawing settings and working state, and paints the grid's outer border and the
' margin strips around it. Most Public and Friend properties only store into backing fields. The
' scroll-step and pan-speed setters reject out-of-range values. Several properties pass straight
' through to the owner CKG, its SizeAdjuster or ScrollIndexA. Fields grouped under a routine's
' banner are per-instance working values that the routine overwrites on each call, so they carry
' no meaning between calls. A four-row array caches merged-cell positions: ReSetMergeAlready
' empties it, AddMergeAlready appends to it and GetMergedRowCol reads it. DrawOuterFrame and
' DrawMarginsOutArea paint only onto BGraphics, so that surface must be assigned before either
' runs.
Option Explicit On
Option Strict On
Namespace Infrastructure
Partial Public Class Drawing
    ''' <summary>
    ''' CKG is the owner whose BackColor, Width, Height, ResMan, DrawWithScrolling and MouseA are
    ''' read or written by members here. It must be assigned before any of them run, including the
    ''' validating setters, which need ResMan to build their error text.
    ''' </summary>
    Private CKG As RaltaLia
    ''' <summary>
    ''' Supplies ColorLightnessChange, which DrawOuterFrame uses to derive the colors of its
    ''' one-pixel shading lines from each border's color.
    ''' </summary>
    Private CkgKsFunc As KsFunction
    Friend CalculationA As Calculation

    Friend AddInForEndOfDrawA As Object
    Friend AddInForFirstOfDrawA As Object
    '*****************************************************************************************************
    Private GraphicA As Graphics
    Private BufferedG As BufferedGraphics
    ''' <summary>
    ''' The surface that DrawOuterFrame and DrawMarginsOutArea paint on; neither routine creates or
    ''' disposes it.
    ''' </summary>
    Private BGraphics As Graphics
    '*****************************************************************************************************
    Private IsNowDrawing As Boolean
    Private IsNowScrolling As Boolean
    '*****DrawIconCenter*****************************************************************************************
    Private DI_Hw As Integer
    Private DI_IconRect As Rectangle
    Private DI_IconPoint As Point
    Private DI_SolidBrush As SolidBrush
    Private DI_BitmapA As Image
    Private DI_IconRect2 As Rectangle

    '*****************DrawFromBack************************************************************************************
    Private DFB_LoopR As Integer
    Private DFB_LoopC As Integer
    '*****************DrawWallPaper************************************************************************************
    Private DWP_Rect As RectangleF
    Private DWP_ImageRect As RectangleF
    Private DWP_TotalHight As Single
    Private DWP_TotalWidth As Single
    '*****************MergeCheck************************************************************************************
    Private MC_CountsA As Integer
    Private MC_Index As Integer
    Private MC_OneTime As Boolean
    Private MC_TempInt32 As Integer
    Private MC_LoopR As Integer
    Private MC_LoopC As Integer
    Private MC_Merge As MergeInfo
    Private MC_RowIndex As Integer
    Private MC_ColIndex As Integer
    Private MC_LoopMergeDown As Integer
    Private MC_LoopMergeRight As Integer
    Private MC_TempLastRow As Integer
    Private MC_TempLastCol As Integer
    Private MC_MergeDown As Integer
    Private MC_MergeRight As Integer
    Private MC_TopViewRowPosA As Integer
    Private MC_LeftViewColPosA As Integer
    Private MC_IndexToPositionA As PositionInfo
    Private MC_DrawFlameA As HasLine
    Private MC_RowOrgIndex As Integer
    Private MC_ColOrgIndex As Integer
    Private MC_AreaRect As Rectangle
    Private MC_MaxTopWidth As Integer
    Private MC_MaxLeftWidth As Integer
    Private MC_MaxRightWidth As Integer
    Private MC_MaxBottomWidth As Integer
    Private MC_LoopI As Integer
    Private MC_MaxRightPos As Integer
    Private MC_MaxBottomPos As Integer
    ''' <summary>
    ''' グリッドにセルが１個も無いか判断する。
    ''' </summary>
    ''' <returns>セルが１つも無いときTrue</returns>
    Friend Function IsNoCell() As Boolean
        ' GetUpperBound returns -1 for a dimension of length zero, so a grid with rows but no
        ' columns, or columns but no rows, also counts as empty. DAT_ArrayCell itself must exist;
        ' a Nothing array would throw here.
        If Me.DAT_ArrayCell.GetUpperBound(0) = -1 OrElse Me.DAT_ArrayCell.GetUpperBound(1) = -1 Then
            Return True
        Else
            Return False
        End If
    End Function
    '*****************DrawOuterFrame************************************************************************************
    Private DOF_RectForShadow As Rectangle
    ''' <summary>
    ''' Rebuilt for each strip by DrawMarginsOutArea, so after a call it describes only the last
    ''' strip that was filled.
    ''' </summary>
    Private DOF_RectForMargins As Rectangle
    Private DOF_BrushForMargins As SolidBrush
    ''' <summary>
    ''' Copies of the right and bottom line points. The non-Flat branch shifts these copies outward
    ''' by one pixel, so DF_RightLinePoints and DF_BottomLinePoints keep their unshifted values.
    ''' </summary>
    Private DOF_RightLinePoints As LinePoints
    Private DOF_BottomLinePoints As LinePoints
    ''' <summary>
    ''' The right and bottom borders use these pens, while top and left use DF_PenTop and
    ''' DF_PenLeft. Each pen keeps its settings between calls, and its dash pattern is replaced only
    ''' when the style supplies a new one.
    ''' </summary>
    Private DOF_PenRight As Pen
    Private DOF_PenBottom As Pen
    '*****DrawCell*****************************************************************************************
    Private DC_SolidBrush As SolidBrush
    Private DC_ValueAreaRect As Rectangle
    Private DC_TempRect As Rectangle
    Private DC_TempRect2 As Rectangle
    Private DC_Pen As Pen
    Private DC_String As String
    Private DC_SmallWidthOrHeight As Integer
    Private DC_WallPaper As Image
    Private DC_TempDate As Date
    Private DC_TempDouble As Double
    Private DC_TempDecimal As Decimal
    Private DC_TempInt32 As Integer
    Private DC_TempInt32A As Integer
    Private DC_IsParseErr As Boolean
    Private DC_CheckBoxPoint As Point
    Private DC_LoopI As Integer
    Private DC_BarVal As Single
    Private DC_BoolErr As Boolean
    Private DC_BarColorA As Color

    '*****************DrawFrame****************************************************************************
    Private DF_PenTop As Pen
    Private DF_PenLeft As Pen
    Private DF_PenRight As Pen
    Private DF_PenBottom As Pen
    Private DF_PenShadow As Pen
    ''' <summary>
    ''' Shared by all four sides in DrawOuterFrame. Each side sets it (1 for width above 1,
    ''' otherwise 0) right before computing its own end point, so the value left after a call
    ''' belongs to whichever side was processed last.
    ''' </summary>
    Private DF_WideLineEndExtra As Integer
    Private DF_TopLinePoints As LinePoints
    Private DF_BottomLinePoints As LinePoints
    Private DF_LeftLinePoints As LinePoints
    Private DF_RightLinePoints As LinePoints

    Private DF_ShadowLine As ShadowLinePoints
    Private DF_TopHas1 As HasLine
    Private DF_TopHas2 As HasLine
    Private DF_LeftHas1 As HasLine
    Private DF_LeftHas2 As HasLine
    Private DF_RightHas1 As HasLine
    Private DF_RightHas2 As HasLine
    Private DF_BottomHas1 As HasLine
    Private DF_BottomHas2 As HasLine
    Private DF_rectStyle As RectangleStyle

    '*****************DrawFillingRect************************************************************************************
    Private DFRRectangleB As Rectangle
    Private DFRSolidBrush As SolidBrush
    Private DFRRect As Rectangle
    Private DFRTempWidthA As Integer
    Private DFRPositionInfo As PositionInfo
    '****DrawPanBitmap*********************************************************************************
    Private PanGraphics As Graphics
    Private PanTransparentBrush As SolidBrush
    Private PanBitmap As Bitmap
    Private PanRect As Rectangle
    Private PanPieRect As Rectangle
    '*****************Display************************************************************************************

    ''' <summary>
    ''' インデックスと座標の登録辞書
    ''' <para>行列のインデックスと座標を繋げて登録します。</para>
    ''' </summary>
    ''' <remarks></remarks>
    Friend DAT_DicIndexToPosition As DictIndexToPosition
    '=====================================================================================================
    Private DAT_VerticalScrollVisible As Boolean
    Private DAT_HorizontalScrollVisible As Boolean
    Private DAT_RowViewMaxPos As Integer
    Private DAT_ColViewMaxPos As Integer
    Private DAT_RowViewMaxIndex As Integer
    Private DAT_ColViewMaxIndex As Integer
    ''' <summary>
    ''' Decides which borders own the corners. With Horizontal, the top and bottom lines run across
    ''' the left and right border widths. With Vertical, the left and right lines run across the top
    ''' and bottom widths.
    ''' </summary>
    Private PriorityLineA As HV
    ''' <summary>
    ''' In non-Flat DrawOuterFrame, ShadowColorRatioA tints the left and top shading lines and
    ''' BrightColorRatioA tints the right and bottom ones. Both are passed unchecked to
    ''' ColorLightnessChange.
    ''' </summary>
    Private ShadowColorRatioA As Single
    Private BrightColorRatioA As Single
    Friend PanVisibleA As Boolean
    Private PanCenterLocationA As Point
    Friend PanningA As Boolean
    Private VScrollBarLargeChangeA As Integer
    Private HScrollBarLargeChangeA As Integer
    Private VScrollBarSmallChangeA As Integer
    Private HScrollBarSmallChangeA As Integer
    Private ScrollBarSmallChangeForceA As Boolean
    ''' <summary>
    ''' インデックスによりスクロールさせるクラスです。
    ''' <see cref="UseScrollIndex"/>プロパティでインデックスによるスクロールに切り替えます。
    ''' </summary>
    ''' <remarks></remarks>
    Friend ScrollIndexA As ScrollIndex
    Friend IsMouseOnScrollbar As Boolean
    ''' <summary>
    ''' Exposed read-only through SeenRowLines, SeenColLines, BottomRow and RightCol, which return
    ''' them unchanged.
    ''' </summary>
    Private SeenRowsA As Integer
    Private SeenColsA As Integer
    Private BottomRowIndexA As Integer
    Private RightColIndexA As Integer

    ''' <summary>
    ''' スクロール時に目次にそったサイズ変更を行うか指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property VariableScroll() As Boolean
        Get
            Return Me.VariableScrollA
        End Get
        Set(ByVal value As Boolean)
            Me.VariableScrollA = value
        End Set
    End Property
    ''' <summary>
    ''' セルコントロール上でのスクロール時にPageUp/PageDownを行うか指定します。
    ''' <para>通常はLineUp/LineDownを行います。</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PageScrollWhenLargeChange() As Boolean
        Get
            Return Me.PageScrollWhenLargeChangeA
        End Get
        Set(ByVal value As Boolean)
            Me.PageScrollWhenLargeChangeA = value
        End Set
    End Property
    ''' <summary>
    ''' スクロールバーのボタンを押した時、Smallchange分だけスクロールします。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ScrollBarSmallChangeForce() As Boolean
        Get
            Return Me.ScrollBarSmallChangeForceA
        End Get
        Set(ByVal value As Boolean)
            Me.ScrollBarSmallChangeForceA = value
        End Set
    End Property
    ''' <summary>
    ''' Stored in DC_BarColorA, in the DrawCell group, without validation, so any Color value is
    ''' accepted.
    ''' </summary>
    Public Property BarColor() As Color
        Get
            Return Me.DC_BarColorA
        End Get
        Set(ByVal value As Color)
            Me.DC_BarColorA = value
        End Set
    End Property
    ''' <summary>
    ''' 再描画を許可しません。停止しているなら再描画しません。
    ''' </summary>
    ''' <remarks>
    ''' <example>[使用例]
    ''' 例）CKG.Drawing.NeverReDraw = True
    ''' CKG.Drawing.NeverReDraw = False
    ''' </example>
    ''' </remarks>
    Public Property NeverReDraw() As Boolean
        Get
            Return Me.NeverReDrawA
        End Get
        Set(ByVal value As Boolean)
            Me.NeverReDrawA = value
        End Set
    End Property
    ''' <summary>
    ''' 描画を許可しません。グリッドは停止している間、全く描画されません。
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Property NeverDraw() As Boolean
        Get
            Return Me.NeverDrawA
        End Get
        Set(ByVal value As Boolean)
            Me.NeverDrawA = value
        End Set
    End Property
    Public Property VScrollBarSmallChange() As Integer
        Get
            Return Me.VScrollBarSmallChangeA
        End Get
        Set(ByVal value As Integer)
            ' A step of zero or less is refused with an ArgumentException whose message is the
            ' CKG.ResMan resource Err011. The stored value stays unchanged when it throws.
            If value <= 0 Then Throw New ArgumentException(CKG.ResMan.GetString("Err011"))
            VScrollBarSmallChangeA = value
        End Set
    End Property
    Public Property HScrollBarSmallChange() As Integer
        Get
            Return Me.HScrollBarSmallChangeA
        End Get
        Set(ByVal value As Integer)
            ' Same rule as VScrollBarSmallChange: only positive steps are kept.
            If value <= 0 Then Throw New ArgumentException(CKG.ResMan.GetString("Err011"))
            HScrollBarSmallChangeA = value
        End Set
    End Property
    Public Property VScrollBarLargeChange() As Integer
        Get
            Return Me.VScrollBarLargeChangeA
        End Get
        Set(ByVal value As Integer)
            ' Same positive-only rule as the small-change setters.
            If value <= 0 Then Throw New ArgumentException(CKG.ResMan.GetString("Err011"))
            VScrollBarLargeChangeA = value
        End Set
    End Property
    Public Property HScrollBarLargeChange() As Integer
        Get
            Return Me.HScrollBarLargeChangeA
        End Get
        Set(ByVal value As Integer)
            ' Same positive-only rule; a throw leaves HScrollBarLargeChangeA as it was.
            If value <= 0 Then Throw New ArgumentException(CKG.ResMan.GetString("Err011"))
            HScrollBarLargeChangeA = value
        End Set
    End Property
    ''' <summary>
    ''' Pan中であればTrueが返ります。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Panning() As Boolean
        Get
            Return Me.PanningA
        End Get
        Set(ByVal value As Boolean)
            Me.PanningA = value
        End Set
    End Property
    ''' <summary>
    ''' 影の表示方法（右下／左下）を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShadowStyle() As ShadowStyles
        Get
            Return Me.ShadowStyleA
        End Get
        Set(ByVal value As ShadowStyles)
            Me.ShadowStyleA = value
        End Set
    End Property
    ''' <summary>
    ''' Pan時にスクロールする速度を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PanSpeed() As Integer
        Get
            Return Me.PanSpeedA
        End Get
        Set(ByVal value As Integer)
            ' Accepts 1 through 20 inclusive, so 0 and 21 both throw. Or evaluates both
            ' comparisons, which has no effect here because neither comparison has side effects.
            If value < 1 Or 20 < value Then Throw New ArgumentException(CKG.ResMan.GetString("Err011"))
            Me.PanSpeedA = value
        End Set
    End Property
    ''' <summary>
    ''' Pan用のイメージを表示します。
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property PanVisible() As Boolean
        Get
            Return Me.PanVisibleA
        End Get
        Set(ByVal value As Boolean)
            Me.PanVisibleA = value
        End Set
    End Property
    ''' <summary>
    ''' パン時真ん中に表示されるPanマークを表示する場所を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property PanCenterLocation() As Point
        Get
            Return Me.PanCenterLocationA
        End Get
        Set(ByVal value As Point)
            Me.PanCenterLocationA = value
        End Set
    End Property
    ''' <summary>
    ''' Pan中であればTrueが返ります。
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property IsPaning() As Boolean
        Get
            ' Reads PanVisibleA, the flag behind PanVisible, not PanningA, the flag behind
            ' Panning. The two Pan-related properties can therefore report different values.
            Return Me.PanVisibleA
        End Get
    End Property
    ''' <summary>
    ''' コントロールの外側余白を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Margins() As System.Drawing.Printing.Margins
        Get
            ' Margins is a class, so the getter hands out the grid's own instance. Changing that
            ' object's fields changes the margins DrawMarginsOutArea uses without passing through
            ' this setter.
            Return Me.MarginsA
        End Get
        Set(ByVal value As System.Drawing.Printing.Margins)
            Me.MarginsA = value
        End Set
    End Property
    ''' <summary>
    ''' コントロールの外側余白の上端を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TopMargin() As Integer
        Get
            ' The four side properties read and write fields of MarginsA and never replace the
            ' object, so MarginsA must not be Nothing when any of them is used.
            Return Me.MarginsA.Top
        End Get
        Set(ByVal value As Integer)
            Me.MarginsA.Top = value
        End Set
    End Property
    ''' <summary>
    ''' コントロールの外側余白の下端を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BottomMargin() As Integer
        Get
            Return Me.MarginsA.Bottom
        End Get
        Set(ByVal value As Integer)
            Me.MarginsA.Bottom = value
        End Set
    End Property
    ''' <summary>
    ''' コントロールの外側余白の左端を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property LeftMargin() As Integer
        Get
            Return Me.MarginsA.Left
        End Get
        Set(ByVal value As Integer)
            Me.MarginsA.Left = value
        End Set
    End Property
    ''' <summary>
    ''' コントロールの外側余白の右端を指定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property RightMargin() As Integer
        Get
            Return Me.MarginsA.Right
        End Get
        Set(ByVal value As Integer)
            Me.MarginsA.Right = value
        End Set
    End Property
    ''' <summary>
    ''' 見えている行の本数を返します。
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SeenRowLines() As Integer
        Get
            Return Me.SeenRowsA
        End Get
    End Property
    ''' <summary>
    ''' 見えている列の本数を返します。
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property SeenColLines() As Integer
        Get
            Return Me.SeenColsA
        End Get
    End Property
    ''' <summary>
    ''' 一番下の行番号を返します。
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property BottomRow() As Integer
        Get
            Return Me.BottomRowIndexA
        End Get
    End Property
    ''' <summary>
    ''' 一番右の列番号を返します。
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property RightCol() As Integer
        Get
            Return Me.RightColIndexA
        End Get
    End Property
    ''' <summary>
    ''' 枠線の優先度を選択します。
    ''' <para>Priority = 0のとき、水平なので横が優先　Priority = 1のとき、縦が優先</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Property PriorityLine() As HV
        Get
            Return Me.PriorityLineA
        End Get
        Set(ByVal value As HV)
            Me.PriorityLineA = value
        End Set
    End Property
    ''' <summary>
    ''' シャドーの色の濃さを表します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShadowColorRatio() As Single
        Get
            Return Me.ShadowColorRatioA
        End Get
        Set(ByVal value As Single)
            Me.ShadowColorRatioA = value
        End Set
    End Property
    ''' <summary>
    ''' ハイライトの色の濃さを表します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BrightColorRatio() As Single
        Get
            Return Me.BrightColorRatioA
        End Get
        Set(ByVal value As Single)
            Me.BrightColorRatioA = value
        End Set
    End Property
    ''' <summary>
    ''' シャドーの色の濃さをグラデーションさせます。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ShadowBackColorGradient() As Single()
        Get
            Return Me.ShadowBackColorGradientA
        End Get
        Set(ByVal value As Single())
            Me.ShadowBackColorGradientA = value
        End Set
    End Property
    ''' <summary>
    ''' <para>ハイライトの色の濃さをグラデーションさせます。</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Property BrightBackColorGradient() As Single()
        Get
            Return Me.BrightBackColorGradientA
        End Get
        Set(ByVal value As Single())
            Me.BrightBackColorGradientA = value
        End Set
    End Property
    ''' <summary>
    ''' スクロール時に再描画するか否かを決めます。
    ''' <para>Trueならスクロール時に再描画を行います。</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DrawWithScrolling() As Boolean
        Get
            ' Keeps no local state; the value lives on CKG.
            Return Me.CKG.DrawWithScrolling
        End Get
        Set(ByVal Value As Boolean)
            Me.CKG.DrawWithScrolling = Value
        End Set
    End Property
    ''' <summary>
    ''' サイズ変更時に再描画するか否かを決めます。
    ''' <para>Trueならサイズ変更時に描画を行います。</para>
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DrawWithResizing() As Boolean
        Get
            ' Stored on the SizeAdjuster of CKG.MouseA, so the mouse handler must already exist.
            Return CKG.MouseA.SizeAdjuster.DrawWithResizing
        End Get
        Set(ByVal Value As Boolean)
            CKG.MouseA.SizeAdjuster.DrawWithResizing = Value
        End Set
    End Property

    Public Property UseScrollIndex() As ScrollMethods
        Get
            ' Forwarded to ScrollIndexA, which must exist before this property is read or set.
            Return ScrollIndexA.UseScrollIndex
        End Get
        Set(ByVal value As ScrollMethods)
            ScrollIndexA.UseScrollIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Searches the merge cache linearly for an entry whose row and col both match; the first match
    ''' wins. On a miss, rowPos and colPos keep whatever the caller passed in, so callers must
    ''' preset them to tell a miss from a hit. Example: after AddMergeAlready(3, 4, 120, 60), a call
    ''' with row 3 and col 4 sets rowPos to 120 and colPos to 60.
    ''' </summary>
    Private Sub GetMergedRowCol(ByVal row As Integer, ByVal col As Integer, ByRef rowPos As Integer, ByRef colPos As Integer)
        ' After ReSetMergeAlready the upper bound is -1, so this loop runs zero times and both
        ' ByRef values are left untouched.
        For index As Integer = 0 To MC_AlreadyMerge.GetUpperBound(1)
            ' And evaluates both comparisons, unlike AndAlso, but the result is the same because
            ' neither has side effects.
            If MC_AlreadyMerge(0, index) = row And MC_AlreadyMerge(1, index) = col Then
                rowPos = MC_AlreadyMerge(2, index)
                colPos = MC_AlreadyMerge(3, index)
                Exit Sub
            End If
        Next
    End Sub
    Private Sub ReSetMergeAlready()
        ' Leaves four rows and zero entries. A second bound of -1 gives an empty dimension, which
        ' both the lookup loop and the append below rely on.
        ReDim MC_AlreadyMerge(3, -1)
    End Sub
    ''' <summary>
    ''' Appends without checking for an entry with the same row and col, so duplicates are kept and
    ''' GetMergedRowCol returns the earliest one.
    ''' </summary>
    Private Sub AddMergeAlready(ByVal row As Integer, ByVal col As Integer, ByVal rowPos As Integer, ByVal colPos As Integer)
        ' ReDim Preserve can resize only the last dimension, which is why each entry is stored as
        ' a column of a four-row array. Example: from upper bound -1 the array becomes (3, 0), and
        ' the four writes below fill column 0. Every append allocates a new array and copies the
        ' old entries.
        ReDim Preserve MC_AlreadyMerge(3, MC_AlreadyMerge.GetUpperBound(1) + 1)
        ' The rows hold, in order, the row index, the column index, the row position and the
        ' column position.
        MC_AlreadyMerge(0, MC_AlreadyMerge.GetUpperBound(1)) = row
        MC_AlreadyMerge(1, MC_AlreadyMerge.GetUpperBound(1)) = col
        MC_AlreadyMerge(2, MC_AlreadyMerge.GetUpperBound(1)) = rowPos
        MC_AlreadyMerge(3, MC_AlreadyMerge.GetUpperBound(1)) = colPos
    End Sub
    ''' <summary>
    ''' Draws the grid's outer border around rectStyle.AreaRect onto BGraphics. A side whose width
    ''' is zero or less is skipped. The Flat appearance draws the borders flush against the area.
    ''' Every other appearance moves each border one pixel outward and fills the gap with a
    ''' one-pixel ring of shading. rectStyle is only read here.
    ''' </summary>
    Private Sub DrawOuterFrame(ByRef rectStyle As RectangleStyle)

        ' This first pass only configures the pens and computes endpoints for each side with a
        ' positive width; the Select below does the drawing. A side of width zero keeps stale
        ' points from an earlier call, but it is never drawn because every draw is guarded by the
        ' same width test.
        If rectStyle.TopWidth > 0 Then
            'PenのWidthはゼロにはできない
            DF_PenTop.Width = rectStyle.TopWidth
            DF_PenTop.Color = rectStyle.TopColor
            DF_PenTop.CompoundArray = rectStyle.TopCompoundArray
            DF_PenTop.DashStyle = rectStyle.TopDashStyle
            DF_PenTop.DashOffset = rectStyle.TopDashOffset
            ' When the style gives no pattern, the pen keeps whatever DashPattern it already had
            ' from an earlier call.
            If rectStyle.TopDashPattern IsNot Nothing Then
                DF_PenTop.DashPattern = rectStyle.TopDashPattern
            End If
            ' A border wider than one pixel gets its end point pushed one pixel further. Example:
            ' width 3 sets 1, width 1 sets 0.
            If rectStyle.TopWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' GDI+ centres the stroke on the line, so placing y half the width above AreaRect.Top
            ' keeps the stroke above the area. Example: Top 10 and width 3 give Ceiling(1.5) = 2,
            ' so y is 8 and the stroke spans 6.5 to 9.5. Width 1 gives y 9.
            DF_TopLinePoints.y1 = rectStyle.AreaRect.Top - CSng(System.Math.Ceiling(rectStyle.TopWidth / 2))
            DF_TopLinePoints.y2 = DF_TopLinePoints.y1
            ' Under Horizontal priority the top line covers the corners. Example: Left 10, Right
            ' 100, LeftWidth 2, RightWidth 2 and TopWidth 3 give x1 = 8 and x2 = 99 + 2 + 1 = 102.
            If Me.PriorityLineA = HV.Horizontal Then
                DF_TopLinePoints.x1 = rectStyle.AreaRect.Left - rectStyle.LeftWidth
                DF_TopLinePoints.x2 = rectStyle.AreaRect.Right - 1 + rectStyle.RightWidth + DF_WideLineEndExtra
            Else
                DF_TopLinePoints.x1 = rectStyle.AreaRect.Left
                DF_TopLinePoints.x2 = rectStyle.AreaRect.Right - 1 + DF_WideLineEndExtra
            End If
            ' Equal endpoints are nudged 0.1 apart so DrawLine gets a segment with a length.
            ' Example: an area one pixel wide with no priority and a width-1 pen gives x1 = x2 =
            ' Left.
            If DF_TopLinePoints.x1 = DF_TopLinePoints.x2 Then DF_TopLinePoints.x2 = CSng(DF_TopLinePoints.x2 + 0.1)
        End If
        If rectStyle.LeftWidth > 0 Then
            DF_PenLeft.Width = rectStyle.LeftWidth
            DF_PenLeft.Color = rectStyle.LeftColor
            DF_PenLeft.CompoundArray = rectStyle.LeftCompoundArray
            DF_PenLeft.DashStyle = rectStyle.LeftDashStyle
            DF_PenLeft.DashOffset = rectStyle.LeftDashOffset
            If rectStyle.LeftDashPattern IsNot Nothing Then
                DF_PenLeft.DashPattern = rectStyle.LeftDashPattern
            End If
            If rectStyle.LeftWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' Mirrors the top side: x sits Ceiling(width/2) left of AreaRect.Left, and Vertical
            ' priority stretches the line over the top and bottom widths.
            DF_LeftLinePoints.x1 = rectStyle.AreaRect.Left - CSng(System.Math.Ceiling(rectStyle.LeftWidth / 2))
            DF_LeftLinePoints.x2 = DF_LeftLinePoints.x1
            If Me.PriorityLineA = HV.Vertical Then
                DF_LeftLinePoints.y1 = rectStyle.AreaRect.Top - rectStyle.TopWidth
                DF_LeftLinePoints.y2 = rectStyle.AreaRect.Bottom - 1 + rectStyle.BottomWidth + DF_WideLineEndExtra
            Else
                DF_LeftLinePoints.y1 = rectStyle.AreaRect.Top
                DF_LeftLinePoints.y2 = rectStyle.AreaRect.Bottom - 1 + DF_WideLineEndExtra
            End If
            If DF_LeftLinePoints.y1 = DF_LeftLinePoints.y2 Then DF_LeftLinePoints.y2 = CSng(DF_LeftLinePoints.y2 + 0.1)
        End If
        If rectStyle.RightWidth > 0 Then
            DOF_PenRight.Width = rectStyle.RightWidth
            DOF_PenRight.Color = rectStyle.RightColor
            DOF_PenRight.CompoundArray = rectStyle.RightCompoundArray
            DOF_PenRight.DashStyle = rectStyle.RightDashStyle
            DOF_PenRight.DashOffset = rectStyle.RightDashOffset
            If rectStyle.RightDashPattern IsNot Nothing Then
                DOF_PenRight.DashPattern = rectStyle.RightDashPattern
            End If
            If rectStyle.RightWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' The right side uses Floor because AreaRect.Right is already the first column outside
            ' the area. Example: Right 100 and width 3 give Floor(1.5) = 1, so x is 101 and the
            ' stroke spans 99.5 to 102.5. Width 1 gives x 100.
            DF_RightLinePoints.x1 = rectStyle.AreaRect.Right + CSng(System.Math.Floor(rectStyle.RightWidth / 2))
            DF_RightLinePoints.x2 = DF_RightLinePoints.x1
            If Me.PriorityLineA = HV.Vertical Then
                DF_RightLinePoints.y1 = rectStyle.AreaRect.Top - rectStyle.TopWidth
                DF_RightLinePoints.y2 = rectStyle.AreaRect.Bottom - 1 + rectStyle.BottomWidth + DF_WideLineEndExtra
            Else
                DF_RightLinePoints.y1 = rectStyle.AreaRect.Top
                DF_RightLinePoints.y2 = rectStyle.AreaRect.Bottom - 1 + DF_WideLineEndExtra
            End If
            ' Unlike the top and left sides, which test only equality, this side also applies the
            ' 0.1 nudge when the range is reversed.
            If DF_RightLinePoints.y1 >= DF_RightLinePoints.y2 Then DF_RightLinePoints.y2 = CSng(DF_RightLinePoints.y2 + 0.1)
        End If
        If rectStyle.BottomWidth > 0 Then
            DOF_PenBottom.Width = rectStyle.BottomWidth
            DOF_PenBottom.Color = rectStyle.BottomColor
            DOF_PenBottom.CompoundArray = rectStyle.BottomCompoundArray
            DOF_PenBottom.DashStyle = rectStyle.BottomDashStyle
            DOF_PenBottom.DashOffset = rectStyle.BottomDashOffset
            If rectStyle.BottomDashPattern IsNot Nothing Then
                DOF_PenBottom.DashPattern = rectStyle.BottomDashPattern
            End If
            If rectStyle.BottomWidth > 1 Then
                DF_WideLineEndExtra = 1
            Else
                DF_WideLineEndExtra = 0
            End If
            ' Same Floor rule as the right side, measured down from AreaRect.Bottom.
            DF_BottomLinePoints.y1 = rectStyle.AreaRect.Bottom + CSng(System.Math.Floor(rectStyle.BottomWidth / 2))
            DF_BottomLinePoints.y2 = DF_BottomLinePoints.y1
            If Me.PriorityLineA = HV.Horizontal Then
                DF_BottomLinePoints.x1 = rectStyle.AreaRect.Left - rectStyle.LeftWidth
                DF_BottomLinePoints.x2 = rectStyle.AreaRect.Right - 1 + rectStyle.RightWidth + DF_WideLineEndExtra
            Else
                DF_BottomLinePoints.x1 = rectStyle.AreaRect.Left
                DF_BottomLinePoints.x2 = rectStyle.AreaRect.Right - 1 + DF_WideLineEndExtra
            End If
            If DF_BottomLinePoints.x1 >= DF_BottomLinePoints.x2 Then DF_BottomLinePoints.x2 = CSng(DF_BottomLinePoints.x2 + 0.1)
        End If

        ' Flat draws at the computed points. Every other Appearance value takes Case Else.
        Select Case rectStyle.Appearance
            Case GridFrameAppearance.Flat
                If rectStyle.TopWidth > 0 Then
                    BGraphics.DrawLine(DF_PenTop, DF_TopLinePoints.x1, DF_TopLinePoints.y1, DF_TopLinePoints.x2, DF_TopLinePoints.y2)
                End If

                If rectStyle.BottomWidth > 0 Then
                    ' Right and bottom points are copied into the DOF_ fields before drawing; in
                    ' Flat the copies are used unchanged.
                    DOF_BottomLinePoints = DF_BottomLinePoints
                    BGraphics.DrawLine(DOF_PenBottom, DOF_BottomLinePoints.x1, DOF_BottomLinePoints.y1, DOF_BottomLinePoints.x2, DOF_BottomLinePoints.y2)
                End If
                If rectStyle.LeftWidth > 0 Then
                    BGraphics.DrawLine(DF_PenLeft, DF_LeftLinePoints.x1, DF_LeftLinePoints.y1, DF_LeftLinePoints.x2, DF_LeftLinePoints.y2)
                End If

                If rectStyle.RightWidth > 0 Then
                    DOF_RightLinePoints = DF_RightLinePoints
                    BGraphics.DrawLine(DOF_PenRight, DOF_RightLinePoints.x1, DOF_RightLinePoints.y1, DOF_RightLinePoints.x2, DOF_RightLinePoints.y2)
                End If
            Case Else
                'Outsetの時とは始点終点をずらしてあります。
                If rectStyle.TopWidth > 0 Then
                    ' The top line rises by one pixel and grows one pixel at each end. The row it
                    ' vacates, AreaRect.Top - 1, is painted by the top shading line further down.
                    BGraphics.DrawLine(DF_PenTop, DF_TopLinePoints.x1 - 1, DF_TopLinePoints.y1 - 1, DF_TopLinePoints.x2 + 1, DF_TopLinePoints.y2 - 1)
                End If

                If rectStyle.BottomWidth > 0 Then
                    ' The shift is applied to the copy, so DF_BottomLinePoints keeps the
                    ' Flat-position values.
                    DOF_BottomLinePoints = DF_BottomLinePoints
                    DOF_BottomLinePoints.x1 -= 1 : DOF_BottomLinePoints.y1 += 1 : DOF_BottomLinePoints.x2 += 1 : DOF_BottomLinePoints.y2 += 1
                    BGraphics.DrawLine(DOF_PenBottom, DOF_BottomLinePoints.x1, DOF_BottomLinePoints.y1, DOF_BottomLinePoints.x2, DOF_BottomLinePoints.y2)
                End If
                If rectStyle.LeftWidth > 0 Then
                    BGraphics.DrawLine(DF_PenLeft, DF_LeftLinePoints.x1 - 1, DF_LeftLinePoints.y1 - 1, DF_LeftLinePoints.x2 - 1, DF_LeftLinePoints.y2 + 1)
                End If

                If rectStyle.RightWidth > 0 Then
                    DOF_RightLinePoints = DF_RightLinePoints
                    DOF_RightLinePoints.x1 += 1 : DOF_RightLinePoints.y1 -= 1 : DOF_RightLinePoints.x2 += 1 : DOF_RightLinePoints.y2 += 1
                    BGraphics.DrawLine(DOF_PenRight, DOF_RightLinePoints.x1, DOF_RightLinePoints.y1, DOF_RightLinePoints.x2, DOF_RightLinePoints.y2)
                End If

                ' The vertical shading lines are skipped only when AreaRect.Width is -2 or less. A
                ' width of zero or -1 still draws them.
                If rectStyle.AreaRect.Width > -2 Then
                    If rectStyle.RightWidth > 0 Then
                        DOF_RectForShadow = rectStyle.AreaRect
                        ' The right shading line, at column AreaRect.Right, uses
                        ' BrightColorRatioA, while the left and top lines use ShadowColorRatioA.
                        ' DF_PenShadow's width is not set here, so the pen keeps whatever width it
                        ' already has.
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(rectStyle.RightColor, BrightColorRatioA)
                        BGraphics.DrawLine(DF_PenShadow, DOF_RectForShadow.Right, DOF_RectForShadow.Top - 1, DOF_RectForShadow.Right, DOF_RectForShadow.Bottom)
                    End If
                    If rectStyle.LeftWidth > 0 Then
                        DOF_RectForShadow = rectStyle.AreaRect
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(rectStyle.LeftColor, ShadowColorRatioA)
                        ' The left shading line sits at column Left - 1 and runs from Top - 1 to
                        ' Bottom, so it meets the top shading line at the corner pixel (Left - 1,
                        ' Top - 1).
                        BGraphics.DrawLine(DF_PenShadow, DOF_RectForShadow.Left - 1, DOF_RectForShadow.Top - 1, DOF_RectForShadow.Left - 1, DOF_RectForShadow.Bottom)
                    End If
                End If
                If rectStyle.AreaRect.Height > -2 Then
                    If rectStyle.BottomWidth > 0 Then
                        DOF_RectForShadow = rectStyle.AreaRect
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(rectStyle.BottomColor, BrightColorRatioA)
                        ' The bottom shading line runs along row AreaRect.Bottom from Left to
                        ' Right, so it shares the pixel (Right, Bottom) with the right shading
                        ' line.
                        BGraphics.DrawLine(DF_PenShadow, DOF_RectForShadow.Left, DOF_RectForShadow.Bottom, DOF_RectForShadow.Right, DOF_RectForShadow.Bottom)
                    End If
                    If rectStyle.TopWidth > 0 Then
                        DOF_RectForShadow = rectStyle.AreaRect
                        DF_PenShadow.Color = CkgKsFunc.ColorLightnessChange(rectStyle.TopColor, ShadowColorRatioA)
                        BGraphics.DrawLine(DF_PenShadow, DOF_RectForShadow.Left - 1, DOF_RectForShadow.Top - 1, DOF_RectForShadow.Right, DOF_RectForShadow.Top - 1)
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Paints each margin strip outside the grid with CKG.BackColor on BGraphics; a margin of zero
    ''' or less is skipped. Top and bottom strips span the full control width and left and right
    ''' strips the full height, so the corner squares are painted twice in the same color.
    ''' </summary>
    Private Sub DrawMarginsOutArea()
        'グリッドのマージン外を塗ります。
        DOF_BrushForMargins.Color = CKG.BackColor
        ' Each strip sets all four fields of DOF_RectForMargins, so no value carries over from the
        ' previous strip.
        If Me.MarginsA.Top > 0 Then
            DOF_RectForMargins.X = 0 : DOF_RectForMargins.Y = 0
            DOF_RectForMargins.Width = CKG.Width : DOF_RectForMargins.Height = Me.MarginsA.Top
            BGraphics.FillRectangle(DOF_BrushForMargins, DOF_RectForMargins)
        End If
        If Me.MarginsA.Left > 0 Then
            DOF_RectForMargins.X = 0 : DOF_RectForMargins.Y = 0
            DOF_RectForMargins.Width = Me.MarginsA.Left : DOF_RectForMargins.Height = CKG.Height
            BGraphics.FillRectangle(DOF_BrushForMargins, DOF_RectForMargins)
        End If
        If Me.MarginsA.Right > 0 Then
            ' Example: with a control width of 300 and a right margin of 5, the strip starts at x
            ' 295, is 5 wide and ends at the control's right edge.
            DOF_RectForMargins.X = CKG.Width - Me.MarginsA.Right : DOF_RectForMargins.Y = 0
            DOF_RectForMargins.Width = Me.MarginsA.Right : DOF_RectForMargins.Height = CKG.Height
            BGraphics.FillRectangle(DOF_BrushForMargins, DOF_RectForMargins)
        End If
        If Me.MarginsA.Bottom > 0 Then
            ' The bottom strip is measured up from CKG.Height in the same way, ending at the
            ' control's bottom edge.
            DOF_RectForMargins.X = 0 : DOF_RectForMargins.Y = CKG.Height - Me.MarginsA.Bottom
            DOF_RectForMargins.Width = CKG.Width : DOF_RectForMargins.Height = Me.MarginsA.Bottom
            BGraphics.FillRectangle(DOF_BrushForMargins, DOF_RectForMargins)
        End If
    End Sub
End Class
End Namespace
