' Part of the grid's drawing class: it turns scroll bar events into a new top row or left column,
' redraws, and shows an "n/max" position tip on LabelTip. Page jumps are worked out by adding up
' row heights or column widths against the frame's inner area. Other scroll values go through a
' ScrollIndex object that maps 1-based scroll line numbers to real row and column indexes,
' skipping hidden ones when its index mode is on. Column auto-width measures the text of every
' visible, unmerged cell. The file also holds the cell style record, the row and column layout
' record, and a small class that hands a Graphics to two add-in objects.
Option Explicit On
Option Infer Off

Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Namespace Infrastructure
Partial Public Class Drawing
#Region "Dat"
    ''' <summary>
    ''' Takes the application-wide buffered graphics context from BufferedGraphicsManager instead of
    ''' creating one for each instance.
    ''' </summary>
    Private BufferedGContext As System.Drawing.BufferedGraphicsContext = System.Drawing.BufferedGraphicsManager.Current
    Private DFB_DAT_ArrayCell As New RectangleStyle
    ''' <summary>
    ''' The bounds (3, -1) give four slots in the first dimension and none in the second, so the
    ''' array starts empty until it is redimensioned.
    ''' </summary>
    Private MC_AlreadyMerge(3, -1) As Integer
    Private DC_CommentPoint(2) As Point
    Private DC_GradientLine(2) As LinePoints

    ''' <summary>
    ''' Row and column layout records; an upper bound of 100 gives 101 slots each.
    ''' </summary>
    Friend DAT_ArrayRow(100) As RCDat
    Friend DAT_ArrayCol(100) As RCDat
    ''' <summary>
    ''' Its AreaRect2 size is the page extent that the PreviewLargeDecrement functions measure row
    ''' heights and column widths against.
    ''' </summary>
    Friend DAT_GridFlameStyle As New RectangleStyle
    ''' <summary>
    ''' The bounds (-1, -1) make an empty two-dimensional array until it is redimensioned.
    ''' </summary>
    Friend DAT_ArrayCell(-1, -1) As RectangleStyle
    Private ShadowBackColorGradientA(2) As Single
    Private BrightBackColorGradientA(2) As Single

    Private MarginsA As System.Drawing.Printing.Margins = New System.Drawing.Printing.Margins(0, 0, 0, 0)
    Friend PanSpeedA As Integer = 5
    Private ShadowStyleA As ShadowStyles = ShadowStyles.Color
    Private NeverDrawA As Boolean = False
    Private NeverReDrawA As Boolean = False
    Private VariableScrollA As Boolean = False
    ''' <summary>
    ''' When True, clicks in the scroll bar track page by the rows or columns measured on screen
    ''' instead of using the e.NewValue computed by the scroll bar.
    ''' </summary>
    Private PageScrollWhenLargeChangeA As Boolean = True

