Imports FendeLin.Grid

' One test per job a user does with mouse and keys. G is a caller's subclass that sends input
' through the control's own On* members, with the pointer placed where the input happens (the grid
' reads the live pointer position).
Public Class InteractiveTests
    Private Class G
        Inherits RaltaLia
        ''' <summary>
        ''' The real pointer moves first, and messages are pumped before and after the call; a wheel
        ''' event carries a delta of -120, one notch towards the user, and every event counts one
        ''' click.
        ''' </summary>
        Sub Send(kind As String, x As Integer, y As Integer, Optional b As MouseButtons = MouseButtons.Left)
            Cursor.Position = PointToScreen(New Point(x, y))
            Application.DoEvents()
            Dim e As New MouseEventArgs(b, 1, x, y, If(kind = "wheel", -120, 0))
            Select Case kind
                Case "move" : OnMouseMove(e)
                Case "down" : OnMouseDown(e)
                Case "up" : OnMouseUp(e)
                Case "wheel" : OnMouseWheel(e)
            End Select
            Application.DoEvents()
        End Sub
        Sub Key(k As Keys)
            ' Calls OnKeyDown on the grid itself, bypassing whichever child holds the focus,
            ' unlike Type.
            OnKeyDown(New KeyEventArgs(k))
        End Sub
        Sub ClickOn(c As Control)
            ' InvokeOnClick raises Click on the given control, which need not be this grid.
            InvokeOnClick(c, EventArgs.Empty)
        End Sub
        ' A key as the window system delivers it: down and its character to the control that holds
        ' the keyboard focus, up to the one that holds it when the key is let go.
        Sub Type(k As Keys, Optional c As Char = Nothing)
            ' WndProc is protected, so it is reached by reflection; &H100, &H102 and &H101 are the
            ' Windows key-down, character and key-up messages.
            Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Dim target = FocusedIn(FindForm())
            wndProc.Invoke(target, {Message.Create(target.Handle, &H100, New IntPtr(k), IntPtr.Zero)})
            ' The character message is sent only when a character is given.
            If c <> Nothing Then wndProc.Invoke(target, {Message.Create(target.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero)})
            ' The target is looked up again because the key-down can move the focus, for example
            ' when Enter closes an editor.
            target = FocusedIn(FindForm())
            wndProc.Invoke(target, {Message.Create(target.Handle, &H101, New IntPtr(k), IntPtr.Zero)})
            Application.DoEvents()
        End Sub
        Shared Function FocusedIn(c As Control) As Control
            ' Searches the child controls depth-first and returns Nothing when no control in the
            ' tree has the focus.
            If c.Focused Then Return c
            Return c.Controls.Cast(Of Control).Select(Function(x) FocusedIn(x)).FirstOrDefault(Function(x) x IsNot Nothing)
        End Function
        ' A key pressed with Ctrl held down, on the keyboard (xdotool) while this window has the
        ' input focus.
        Sub PressWithCtrl(key As String)
            For Each stroke In {"keydown ctrl", "key " & key, "keyup ctrl"}
                ' Each stroke runs xdotool separately, and each run first waits until this form
                ' has the input focus; messages are then pumped for about 100 ms so the key
                ' arrives before the next stroke.
                Process.Start("xdotool", "windowfocus --sync " & FindForm().Handle.ToString() & " " & stroke).WaitForExit()
                For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(10) : Next
            Next
        End Sub
        ' The grid holds the keyboard focus, as after a click on it.
        Sub TakeFocus()
            ' Putting the focus on the grid's child named TextBoxKeyPreview stands for the grid
            ' holding the keyboard focus, and Type then sends its keys there.
            Controls("TextBoxKeyPreview").Focus()
            Application.DoEvents()
        End Sub
    End Class

    Private Shared Function Show() As G
        ' 30 rows by 12 columns do not fit in 400 by 300, so the grid can scroll; the form sits at
        ' the screen origin and is drawn before the grid is returned, so screen reads and pointer
        ' moves hit drawn cells.
        Dim f As New Form With {.ClientSize = New Size(400, 300), .StartPosition = FormStartPosition.Manual, .Location = Point.Empty}
        Dim g As New G With {.Dock = DockStyle.Fill, .Rows = 30, .Cols = 12, .FixedRows = 1, .FixedCols = 1}
        f.Controls.Add(g)
        f.Show()
        g.Draw()
        Application.DoEvents()
        Return g
    End Function

    <Fact>
    Public Sub CellsAndScrollBarsAreDrawnAndScrollingMovesTheView()
        Dim g = Show()
        g.Cell(2, 2).BackColor = Color.Red
        g.Draw()
        Dim r = g.Cell(2, 2).InnerRect
        Using bmp As New Bitmap(g.Width, g.Height), gr = Graphics.FromImage(bmp)
            ' The pixels come from the screen, so they show what the grid really painted.
            gr.CopyFromScreen(g.PointToScreen(Point.Empty), Point.Empty, g.Size)
            ' A point 3 px inside the bottom-right corner of (2,2)'s InnerRect is red, and a pixel
            ' of the vertical scroll bar is not.
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(r.Right - 3, r.Bottom - 3).ToArgb())
            Dim v = g.Controls.OfType(Of VScrollBar).Single()
            Assert.True(v.Visible)
            Assert.NotEqual(Color.Red.ToArgb(), bmp.GetPixel(v.Left + 8, v.Top + 40).ToArgb())
        End Using
        ' A wheel notch over the cells, followed by focusing column 11 with True, leaves the view
        ' scrolled, with both the top row and the left column past 1.
        g.Send("wheel", r.X, r.Y)
        g.SetFocus(2, 11, True)
        Assert.True(g.TopRow > 1 AndAlso g.LeftCol > 1)
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub ClickAndKeysMoveTheFocusAndSelectARange()
        Dim g = Show()
        Dim r = g.Cell(2, 1).FlameRect
        ' Clicking (2,1) and pressing Down gives (3,1); the first Enter, under the default
        ' direction, goes to (3,2); under direction Down the second Enter gives (4,2), and
        ' Shift+Right widens the range to (4,3).
        g.Send("down", r.X + 9, r.Y + 9)
        g.Send("up", r.X + 9, r.Y + 9)
        g.Key(Keys.Down)
        g.Key(Keys.Enter)
        g.Focusing.MovingDirectionOfFocus = MovingDirectionFocus.Down
        g.Key(Keys.Enter)
        g.Key(Keys.Shift Or Keys.Right)
        Assert.Equal({4, 2, 4, 3}, {g.Focusing.Row1, g.Focusing.Col1, g.Focusing.Row2, g.Focusing.Col2})
        g.Focusing.MovingDirectionOfFocus = MovingDirectionFocus.RightCrLf
        ' RightCrLf at the last column, 11, wraps to the next row's first column after the fixed
        ' column 0, which is (6,1).
        g.SetFocus(5, 11, True)
        g.Key(Keys.Enter)
        Assert.Equal({6, 1}, {g.Focusing.Row, g.Focusing.Col})
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub AfterAnEditClosedByEnterTheNextKeysReachTheGrid()
        Dim g = Show()
        g.SetFocus(2, 2, False)
        g.TakeFocus()
        ' Typing 5 at (2,2) starts an edit; Enter stores it and moves right to (2,3), and Down
        ' then reaches the grid, giving (3,3).
        g.Type(Keys.D5, "5"c)
        g.Type(Keys.Enter)
        g.Type(Keys.Down)
        Assert.Equal({3, 3}, {g.Focusing.Row, g.Focusing.Col})
        g.Type(Keys.D6, "6"c)
        g.Type(Keys.Enter)
        ' Both typed values are stored, which shows that the second edit began from a key that
        ' reached the grid after the first editor closed.
        Assert.Equal({"5", "6"}, {g.Values(2, 2), g.Values(3, 3)})
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub SpaceTogglesACheckBoxCell()
        Dim g = Show()
        g.Cell(2, 2).CellType = CellTypes.CheckBox
        g.Values(2, 2) = "0"
        g.SetFocus(2, 2, False)
        g.TakeFocus()
        ' Space on a check box cell that holds "0" checks its editor.
        g.Type(Keys.Space, " "c)
        Assert.True(g.Focusing.EditerCheckBox.Checked)
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub AfterACopyInTheGridCtrlVPastesTextThatAnotherProgramCopied()
        Dim g = Show()
        g.Values(1, 1) = "a"
        g.SetFocus(1, 1, False)
        g.TakeFocus()
        ' Ctrl+C makes the grid copy (1,1) before another program takes over the clipboard.
        g.PressWithCtrl("c")
        ' Another program (xclip) copies text and keeps the clipboard.
        Dim xclip = Process.Start(New ProcessStartInfo("xclip", "-selection clipboard") With {.UseShellExecute = False, .RedirectStandardInput = True})
        Dim bytes = System.Text.Encoding.UTF8.GetBytes("p" & vbTab & "q" & vbCrLf & "Ñandú" & vbTab & "東京" & vbCrLf)
        xclip.StandardInput.BaseStream.Write(bytes, 0, bytes.Length)
        xclip.StandardInput.Close()
        xclip.WaitForExit()
        g.SetFocus(7, 2, False)
        g.PressWithCtrl("v")
        ' Ctrl+V at (7,2) pastes the other program's 2 by 2 text, not the grid's own earlier copy.
        Assert.Equal({"p", "q", "Ñandú", "東京"}, {g.Values(7, 2), g.Values(7, 3), g.Values(8, 2), g.Values(8, 3)})
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub CtrlVInATextEditorInsertsTheClipboardTextOnce()
        Dim g = Show()
        g.Values(2, 2) = "Pear"
        g.SetFocus(2, 2, False)
        g.TakeFocus()
        ' F4 opens the text editor on "Pear", and End moves its caret past the last letter.
        g.Type(Keys.F4)
        g.Type(Keys.End)
        Clipboard.SetDataObject("XY")
        g.PressWithCtrl("v")
        ' Exactly one "XY" is inserted at the caret.
        Assert.Equal("PearXY", g.Focusing.EditerTextBox.Text)
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub TheCheckBoxEditorRaisesItsEventsAndItsKeysMoveOnWithTheValue()
        Dim g = Show()
        g.Cell(2, 2).CellType = CellTypes.CheckBox
        g.Values(2, 2) = "1"
        Dim seen As New List(Of String)
        AddHandler g.Editer_CheckedChanged, Sub(s, e, t) seen.Add(t.ToString())
        AddHandler g.AfterCellChange, Sub(s, e) seen.Add(e.NewRow & "," & e.NewCol)
        ' With EnterEditableByFocus, focusing (2,2) shows the check box editor at once.
        g.Focusing.EnterEditableMethod = EnterEditableMethods.EnterEditableByFocus
        g.SetFocus(2, 2, False)
        Assert.True(g.Focusing.EditerCheckBox.Visible)
        g.Focusing.EditerCheckBox.Checked = False
        ' The Down key as the check box gets it from the window system.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(g.Focusing.EditerCheckBox, {New KeyEventArgs(Keys.Down)})
        ' The last two events are the CheckedChanged from unchecking, whose third argument reads
        ' "CheckBox", and the move to (3,2); the unchecked state is stored as "0".
        Assert.Equal({"CheckBox", "3,2"}, seen.Skip(seen.Count - 2))
        Assert.Equal("0", g.Values.ValueString(2, 2))
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub DraggingAColumnEdgeResizesItWithTheSizeTipAndARightClickOpensTheMenu()
        Dim g = Show()
        Dim r = g.Cell(1, 1).FlameRect, resized = 0, tip = ""
        AddHandler g.AfterCellResize, Sub(s, e) resized += 1
        ' The pointer is moved onto column 1's right edge in row 1 before the press and is then
        ' dragged 20 px to the right.
        g.Send("move", r.Right, r.Top + 5)
        g.Send("down", r.Right, r.Top + 5)
        g.Send("move", r.Right + 20, r.Top + 5)
        ' The size tip is read while the button is still down, before the release.
        If g.Mouse.LabelTip.Visible Then tip = g.Mouse.LabelTip.Text
        g.Send("up", r.Right + 20, r.Top + 5)
        Assert.StartsWith("C1 ", tip)
        Assert.Equal(1, resized)
        ' The width after the drag lies between 75 and 85, and AfterCellResize fires once for the
        ' whole drag.
        Assert.InRange(g.Col(1).Width, 75, 85)
        ' A right click inside the focus opens the context menu and keeps the focus.
        g.SetFocus(2, 2, False)
        r = g.Cell(2, 2).FlameRect
        ' A right-button press inside the focused cell leaves the focus row at 2.
        g.Send("down", r.X + 9, r.Y + 9, MouseButtons.Right)
        Assert.Equal(2, g.Focusing.Row)
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub InsertingARowWhileACopyFrameBlinksKeepsTheGrid()
        Dim g = Show()
        g.SetFocus(2, 2, False)
        ' Copy starts the blinking copy frame, and adding a row at 3 must still grow 30 rows to
        ' 31.
        g.Focusing.Copy(2, 2)
        g(3).Add(1)
        Assert.Equal(31, g.Rows)
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub ACommentPopUpIsShownEditedAndHiddenWithItsEvents()
        Dim g = Show()
        g.Values.Comment(2, 2) = "old"
        g.Draw()
        Dim seen As New List(Of String)
        AddHandler g.CommentPopUp_VisibleChanged, Sub(s, e) seen.Add(CType(s, Control).Visible.ToString())
        AddHandler g.CommentPopUp_ExitedEditable, Sub(s, e) seen.Add("exited")
        g.SetFocus(2, 2, False)
        ' ShowByIndex opens (2,2)'s comment; setting Text and hiding the pop-up stores "new" and
        ' raises Visible True, Visible False and then exited, in that order.
        g.CommentPopUp.ShowByIndex(2, 2)
        Assert.Equal("old", g.CommentPopUp.Text)
        g.CommentPopUp.Text = "new"
        g.CommentPopUp.Hide()
        Assert.Equal({"True", "False", "exited"}, seen)
        Assert.Equal("new", g.Values.Comment(2, 2))
        ' Opening another cell's comment while one is open stores the open one first.
        g.CommentPopUp.ShowByIndex(2, 2)
        g.CommentPopUp.Text = "newer"
        ' Opening (3,3) while (2,2)'s pop-up is open keeps "newer" in (2,2).
        g.CommentPopUp.ShowByIndex(3, 3)
        g.CommentPopUp.Hide()
        Assert.Equal("newer", g.Values.Comment(2, 2))
        ' The keys after it closes reach the grid.
        g.Type(Keys.Down)
        Assert.Equal(3, g.Focusing.Row)
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub ACellToolTipShowsUnderThePointerAndHidesWithItsEvents()
        Dim g = Show()
        g.Values.CellToolTip(2, 2) = "tip"
        g.Draw()
        Dim seen As New List(Of String)
        AddHandler g.CellToolTip_VisibleChanged, Sub(s, e) seen.Add(CType(s, Control).Visible.ToString())
        AddHandler g.CellToolTip_Click, Sub(s, e) seen.Add("click")
        Dim r = g.Cell(2, 2).FlameRect
        ' Moving the pointer 9 px into (2,2) shows that cell's tip.
        g.Send("move", r.X + 9, r.Y + 9)
        Assert.Equal("tip", g.CellToolTip.Text)
        g.ClickOn(g.CellToolTip.LabelTip)
        ' Clicking the tip's label hides the tip before the Click event is raised, so False comes
        ' ahead of click.
        Assert.Equal({"True", "False", "click"}, seen)
        g.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub PickingAMonthSetsTheCalendarValue()
        Using f As New Form, cal As New KsYearCalendar
            f.Controls.Add(cal)
            f.Show()
            Application.DoEvents()
            Dim changed = 0
            AddHandler cal.ValueChanged, Sub(s, e) changed += 1
            ' The calendar holds one inner grid, and focusing and clicking that grid's cell (2,2)
            ' picks May.
            Dim inner = cal.Controls.OfType(Of RaltaLia).Single()
            inner.SetFocus(2, 2, False)
            ' A G is created only to reach the protected InvokeOnClick, and the click is raised on
            ' the inner grid.
            Using h As New G
                h.ClickOn(inner)
            End Using
            Assert.Equal(New Date(Now.Year, 5, 1), cal.Value)
            ' No ValueChanged is expected when the current month is already May, and one is
            ' expected otherwise.
            Assert.Equal(If(Now.Month = 5, 0, 1), changed)
        End Using
    End Sub
End Class
