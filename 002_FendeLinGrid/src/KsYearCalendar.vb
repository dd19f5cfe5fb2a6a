' A month picker drawn on the 5×6 grid RaltaLia1. Row 0 holds the ◀ and ▶ arrows around a merged
' year caption, and rows 1 to 4 hold the twelve months, each merged across two columns. Each
' cell's Data string holds its month number, or "-1" for header cells, and the Value setter and
' the click and hover handlers all compare that number with dateA's month. ResetCellBackColors
' runs first on every repaint, so only the selected month and at most one hovered cell stay
' tinted.
Option Strict On
Option Explicit On

Public Class KsYearCalendar
 Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
 Public Event Click(ByVal sender As Object, ByVal e As System.EventArgs)

 Public Sub New()

   'このコールは、Windows フォーム デザイナで必要です。
   InitializeComponent()

   With RaltaLia1
     'グリッド初期設定
     .User.UseKey_Ctrl_C = False
     .User.UseKey_Ctrl_X = False
     .User.UseKey_Ctrl_V = False
     .User.UseContextMenuAll = False
     .User.Use_AutoAdjust = False
     .Grid.AllFrameStyle.Width = 0
     .Grid.VScrollBarEnabled = False
     .Grid.HScrollBarEnabled = False
     .User.Scrolling = ScrollMethods.None
     .User.ScrollByDrag = False
     .Focusing.FocusingMethod = FocusingMethods.ByAlone
     .Focusing.FlameWidth = 0
     .DefaultCell.Resizing = ResizingMethods.None
     .DefaultCell.Editable = False
     .DefaultCell.Appearance = CellFrameAppearance.Flat
     .DefaultCell.TextStyle.Alignment = StringAlignmentHV.CenterCenter
     .DefaultCell.TextStyle.FontSize = 12
     '行列セット
     .Rows = 5
     .Cols = 6
     .Row(0).TopFrameStyle.Width = 0
     .Row(0).LeftFrameStyle.Width = 0
     .Row(0).RightFrameStyle.Width = 0
     .Cell(0, 1).MergeRight = 3
     .Cell(1, 0).MergeRight = 1
     .Cell(1, 2).MergeRight = 1
     .Cell(1, 4).MergeRight = 1
     .Cell(2, 0).MergeRight = 1
     .Cell(2, 2).MergeRight = 1
     .Cell(2, 4).MergeRight = 1
     .Cell(3, 0).MergeRight = 1
     .Cell(3, 2).MergeRight = 1
     .Cell(3, 4).MergeRight = 1
     .Cell(4, 0).MergeRight = 1
     .Cell(4, 2).MergeRight = 1
     .Cell(4, 4).MergeRight = 1
     .Values.ValueString(0, 0) = "◀"
     .Values.ValueString(0, 5) = "▶"
     .Values.ValueString(1, 0) = "1月"
     .Values.ValueString(1, 2) = "2月"
     .Values.ValueString(1, 4) = "3月"
     .Values.ValueString(2, 0) = "4月"
     .Values.ValueString(2, 2) = "5月"
     .Values.ValueString(2, 4) = "6月"
     .Values.ValueString(3, 0) = "7月"
     .Values.ValueString(3, 2) = "8月"
     .Values.ValueString(3, 4) = "9月"
     .Values.ValueString(4, 0) = "10月"
     .Values.ValueString(4, 2) = "11月"
     .Values.ValueString(4, 4) = "12月"
     ' Header cells get "-1", which never equals a month from 1 to 12, so they always reset and
     ' can always take the hover tint. The month anchors' Data strings are what the click handler
     ' converts to a month.
     .Values.Data(0, 0) = "-1"
     .Values.Data(0, 1) = "-1"
     .Values.Data(0, 5) = "-1"
     .Values.Data(1, 0) = "1"
     .Values.Data(1, 2) = "2"
     .Values.Data(1, 4) = "3"
     .Values.Data(2, 0) = "4"
     .Values.Data(2, 2) = "5"
     .Values.Data(2, 4) = "6"
     .Values.Data(3, 0) = "7"
     .Values.Data(3, 2) = "8"
     .Values.Data(3, 4) = "9"
     .Values.Data(4, 0) = "10"
     .Values.Data(4, 2) = "11"
     .Values.Data(4, 4) = "12"
     AdjustSize()
   End With

 End Sub
