' Exposes the settings of one column, or of a contiguous span of columns, of the grid, and sends
' every read and write to the per-setting stores held by the shared RaltaLia instance. The span
' runs from Col1 to Col2 inclusive. Getters consult only Col1, while setters write the same value
' to each index in the span. Each store call pairs row -1 with CellKind.Column. Adding and
' removing columns go through KsgOperationA, and frame and text styles are returned as new style
' objects that carry the same span.
Namespace Infrastructure
''' <summary>列を操作するための類を提供します。</summary>
Public Class Col
    ''' <summary>
    ''' Grid state shared with the rest of the control; every store, resource lookup, operation and
    ''' drawing flag used here is reached through it, and it is the only field the constructor sets.
    ''' </summary>
    Private CKG As RaltaLia
    ''' <summary>
    ''' Inclusive bounds of the column span; they are Friend and not set by the constructor, so code
    ''' in the assembly assigns them before use. When Col1 = Col2 the object stands for a single
    ''' column.
    ''' </summary>
    Friend Col1 As Integer, Col2 As Integer
    ''' <summary>
    ''' Loop counter kept as a field and used by several setters instead of a local; each loop
    ''' reassigns it from Col1 before reading it, so a value left by an earlier setter is never
    ''' used.
    ''' </summary>
    Private LoopC As Integer

    ''' <summary>指定した数の新しい列を作成します。</summary>
    ''' <param name="count">追加する列の数</param>
    ''' <exception cref="ArgumentException">この列が複数の列を表す場合に発生します。</exception>
    Public Sub Add(ByVal count As Integer)
        ' Insertion is defined only at a single position, so a span is rejected: Col1 = 3, Col2 =
        ' 5 throws, while Col1 = Col2 = 3 goes on to the insert.
        If Col1 <> Col2 Then
            ' The message text is looked up by key Err013 in the grid's resource manager.
            Throw New ArgumentException(CKG.ResMan.GetString("Err013"))
        End If

        ' Passes Col1 as the position and count unchanged; what happens to later columns, or to a
        ' zero or negative count, is decided by KsgOperationA.
        CKG.KsgOperationA.Add(Col1, count, CellKind.Column)
    End Sub

    ''' <summary>この列を削除します。</summary>
    Public Sub Remove()
        ' Unlike Add, removal accepts a span and hands both bounds to KsgOperationA, so a
        ' multi-column instance removes all of its columns in one call.
        CKG.KsgOperationA.Remove(Col1, Col2, CellKind.Column)
    End Sub

    ''' <summary>
    ''' この列の各行が複数行モードであるかどうかを取得または設定します。
    ''' </summary>
    ''' <returns>
    ''' 各行が複数行モードであれば<see langword="True"/>。
    ''' </returns>
    ''' <remarks>
    ''' デフォルトはエディタの値によります。(<see cref="KsgComboBox.MultiLine"/>,<see cref="KsgTextBox.Multiline"/>)
    ''' </remarks>
    Public Property MultiLine() As Boolean
        Get
            ' Reads only the first column of the span; with Col1 = 2 and Col2 = 4 this reports
            ' column 2 even if columns 3 and 4 were given other values through another instance.
            Return CKG.DicMultiLine.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As Boolean)
            ' Writes the value to every index from Col1 to Col2 inclusive, so with Col1 = 2 and
            ' Col2 = 4 columns 2, 3 and 4 change; every setter below follows this loop.
            For C As Integer = Col1 To Col2
                CKG.DicMultiLine.Edit(-1, C, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' この列の文字入力設定を取得または設定します。
    ''' </summary>
    ''' <returns>
    ''' この列の文字入力設定。
    ''' </returns>
    ''' <remarks>
    ''' デフォルトは<see cref="ImeMode.NoControl"/>です。
    ''' </remarks>
    Public Property ImeMode() As ImeMode
        Get
            Return CKG.DicImeMode.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As ImeMode)
            For C As Integer = Col1 To Col2
                CKG.DicImeMode.Edit(-1, C, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' この列からフォーカスを取得できるかどうか取得または設定します。
    ''' </summary>
    ''' <value><see langword="True"/>で取得できる。(既定値)</value>
    ''' <returns>この列からフォーカスを取得できれば<see langword="True"/></returns>
    Public Property CanFocus() As Boolean
        Get
            Return CKG.DicCanFocus.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As Boolean)
            For C As Integer = Col1 To Col2
                CKG.DicCanFocus.Edit(-1, C, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' この列のセルの値が編集可能であるかを取得または設定します。
    ''' </summary>
    ''' <value><see langword="True"/>で編集可能とする。(既定値)</value>
    ''' <returns>
    ''' この列の編集可能かを表す値。
    ''' </returns>
    ''' <remarks>
    ''' <see cref="CanFocus"/>が<see langword="False"/>のときにこの値を<see langword="False"/>にしても意味がありません。
    ''' </remarks>
    Public Property Editable() As Boolean
        Get
            ' Stored separately from CanFocus; this getter does not consult DicCanFocus, so it can
            ' return True for a column that cannot take focus.
            Return CKG.DicEditable.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As Boolean)
            For C As Integer = Col1 To Col2
                CKG.DicEditable.Edit(-1, C, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' この列のアイコンサイズを取得または設定します。
    ''' </summary>
    ''' <returns>
    ''' この列のアイコンサイズ。
    ''' </returns>
    Public Property IconSize() As IconSizes
        Get
            Return CKG.DicIconSize.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As IconSizes)
            For C As Integer = Col1 To Col2
                CKG.DicIconSize.Edit(-1, C, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' このコンボボックスのコレクションを操作します。
    ''' </summary>
    ''' <returns>
    ''' コレクション
    ''' </returns>
    Public Property ComboItem() As String()
        Get
            Return CKG.DicComboItem.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal value As String())
            ' The same array instance is passed to the Edit call for every column in the span.
            For C As Integer = Col1 To Col2
                CKG.DicComboItem.Edit(-1, C, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' このセルのタイプを取得または設定します。
    ''' </summary>
    ''' <returns>
    ''' セルのタイプ
    ''' </returns>
    ''' <remarks>
    ''' デフォルトは<see cref="CellTypes.TextBox"/>です。
    ''' </remarks>
    Public Property CellType() As CellTypes
        Get
            Return CKG.DicCellType.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal value As CellTypes)
            ' Same span loop as the setters above, but counting with the LoopC field.
            For LoopC = Col1 To Col2
                CKG.DicCellType.Edit(-1, LoopC, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' このセルの壁紙を取得または設定します。
    ''' </summary>
    ''' <value>セルの壁紙にする<see cref="Image"/></value>
    ''' <returns>セルの壁紙</returns>
    Public Property WallPaper() As Image
        Get
            Return CKG.DicWallPaper.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal value As Image)
            For LoopC = Col1 To Col2
                CKG.DicWallPaper.Edit(-1, LoopC, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' このセルの壁紙がタイル状に拡張されるかどうか、または拡大縮小されるかを取得または設定します。
    ''' </summary>
    ''' <value>
    ''' 壁紙の配置方針を表す<see cref="WallPaperPositions"/>。
    ''' </value>
    ''' <returns>
    ''' このセルの壁紙がタイル状に拡張されるかどうかを表す値。
    ''' </returns>
    Public Property WallPaperPosition() As WallPaperPositions
        Get
            Return CKG.DicWallPaperMethod.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal value As WallPaperPositions)
            For C As Integer = Col1 To Col2
                CKG.DicWallPaperMethod.Edit(-1, C, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' このセルが垂直方向と水平方向のどれにグラデーションを適用するかを取得または設定します。
    ''' </summary>
    ''' <returns>このセルが適用するグラデーションの方向</returns>
    Public Property BackColorGradient() As BackColorGradient
        Get
            Return CKG.DicBackColorGradient.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As BackColorGradient)
            For LoopC = Col1 To Col2
                CKG.DicBackColorGradient.Edit(-1, LoopC, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' 境界線の外観を取得または設定します。
    ''' </summary>
    ''' <value>セルの境界線の外観</value>
    ''' <returns>セルの境界線の外観</returns>
    Public Property Appearance() As CellFrameAppearance
        Get
            Return CKG.DicAppearance.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal value As CellFrameAppearance)
            For LoopC = Col1 To Col2
                CKG.DicAppearance.Edit(-1, LoopC, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' 列幅をマウスでサイズを変更できるかどうかを取得または設定します。
    ''' </summary>
    ''' <returns>
    ''' サイズ変更を許可するかどうかを表す値。
    ''' </returns>
    Public Property Resizing() As Boolean
        Get
            ' The store holds a code rather than a Boolean: 0 and 2 read as resizable, any other
            ' code as not, so a stored 3 or 1 gives False.
            Select Case CKG.DicResizing.GetValue(-1, Col1, CellKind.Column)
                Case 0, 2
                    Return True
                Case Else
                    Return False
            End Select
        End Get
        Set(ByVal value As Boolean)
            ' Only codes 2 and 3 are ever written here, never 0, so after any assignment the
            ' stored code is no longer 0 even when resizing stays allowed.
            If value Then
                For LoopC = Col1 To Col2
                    CKG.DicResizing.Edit(-1, LoopC, CellKind.Column, 2)
                Next
            Else
                For LoopC = Col1 To Col2
                    CKG.DicResizing.Edit(-1, LoopC, CellKind.Column, 3)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' グリッド上で列が可視状態にあるかどうかを取得または設定します。
    ''' </summary>
    ''' <value>
    ''' この列が可視状態であることを表す値。
    ''' </value>
    ''' <returns>この列が可視状態であることを表す値。</returns>
    Public Property Visible() As Boolean
        Get
            Return CKG.DicVisible.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal value As Boolean)
            For LoopC = Col1 To Col2
                CKG.DicVisible.Edit(-1, LoopC, CellKind.Column, Value)
            Next
            ' Flags the horizontal scroll data as updated, once after the loop even for a span;
            ' within this class only Visible raises that flag, and Width does not.
            CKG.DrawingA.ScrollIndexA.UpdatedHScrollData = True
        End Set
    End Property

    ''' <summary>
    ''' 列の幅を取得または設定します。
    ''' </summary>
    ''' <value>列の幅</value>
    ''' <returns>列の幅</returns>
    ''' <remarks>
    ''' 負の値を指定すると0になります。
    ''' </remarks>
    Public Property Width() As Integer
        Get
            Return CKG.DicWidth.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As Integer)
            ' Negative widths are clamped, so setting -5 stores 0 in each column of the span; zero
            ' and positive values are stored unchanged.
            If Value < 0 Then
                Value = 0
            End If
            For LoopC = Col1 To Col2
                CKG.DicWidth.Edit(-1, LoopC, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' 列の背景色を取得または設定します。
    ''' </summary>
    ''' <value>列の背景色</value>
    Public Property BackColor() As System.Drawing.Color
        Get
            Return CKG.DicBackColor.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            For LoopC = Col1 To Col2
                CKG.DicBackColor.Edit(-1, LoopC, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' 列の前景色を取得または設定します。
    ''' </summary>
    ''' <value>列の前景色</value>
    Public Property ForeColor() As System.Drawing.Color
        Get
            Return CKG.DicForeColor.GetValue(-1, Col1, CellKind.Column)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            For LoopC = Col1 To Col2
                CKG.DicForeColor.Edit(-1, LoopC, CellKind.Column, Value)
            Next
        End Set
    End Property

    ''' <summary>列の上境界線のスタイルを取得します。</summary>
    ''' <value>スタイルを読み込むだけのプロパティです。</value>
    Public ReadOnly Property TopFrameStyle() As CellFrameStyle
        Get
            ' Each call builds a new CellFrameStyle from the current span, with rows -1 to -1 and
            ' CellKind.Column; the bounds are copied as integers, so a style object already
            ' returned keeps the old span if Col1 or Col2 later change.
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Column, .PositionA = Position.Top, .Row1 = -1, .Row2 = -1, .Col1 = Col1, .Col2 = Col2}
        End Get
    End Property

    ''' <summary>列の下境界線のスタイルを取得します。</summary>
    ''' <value>スタイルを読み込むだけのプロパティです。</value>
    Public ReadOnly Property BottomFrameStyle() As CellFrameStyle
        Get
            ' Same construction as TopFrameStyle, differing only in Position.Bottom.
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Column, .PositionA = Position.Bottom, .Row1 = -1, .Row2 = -1, .Col1 = Col1, .Col2 = Col2}
        End Get
    End Property

    ''' <summary>列の左境界線のスタイルを取得します。</summary>
    ''' <value>スタイルを読み込むだけのプロパティです。</value>
    Public ReadOnly Property LeftFrameStyle() As CellFrameStyle
        Get
            ' Same construction, with Position.Left.
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Column, .PositionA = Position.Left, .Row1 = -1, .Row2 = -1, .Col1 = Col1, .Col2 = Col2}
        End Get
    End Property

    ''' <summary>列の右境界線のスタイルを取得します。</summary>
    ''' <value>スタイルを読み込むだけのプロパティです。</value>
    Public ReadOnly Property RightFrameStyle() As CellFrameStyle
        Get
            ' Same construction, with Position.Right.
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Column, .PositionA = Position.Right, .Row1 = -1, .Row2 = -1, .Col1 = Col1, .Col2 = Col2}
        End Get
    End Property

    ''' <summary>列の上下左右境界線のスタイルを取得します。</summary>
    ''' <value>スタイルを読み込むだけのプロパティです。</value>
    Public ReadOnly Property AllFrameStyle() As CellFrameStyle
        Get
            ' Passes Position.All as a single value rather than four edge objects; how it applies
            ' to each edge is left to CellFrameStyle.
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Column, .PositionA = Position.All, .Row1 = -1, .Row2 = -1, .Col1 = Col1, .Col2 = Col2}
        End Get
    End Property

    ''' <summary>列の文字列領域のスタイルを取得します。</summary>
    ''' <value>スタイルを読み込むだけのプロパティです。</value>
    Public ReadOnly Property TextStyle() As TextStyle
        Get
            ' TextStyle receives the same span and row markers but no position, since it covers
            ' the text area rather than an edge.
            Return New TextStyle(CKG) With {.CellTypeA = CellKind.Column, .Row1 = -1, .Row2 = -1, .Col1 = Col1, .Col2 = Col2}
        End Get
    End Property

    ''' <summary>
    ''' Stores only the grid reference; Col1 and Col2 stay at their default 0 until assigned, so a
    ''' new instance addresses column 0 alone.
    ''' </summary>
    Public Sub New(ByVal RaltaLiaA As RaltaLia)
        CKG = RaltaLiaA
    End Sub
End Class
End Namespace
