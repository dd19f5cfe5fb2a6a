Imports FendeLin.Grid

Public Class GridTests
    <Fact>
    Public Sub ValuesAndSumFormulaAreReadBackAndDrawn()
        Using f As New Form With {.Width = 400, .Height = 300}
            Dim g As New RaltaLia With {.Dock = DockStyle.Fill}
            f.Controls.Add(g)
            f.Show()
            g.Rows = 4
            g.Cols = 2
            g.Values(1, 1) = 2
            g.Values.ValueString(2, 1) = "3.5"
            ' The sum over rows 1 to 2 of column 1 is 2 + 3.5 = 5.5, doubled to 11.
            g.Values.Expression(3, 1) = "sum(1,1,2,1)*2"
            ' The bitmap matches the grid's size, so cell rectangles can serve directly as bitmap
            ' coordinates.
            Using bmp As New Bitmap(g.Width, g.Height), gr = Graphics.FromImage(bmp)
                g.Printing.DrawForGraphics(gr)
                Assert.Equal("2", g.Values(1, 1))
                ' Expression returns the formula text, while ValueString returns its result.
                Assert.Equal("sum(1,1,2,1)*2", g.Values.Expression(3, 1))
                Assert.Equal("11", g.Values.ValueString(3, 1))
                ' The result's own cell holds dark text pixels.
                Dim r = g.Cell(3, 1).InnerRect
                Assert.Contains(Enumerable.Range(r.Left, r.Width), Function(x) Enumerable.Range(r.Top, r.Height).Any(Function(y) bmp.GetPixel(x, y).GetBrightness() < 0.5))
            End Using
        End Using
    End Sub
End Class