#End Region 'Dat
#Region "Method"
    '公開 = Public
    '内部 = Friend
    '保護 = Protected
    '****************************
    '非公開 = Private
    '****************************
    Friend Sub New(ByVal RaltaLiaA As RaltaLia)
        ' The Calculation and ScrollIndex helpers get the same grid object, so they read its
        ' current row and column counts and visibility directly.
        CKG = RaltaLiaA
        CkgKsFunc = RaltaLiaA.KsFunction
        DAT_DicIndexToPosition = New DictIndexToPosition(CKG)
        DOF_RectForMargins = New System.Drawing.Rectangle
        DOF_BrushForMargins = New System.Drawing.SolidBrush(Color.Empty)
        CalculationA = New Calculation(CKG)
        ScrollIndexA = New ScrollIndex(CKG)
    End Sub

    Friend Sub ScrollBar1_Scroll(ByVal sender As Object, ByRef e As System.Windows.Forms.ScrollEventArgs, ByVal HvForEvents As HV)
        Dim intLargeDecrementIndex As Integer

        ' Set while a scroll is being handled, so a nested call that arrives during drawing is
        ' ignored.
        If IsNowScrolling Then Exit Sub
        Select Case e.Type
            ' These notifications are dropped; positions are applied from ThumbTrack and the step
            ' events, which reach the general path below.
            Case ScrollEventType.ThumbPosition, ScrollEventType.First, ScrollEventType.Last, ScrollEventType.EndScroll
                Exit Sub
            Case ScrollEventType.LargeDecrement, ScrollEventType.LargeIncrement
                If PageScrollWhenLargeChangeA = True Then
                    IsNowScrolling = True
                    Select Case HvForEvents
                        Case HV.Horizontal
                            Select Case e.Type
                                Case ScrollEventType.LargeDecrement
                                    ' Backward page: the first column of a page that ends at the
                                    ' current left column.
                                    intLargeDecrementIndex = Me.PreviewLargeDecrementCol(Me.CKG.DicGrid.LeftCol)
                                Case ScrollEventType.LargeIncrement
                                    intLargeDecrementIndex = Me.ScrollIndexA.Col(Me.ScrollIndexA.ColLineNumber(Me.CKG.DicGrid.LeftCol) + CKG.SeenColLines - 2)
                            End Select
                            ' If the left column is unchanged, Exit Select skips the redraw and
                            ' the tip, and the flag is still cleared below.
                            If Me.CKG.DicGrid.LeftCol = intLargeDecrementIndex Then Exit Select
                            Me.CKG.DicGrid.LeftCol = intLargeDecrementIndex
                            Me.CKG.DrawingA.Draw()
                            ' Here the tip shows the new left column's index itself; any value at
                            ' or below 0 is shown as 1.
                            If intLargeDecrementIndex <= 0 Then
                                Me.CKG.LabelTip.Text = "1/" & Me.ScrollIndexA.HScrollMaximum.ToString()
                            Else
                                Me.CKG.LabelTip.Text = intLargeDecrementIndex.ToString() & "/" & Me.ScrollIndexA.HScrollMaximum.ToString()
                            End If
                            Me.CKG.LabelTip.Refresh()
                        Case HV.Vertical
                            Select Case e.Type
                                Case ScrollEventType.LargeDecrement
                                    intLargeDecrementIndex = Me.PreviewLargeDecrementRow(Me.CKG.DicGrid.TopRow)
                                Case ScrollEventType.LargeIncrement
                                    ' The line number of the top row plus SeenRowLines - 2,
                                    ' converted back to a row on the next step; there is no
                                    ' unchanged check, so the vertical page path always redraws.
                                    intLargeDecrementIndex = Me.ScrollIndexA.RowLineNumber(Me.CKG.DicGrid.TopRow) + CKG.SeenRowLines - 2
                            End Select
                            ' The result is treated as a scroll line number, and Row clamps it
                            ' into the first or last entry when it is out of range.
                            Me.CKG.DicGrid.TopRow = Me.ScrollIndexA.Row(intLargeDecrementIndex)
                            Me.CKG.DrawingA.Draw()
                            If intLargeDecrementIndex <= 0 Then
                                Me.CKG.LabelTip.Text = "1/" & Me.ScrollIndexA.VScrollMaximum.ToString
                            Else
                                Me.CKG.LabelTip.Text = intLargeDecrementIndex.ToString() & "/" & Me.ScrollIndexA.VScrollMaximum.ToString()
                            End If
                            Me.CKG.LabelTip.Refresh()
                    End Select
                    IsNowScrolling = False
                    Exit Sub
                End If
        End Select
        ' General path: e.NewValue is a 1-based scroll line number, converted to a real row or
        ' column index through ScrollIndexA.
        IsNowScrolling = True
        Select Case HvForEvents
            Case HV.Horizontal
                ' Redraws only when drawing during scrolling is enabled and the index actually
                ' changes; the tip is updated either way.
                If Me.CKG.DrawWithScrollingA = True AndAlso Me.CKG.DicGrid.LeftCol <> Me.ScrollIndexA.Col(e.NewValue) Then
                    Me.CKG.DicGrid.LeftCol = Me.ScrollIndexA.Col(e.NewValue)
                    Me.CKG.DrawingA.Draw()
                End If
                If e.NewValue <= 0 Then
                    Me.CKG.LabelTip.Text = "1/" & Me.ScrollIndexA.HScrollMaximum
                Else
                    Me.CKG.LabelTip.Text = e.NewValue.ToString() & "/" & Me.ScrollIndexA.HScrollMaximum
                End If
                Me.CKG.LabelTip.Refresh()
            Case HV.Vertical
                If Me.CKG.DrawWithScrollingA = True AndAlso Me.CKG.DicGrid.TopRow <> Me.ScrollIndexA.Row(e.NewValue) Then
                    Me.CKG.DicGrid.TopRow = Me.ScrollIndexA.Row(e.NewValue)
                    Me.CKG.DrawingA.Draw()
                End If
                If e.NewValue <= 0 Then
                    Me.CKG.LabelTip.Text = "1/" & Me.ScrollIndexA.VScrollMaximum
                Else
                    Me.CKG.LabelTip.Text = e.NewValue.ToString() & "/" & Me.ScrollIndexA.VScrollMaximum
                End If
                Me.CKG.LabelTip.Refresh()
        End Select
        IsNowScrolling = False
    End Sub

    ''' <summary>
    ''' Finds the top row for a page up by adding heights from the current top row backwards until
    ''' they fill the frame area, counting visible fixed rows first because they take up the same
    ''' space. Example: fixed height 20, area 100, rows of 20, topRow 10: 20+20 (row 10), 60 (9), 80
    ''' (8), 100 (7) reaches 100, so it returns 8.
    ''' </summary>
    Friend Function PreviewLargeDecrementRow(ByVal topRow As Int32) As Int32
        Dim intSum As Integer
        For intI As Integer = 0 To Me.CKG.FixedRows - 1
            If CKG.DicVisible.GetValue(intI, -1, CellKind.Row) Then
                intSum = intSum + CKG.DicHeight.GetValue(intI, -1, CellKind.Row)
            End If
        Next intI
        ' topRow itself is counted, so the old top row stays on screen after the jump; hidden rows
        ' add nothing.
        For intI As Integer = topRow To Me.CKG.FixedRows Step -1
            If CKG.DicVisible.GetValue(intI, -1, CellKind.Row) Then
                intSum = intSum + CKG.DicHeight.GetValue(intI, -1, CellKind.Row)
                If intSum >= DAT_GridFlameStyle.AreaRect2.Height Then
                    ' Returns the row after the one that filled the area, because the filling row
                    ' would not fit in full.
                    Return intI + 1
                End If
            End If
        Next intI
        ' If every scrollable row up to topRow fits, the page starts at the first scrollable row.
        Return Me.CKG.FixedRows
    End Function

    ''' <summary>
    ''' Same as PreviewLargeDecrementRow for columns, adding widths against the frame area's width.
    ''' </summary>
    Friend Function PreviewLargeDecrementCol(ByVal leftCol As Int32) As Int32
        Dim intSum As Integer
        For intI As Integer = 0 To Me.CKG.FixedCols - 1
            If CKG.DicVisible.GetValue(-1, intI, CellKind.Column) Then
                intSum = intSum + CKG.DicWidth.GetValue(-1, intI, CellKind.Column)
            End If
        Next intI
        For intI As Integer = leftCol To Me.CKG.FixedCols Step -1
            If CKG.DicVisible.GetValue(-1, intI, CellKind.Column) Then
                intSum = intSum + CKG.DicWidth.GetValue(-1, intI, CellKind.Column)
                If intSum >= DAT_GridFlameStyle.AreaRect2.Width Then
                    Return intI + 1
                End If
            End If
        Next intI
        Return Me.CKG.FixedCols
    End Function

    ''' <summary>
    ''' Layout record for one row or column.
    ''' </summary>
    Friend Structure RCDat
        Friend Index As Integer
        Friend Size As Integer
        Friend Location As Integer
        Friend UserResizing As Boolean
        ''' <summary>
        ''' The last pixel covered, not one past it: Location 10 and Size 5 give 14.
        ''' </summary>
        Friend Function LocationPlusSize() As Integer
            Return Location + Size - 1
        End Function
    End Structure
    ''' <summary>
    ''' Carries the border, colour, text, value and editing settings used to draw and handle one
    ''' cell or the grid frame.
    ''' </summary>
    Friend Class RectangleStyle
        Friend IsInnerFrame As Boolean
        Friend AreaRect As Rectangle
        Friend AreaRectForFlame As Rectangle
        Friend ValueAreaRect As Rectangle
        Friend AreaRect2 As Rectangle
        Friend Appearance As Int32
        Friend TopWidth As Int32
        Friend TopColor As Color
        Friend TopCompoundArray() As Single
        Friend TopDashOffset As Single
        Friend TopDashPattern() As Single
        Friend TopDashStyle As DashStyle
        Friend LeftWidth As Int32
        Friend LeftColor As Color
        Friend LeftCompoundArray() As Single
        Friend LeftDashOffset As Single
        Friend LeftDashPattern() As Single
        Friend LeftDashStyle As DashStyle
        Friend RightWidth As Int32
        Friend RightColor As Color
        Friend RightCompoundArray() As Single
        Friend RightDashOffset As Single
        Friend RightDashPattern() As Single
        Friend RightDashStyle As DashStyle
        Friend BottomWidth As Int32
        Friend BottomColor As Color
        Friend BottomCompoundArray() As Single
        Friend BottomDashOffset As Single
        Friend BottomDashPattern() As Single
        Friend BottomDashStyle As DashStyle
        Friend BackColor As Color
        Friend BackColorGradient As Int32
        Friend RowIndex As Integer
        Friend ColIndex As Integer
        Friend RowPos As Integer
        Friend ColPos As Integer
        Friend Font As Font
        Friend Format As String
        Friend ForeColor As Color
        Friend Editable As Boolean
        Friend StringFormat As StringFormat
        Friend MergeData As MergeInfo
        Friend CellType As CellTypes
        Friend ImeMode As ImeMode
        Friend Value As String
        Friend Data As String
        Friend Comment As String
        Friend Expression As String
        Friend Icon As Icon
        Friend ToolTip As String
        Friend DrawFlame As Infrastructure.HasLine
        Friend StringAlignment As StringAlignment

        Public Sub New()
        End Sub 'New

        ''' <summary>
        ''' Makes Object's protected shallow copy callable inside the assembly. Arrays and reference
        ''' fields such as dash patterns, Font and StringFormat are shared by the copy and the
        ''' original.
        ''' </summary>
        Friend Function MemberwiseClone() As Object
            'Member of system.object
            Return MyBase.MemberwiseClone()
        End Function 'MemberwiseClone
        ''' <summary>
        ''' Passes to Object.Equals, so two styles are equal only when they are the same instance,
        ''' not when their fields match.
        ''' </summary>
        Friend Function Equals(ByVal obj As Object) As Boolean
            'Member of system.object
            Return MyBase.Equals(obj)
        End Function 'Equals
    End Class

    ''' <summary>
    ''' Auto-sizes the column that has focus.
    ''' </summary>
    Friend Sub WidthAdjust()
        WidthAdjust(CKG.FocusingA.Col)
    End Sub
    ''' <summary>
    ''' For more than 10000 rows it shows the wait cursor and calls DoEvents first, so the cursor
    ''' change appears before the long measuring loop. It then restores the cursor and redraws with
    ''' the new width.
    ''' </summary>
    Public Sub WidthAdjust(ByVal col As Integer)
        If CKG.Rows > 10000 Then
            CKG.Cursor = Cursors.WaitCursor
            Application.DoEvents()
        End If
        CKG.Col(col).Width = GetNeedColWidth(col)
        CKG.Cursor = Cursors.Default
        Application.DoEvents()
        Me.Draw()
    End Sub

    ''' <summary>
    ''' The width needed is the widest measured text among visible cells that are not merged, plus
    ''' 10 pixels of padding. Example: texts measuring 42.3 and 57.8 give 67.8. If no such cell has
    ''' a non-empty value, the column's current width is returned unchanged.
    ''' </summary>
    Friend Function GetNeedColWidth(ByVal col As Integer) As Single
        Dim Result As Single
        Dim ColA As Integer = col
        Dim CellValueSizeF As SizeF
        Dim CellValue As String
        Dim CellFont As Font
        Dim MaxWidth As Single = 0
        Dim IsWordBreak As Boolean

        For RowA As Integer = 0 To Me.CKG.Rows - 1
            If CKG.DicMerge.GetValue(RowA, ColA).IsMergeOrMerged = False Then
                If CKG.DicVisible.GetValue(RowA, ColA, CellKind.Cell) = True Then
                    CellValue = CKG.DicValue.GetValue(RowA, ColA)
                    CellFont = CKG.DicFont.GetValue(RowA, ColA, CellKind.Cell)
                    CKG.DicStringFormat.GetValue(RowA, ColA, CellKind.Cell)
                    ' Measured with BGraphics and the cell's own font; empty strings are measured
                    ' but ignored below.
                    CellValueSizeF = BGraphics.MeasureString(CellValue, CellFont)
                    If CellValue <> "" Then
                        If MaxWidth < CellValueSizeF.Width Then
                            MaxWidth = CellValueSizeF.Width
                            IsWordBreak = True
                        End If
                    End If
                End If
            End If
        Next RowA
        If IsWordBreak Then
            Result = MaxWidth + 10
        Else
            Result = CKG.Col(ColA).Width
        End If
        Return Result
    End Function
#End Region 'Method

End Class

Friend Class ScrollIndex
    Private CKG As RaltaLia
    ''' <summary>
    ''' Rebuild flags: they start True so the first Make call builds the arrays, and they must be
    ''' set again whenever rows, columns or visibility change before the next Make call.
    ''' </summary>
    Friend UpdatedVScrollData As Boolean = True
    Friend UpdatedHScrollData As Boolean = True
    Private VScrollIndex() As Integer
    Private HScrollIndex() As Integer
    Private UseScrollIndexA As ScrollMethods = ScrollMethods.Both
    Friend Property UseScrollIndex() As ScrollMethods
        Get
            Return UseScrollIndexA
        End Get
        Set(ByVal Value As ScrollMethods)
            UseScrollIndexA = Value
        End Set
    End Property
    Friend ReadOnly Property VScrollMinimum() As Int32
        Get
            Return Me.VScrollMinimumA
        End Get
    End Property
    Friend ReadOnly Property HScrollMinimum() As Int32
        Get
            Return Me.HScrollMinimumA
        End Get
    End Property
    ''' <summary>
    ''' In index mode this is the number of visible scrollable rows; otherwise it is every non-fixed
    ''' row, hidden ones included.
    ''' </summary>
    Friend ReadOnly Property VScrollMaximum() As Integer
        Get
            Select Case UseScrollIndexA
                Case ScrollMethods.Vertical, ScrollMethods.Both
                    Return VScrollMaximumA
                Case Else
                    Return CKG.Rows - CKG.FixedRows
            End Select
        End Get
    End Property
    Friend ReadOnly Property HScrollMaximum() As Integer
        Get
            Select Case UseScrollIndexA
                Case ScrollMethods.Horizontal, ScrollMethods.Both
                    Return HScrollMaximumA
                Case Else
                    Return CKG.Cols - CKG.FixedCols
            End Select
        End Get
    End Property

    Private HScrollMaximumA As Integer
    Private VScrollMaximumA As Integer
    ''' <summary>
    ''' The scroll line numbers start at 1.
    ''' </summary>
    Private VScrollMinimumA As Integer = 1
    Private HScrollMinimumA As Integer = 1
    Friend Function RowLineNumber(ByVal row As Integer) As Integer
        Select Case UseScrollIndexA
            Case ScrollMethods.Vertical, ScrollMethods.Both
                Dim intIndex As Integer = System.Array.BinarySearch(VScrollIndex, row)
                If intIndex < 0 Then Return 1
                Return intIndex + 1
            Case Else
                Return row - CKG.FixedRows + 1
        End Select
    End Function
    ''' <summary>
    ''' Out-of-range line numbers are clamped to the first or last visible row, so scroll values
    ''' below 1 or above the maximum still give a real row.
    ''' </summary>
    Friend Function Row(ByVal lineNumber As Integer) As Integer
        Select Case UseScrollIndexA
            Case ScrollMethods.Vertical, ScrollMethods.Both
                Dim LineIndex As Integer = lineNumber - 1
                If LineIndex < 0 Then
                    Return VScrollIndex(0)
                ElseIf LineIndex > VScrollIndex.GetUpperBound(0) Then
                    Return VScrollIndex(VScrollIndex.GetUpperBound(0))
                Else
                    Return VScrollIndex(lineNumber - 1)
                End If
            Case Else
                If lineNumber + CKG.FixedRows - 1 < 0 Then
                    Return 0
                Else
                    Return lineNumber + CKG.FixedRows - 1
                End If
        End Select
    End Function
    ''' <summary>
    ''' Column version of RowLineNumber, using the horizontal index array.
    ''' </summary>
    Friend Function ColLineNumber(ByVal col As Integer) As Integer
        Select Case UseScrollIndexA
            Case ScrollMethods.Horizontal, ScrollMethods.Both
                Dim intIndex As Integer = System.Array.BinarySearch(HScrollIndex, col)
                If intIndex < 0 Then Return 1
                Return intIndex + 1
            Case Else
                Return col - CKG.FixedCols + 1
        End Select
    End Function
    ''' <summary>
    ''' Column version of Row, with the same clamping.
    ''' </summary>
    Friend Function Col(ByVal lineNumber As Integer) As Integer
        Select Case UseScrollIndexA
            Case ScrollMethods.Horizontal, ScrollMethods.Both
                Dim LineIndex As Integer = lineNumber - 1
                If LineIndex < 0 Then
                    Return HScrollIndex(0)
                ElseIf LineIndex > HScrollIndex.GetUpperBound(0) Then
                    Return HScrollIndex(HScrollIndex.GetUpperBound(0))
                Else
                    Return HScrollIndex(lineNumber - 1)
                End If
            Case Else
                If lineNumber + CKG.FixedCols - 1 < 0 Then
                    Return 0
                Else
                    Return lineNumber + CKG.FixedCols - 1
                End If
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the visible-row list only when the flag is set. The array is sized for every row,
    ''' filled with the visible rows from FixedRows onward, then trimmed to the count found.
    ''' Example: 6 rows, 1 fixed, row 3 hidden gives {1,2,4,5} and a maximum of 4.
    ''' </summary>
    Friend Sub MakeVScrollIndex()
        Select Case UseScrollIndexA
            Case ScrollMethods.Vertical, ScrollMethods.Both
                If UpdatedVScrollData Then
                    Dim LineNumberA As Integer = -1
                    ReDim VScrollIndex(Me.CKG.Rows - 1)
                    For intI As Integer = CKG.FixedRows To Me.CKG.Rows - 1
                        If CKG.DicVisible.GetValue(intI, -1, CellKind.Row) Then
                            LineNumberA += 1
                            VScrollIndex(LineNumberA) = intI
                        End If
                    Next intI
                    ReDim Preserve VScrollIndex(LineNumberA)
                    Me.VScrollMaximumA = LineNumberA + 1
                    UpdatedVScrollData = False
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Same rebuild for columns, based on column visibility.
    ''' </summary>
    Friend Sub MakeHScrollIndex()
        Select Case UseScrollIndexA
            Case ScrollMethods.Horizontal, ScrollMethods.Both
                If UpdatedHScrollData Then
                    Dim LineNumberA As Integer = -1
                    ReDim HScrollIndex(Me.CKG.Cols - 1)
                    For intI As Integer = CKG.FixedCols To Me.CKG.Cols - 1
                        If CKG.DicVisible.GetValue(-1, intI, CellKind.Column) Then
                            LineNumberA += 1
                            HScrollIndex(LineNumberA) = intI
                        End If
                    Next intI
                    ReDim Preserve HScrollIndex(LineNumberA)
                    Me.HScrollMaximumA = LineNumberA + 1
                    UpdatedHScrollData = False
                End If
        End Select
    End Sub
    Public Sub New(ByVal RaltaLiaA As RaltaLia)
        CKG = RaltaLiaA
    End Sub
End Class

''' <summary>
''' Passes the grid and the current Graphics to the two add-in objects held by the grid's Drawing
''' instance.
''' </summary>
Friend Class ExecuteAddIn
    Private CKG As RaltaLia
    Friend Sub AddInForEndOfDraw(ByVal GraphicsA As Graphics)
        CKG.DrawingA.AddInForEndOfDrawA.Draw(CKG, GraphicsA)
    End Sub
    Friend Sub AddInForFirstOfDraw(ByVal GraphicsA As Graphics)
        CKG.DrawingA.AddInForFirstOfDrawA.Draw(CKG, GraphicsA)
    End Sub
    Friend Sub New(ByVal RaltaLiaA As RaltaLia)
        MyBase.New()
        CKG = RaltaLiaA
    End Sub
End Class
End Namespace