#Region "Property"
 Public Property MouseOverColor As Color
   Get
     Return mouseOverColorA
   End Get
   Set
     mouseOverColorA = Value
   End Set
 End Property
 ''' <summary>
 ''' This setter only stores the colour; a new colour appears on the next Value assignment, which
 ''' repaints the selected month.
 ''' </summary>
 Public Property SelectedColor As Color
   Get
     Return selectedColorA
   End Get
   Set
     selectedColorA = Value
   End Set
 End Property
 Public Property FontSize As Single
   Get
     Return RaltaLia1.DefaultCell.TextStyle.FontSize
   End Get
   Set
     RaltaLia1.DefaultCell.TextStyle.FontSize = Value
   End Set
 End Property
 Public Property BackColorInnerRect As Color
   Get
     Return RaltaLia1.DefaultCell.BackColor
   End Get
   Set
     RaltaLia1.DefaultCell.BackColor = Value
     ' Cells that are not selected copy DefaultCell.BackColor, so resetting them applies the new
     ' colour at once.
     ResetCellBackColors()
   End Set
 End Property
 Public Property Value() As Date
   Get
     Return dateA
   End Get
   Set
     ' Assignments made before the control's handle exists are ignored; the Load handler sets the
     ' first value.
     If Not Created Then
       Exit Property
     End If
     ' The value is normalised to the 1st of its month, so setting the 17th of the current month
     ' counts as no change: ValueChanged is not raised, but the cells are still repainted.
     Value = New Date(Value.Year, Value.Month, 1)
     Dim c As Boolean
     If dateA = Value Then
       c = False
     Else
       c = True
     End If
     dateA = Value
     With RaltaLia1
       ' dateA already holds the new month at this point, so the cell of the previous month no
       ' longer matches and returns to the default colour.
       ResetCellBackColors()
       .Values.ValueString(0, 1) = dateA.Year & "年"
       ' Month m maps to row (m-1)\3+1 and column ((m-1) Mod 3)*2; for example, 8 gives row 3 and
       ' column 2.
       Select Case dateA.Month
         Case 1
           .Cell(1, 0).BackColor = selectedColorA
         Case 2
           .Cell(1, 2).BackColor = selectedColorA
         Case 3
           .Cell(1, 4).BackColor = selectedColorA
         Case 4
           .Cell(2, 0).BackColor = selectedColorA
         Case 5
           .Cell(2, 2).BackColor = selectedColorA
         Case 6
           .Cell(2, 4).BackColor = selectedColorA
         Case 7
           .Cell(3, 0).BackColor = selectedColorA
         Case 8
           .Cell(3, 2).BackColor = selectedColorA
         Case 9
           .Cell(3, 4).BackColor = selectedColorA
         Case 10
           .Cell(4, 0).BackColor = selectedColorA
         Case 11
           .Cell(4, 2).BackColor = selectedColorA
         Case 12
           .Cell(4, 4).BackColor = selectedColorA
       End Select
       .Draw()
     End With
     If c Then
       Raise_ValueChanged
     End If
   End Set
 End Property
 ''' <summary>
 ''' Resets the anchor of each merged region and each header cell. An exception, such as a failed
 ''' conversion of Data, ends the loop quietly and skips the cells that remain.
 ''' </summary>
 Private Sub ResetCellBackColors()
   Try
     With RaltaLia1
       ResetCellBackColor(0, 0)
       ResetCellBackColor(0, 1)
       ResetCellBackColor(0, 5)
       ResetCellBackColor(1, 0)
       ResetCellBackColor(1, 2)
       ResetCellBackColor(1, 4)
       ResetCellBackColor(2, 0)
       ResetCellBackColor(2, 2)
       ResetCellBackColor(2, 4)
       ResetCellBackColor(3, 0)
       ResetCellBackColor(3, 2)
       ResetCellBackColor(3, 4)
       ResetCellBackColor(4, 0)
       ResetCellBackColor(4, 2)
       ResetCellBackColor(4, 4)
       .Draw()
     End With
   Catch ex As Exception

   End Try

 End Sub
 Private Sub ResetCellBackColor(ByVal row As Integer, ByVal col As Integer)
   With RaltaLia1
     ' The cell of the selected month keeps its SelectedColor.
     If CType(.Values.Data(row, col), Integer) <> dateA.Month Then
       .Cell(row, col).BackColor = .DefaultCell.BackColor
     End If
   End With
 End Sub
 Private selectedColorA As Color = Color.Aqua
 Private mouseOverColorA As Color = Color.Aquamarine
 ''' <summary>
 ''' Holds the 1st of the selected month; it keeps Date's default value until Load assigns today.
 ''' </summary>
 Private dateA As Date
#End Region
#Region "Event"
 Private Sub KsYearCalendar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
   Value = Now.Date
 End Sub

 ''' <summary>
 ''' Clears any hover tint when the pointer leaves either the control or the grid.
 ''' </summary>
 Private Sub KsYearCalendar_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, RaltaLia1.MouseLeave
   With RaltaLia1
     ResetCellBackColors()
     .Draw()
   End With
 End Sub

 Private Sub KsYearCalendar_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
   AdjustSize()
 End Sub
