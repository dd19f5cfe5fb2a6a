' The grid library's example: a RaltaLia grid, a KsYearCalendar, the BarChart and PieChart images
' and a print preview of the grid. The label at the bottom names the last event the grid raised.
Public Class ExampleForm
    Inherits Form
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach to the grid, the calendar and the
    ''' button. The label is not WithEvents because it only receives text.
    ''' </summary>
    Friend WithEvents Grid As New RaltaLia With {.Location = New Point(8, 8), .Size = New Size(520, 300), .Name = "Grid"}
    Friend WithEvents Calendar As New KsYearCalendar With {.Location = New Point(540, 8), .Name = "Calendar"}
    Friend WithEvents PreviewButton As New Button With {.Text = "Print preview", .Location = New Point(8, 316), .Width = 120}
    Friend EventLabel As New Label With {.Location = New Point(140, 320), .AutoSize = True, .Name = "EventLabel"}

    ''' <summary>
    ''' Application.Run shows the form and runs the message loop. It returns only when the form
    ''' closes.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "FendeLin.Grid example"
        ClientSize = New Size(900, 480)
        With Grid
            ' With Rows = 30 and Cols = 12, valid indexes are 0 to 29 and 0 to 11. The loop below
            ' numbers rows 1 to 29 in column 0, and row 0 holds the titles.
            .Rows = 30 : .Cols = 12 : .FixedRows = 1 : .FixedCols = 1
            .Values.ValueString(0, 1) = "Item" : .Values.ValueString(0, 2) = "Price"
            .Values.ValueString(0, 3) = "Kind" : .Values.ValueString(0, 4) = "Done"
            For r = 1 To 29 : .Values.ValueString(r, 0) = r.ToString() : Next
            .Values.ValueString(1, 1) = "Apple" : .Values(1, 2) = 120
            .Values.ValueString(2, 1) = "Pear" : .Values(2, 2) = 80
            ' CalcExp hands the whole sum(...) call to CalcFunction. If the arguments are read as
            ' row, column, row, column, as in the CalcExp example, this covers the prices 120 and
            ' 80 and gives 200. DrawBase runs CalculateAll before drawing the cells.
            .Values.ValueString(3, 1) = "Sum" : .Values.Expression(3, 2) = "sum(1,2,2,2)"
            .Values.Comment(1, 1) = "Fresh from the farm"
            .Values.CellToolTip(2, 1) = "A cell tooltip"
            .Values.ValueString(5, 1) = "Merged over two columns" : .Cell(5, 1).MergeRight = 1
            ' Both the type and the items are set on the same range, rows 1 to 3 of column 3. The
            ' value written next is one of those items.
            .Cell(1, 3, 3, 3).CellType = CellTypes.DropDownList
            .Cell(1, 3, 3, 3).ComboItem = {"Fruit", "Vegetable", "Other"}
            .Values.ValueString(1, 3) = "Fruit"
            .Cell(1, 4, 3, 4).CellType = CellTypes.CheckBox
            .Values(1, 4) = True
            .Values.Icon(4, 1) = SystemIcons.Information
            .Cell(4, 2).WallPaper = SystemIcons.Warning.ToBitmap()
        End With
        ' Mono's PictureBox shows nothing of the 24-bit bitmaps DrawImage returns, so a copy is shown.
        Dim bar As New BarChart With {.Size = New Size(130, 40)}
        bar.Elements = {New BarChart.BarChartElement With {.Value = 60, .BarColor = Color.SteelBlue, .Text = "60"},
                        New BarChart.BarChartElement With {.Value = 30, .BarColor = Color.Orange, .Text = "30"}}
        Dim pie As New PieChart With {.Size = New Size(130, 130)}
        pie.Elements = {New PieChart.PieChartElement With {.Value = 3, .PieColor = Color.SteelBlue, .Text = "A"},
                        New PieChart.PieChartElement With {.Value = 1, .PieColor = Color.Orange, .Text = "B"}}
        ' Only the rendered chart images are added to the form, not the charts themselves. Each
        ' PictureBox takes its chart's own size and sits at y = 330, below the calendar.
        Controls.AddRange(New Control() {Grid, Calendar, PreviewButton, EventLabel,
            New PictureBox With {.Image = New Bitmap(bar.DrawImage()), .Bounds = New Rectangle(New Point(540, 330), bar.Size)},
            New PictureBox With {.Image = New Bitmap(pie.DrawImage()), .Bounds = New Rectangle(New Point(700, 330), pie.Size)}})
    End Sub

    ''' <summary>
    ''' Draw returns without drawing while the control has no area. The first draw therefore waits
    ''' until the form is shown.
    ''' </summary>
    Private Sub ExampleForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Grid.Draw()
    End Sub
    ''' <summary>
    ''' Every handler writes through here, so the label keeps only the most recent event.
    ''' </summary>
    Private Sub Note(text As String)
        EventLabel.Text = text
    End Sub
    Private Sub PreviewButton_Click(sender As Object, e As EventArgs) Handles PreviewButton.Click
        ' The dialog is disposed when it closes.
        Using d As New PrintPreviewDialog With {.Document = Grid.Printing.PrintDocument, .ClientSize = New Size(700, 500)}
            d.ShowDialog(Me)
        End Using
    End Sub
    Private Sub Grid_AfterCellChange(sender As Object, e As CellChangeEventArgs) Handles Grid.AfterCellChange
        Note($"AfterCellChange {e.NewRow},{e.NewCol}")
    End Sub
    Private Sub Grid_ExitedEditable(sender As Object, e As ExitEditableEventArgs) Handles Grid.ExitedEditable
        ' The edited cell is taken from Grid.Focusing, not from e, and its value is read back as
        ' text.
        Note($"ExitedEditable {Grid.Focusing.Row},{Grid.Focusing.Col} = {Grid.Values.ValueString(Grid.Focusing.Row, Grid.Focusing.Col)}")
    End Sub
    Private Sub Grid_Editer_CheckedChanged(sender As Object, e As EventArgs, t As CellTypes) Handles Grid.Editer_CheckedChanged
        ' The sender is cast to CheckBox to read its state. t gives the cell type that raised the
        ' event.
        Note($"Editer_CheckedChanged {t} {CType(sender, CheckBox).Checked}")
    End Sub
    Private Sub Grid_AfterCellResize(sender As Object, e As ResizeEventArgs) Handles Grid.AfterCellResize
        Note("AfterCellResize")
    End Sub
    Private Sub Grid_CommentPopUp_VisibleChanged(sender As Object, e As EventArgs) Handles Grid.CommentPopUp_VisibleChanged
        ' This fires on both showing and hiding, so the label reads True or False.
        Note($"CommentPopUp_VisibleChanged {CType(sender, Control).Visible}")
    End Sub
    Private Sub Grid_CellToolTip_VisibleChanged(sender As Object, e As EventArgs) Handles Grid.CellToolTip_VisibleChanged
        Note($"CellToolTip_VisibleChanged {CType(sender, Control).Visible}")
    End Sub
    Private Sub Grid_CellToolTip_Click(sender As Object, e As EventArgs) Handles Grid.CellToolTip_Click
        Note("CellToolTip_Click")
    End Sub
    Private Sub Grid_ContextMenuStrip_Click(sender As Object, e As ContextMenuStripClickEventArgs) Handles Grid.ContextMenuStrip_Click
        ' The menu item is named by its Name, and the cell range by its first corner, Row1 and
        ' Col1.
        Note($"ContextMenuStrip_Click {CType(sender, ToolStripItem).Name} {e.Row1},{e.Col1}")
    End Sub
    Private Sub Calendar_ValueChanged(sender As Object, e As EventArgs) Handles Calendar.ValueChanged
        ' The yyyy-MM format shows only the year and month of the calendar's value.
        Note($"ValueChanged {Calendar.Value:yyyy-MM}")
    End Sub
End Class
