' Exposes one rectangular block of grid cells, Row1..Row2 by Col1..Col2 inclusive, as a set of
' settable properties, while all real state lives in the owning RaltaLia instance. Style setters
' walk every cell in the block and write to the owner's per-property dictionaries under
' CellKind.Cell, and every getter reads only the top-left cell. Value-like properties pass the
' whole block to ValuesA in one call. Geometry and merge operations accept only a single-cell
' block and throw otherwise. A merge change runs CheckMerge, then DeleteMerge, then rewrites
' DicMerge entries, using MergeInfo fields kept on the instance.
Option Explicit On
Option Strict On

Namespace Infrastructure
''' <summary>
''' セルの設定を操作するクラス
''' </summary>
Public Class Cell
    ''' <summary>
    ''' Owning grid that supplies every dictionary, resource string and drawing datum used here; it
    ''' is assigned only by the constructor and never replaced.
    ''' </summary>
    Private CKG As RaltaLia

    ''' <summary>
    ''' Inclusive block bounds read by every loop below; if Row1 &gt; Row2 or Col1 &gt; Col2 the
    ''' setter loops do nothing, while getters still read (Row1, Col1).
    ''' </summary>
    Friend Row1 As Integer
    Friend Col1 As Integer
    Friend Row2 As Integer
    Friend Col2 As Integer

    ''' <summary>
    ''' Working MergeInfo values for the merge helpers; each is assigned before it is read within
    ''' the same call, and nothing outside the merge code reads them.
    ''' </summary>
    Private MergeData As MergeInfo
    Private MergeNewData As MergeInfo
    Private MergedNewData As MergeInfo
    Private CheckMergeData As MergeInfo

    ''' <summary>
    ''' セルの複数行対応プロパティ
    ''' </summary>
    Public Property MultiLine As Boolean
        Get
            ' For a multi-cell block this returns the top-left cell's setting, even if other cells
            ' in the block differ.
            Return CKG.DicMultiLine.GetValue(Me.Row1, Me.Col1, CellKind.Cell)
        End Get
        Set(ByVal value As Boolean)
            ' Writes each cell of the block; for example Row1=2, Row2=3, Col1=0, Col2=1 edits the
            ' four entries (2,0), (2,1), (3,0) and (3,1).
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicMultiLine.Edit(R, C, CellKind.Cell, value)
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' フレームの領域を返す(外枠を含む)
    ''' </summary>
    Public ReadOnly Property FlameRect As Rectangle
        Get
            ' Geometry exists only for one cell, so any block wider or taller than one cell throws
            ' with resource text Err014.
            If Me.Row1 <> Me.Row2 OrElse Me.Col1 <> Me.Col2 Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err014"))
            End If
            Dim posA As PositionInfo
            ' The grid index is mapped to a drawing-array position, and a rectangle is computed
            ' only when both row and column fall InRect; otherwise an empty Rectangle is returned.
            posA = CKG.KsFunction.PosFromIndex(Me.Row1, Me.Col1)
            If posA.OutOfCol = OutOfRangePos.InRect AndAlso posA.OutOfRow = OutOfRangePos.InRect Then
                Dim TempRect As Rectangle
                ' Any failure while reading the drawing array is rethrown as
                ' InvalidAccessException with resource text Err044.
                Try
                    TempRect = CKG.DrawingA.DAT_ArrayCell(posA.RowPos, posA.ColPos).AreaRectForFlame
                Catch ex As Exception
                    Throw New InvalidAccessException(CKG.ResMan.GetString("Err044"))
                End Try

                ' Clips the frame to the right and bottom edges of AreaRect2, e.g. X=90, Width=30,
                ' AreaRect2.Right=100 gives Width 10; unlike InnerRect, there is no check that
                ' AreaRect2 has been given a positive size.
                If TempRect.Right > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right Then
                    TempRect.Width = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - TempRect.X
                End If
                If TempRect.Bottom > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom Then
                    TempRect.Height = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - TempRect.Y
                End If
                ' Offsets the grid-relative rectangle by the owner's Left and Top.
                TempRect.X = TempRect.X + CKG.Left
                TempRect.Y = TempRect.Y + CKG.Top
                FlameRect = TempRect
            Else
                FlameRect = New Rectangle
            End If
        End Get
    End Property

    ''' <summary>
    ''' セルの中身の四角を返す(AreaRect2が設定されている場合には範囲内)
    ''' </summary>
    Public ReadOnly Property InnerRect As Rectangle
        Get
            ' An out-of-range cell gives an empty rectangle, which equals Nothing, so it is
            ' returned at once without clipping or the Left/Top offset.
            Dim TempRect As Rectangle = GetInnerRect()
            If TempRect = Nothing Then
                Return Nothing
            End If
            'AreaRect2が設定されている時は、制限する
            If CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right > 0 AndAlso TempRect.Right > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right Then
                TempRect.Width = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - TempRect.X
            End If
            If CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom > 0 AndAlso TempRect.Bottom > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom Then
                TempRect.Height = CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - TempRect.Y
            End If
            TempRect.X = TempRect.X + CKG.Left
            TempRect.Y = TempRect.Y + CKG.Top
            Return TempRect
        End Get
    End Property

    ''' <summary>
    ''' セルの中身の四角を返す（利用するプロパティにより内部処理を変更）
    ''' </summary>
    Private Function GetInnerRect() As Rectangle
        ' Same single-cell rule as FlameRect; InnerRect and InnerRectSize both inherit this throw.
        If Me.Row1 <> Me.Row2 OrElse Me.Col1 <> Me.Col2 Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err014"))
        End If
        ' MakeData runs before the position lookup and array read here, whereas FlameRect reads
        ' the drawing array without calling it first.
        CKG.DrawingA.MakeData()
        Dim posA As PositionInfo
        posA = CKG.KsFunction.PosFromIndex(Me.Row1, Me.Col1)
        If posA.OutOfCol = OutOfRangePos.InRect AndAlso posA.OutOfRow = OutOfRangePos.InRect Then
            Dim TempRect As Rectangle
            Try
                TempRect = CKG.DrawingA.DAT_ArrayCell(posA.RowPos, posA.ColPos).AreaRect
            Catch ex As Exception
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err044"))
            End Try
            GetInnerRect = TempRect
        Else
            GetInnerRect = New Rectangle
        End If
    End Function

    ''' <summary>
    ''' セルの中身のサイズを返す(AreaRect2が設定されている場合には範囲に関係なく全体サイズ)
    ''' </summary>
    Public ReadOnly Property InnerRectSize As Size
        Get
            ' Takes the size of the unclipped, unshifted rectangle, so the full cell size is
            ' returned even when AreaRect2 would cut it; a cell out of range yields 0 x 0.
            Dim TempRect As Rectangle = GetInnerRect()
            InnerRectSize.Height = TempRect.Height
            InnerRectSize.Width = TempRect.Width
        End Get
    End Property

    ''' <summary>
    ''' 中味を別のセルにコピー
    ''' </summary>
    ''' <param name="destinationRow">コピー先開始行番号</param>
    ''' <param name="destinationCol">コピー先開始列番号</param>
    ''' <param name="withValue">中身を転送するか？True:転送する　False:転送しない</param>
    ''' <param name="withFrameStyle">内枠のスタイルも転送するか？マージされている時は転送しない</param>
    ''' <param name="withMerge">内枠のマージ情報も転送するか？</param>
    Public Sub CopyTo(destinationRow As Integer, destinationCol As Integer, Optional withValue As Boolean = True, Optional withFrameStyle As Boolean = True, Optional withMerge As Boolean = True)
        ' Only a single row is enforced, with resource text Err015; columns are not checked, and
        ' all copied settings come from the top-left cell through the getters.
        If Me.Row1 <> Me.Row2 Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err015"))
        End If

        ' Destination must be a valid index, 0 <= row < Rows and 0 <= col < Cols; with Rows=10,
        ' destinationRow=10 throws with Err045.
        If destinationRow < 0 OrElse destinationRow >= CKG.DicGrid.Rows OrElse destinationCol < 0 OrElse destinationCol >= CKG.DicGrid.Cols Then
            Throw New InvalidAccessException(CKG.ResMan.GetString("Err045"))
        End If

        ' Destination view from the owner; each assignment below goes through its setters, so
        ' every side effect of a setter also happens here.
        Dim TempCell As Cell = CKG.Cell(destinationRow, destinationCol)

        '書式部分コピー
        With TempCell
            .BackColorGradient = Me.BackColorGradient
            .Appearance = Me.Appearance
            .BackColor = Me.BackColor
            .ForeColor = Me.ForeColor
            .WallPaper = Me.WallPaper
            .WallPaperPosition = Me.WallPaperPosition
            .Editable = Me.Editable
            .ComboItem = Me.ComboItem
            .IconSize = Me.IconSize
            ' CellType is set before TextStyle is copied, so if it forces ProgressBar alignment,
            ' the copied text style then overwrites that alignment.
            .CellType = Me.CellType
            .ImeMode = Me.ImeMode
            .MultiLine = Me.MultiLine
            ' MergeDown is applied before MergeRight, and each setter calls Merge with the
            ' destination's current other extent. For a source merged 2 right and 1 down, the
            ' destination first merges (currentRight, 1) and then (2, 1), and either step may
            ' throw during validation.
            If withMerge Then
                .MergeDown = Me.MergeDown
                .MergeRight = Me.MergeRight
            End If
            If withFrameStyle Then
                ' Frame styles are copied only from an unmerged source, meaning both extents are
                ' 0.
                If Me.MergeDown = 0 AndAlso Me.MergeRight = 0 Then
                    Me.TopFrameStyle.CopyTo(.TopFrameStyle)
                    Me.LeftFrameStyle.CopyTo(.LeftFrameStyle)
                    Me.RightFrameStyle.CopyTo(.RightFrameStyle)
                    Me.BottomFrameStyle.CopyTo(.BottomFrameStyle)
                End If
            End If
            Me.TextStyle.CopyTo(.TextStyle)
        End With

        TempCell = Nothing

        '値コピー
        If withValue Then
            ' Values move from the source's top-left cell to the destination through ValuesA with
            ' all six flags set True.
            CKG.ValuesA.CopyTo(Me.Row1, Me.Col1, destinationRow, destinationCol, True, True, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' 日本語入力モード設定プロパティ
    ''' </summary>
    Public Property ImeMode As ImeMode
        Get
            ' Stored as an Integer in the dictionary and cast back to ImeMode here; the setter
            ' stores CInt(value).
            ImeMode = CType(CKG.DicImeMode.GetValue(Me.Row1, Me.Col1, CellKind.Cell), ImeMode)
        End Get
        Set(ByVal value As ImeMode)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicImeMode.Edit(R, C, CellKind.Cell, CInt(value))
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' Focus対象設定プロパティ
    ''' </summary>
    Public Property CanFocus As Boolean
        Get
            ' Reads only the top-left cell; the setter below marks every cell of the block.
            Return CKG.DicCanFocus.GetValue(Me.Row1, Me.Col1, CellKind.Cell)
        End Get
        Set(ByVal value As Boolean)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicCanFocus.Edit(R, C, CellKind.Cell, value)
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' 編集対象設定プロパティ
    ''' </summary>
    Public Property Editable As Boolean
        Get
            Return CKG.DicEditable.GetValue(Me.Row1, Me.Col1, CellKind.Cell)
        End Get
        Set(ByVal value As Boolean)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicEditable.Edit(R, C, CellKind.Cell, value)
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' セルに適用するアイコンのサイズを設定するプロパティ
    ''' </summary>
    Public Property IconSize As IconSizes
        Get
            IconSize = CType(CKG.DicIconSize.GetValue(Me.Row1, Me.Col1, CellKind.Cell), IconSizes)
        End Get
        Set(ByVal value As IconSizes)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicIconSize.Edit(R, C, CellKind.Cell, CInt(value))
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' セルのIcon設定プロパティ
    ''' </summary>
    Public Property Icon As Icon
        Get
            ' Unlike the dictionary-backed properties, the setter hands the whole block to ValuesA
            ' in one call instead of looping here.
            Return CKG.ValuesA.Icon(Me.Row1, Me.Col1)
        End Get
        Set(ByVal value As Icon)
            CKG.ValuesA.Icon(Me.Row1, Me.Col1, Me.Row2, Me.Col2) = value
        End Set
    End Property

    ''' <summary>
    ''' セルのCellToolTip設定プロパティ
    ''' </summary>
    Public Property CellToolTip As String
        Get
            Return CKG.ValuesA.CellToolTip(Me.Row1, Me.Col1)
        End Get
        Set(ByVal value As String)
            CKG.ValuesA.CellToolTip(Me.Row1, Me.Col1, Me.Row2, Me.Col2) = value
        End Set
    End Property

    ''' <summary>
    '''  ComboList設定プロパティ
    ''' </summary>
    Public Property ComboItem() As String()
        Get
            ' The getter returns whatever array the dictionary holds for the top-left cell; the
            ' setter passes the same array to every cell in the block.
            Return CKG.DicComboItem.GetValue(Me.Row1, Me.Col1, CellKind.Cell)
        End Get
        Set(ByVal value As String())
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicComboItem.Edit(R, C, CellKind.Cell, value)
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' セルタイプ設定プロパティ
    ''' </summary>
    Public Property CellType As CellTypes
        Get
            ' The enum is stored as an Integer; the getter casts it back to CellTypes.
            CellType = CType(CKG.DicCellType.GetValue(Me.Row1, Me.Col1, CellKind.Cell), CellTypes)
        End Get
        Set(ByVal value As CellTypes)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicCellType.Edit(R, C, CellKind.Cell, CInt(value))
                    ' Choosing ProgressBar also sets CenterCenter alignment for the whole block on
                    ' each pass of the loop; choosing any other type leaves the alignment as it
                    ' is.
                    If value = CellTypes.ProgressBar Then
                        Me.TextStyle.Alignment = StringAlignmentHV.CenterCenter
                    End If
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' 壁紙設定プロパティ
    ''' </summary>
    Public Property WallPaper As Image
        Get
            WallPaper = CKG.DicWallPaper.GetValue(Me.Row1, Me.Col1, CellKind.Cell)
        End Get
        Set(ByVal value As Image)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicWallPaper.Edit(R, C, CellKind.Cell, value)
                Next
            Next
        End Set
    End Property

    ''' <summary>
    '''  壁紙位置設定プロパティ
    ''' </summary>
    Public Property WallPaperPosition As WallPaperPositions
        Get
            ' Stored in DicWallPaperMethod as an Integer and cast back to WallPaperPositions.
            WallPaperPosition = CType(CKG.DicWallPaperMethod.GetValue(Me.Row1, Me.Col1, CellKind.Cell), WallPaperPositions)
        End Get
        Set(ByVal value As WallPaperPositions)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicWallPaperMethod.Edit(R, C, CellKind.Cell, CInt(value))
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' 値設定プロパティ
    ''' </summary>
    Public Property Value() As Object
        Get
            ' Reads the top-left cell; the setter assigns the same value across the whole block
            ' through ValuesA.
            Value = CKG.ValuesA(Me.Row1, Me.Col1)
        End Get
        Set(ByVal value As Object)
            CKG.ValuesA(Me.Row1, Me.Col1, Me.Row2, Me.Col2) = value
        End Set
    End Property

    ''' <summary>
    ''' コメントプロパティ
    ''' </summary>
    Public Property Comment() As String
        Get
            Return CKG.ValuesA.Comment(Me.Row1, Me.Col1)
        End Get
        Set(ByVal value As String)
            CKG.ValuesA.Comment(Me.Row1, Me.Col1, Me.Row2, Me.Col2) = value
        End Set
    End Property

    ''' <summary>
    ''' Dataプロパティ
    ''' </summary>
    Public Property Data() As String
        Get
            Return CKG.ValuesA.Data(Me.Row1, Me.Col1)
        End Get
        Set(ByVal value As String)
            CKG.ValuesA.Data(Me.Row1, Me.Col1, Me.Row2, Me.Col2) = value
        End Set
    End Property

    ''' <summary>
    ''' 式プロパティ
    ''' </summary>
    Public Property Expression() As String
        Get
            Return CKG.ValuesA.Expression(Me.Row1, Me.Col1)
        End Get
        Set(ByVal value As String)
            CKG.ValuesA.Expression(Me.Row1, Me.Col1, Me.Row2, Me.Col2) = value
        End Set
    End Property


    ''' <summary>
    ''' バックの塗りモードの設定プロパティ(RowColumnStyle内でのみ使用可能)
    ''' </summary>
    Public Property BackColorGradient As BackColorGradient
        Get
            ' Stored as an Integer and cast back to the BackColorGradient enum.
            BackColorGradient = CType(CKG.DicBackColorGradient.GetValue(Me.Row1, Me.Col1, CellKind.Cell), BackColorGradient)
        End Get
        Set(ByVal value As BackColorGradient)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicBackColorGradient.Edit(R, C, CellKind.Cell, CInt(value))
                Next
            Next
        End Set
    End Property

    ''' <summary>
    '''  セルのフレームの外観の設定プロパティ
    ''' </summary>
    Public Property Appearance As CellFrameAppearance
        Get
            Appearance = CType(CKG.DicAppearance.GetValue(Me.Row1, Me.Col1, CellKind.Cell), CellFrameAppearance)
        End Get
        Set(ByVal value As CellFrameAppearance)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicAppearance.Edit(R, C, CellKind.Cell, CInt(value))
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' 背景色の設定プロパティ
    ''' </summary>
    Public Property BackColor As Color
        Get
            Return CKG.DicBackColor.GetValue(Me.Row1, Me.Col1, CellKind.Cell)
        End Get
        Set(ByVal value As Color)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicBackColor.Edit(R, C, CellKind.Cell, value)
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' 前景色の設定プロパティ
    ''' </summary>
    Public Property ForeColor As Color
        Get
            Return CKG.DicForeColor.GetValue(Me.Row1, Me.Col1, CellKind.Cell)
        End Get
        Set(ByVal value As Color)
            For R As Integer = Me.Row1 To Me.Row2
                For C As Integer = Me.Col1 To Me.Col2
                    CKG.DicForeColor.Edit(R, C, CellKind.Cell, value)
                Next
            Next
        End Set
    End Property

    ''' <summary>
    ''' マージが可能かチェックする
    ''' </summary>
    Private Function CheckMerge(row As Integer, col As Integer, mright As Integer, mdown As Integer) As Boolean
        ' Visits every cell of the proposed block, inclusive, so mright=1, mdown=0 checks two
        ' cells. A cell merged into a different anchor, or a cell that is itself an anchor other
        ' than (row, col), throws Err024 with its position. For example, anchor (2,3) over a cell
        ' (3,4) owned by anchor (3,3) throws with "R3C4". Re-merging the same anchor to a larger
        ' or smaller size passes, and the function returns True or throws, never False.
        For R As Integer = row To row + mdown
            For C As Integer = col To col + mright
                CheckMergeData = CKG.DicMerge.GetValue(R, C)
                If CheckMergeData.IsMerged Then
                    If CheckMergeData.MergeRow <> row Or CheckMergeData.MergeCol <> col Then
                        Throw New ArgumentException(CKG.ResMan.GetString("Err024") & " R" & CStr(R) & "C" & CStr(C))
                    End If
                End If
                If CheckMergeData.IsMerge Then
                    If R <> row Or C <> col Then
                        Throw New ArgumentException(CKG.ResMan.GetString("Err024") & " R" & CStr(R) & "C" & CStr(C))
                    End If
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' マージを削除する
    ''' </summary>
    Private Sub DeleteMerge(row As Integer, col As Integer)
        ' Uses the extents stored at (row, col) to delete that entry and every covered entry; an
        ' unmerged cell has extents 0 and loses only its own entry, while MergeRight=2,
        ' MergeDown=1 removes six entries.
        MergeData = CKG.DicMerge.GetValue(row, col)
        For R As Integer = row To row + MergeData.MergeDown
            For C As Integer = col To col + MergeData.MergeRight
                CKG.DicMerge.Delete(R, C, CellKind.Cell)
            Next
        Next
    End Sub

    ''' <summary>
    ''' セルをマージする
    ''' </summary>
    Private Sub Merge(mright As Integer, mdown As Integer)
        ' Validation runs in order: single cell (Err016), non-negative extents (Err018, Err019),
        ' no crossing of the fixed-row or fixed-column boundary, then the grid size.
        If Me.Row1 <> Me.Row2 OrElse Me.Col1 <> Me.Col2 Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err016"))
        End If
        If mright < 0 Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err018"))
        End If
        If mdown < 0 Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err019"))
        End If
        ' A block may not start among the fixed rows and reach past them; with FixedRows=1, Row1=0
        ' and mdown=1, 0+1 >= 1 throws Err020.
        If Me.Row1 < CKG.DicGrid.FixedRows AndAlso Me.Row1 + mdown >= CKG.DicGrid.FixedRows Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err020"))
        End If
        If Me.Col1 < CKG.DicGrid.FixedCols AndAlso Me.Col1 + mright >= CKG.DicGrid.FixedCols Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err021"))
        End If
        ' The block must end on the last row or earlier; with Rows=10, Row1=8 and mdown=2, 10 > 9
        ' throws Err022.
        If Me.Row1 + mdown > CKG.DicGrid.Rows - 1 Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err022"))
        End If
        If Me.Col1 + mright > CKG.DicGrid.Cols - 1 Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err023"))
        End If

        ' Reached only if CheckMerge did not throw, since it never returns False.
        If CheckMerge(Me.Row1, Me.Col1, mright, mdown) = True Then
            ' The anchor entry carries the extents, and the covered entries carry the anchor's
            ' coordinates; both keep the extents in MergeOrgRight and MergeOrgDown. Each starts
            ' from MergeNothing.
            MergeNewData = CKG.DicMerge.MergeNothing
            MergeNewData.MergeRight = mright
            MergeNewData.MergeDown = mdown
            MergeNewData.MergeOrgRight = mright
            MergeNewData.MergeOrgDown = mdown

            MergedNewData = CKG.DicMerge.MergeNothing
            MergedNewData.MergeRow = Me.Row1
            MergedNewData.MergeCol = Me.Col1
            MergedNewData.MergeOrgRight = mright
            MergedNewData.MergeOrgDown = mdown

            '一旦,マージとマージされたデータ部分を削除
            DeleteMerge(Me.Row1, Me.Col1)

            'マージとマージされたデータの再設定
            If Not (mright = 0 And mdown = 0) Then '上で削除されているので,0と0の時には再設定する必要なし
                For R As Integer = Me.Row1 To Me.Row1 + mdown
                    For C As Integer = Me.Col1 To Me.Col1 + mright
                        If R = Me.Row1 And C = Me.Col1 Then
                            ' Only the anchor gets MergeNewData; it is not passed to
                            ' DeleteCellProperty and its frames are the source for the copies
                            ' below.
                            CKG.DicMerge.Edit(R, C, MergeNewData)
                        Else
                            CKG.DicMerge.Edit(R, C, MergedNewData)
                            ' Each covered cell loses its own properties through
                            ' DeleteCellProperty with all four flags True, before its edge frames
                            ' are rewritten.
                            CKG.KsgOperationA.DeleteCellProperty(R, C, True, True, True, True)
                            ' The four edge tests are independent, so a corner cell such as the
                            ' bottom-right takes two frame sides. Each field is written only when
                            ' it differs from the anchor's.
                            If R = Me.Row1 Then
                                'TopFrameStyleのコピー
                                If CKG.Cell(R, C).TopFrameStyle.Color <> Me.TopFrameStyle.Color Then
                                    CKG.Cell(R, C).TopFrameStyle.Color = Me.TopFrameStyle.Color
                                End If
                                If Not CKG.Cell(R, C).TopFrameStyle.CompoundArray.SequenceEqual(Me.TopFrameStyle.CompoundArray) Then
                                    CKG.Cell(R, C).TopFrameStyle.CompoundArray = Me.TopFrameStyle.CompoundArray
                                End If
                                If CKG.Cell(R, C).TopFrameStyle.Width <> Me.TopFrameStyle.Width Then
                                    CKG.Cell(R, C).TopFrameStyle.Width = Me.TopFrameStyle.Width
                                End If
                            End If
                            ' Cells in the anchor's column below it take the anchor's left frame.
                            If C = Me.Col1 Then
                                'LeftFrameStyleのコピー
                                If CKG.Cell(R, C).LeftFrameStyle.Color <> Me.LeftFrameStyle.Color Then
                                    CKG.Cell(R, C).LeftFrameStyle.Color = Me.LeftFrameStyle.Color
                                End If
                                If Not CKG.Cell(R, C).LeftFrameStyle.CompoundArray.SequenceEqual(Me.LeftFrameStyle.CompoundArray) Then
                                    CKG.Cell(R, C).LeftFrameStyle.CompoundArray = Me.LeftFrameStyle.CompoundArray
                                End If
                                If CKG.Cell(R, C).LeftFrameStyle.Width <> Me.LeftFrameStyle.Width Then
                                    CKG.Cell(R, C).LeftFrameStyle.Width = Me.LeftFrameStyle.Width
                                End If
                            End If
                            ' Cells on the block's last row, Row1 + mdown, take the anchor's
                            ' bottom frame.
                            If R = Me.Row1 + mdown Then
                                'BottomFrameStyleのコピー
                                If CKG.Cell(R, C).BottomFrameStyle.Color <> Me.BottomFrameStyle.Color Then
                                    CKG.Cell(R, C).BottomFrameStyle.Color = Me.BottomFrameStyle.Color
                                End If
                                If Not CKG.Cell(R, C).BottomFrameStyle.CompoundArray.SequenceEqual(Me.BottomFrameStyle.CompoundArray) Then
                                    CKG.Cell(R, C).BottomFrameStyle.CompoundArray = Me.BottomFrameStyle.CompoundArray
                                End If
                                If CKG.Cell(R, C).BottomFrameStyle.Width <> Me.BottomFrameStyle.Width Then
                                    CKG.Cell(R, C).BottomFrameStyle.Width = Me.BottomFrameStyle.Width
                                End If
                            End If
                            ' Cells in the block's last column, Col1 + mright, take the anchor's
                            ' right frame.
                            If C = Me.Col1 + mright Then
                                'RightFrameStyleのコピー
                                If CKG.Cell(R, C).RightFrameStyle.Color <> Me.RightFrameStyle.Color Then
                                    CKG.Cell(R, C).RightFrameStyle.Color = Me.RightFrameStyle.Color
                                End If
                                If Not CKG.Cell(R, C).RightFrameStyle.CompoundArray.SequenceEqual(Me.RightFrameStyle.CompoundArray) Then
                                    CKG.Cell(R, C).RightFrameStyle.CompoundArray = Me.RightFrameStyle.CompoundArray
                                End If
                                If CKG.Cell(R, C).RightFrameStyle.Width <> Me.RightFrameStyle.Width Then
                                    CKG.Cell(R, C).RightFrameStyle.Width = Me.RightFrameStyle.Width
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' マージ設定(右方向への結合)
    ''' </summary>
    Public Property MergeRight As Integer
        Get
            ' Reads the extent stored at this cell's own DicMerge entry.
            Return CKG.DicMerge.GetValue(Me.Row1, Me.Col1).MergeRight
        End Get
        Set(ByVal value As Integer)
            ' Keeps the stored down extent and rebuilds the whole merge through Merge, so full
            ' validation runs again; setting 0 while MergeDown is 0 only clears the merge.
            Merge(value, CKG.DicMerge.GetValue(Me.Row1, Me.Col1).MergeDown)
        End Set
    End Property

    ''' <summary>
    ''' マージ設定(下方向への結合)
    ''' </summary>
    Public Property MergeDown As Integer
        Get
            Return CKG.DicMerge.GetValue(Me.Row1, Me.Col1).MergeDown
        End Get
        Set(ByVal value As Integer)
            ' Mirror of MergeRight: the stored right extent is kept and Merge rebuilds the block
            ' with the new down extent.
            Merge(CKG.DicMerge.GetValue(Me.Row1, Me.Col1).MergeRight, value)
        End Set
    End Property

    ''' <summary>
    ''' セルのマージを解除する
    ''' </summary>
    Public Sub MergeOpen()
        ' Requires a single cell (Err017) and clears the merge recorded at that cell's own
        ' DicMerge entry.
        If Me.Row1 <> Me.Row2 OrElse Me.Col1 <> Me.Col2 Then
            Throw New ArgumentException(CKG.ResMan.GetString("Err017"))
        End If
        DeleteMerge(Me.Row1, Me.Col1)
    End Sub

    ''' <summary>
    '''  上枠の設定
    ''' </summary>
    Public ReadOnly Property TopFrameStyle As CellFrameStyle
        Get
            ' Each read builds a new CellFrameStyle for the same owner, block and side, so no
            ' frame state is kept on this object between reads.
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Cell,
                                                     .PositionA = Position.Top,
                                                     .Row1 = Me.Row1, .Row2 = Me.Row2,
                                                     .Col1 = Me.Col1, .Col2 = Me.Col2}
        End Get
    End Property

    ''' <summary>
    ''' 下枠の設定
    ''' </summary>
    Public ReadOnly Property BottomFrameStyle As CellFrameStyle
        Get
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Cell,
                                                       .PositionA = Position.Bottom,
                                                       .Row1 = Me.Row1, .Row2 = Me.Row2,
                                                       .Col1 = Me.Col1, .Col2 = Me.Col2}
        End Get
    End Property

    ''' <summary>
    ''' 左枠の設定
    ''' </summary>
    Public ReadOnly Property LeftFrameStyle As CellFrameStyle
        Get
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Cell,
                                                       .PositionA = Position.Left,
                                                       .Row1 = Me.Row1, .Row2 = Me.Row2,
                                                       .Col1 = Me.Col1, .Col2 = Me.Col2}
        End Get
    End Property

    ''' <summary>
    ''' 右枠の設定
    ''' </summary>
    Public ReadOnly Property RightFrameStyle As CellFrameStyle
        Get
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Cell,
                                                       .PositionA = Position.Right,
                                                       .Row1 = Me.Row1, .Row2 = Me.Row2,
                                                       .Col1 = Me.Col1, .Col2 = Me.Col2}
        End Get
    End Property

    ''' <summary>
    ''' すべての枠の設定
    ''' </summary>
    Public ReadOnly Property AllFrameStyle As CellFrameStyle
        Get
            ' Same pattern with Position.All, covering every side of the block in one object.
            Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Cell,
                                                       .PositionA = Position.All,
                                                       .Row1 = Me.Row1, .Row2 = Me.Row2,
                                                       .Col1 = Me.Col1, .Col2 = Me.Col2}
        End Get
    End Property

    ''' <summary>
    ''' テキストプロパティ
    ''' </summary>
    Public ReadOnly Property TextStyle As TextStyle
        Get
            ' A fresh TextStyle bound to the same owner and block on every read, like the frame
            ' styles.
            Return New TextStyle(CKG) With {.CellTypeA = CellKind.Cell, .Row1 = Me.Row1, .Row2 = Me.Row2, .Col1 = Me.Col1, .Col2 = Me.Col2}
        End Get
    End Property

    ''' <summary>
    ''' Only the owner is set; the bounds keep their Integer default of 0 until assigned, so a new
    ''' instance addresses cell (0,0).
    ''' </summary>
    Public Sub New(RaltaLiaA As RaltaLia)
        CKG = RaltaLiaA
    End Sub
End Class

End Namespace