#End Region
#Region "Method"
 Private Sub AdjustSize()
   With RaltaLia1
     .Top = 1
     .Left = 1
     .Height = Me.Height - 1
     .Width = Me.Width - 1
     Try
       ' Height minus 4 is split evenly over the five rows (204 gives 40 each), and width minus 4
       ' over the six columns; CInt rounds each quotient.
       .Row(0, 4).Height = CInt((.Height - 4) / 5)
       .Col(0, 5).Width = CInt((.Width - 4) / 6)
     Catch ex As Exception

     End Try
     .Draw()
   End With
 End Sub
 ''' <summary>
 ''' Does nothing until the handle exists, so no event fires during construction.
 ''' </summary>
 Public Sub Raise_ValueChanged()
   If Created Then
     RaiseEvent ValueChanged(Me, New System.EventArgs())
   End If
 End Sub
#End Region

 Public ClickedRow As Integer
 Public ClickedCol As Integer
 Private Sub RaltaLia1_Click(ByVal sender As Object, ByVal e As FendeLin.Grid.CellsEventArgs) Handles RaltaLia1.Click
   ' A negative Row1 means the click hit no cell, so it is ignored.
   If e.Row1 >= 0 Then
     With RaltaLia1
       Dim dates As Date
       Select Case e.Row1
         Case 0
           Select Case e.Col1
             Case 0
               ' ◀ goes to December of the previous year and ▶ to January of the next, whatever
               ' month was selected.
               dates = dateA.AddYears(-1)
               Value = New Date(dates.Year, 12, 1)
             Case 5
               dates = dateA.AddYears(1)
               Value = New Date(dates.Year, 1, 1)
           End Select
           ' The Value setter has just cleared the hover tint, so the arrow under the pointer is
           ' tinted again. A click on the caption changes nothing but still gets this tint and
           ' raises Click.
           .Cell(e.Row1, e.Col1).BackColor = mouseOverColorA
           .Draw()
         Case Else
           Value = New Date(dateA.Year, CType(.Values.Data(e.Row1, e.Col1), Integer), 1)
       End Select
       ' These are set after Value, so ValueChanged handlers still see the previous click
       ' position.
       ClickedRow = e.Row1
       ClickedCol = e.Col1
     End With
     RaiseEvent Click(Me, New System.EventArgs())
   End If
 End Sub

 Private Sub RaltaLia1_MouseMoveCell(ByVal sender As Object, ByVal e As FendeLin.Grid.CellEventArgs) Handles RaltaLia1.MouseMoveCell
   With RaltaLia1
     If e.NewRow >= 0 AndAlso e.NewCol >= 0 Then
       ResetCellBackColors()
       ' The year caption never takes the hover tint.
       If e.NewRow = 0 And e.NewCol = 1 Then

       ElseIf String.IsNullOrEmpty(.Values.Data(e.NewRow, e.NewCol)) OrElse CType(.Values.Data(e.NewRow, e.NewCol), Integer) <> dateA.Month Then
         .Cell(e.NewRow, e.NewCol).BackColor = mouseOverColorA
       End If
     Else
       ResetCellBackColors()
     End If
     .Draw()
   End With
 End Sub

 Private Sub RaltaLia1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RaltaLia1.KeyDown
   ' Marks every key event handled, so keyboard input ends here.
   e.Handled = True
 End Sub
 Private Sub RaltaLia1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles RaltaLia1.KeyPress
   e.Handled = True
 End Sub
End Class
