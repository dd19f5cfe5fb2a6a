' Keeps a grid's per-cell property stores in step when rows or columns are inserted or removed,
' and offers default-cell and row-range property accessors over those same stores. KfgOperation
' handles the structural edits: it builds a DictMerge.MergeAdjust, calls RemoveMerge, shifts each
' Dic store of the shared RaltaLia, and then calls NewMerge. DefaultCell reads and writes each
' store at index (-1, -1) with CellKind.DefaultCell. Row reads from its first row and writes
' across its whole Row1..Row2 range with CellKind.Row. All three classes hold the RaltaLia given
' to their constructors, so edits through any of them land in the same stores.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infrastructure
    ''' <summary>
    ''' Applies row and column inserts and removals to every per-cell store of one RaltaLia, and
    ''' clears single cells, keeping the stores aligned with each other.
    ''' </summary>
    Friend Class KfgOperation
        ''' <summary>
        ''' Shared grid state whose Dic stores, DicGrid size counters and focus this class edits; it
        ''' is assigned only by the constructor.
        ''' </summary>
        Private CKG As RaltaLia

        ''' <summary>
        ''' Inserts count rows or columns starting at firstIndex. The MergeAdjust is built before
        ''' anything moves, with -1 as its lastIndex because only a count applies. The Rows or Cols
        ''' counter is raised before RemoveMerge and before any store shifts, whereas Remove lowers
        ''' it afterwards. Each store listed here also appears in Remove, so inserts and removals
        ''' shift the same set of stores.
        ''' </summary>
        Friend Sub Add(firstIndex As Integer, count As Integer, cellTypeA As CellKind)
            Dim ma As New DictMerge.MergeAdjust(CKG, firstIndex, -1, count, cellTypeA, AddRemove.Add)

            ' A CellKind other than Row or Column leaves both counters unchanged, but the stores
            ' below are still shifted with that kind.
            Select Case cellTypeA
                Case CellKind.Row
                    CKG.DicGrid.Rows += count

                Case CellKind.Column
                    CKG.DicGrid.Cols += count
            End Select

            ' RemoveMerge runs before any store shifts and NewMerge only after the last one, so
            ' the same MergeAdjust instance brackets the whole shift.
            ma.RemoveMerge()

            ' Each call receives the same firstIndex, count and kind, so every store moves its
            ' entries by the same amount.
            CKG.DicGrid.Add(firstIndex, count, cellTypeA)
            CKG.DicValue.Add(firstIndex, count, cellTypeA)
            CKG.DicValComment.Add(firstIndex, count, cellTypeA)
            CKG.DicValExpression.Add(firstIndex, count, cellTypeA)

            CKG.DicFont.Add(firstIndex, count, cellTypeA)
            CKG.DicBackColor.Add(firstIndex, count, cellTypeA)
            CKG.DicVisible.Add(firstIndex, count, cellTypeA)
            CKG.DicHeight.Add(firstIndex, count, cellTypeA)
            CKG.DicWidth.Add(firstIndex, count, cellTypeA)
            CKG.DicAppearance.Add(firstIndex, count, cellTypeA)
            CKG.DicBackColorGradient.Add(firstIndex, count, cellTypeA)
            CKG.DicForeColor.Add(firstIndex, count, cellTypeA)
            CKG.DicStringFormat.Add(firstIndex, count, cellTypeA)
            CKG.DicFormat.Add(firstIndex, count, cellTypeA)
            CKG.DicResizing.Add(firstIndex, count, cellTypeA)
            CKG.DicWallPaper.Add(firstIndex, count, cellTypeA)
            CKG.DicWallPaperMethod.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameTopColor.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameLeftColor.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameBottomColor.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameRightColor.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameTopWidth.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameLeftWidth.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameBottomWidth.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameRightWidth.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameTopCompoundArray.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameLeftCompoundArray.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameBottomCompoundArray.Add(firstIndex, count, cellTypeA)
            CKG.DicFrameRightCompoundArray.Add(firstIndex, count, cellTypeA)

            CKG.DicValData.Add(firstIndex, count, cellTypeA)
            CKG.DicCellType.Add(firstIndex, count, cellTypeA)
            CKG.DicValIcon.Add(firstIndex, count, cellTypeA)
            CKG.DicComboItem.Add(firstIndex, count, cellTypeA)
            CKG.DicIconSize.Add(firstIndex, count, cellTypeA)
            CKG.DicEditable.Add(firstIndex, count, cellTypeA)
            CKG.DicImeMode.Add(firstIndex, count, cellTypeA)
            CKG.DicValCellToolTip.Add(firstIndex, count, cellTypeA)
            CKG.DicMultiLine.Add(firstIndex, count, cellTypeA)
            CKG.DicCanFocus.Add(firstIndex, count, cellTypeA)

            ' Runs only after the last store has been shifted.
            ma.NewMerge()
        End Sub

        ''' <summary>
        ''' Removes the inclusive range firstIndex..lastIndex of rows or columns. The MergeAdjust
        ''' gets lastIndex and -1 for count, the reverse of Add. The stores drop their entries
        ''' first, and only then is the Rows or Cols counter lowered by the range length.
        ''' </summary>
        Friend Sub Remove(firstIndex As Integer, lastIndex As Integer, cellTypeA As CellKind)
            Dim ma As New DictMerge.MergeAdjust(CKG, firstIndex, lastIndex, -1, cellTypeA, AddRemove.Remove)
            ma.RemoveMerge()

            ' The stores are processed in the same sequence as in Add, between RemoveMerge and
            ' NewMerge.
            CKG.DicGrid.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicValue.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicValComment.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicValExpression.Remove(firstIndex, lastIndex, cellTypeA)

            CKG.DicFont.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicBackColor.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicVisible.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicHeight.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicWidth.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicAppearance.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicBackColorGradient.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicForeColor.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicStringFormat.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFormat.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicResizing.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicWallPaper.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicWallPaperMethod.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameTopColor.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameLeftColor.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameBottomColor.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameRightColor.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameTopWidth.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameLeftWidth.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameBottomWidth.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameRightWidth.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameTopCompoundArray.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameLeftCompoundArray.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameBottomCompoundArray.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicFrameRightCompoundArray.Remove(firstIndex, lastIndex, cellTypeA)

            CKG.DicValData.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicCellType.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicValIcon.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicComboItem.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicIconSize.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicEditable.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicImeMode.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicValCellToolTip.Remove(firstIndex, lastIndex, cellTypeA)

            CKG.DicMultiLine.Remove(firstIndex, lastIndex, cellTypeA)
            CKG.DicCanFocus.Remove(firstIndex, lastIndex, cellTypeA)

            ' The range length is inclusive: removing rows 3 through 5 lowers Rows by 5 - 3 + 1 =
            ' 3.
            Select Case cellTypeA
                Case CellKind.Row
                    CKG.DicGrid.Rows -= lastIndex - firstIndex + 1

                Case CellKind.Column
                    CKG.DicGrid.Cols -= lastIndex - firstIndex + 1
            End Select

            ' Called after both the stores and the counter have been updated.
            ma.NewMerge()
        End Sub

        ''' <summary>
        ''' Clears the stored properties of one cell in groups chosen by flag: values, cell styles
        ''' and frame styles can each be cleared on their own, and withOutFocus drops the focus when
        ''' the cell lies inside the focused range. Row and column counts and merges are not
        ''' touched.
        ''' </summary>
        Friend Sub DeleteCellProperty(row As Integer, col As Integer,
                                   values As Boolean, cellStyles As Boolean, flameStyles As Boolean, withOutFocus As Boolean)

            ' Value stores are deleted by position alone, with no CellKind argument, unlike the
            ' style and frame stores below.
            If values = True Then
                CKG.DicValue.Delete(row, col)
                CKG.DicValComment.Delete(row, col)
                CKG.DicValData.Delete(row, col)
                CKG.DicValExpression.Delete(row, col)
                CKG.DicValIcon.Delete(row, col)
                CKG.DicValCellToolTip.Delete(row, col)
            End If

            ' Height, Width, Visible, Resizing and CanFocus are not among the stores cleared here,
            ' so those settings survive even when every flag is True.
            If cellStyles = True Then
                CKG.DicCellType.Delete(row, col, CellKind.Cell)
                CKG.DicFont.Delete(row, col, CellKind.Cell)
                CKG.DicBackColor.Delete(row, col, CellKind.Cell)
                CKG.DicAppearance.Delete(row, col, CellKind.Cell)
                CKG.DicBackColorGradient.Delete(row, col, CellKind.Cell)
                CKG.DicForeColor.Delete(row, col, CellKind.Cell)
                CKG.DicStringFormat.Delete(row, col, CellKind.Cell)
                CKG.DicFormat.Delete(row, col, CellKind.Cell)
                CKG.DicWallPaper.Delete(row, col, CellKind.Cell)
                CKG.DicWallPaperMethod.Delete(row, col, CellKind.Cell)
                CKG.DicComboItem.Delete(row, col, CellKind.Cell)
                CKG.DicIconSize.Delete(row, col, CellKind.Cell)
                CKG.DicEditable.Delete(row, col, CellKind.Cell)
                CKG.DicImeMode.Delete(row, col, CellKind.Cell)
                CKG.DicMultiLine.Delete(row, col, CellKind.Cell)
            End If

            ' Clears all twelve frame stores: colour, width and compound array for each of the
            ' four sides.
            If flameStyles = True Then
                CKG.DicFrameTopColor.Delete(row, col, CellKind.Cell)
                CKG.DicFrameLeftColor.Delete(row, col, CellKind.Cell)
                CKG.DicFrameBottomColor.Delete(row, col, CellKind.Cell)
                CKG.DicFrameRightColor.Delete(row, col, CellKind.Cell)
                CKG.DicFrameTopWidth.Delete(row, col, CellKind.Cell)
                CKG.DicFrameLeftWidth.Delete(row, col, CellKind.Cell)
                CKG.DicFrameBottomWidth.Delete(row, col, CellKind.Cell)
                CKG.DicFrameRightWidth.Delete(row, col, CellKind.Cell)
                CKG.DicFrameTopCompoundArray.Delete(row, col, CellKind.Cell)
                CKG.DicFrameLeftCompoundArray.Delete(row, col, CellKind.Cell)
                CKG.DicFrameBottomCompoundArray.Delete(row, col, CellKind.Cell)
                CKG.DicFrameRightCompoundArray.Delete(row, col, CellKind.Cell)
            End If

            ' The bounds are inclusive on both axes. With the focus range at rows 2-4 and columns
            ' 1-3, clearing cell (3, 2) calls SetNoFocus, while clearing (5, 2) or (3, 4) keeps
            ' the focus.
            If withOutFocus = True AndAlso CKG.FocusingA.IndexForPos.Row1 <= row AndAlso CKG.FocusingA.IndexForPos.Row2 >= row AndAlso CKG.FocusingA.IndexForPos.Col1 <= col AndAlso CKG.FocusingA.IndexForPos.Col2 >= col Then
                CKG.FocusingA.SetNoFocus()
            End If
        End Sub
        ''' <summary>
        ''' Binds the operations to one RaltaLia; every later call reads and writes that grid's
        ''' stores.
        ''' </summary>
        Public Sub New(RaltaLiaA As RaltaLia)

            CKG = RaltaLiaA
        End Sub
    End Class

    ''' <summary>
    ''' Electromotive force of blanks of Cells.
    ''' </summary>
    Public Class DefaultCell
        ''' <summary>
        ''' Grid whose stores hold the default-cell entries.
        ''' </summary>
        Private CKG As RaltaLia

        'Cell Prpertery
        Public Property MultiLine As Boolean
            Get
                ' Every DefaultCell property addresses the single default entry at row -1, column
                ' -1 with CellKind.DefaultCell. There is no range, so each setter makes exactly
                ' one Edit call.
                Return CKG.DicMultiLine.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As Boolean)
                CKG.DicMultiLine.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property

        Public Property ImeMode As ImeMode
            Get
                Return CKG.DicImeMode.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As ImeMode)
                CKG.DicImeMode.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property

        Public Property CanFocus As Boolean
            Get
                Return CKG.DicCanFocus.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As Boolean)
                CKG.DicCanFocus.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property

        Public Property Editable As Boolean
            Get
                Return CKG.DicEditable.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As Boolean)
                CKG.DicEditable.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property

        Public Property IconSize As IconSizes
            Get
                Return CKG.DicIconSize.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As IconSizes)
                CKG.DicIconSize.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property

        Public Property ComboItem As String()
            Get
                Return CKG.DicComboItem.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As String())
                CKG.DicComboItem.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property

        Public Property CellType As CellTypes
            Get
                Return CKG.DicCellType.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As CellTypes)
                CKG.DicCellType.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property

        'Pallet Property
        Public Property WallPaper As Image
            Get
                Return CKG.DicWallPaper.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As Image)
                CKG.DicWallPaper.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property
        Public Property WallPaperPosition As WallPaperPositions
            Get
                Return CKG.DicWallPaperMethod.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As WallPaperPositions)
                CKG.DicWallPaperMethod.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property
        Public Property Height As Integer
            Get
                Return CKG.DicHeight.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As Integer)
                ' Negative heights are clamped before storing, so -5 is saved as 0.
                If value < 0 Then
                    value = 0
                End If
                CKG.DicHeight.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return CKG.DicWidth.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As Integer)
                ' Same clamp as Height: any negative width is stored as 0.
                If value < 0 Then
                    value = 0
                End If
                CKG.DicWidth.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property
        Public Property BackColor As Color
            Get
                Return CKG.DicBackColor.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As Color)
                CKG.DicBackColor.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return CKG.DicForeColor.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As Color)
                CKG.DicForeColor.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property
        Public Property BackColorGradient As BackColorGradient
            Get
                Return CKG.DicBackColorGradient.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As BackColorGradient)
                CKG.DicBackColorGradient.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property
        Public Property Appearance As CellFrameAppearance
            Get
                Return CKG.DicAppearance.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As CellFrameAppearance)
                CKG.DicAppearance.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property
        Public Property Resizing As ResizingMethods
            Get
                Return CKG.DicResizing.GetValue(-1, -1, CellKind.DefaultCell)
            End Get
            Set(ByVal value As ResizingMethods)
                CKG.DicResizing.Edit(-1, -1, CellKind.DefaultCell, value)
            End Set
        End Property

        ''' <summary>
        ''' This property is write-only and Friend, so code outside the assembly cannot read or set
        ''' the default visibility through this class. After the edit it sets both
        ''' UpdatedHScrollData and UpdatedVScrollData, whereas Row.Visible sets only the vertical
        ''' flag.
        ''' </summary>
        Friend WriteOnly Property Visible As Boolean
            Set(ByVal value As Boolean)
                CKG.DicVisible.Edit(-1, -1, CellKind.DefaultCell, value)
                CKG.DrawingA.ScrollIndexA.UpdatedHScrollData = True
                CKG.DrawingA.ScrollIndexA.UpdatedVScrollData = True
            End Set
        End Property

        Public ReadOnly Property TopFrameStyle As CellFrameStyle
            Get
                ' Each read builds a fresh CellFrameStyle that carries the grid, the side and the
                ' -1 indexes with CellKind.DefaultCell. Nothing is cached between reads.
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.DefaultCell, .PositionA = Position.Top,
                        .Row1 = -1, .Row2 = -1, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property BottomFrameStyle As CellFrameStyle
            Get
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.DefaultCell, .PositionA = Position.Bottom,
                        .Row1 = -1, .Row2 = -1, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property LeftFrameStyle As CellFrameStyle
            Get
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.DefaultCell, .PositionA = Position.Left,
                        .Row1 = -1, .Row2 = -1, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property RightFrameStyle As CellFrameStyle
            Get
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.DefaultCell, .PositionA = Position.Right,
                        .Row1 = -1, .Row2 = -1, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property AllFrameStyle As CellFrameStyle
            Get
                ' Position.All is passed as its own side value rather than built from the four
                ' single-side objects.
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.DefaultCell, .PositionA = Position.All,
                        .Row1 = -1, .Row2 = -1, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property TextStyle As TextStyle
            Get
                ' TextStyle gets the same -1 indexes and default kind but no side.
                Return New TextStyle(CKG) With {.CellTypeA = CellKind.DefaultCell, .Row1 = -1, .Row2 = -1, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        ''' <summary>
        ''' Stores the grid reference that every property uses.
        ''' </summary>
        Public Sub New(RaltaLiaA As RaltaLia)
            MyBase.New()
            CKG = RaltaLiaA
        End Sub
    End Class

    ''' <summary>
    ''' Electromotive force of blanks of Rows.
    ''' </summary>
    Public Class Row
        ''' <summary>
        ''' Grid whose row-kind entries these accessors read and write.
        ''' </summary>
        Private CKG As RaltaLia

        'Index(use Star's Start)
        Friend Row1 As Integer
        ''' <summary>
        ''' Inclusive end of the row range, with Row1 as its start. Setters and Remove cover
        ''' Row1..Row2, getters read Row1 only, and Add requires the two to be equal.
        ''' </summary>
        Friend Row2 As Integer

        ''' <summary>
        ''' An instance field, not a local, used as the loop counter by several setters (For
        ''' Me.LoopR), while other setters use a local row variable. After a completed loop it holds
        ''' Row2 + 1.
        ''' </summary>
        Private LoopR As Integer

        ''' <summary>
        ''' Inserts count rows at Row1 through the grid's KsgOperationA. Only a single-row selection
        ''' is accepted: if Row1 and Row2 differ, an ArgumentException is thrown with the resource
        ''' text Err013 and nothing changes.
        ''' </summary>
        Public Sub Add(ByVal count As Integer)
            If Row1 <> Row2 Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err013"))
            End If

            CKG.KsgOperationA.Add(Row1, count, CellKind.Row)
        End Sub

        ''' <summary>
        ''' Removes every row from Row1 to Row2 inclusive; the range is not checked here.
        ''' </summary>
        Public Sub Remove()
            CKG.KsgOperationA.Remove(Row1, Row2, CellKind.Row)
        End Sub

        'Cell Prpertery
        Public Property MultiLine As Boolean
            Get
                ' Getters report the value stored for Row1 only, so for a range of rows 2-6 the
                ' answer reflects row 2 even if rows 3-6 hold other values.
                Return CKG.DicMultiLine.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As Boolean)
                ' Setters write the same value to each row of the range, one Edit call per row. If
                ' Row1 is greater than Row2, the loop runs zero times and nothing is stored.
                For row As Integer = Row1 To Row2
                    CKG.DicMultiLine.Edit(row, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        Public Property ImeMode As ImeMode
            Get
                Return CKG.DicImeMode.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As ImeMode)
                For row As Integer = Row1 To Row2
                    CKG.DicImeMode.Edit(row, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        Public Property CanFocus As Boolean
            Get
                Return CKG.DicCanFocus.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As Boolean)
                For row As Integer = Row1 To Row2
                    CKG.DicCanFocus.Edit(row, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        Public Property Editable As Boolean
            Get
                Return CKG.DicEditable.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As Boolean)
                For row As Integer = Row1 To Row2
                    CKG.DicEditable.Edit(row, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        Public Property IconSize As IconSizes
            Get
                Return CKG.DicIconSize.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As IconSizes)
                For row As Integer = Row1 To Row2
                    CKG.DicIconSize.Edit(row, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        Public Property ComboItem As String()
            Get
                Return CKG.DicComboItem.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As String())
                For row As Integer = Row1 To Row2
                    CKG.DicComboItem.Edit(row, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        Public Property CellType As CellTypes
            Get
                Return CKG.DicCellType.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As CellTypes)
                ' Same per-row loop, but it counts with the LoopR field instead of a local.
                For Me.LoopR = Row1 To Row2
                    CKG.DicCellType.Edit(LoopR, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        'Pallet Property
        Public Property WallPaper As Image
            Get
                Return CKG.DicWallPaper.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As Image)
                For Me.LoopR = Row1 To Row2
                    CKG.DicWallPaper.Edit(LoopR, -1, CellKind.Row, value)
                Next
            End Set
        End Property
        Public Property WallPaperPosition As WallPaperPositions
            Get
                Return CKG.DicWallPaperMethod.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As WallPaperPositions)
                'Appear in Method of ROW and COL cells is WallPaper.
                For row As Integer = Row1 To Row2
                    CKG.DicWallPaperMethod.Edit(row, -1, CellKind.Row, value)
                Next
            End Set
        End Property
        Public Property BackColorGradient As BackColorGradient
            Get
                Return CKG.DicBackColorGradient.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As BackColorGradient)
                For Me.LoopR = Row1 To Row2
                    CKG.DicBackColorGradient.Edit(LoopR, -1, CellKind.Row, value)
                Next
            End Set
        End Property
        Public Property Appearance As CellFrameAppearance
            Get
                Return CKG.DicAppearance.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As CellFrameAppearance)
                For Me.LoopR = Row1 To Row2
                    CKG.DicAppearance.Edit(LoopR, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        Public Property Resizing As Boolean
            Get
                ' Maps the stored resizing number to a Boolean: 0 or 1 read as True, and any other
                ' value, such as 2 or 3, reads as False.
                Dim rtN As Integer = CKG.DicResizing.GetValue(Row1, -1, CellKind.Row)
                If rtN >= 0 AndAlso rtN <= 1 Then
                    Return True
                Else
                    Return False
                End If
            End Get
            Set(ByVal value As Boolean)
                ' True is written as 1 and False as 3, so a value set here reads back unchanged
                ' through the getter.
                If value = True Then
                    For Me.LoopR = Row1 To Row2
                        CKG.DicResizing.Edit(LoopR, -1, CellKind.Row, 1)
                    Next
                Else
                    For Me.LoopR = Row1 To Row2
                        CKG.DicResizing.Edit(LoopR, -1, CellKind.Row, 3)
                    Next
                End If
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return CKG.DicVisible.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As Boolean)
                For Me.LoopR = Row1 To Row2
                    CKG.DicVisible.Edit(LoopR, -1, CellKind.Row, value)
                Next
                ' Only the vertical scroll data is flagged, and only after every row in the range
                ' has been edited.
                CKG.DrawingA.ScrollIndexA.UpdatedVScrollData = True
            End Set
        End Property
        Public Property Height As Integer
            Get
                Return CKG.DicHeight.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As Integer)
                ' Same clamp as DefaultCell.Height: a negative input is stored as 0 for each row
                ' in the range.
                If value < 0 Then
                    value = 0
                End If
                For Me.LoopR = Row1 To Row2
                    CKG.DicHeight.Edit(LoopR, -1, CellKind.Row, value)
                Next
            End Set
        End Property
        Public Property BackColor As Color
            Get
                Return CKG.DicBackColor.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As Color)
                For Me.LoopR = Row1 To Row2
                    CKG.DicBackColor.Edit(LoopR, -1, CellKind.Row, value)
                Next
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return CKG.DicForeColor.GetValue(Row1, -1, CellKind.Row)
            End Get
            Set(ByVal value As Color)
                For Me.LoopR = Row1 To Row2
                    CKG.DicForeColor.Edit(LoopR, -1, CellKind.Row, value)
                Next
            End Set
        End Property

        Public ReadOnly Property TopFrameStyle As CellFrameStyle
            Get
                ' Frame style bound to this row range with columns at -1. As with the DefaultCell
                ' versions, a new object is created on every read.
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Row, .PositionA = Position.Top,
                        .Row1 = Row1, .Row2 = Row2, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property BottomFrameStyle As CellFrameStyle
            Get
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Row, .PositionA = Position.Bottom,
                        .Row1 = Row1, .Row2 = Row2, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property LeftFrameStyle As CellFrameStyle
            Get
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Row, .PositionA = Position.Left,
                        .Row1 = Row1, .Row2 = Row2, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property RightFrameStyle As CellFrameStyle
            Get
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Row, .PositionA = Position.Right,
                        .Row1 = Row1, .Row2 = Row2, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property AllFrameStyle As CellFrameStyle
            Get
                Return New CellFrameStyle(CKG) With {.CellTypeA = CellKind.Row, .PositionA = Position.All,
                        .Row1 = Row1, .Row2 = Row2, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        Public ReadOnly Property TextStyle As TextStyle
            Get
                ' Text style over the same row range, with no side.
                Return New TextStyle(CKG) With {.CellTypeA = CellKind.Row, .Row1 = Row1, .Row2 = Row2, .Col1 = -1, .Col2 = -1}
            End Get
        End Property
        ''' <summary>
        ''' Row1 and Row2 are not set here; they stay at 0 until assigned through their Friend
        ''' fields.
        ''' </summary>
        Public Sub New(RaltaLiaA As RaltaLia)
            MyBase.New()
            CKG = RaltaLiaA
        End Sub
    End Class
End Namespace
