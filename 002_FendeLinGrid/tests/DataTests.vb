Imports FendeLin.Grid
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DataTests
    ''' <summary>
    ''' Each test builds its grid on a shown 500 by 400 form and ends with FindForm.Dispose, which
    ''' disposes the grid together with the form as its child control; the grid's size is set only
    ''' after the form is shown.
    ''' </summary>
    Private Shared Function NewGrid(rows As Integer, cols As Integer) As RaltaLia
        Dim f As New Form With {.Width = 500, .Height = 400}
        Dim g As New RaltaLia With {.Dock = DockStyle.Fill}
        f.Controls.Add(g)
        f.Show()
        g.Rows = rows
        g.Cols = cols
        Return g
    End Function

    <Fact>
    Public Sub Values()
        ' v(r, c) takes a number and reads back a string, so the 5 stored here is later compared
        ' as "5".
        Dim g = NewGrid(4, 3), v = g.Values
        v(1, 1) = 5
        v.ValueString(1, 2) = "x"
        v.Data(1, 1) = "d" : v.Comment(1, 1) = "c" : v.CellToolTip(1, 1) = "t" : v.Expression(2, 2) = "1+1"
        v.Icon(1, 1) = SystemIcons.Information
        ' Copies cell (1,1) to (3,0) under ten flags; the asserts below show that the value,
        ' comment, data, tool tip and icon all arrive.
        v.CopyTo(1, 1, 3, 0, True, True, False, True, True, True)
        Assert.Equal({"5", "c", "d", "t"}, {v(3, 0), v.Comment(3, 0), v.Data(3, 0), v.CellToolTip(3, 0)})
        Assert.NotNull(v.Icon(3, 0))
        ' ContainsValue finds the string "x" written through ValueString at (1,2).
        Assert.True(v.ContainsValue("x"))
        ' DeleteValue clears rows 1 to 3 and columns 0 to 2, which covers both "x" at (1,2) and
        ' the copied 5 at (3,0); the other parts of (3,0) and the expression at (2,2) each need
        ' their own delete call.
        v.DeleteValue(1, 0, 3, 2, True) : v.DeleteComment(3, 0, True) : v.DeleteData(3, 0) : v.DeleteIcon(3, 0, True) : v.DeleteCellToolTip(3, 0) : v.DeleteExpression(2, 2)
        Assert.False(v.ContainsValue("x"))
        ' Deleted text parts read back as empty strings, while a deleted icon reads back as
        ' Nothing.
        Assert.Equal({"", "", "", "", ""}, {v(3, 0), v.Comment(3, 0), v.Data(3, 0), v.CellToolTip(3, 0), v.Expression(2, 2)})
        Assert.Null(v.Icon(3, 0))
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub RowsAndColumnsMoveTheirCells()
        Dim g = NewGrid(5, 4)
        g.Values(3, 2) = "a" : g.Cell(3, 2).CanFocus = False : g.Cell(3, 2).WallPaperPosition = WallPaperPositions.Tile : g.Cell(3, 2).BackColor = Color.Red
        ' Adding two rows at row 1 grows 5 rows to 7 and shifts row 3 down to row 5; the value and
        ' all three properties must move with it.
        g(1).Add(2)
        Assert.Equal(7, g.Rows)
        Assert.Equal("a", g.Values(5, 2))
        Assert.False(g.Cell(5, 2).CanFocus)
        Assert.Equal(WallPaperPositions.Tile, g.Cell(5, 2).WallPaperPosition)
        ' Removing column 0 and then rows 0 to 1 brings (5,2) to (3,1): two rows and one column
        ' fewer, so 7 by 4 becomes 5 by 3.
        g.Col(0).Remove()
        g(0, 1).Remove()
        Assert.Equal({5, 3}, {g.Rows, g.Cols})
        Assert.Equal("a", g.Values(3, 1))
        Assert.False(g.Cell(3, 1).CanFocus)
        Assert.Equal(Color.Red, g.Cell(3, 1).BackColor)
        ' Row 2 and column 1 get new sizes and row 1 is hidden; a hidden row's cell has an empty
        ' InnerRect.
        g(2).Height = 40 : g.Col(1).Width = 90 : g(1).Visible = False
        Assert.Equal({37, 87}, {g.Cell(2, 1).InnerRect.Height, g.Cell(2, 1).InnerRect.Width}) ' inside a 3 px frame
        Assert.Equal(Rectangle.Empty, g.Cell(1, 1).InnerRect)
        ' Cell (0,0) has no BackColor of its own, so it shows the DefaultCell colour.
        g.DefaultCell.BackColor = Color.Blue
        Assert.Equal(Color.Blue, g.Cell(0, 0).BackColor)
        ' Trimming the grid drops every per-cell entry of the removed cells.
        g.Rows = 3 : g.Rows = 5
        ' Row 3 is a fresh row after the grid shrank to 3 rows and grew back, so CanFocus is back
        ' at its default of True and the Tile wallpaper position is gone.
        Assert.True(g.Cell(3, 1).CanFocus)
        Assert.NotEqual(WallPaperPositions.Tile, g.Cell(3, 1).WallPaperPosition)
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub MergeIsDrawnAsOneCell()
        Dim g = NewGrid(5, 5), r2 = 0, c2 = 0
        ' Merging 2 to the right and 1 down from (1,1) gives the end cell (1 + 1, 1 + 2) = (2,3),
        ' which GetMergeEndCell returns through its ByRef arguments.
        g.Cell(1, 1).MergeRight = 2
        g.Cell(1, 1).MergeDown = 1
        g.Functions.GetMergeEndCell(1, 1, r2, c2)
        Assert.Equal({2, 3}, {r2, c2})
        ' Frame rectangles are set by drawing, so the grid draws once before the merged cell's
        ' right edge is compared with that of column 3.
        g.Printing.DrawForGraphics(g.CreateGraphics)
        Assert.Equal(g.Cell(1, 1).FlameRect.Right, g.Cell(1, 3).FlameRect.Right)
        ' (2,2) lies inside the merged block, so starting a merge there throws.
        Assert.Throws(Of ArgumentException)(Sub() g.Cell(2, 2).MergeRight = 1)
        ' After MergeOpen, the end cell of (1,1) is the cell itself.
        g.Cell(1, 1).MergeOpen()
        g.Functions.GetMergeEndCell(1, 1, r2, c2)
        Assert.Equal({1, 1}, {r2, c2})
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub SortByNumberAndTextWithEvents()
        Dim g = NewGrid(5, 2), log As New List(Of String)
        g.FixedRows = 1
        g.Values.FromArray({{"h", "k"}, {"10", "b"}, {"9", "a"}, {"x", "c"}, {"", "d"}})
        ' FixedRows is set again after FromArray, so row 0 ("h", "k") is a fixed header that no
        ' vertical sort moves.
        g.FixedRows = 1
        AddHandler g.BeforeSort, Sub(s, e)
                                     log.Add("before")
                                     ' Only the first BeforeSort, when the log holds one entry, is
                                     ' cancelled; a cancelled sort raises no AfterSort.
                                     e.Cancel = log.Count = 1
                                 End Sub
        AddHandler g.AfterSort, Sub(s, e) log.Add("after")
        ' The first sort is cancelled and changes nothing; the next one runs.
        g.Sorting.VerticalSort(0, SortOrder.Ascending, SortType.ByNumber)
        Assert.Equal("10", g.Values(1, 0))
        g.Sorting.VerticalSort(0, SortOrder.Ascending, SortType.ByNumber)
        ' By number, rows 1 to 4 (10, 9, x, empty) become empty, 9, 10, x: the empty cell comes
        ' first, the numbers follow in numeric order (9 before 10, unlike text order), and the
        ' non-number comes last.
        Assert.Equal("h,,9,10,x", String.Join(",", Enumerable.Range(0, 5).Select(Function(r) g.Values.ValueString(r, 0))))
        g.Sorting.VerticalSort(1, SortOrder.Descending, SortType.ByString)
        ' A descending text sort on column 1 orders the non-fixed rows d, c, b, a below the fixed
        ' "k".
        Assert.Equal("k,d,c,b,a", String.Join(",", Enumerable.Range(0, 5).Select(Function(r) g.Values.ValueString(r, 1))))
        g.FixedRows = 0 : g.FixedCols = 1
        ' The horizontal sort uses a fixed column instead of a fixed row; as the fourth sort it
        ' brings the log to 1 + 3 × 2 = 7 entries.
        g.Sorting.HorizontalSort(0, SortOrder.Descending, SortType.ByString)
        Assert.Equal({"before", "before", "after", "before", "after", "before", "after"}, log)
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub ClipboardBetweenGridsAndFromText()
        Dim a = NewGrid(3, 3), b = NewGrid(3, 3)
        a.Values(0, 0) = "p" : a.Values(0, 1) = "q" : a.Values.Comment(0, 0) = "note" : a.Cell(0, 1).BackColor = Color.Red
        ' Copy and then Paste across two grids moves the values of (0,0) and (0,1) to the paste
        ' point (1,1) and its right neighbour.
        a.Focusing.Copy(0, 0, 0, 1)
        b.Focusing.Paste(1, 1)
        Assert.Equal({"p", "q"}, {b.Values(1, 1), b.Values(1, 2)})
        ' Cut clears the source, and pasting it at (2,0) brings the comment and the back colour
        ' along with the values.
        a.Focusing.Cut(0, 0, 0, 1)
        a.Focusing.Paste(2, 0)
        Assert.Equal({"", "p", "q", "note"}, {a.Values(0, 0), a.Values(2, 0), a.Values(2, 1), a.Values.Comment(2, 0)})
        ' Colours are compared by ToArgb because a named colour such as Color.Red is not Equal to
        ' the same ARGB colour read back without its name.
        Assert.Equal(Color.Red.ToArgb, a.Cell(2, 1).BackColor.ToArgb)
        Clipboard.SetDataObject("1" & vbTab & "2" & vbCrLf & "3" & vbTab & "4" & vbCrLf)
        ' Tab-separated, CrLf-ended text from the clipboard fills a 2 by 2 block starting at
        ' (0,0).
        b.Values.FromClipBoard(0, 0, False, True, False)
        ' ToCSV joins rows with CrLf and puts no line break after the last row, so replacing CrLf
        ' with ";" gives 1,2;3,4.
        Assert.Equal("1,2;3,4", b.Values.ToCSV(0, 0, 1, 1, ",").Replace(vbCrLf, ";"))
        b.Values.ToClipboard(0, 0, 1, 0)
        ' ToClipboard of column 0, rows 0 to 1, ends every row with CrLf, the last row included.
        Assert.Equal("1" & vbCrLf & "3" & vbCrLf, Clipboard.GetText())
        ' Accented Latin and CJK text must survive the copy and paste between the two grids.
        a.Values(0, 0) = "Ñandú 東京"
        a.Focusing.Copy(0, 0)
        b.Focusing.Paste(0, 0)
        Assert.Equal("Ñandú 東京", b.Values(0, 0))
        a.FindForm.Dispose() : b.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub FormulasAreRecalculated()
        Dim g = NewGrid(4, 3), v = g.Values
        v(0, 0) = 2 : v(1, 0) = 4 : v(2, 0) = 6
        ' With 2 in (0,0): (2+1)*3 = 9, 2^2 = 4, 4/4 = 1 and 1 mod 5 = 1, so 9 - 1 = 8; this shows
        ' that mod binds tighter than minus.
        v.Expression(0, 1) = "(cell(0,0)+1)*3-2^2/4 mod 5"
        ' Column 0 holds 2, 4 and 6: sum 12 + max 6 - min 2 = 16.
        v.Expression(1, 1) = "sum(0,0,2,0)+max(0,0,2,0)-min(0,0,2,0)"
        ' average 4 × stdiv 2 (the sample standard deviation of 2, 4, 6) = 8; the count over rows
        ' 0 to 3 is 3 because empty row 3 is not counted; sqrt(abs(-16)) = 4 and pow(2,3) = 8; the
        ' total is 23.
        v.Expression(2, 1) = "average(0,0,2,0)*stdiv(0,0,2,0)+count(0,0,3,0)+sqrt(abs(-16))+pow(2,3)"
        ' Unary minus before brackets: 8/-(2) = -4, 2^-(1) = 0.5 and 10/-min = 10/-2 = -5, so -4 +
        ' 0.5 + 5 = 1.5.
        v.Expression(3, 1) = "8/-(2)+2^-(1)-10/-min(0,0,2,0)"
        ' Results are computed when the grid draws.
        g.Draw()
        Assert.Equal({"8", "16", "23", "1.5"}, {v(0, 1), v(1, 1), v(2, 1), v(3, 1)})
        v(0, 0) = 5
        g.Draw()
        ' After (0,0) becomes 5, the next Draw recalculates both formulas: (5+1)*3 - 1 = 17, and
        ' 15 + 6 - 4 = 17.
        Assert.Equal({"17", "17"}, {v(0, 1), v(1, 1)})
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub WrongFormulaRaisesTheGridError()
        ' The expected messages are read from the grid's resources under the names Err55 and
        ' Err49.
        Dim g = NewGrid(3, 2), v = g.Values, rm As New Resources.ResourceManager("FendeLin.Grid.RaltaLia", GetType(RaltaLia).Assembly)
        v.Expression(0, 0) = "nosuch(1)"
        ' An unknown function fails during drawing with an InvalidAccessException whose message
        ' begins with the Err55 text.
        Dim ex = Assert.Throws(Of InvalidAccessException)(Sub() g.Printing.DrawForGraphics(g.CreateGraphics))
        Assert.StartsWith(rm.GetString("Err55"), ex.Message)
        ' Two cells that refer to each other form a cycle, which DrawForGraphics and Draw both
        ' report, with exactly the Err49 text.
        v.Expression(0, 0) = "cell(1,0)" : v.Expression(1, 0) = "cell(0,0)"
        ex = Assert.Throws(Of InvalidAccessException)(Sub() g.Printing.DrawForGraphics(g.CreateGraphics))
        Assert.Equal(rm.GetString("Err49"), ex.Message)
        Assert.Throws(Of InvalidAccessException)(Sub() g.Draw())
        ' With the cycle broken, drawing works again and 1+2 gives 3.
        v.Expression(0, 0) = "1+2" : v.DeleteExpression(1, 0)
        g.Draw()
        Assert.Equal("3", v(0, 0))
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub CsvAndArraysRoundTrip()
        Dim g = NewGrid(1, 1), v = g.Values
        ' The default separator is a tab; the short second line "c" still grows the 1 by 1 grid to
        ' 2 by 2.
        v.FromCSV("a" & vbTab & "b" & vbCrLf & "c")
        Assert.Equal({2, 2}, {g.Rows, g.Cols})
        ' ToCSV writes every cell, so the empty cell (1,1) leaves a trailing tab, and no line
        ' break follows the last row.
        Assert.Equal("a" & vbTab & "b" & vbCrLf & "c" & vbTab, v.ToCSV())
        Dim arr = v.ToArray()
        v.FromCSV("x;y;z", ";")
        ' The array taken before the ";"-separated load puts back all four cells, the empty one
        ' included.
        v.FromArray(arr)
        Assert.Equal({"a", "b", "c", ""}, {v(0, 0), v(0, 1), v(1, 0), v(1, 1)})
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub PrintPreviewPagesAreDrawn()
        Dim g = NewGrid(60, 12), pages As New List(Of Image)
        For r = 0 To 59 : g.Values(r, 0) = "R" & r : Next
        g.Values.Comment(2, 2) = "printed note"
        ' The comment pop-up is open while printing, and the grid's size is saved to check that
        ' printing leaves it unchanged.
        g.Draw() : g.CommentPopUp.ShowByIndex(2, 2)
        ' Mono previews only when a printer queue is installed (cupsd with any queue).
        Dim size = g.Size
        For Each all In {False, True}
            ' PreviewPrintController keeps each page as an image instead of sending it to a
            ' printer; the view's document and the whole-grid document print in turn into one page
            ' list.
            Dim doc = If(all, g.Printing.PrintDocumentForAll, g.Printing.PrintDocument), pc As New Printing.PreviewPrintController
            doc.PrintController = pc
            doc.Print()
            pages.AddRange(pc.GetPreviewPageInfo().Select(Function(p) p.Image))
        Next
        ' One page of the view, then 10 + 2 columns by 40 + 20 rows page by page.
        Assert.Equal(5, pages.Count)
        Assert.Equal(size, g.Size)
        For i = 0 To pages.Count - 1
            ' Each page is drawn on a white bitmap and saved as PNG in the temp folder for a
            ' person to look at; no pixel of it is asserted.
            Using b As New Bitmap(pages(i).Width, pages(i).Height), gr = Graphics.FromImage(b)
                gr.Clear(Color.White) : gr.DrawImage(pages(i), 0, 0)
                b.Save(IO.Path.Combine(IO.Path.GetTempPath(), "grid-page" & i & ".png"))
            End Using
        Next
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub ChartsDrawTheirElements()
        ' For the pixel checks: with Reverse, the first bar (red, 30) ends at the right, so x 180
        ' is red; the blue bar of 70 reaches x 60; and x 5, inside the 10 px left margin, is
        ' white.
        Dim bc As New BarChart With {.Size = New Size(200, 100), .HV = HV.Horizontal, .Direction = Direction.Reverse, .LeftMargin = 10}
        bc.Elements = {New BarChart.BarChartElement With {.Value = 30, .BarColor = Color.Red, .Text = "red"},
                       New BarChart.BarChartElement With {.Value = 70, .BarColor = Color.Blue, .Text = "blue", .ForeColor = Color.White}}
        Dim pc As New PieChart With {.Size = New Size(200, 200), .StartAngle = 90}
        ' The blue slice holds 3 of a total of 4, three quarters of the pie, and the point
        ' (150,100), 50 px right of the centre, lies in it.
        pc.Elements = {New PieChart.PieChartElement With {.Value = 1, .PieColor = Color.Red, .Text = "a"},
                       New PieChart.PieChartElement With {.Value = 3, .PieColor = Color.Blue, .Text = "b", .Highlight = True}}
        Using b As Bitmap = bc.DrawImage(), p As Bitmap = pc.DrawImage()
            b.Save(IO.Path.Combine(IO.Path.GetTempPath(), "grid-bar.png"))
            p.Save(IO.Path.Combine(IO.Path.GetTempPath(), "grid-pie.png"))
            Assert.Equal(Color.Red.ToArgb, b.GetPixel(180, 10).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, b.GetPixel(60, 10).ToArgb)
            Assert.Equal(Color.White.ToArgb, b.GetPixel(5, 10).ToArgb)
            Assert.Equal(Color.Blue.ToArgb, p.GetPixel(150, 100).ToArgb)
        End Using
        ' Values in the millions are drawn in the same shares.
        pc.Elements(0).Value = 10000000 : pc.Elements(1).Value = 30000000
        Using p As Bitmap = pc.DrawImage()
            Assert.Equal(Color.Blue.ToArgb, p.GetPixel(150, 100).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub CryptRoundTrip()
        ' Encrypt gives a string that differs from its input, and Decrypt undoes it, both for text
        ' and for a byte array.
        Dim g = NewGrid(1, 1), c As New ClassCrypt(g)
        Dim s = c.Encrypt("秘密 text")
        Assert.NotEqual("秘密 text", s)
        Assert.Equal("秘密 text", c.Decrypt(s))
        Assert.Equal(New Byte() {1, 2, 3}, c.Decrypt(c.Encrypt(New Byte() {1, 2, 3})))
        g.FindForm.Dispose()
    End Sub

    <Fact>
    Public Sub HeaderClickSorts()
        Dim g = NewGrid(4, 2)
        g.FixedRows = 1
        ' Row 0 holds "h" as column 1's header and stays fixed.
        g.Values.FromArray({{"", "h"}, {"", "b"}, {"", "c"}, {"", "a"}})
        g.FixedRows = 1
        g.Sorting.SortByMouse = SortByMouseMethods.Vertical
        g.Sorting.SortTypeByMouse = SortType.ByString
        g.Values.Icon(0, 0) = SystemIcons.Information ' not the clicked header: no click may take it
        g.Draw()
        ' Fixed cells have no InnerRect; the header lies just above row 1.
        Dim r = g.Cell(1, 1).InnerRect, down = GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' The event arguments carry the position 0,0; the grid takes the click point from the live
        ' pointer, which is placed 5 px above the middle of row 1's cell.
        Cursor.Position = g.PointToScreen(New Point(r.X + r.Width \ 2, r.Y - 5))
        ' The first click sorts the rows below the header ascending (a, b, c), and the second
        ' click sorts them descending (c, b, a).
        For Each expected In {"h,a,b,c", "h,c,b,a"}
            down.Invoke(g, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
            Assert.Equal(expected, String.Join(",", Enumerable.Range(0, 4).Select(Function(i) g.Values(i, 1))))
        Next
        ' The clicked header (0,1) has gained an icon, and (0,0) has kept its own.
        Assert.NotNull(g.Values.Icon(0, 1))
        Assert.NotNull(g.Values.Icon(0, 0))
        g.FindForm.Dispose()
    End Sub
End Class
