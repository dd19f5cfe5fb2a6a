' Turns the base control's mouse, click and wheel events, and the grid's internal notifications,
' into this control's own public events, adding cell row and column data. Before a focus change,
' cell resize, top-row/left-column change or sort is announced, the comment popup and cell tooltip
' are hidden so they are not left over the changed layout.
Partial Public Class RaltaLia
    Inherits UserControl

#Region "Infrastracture"

#End Region

#Region " Exposed Events "

    '基本イベント
    Private Sub OnMouseUp(ByVal sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        ' The event args are built before MouseA handles the mouse-up, so subscribers get the Row
        ' and Col MouseA held before that handling ran, not any value it sets afterwards.
        Dim evt As New CellMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, MouseA.Row, MouseA.Col)
        MouseA.Ckg_MouseUp(sender, e)
        RaiseEvent MouseUp(sender, evt)
    End Sub

    Private Sub OnMouseWheel(ByVal sender As Object, e As MouseEventArgs) Handles MyBase.MouseWheel
        ' Same order as mouse-up: the cell position is captured before MouseA processes the wheel.
        Dim evt As New CellMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, MouseA.Row, MouseA.Col)
        MouseA.Ckg_MouseWheel(sender, e)
        RaiseEvent MouseWheel(sender, evt)
    End Sub

    Private Sub OnClick(ByVal sender As Object, e As EventArgs) Handles MyBase.Click
        ' Click handlers receive the focused range as two corners (Row1, Col1) to (Row2, Col2),
        ' not the cell under the pointer.
        Dim evt As New CellsEventArgs(FocusingA.Row1, FocusingA.Col1, FocusingA.Row2, FocusingA.Col2)
        RaiseEvent Click(sender, evt)
    End Sub

    Private Sub OnDoubleClick(ByVal sender As Object, e As EventArgs) Handles MyBase.DoubleClick
        Dim evt As New CellsEventArgs(FocusingA.Row1, FocusingA.Col1, FocusingA.Row2, FocusingA.Col2)
        RaiseEvent DoubleClick(sender, evt)
    End Sub

    Friend Sub OnDrawn(ByVal sender As Object, e As EventArgs)
        RaiseEvent Drawn(sender, e)
    End Sub

    Friend Sub OnBeforeFocusChange(ByVal sender As Object, e As CellChangeEventArgs)
        ' Closing the popup and tooltip first means handlers never see them attached to the cell
        ' that is losing focus.
        CommentPopUpA.Hide()
        CellToolTipA.Hide()
        RaiseEvent BeforeCellChange(sender, e)
    End Sub

    Friend Sub OnAfterFocusChange(ByVal sender As Object, e As CellChangeEventArgs)
        RaiseEvent AfterCellChange(sender, e)
    End Sub

    Friend Sub OnEnterEditable(ByVal sender As Object, e As EnterEditableEventArgs)
        ' EnterEditable is raised only when the focused cell is not already editable, so repeated
        ' calls while editing raise nothing.
        If Focusing.Editable Then Return
        RaiseEvent EnterEditable(sender, e)
    End Sub

    Friend Sub OnExitEditable(ByVal sender As Object, e As ExitEditableEventArgs)
        ' The mirror check: ExitEditable is raised only while the focused cell is editable.
        If Focusing.Editable = False Then Return
        RaiseEvent ExitEditable(sender, e)
    End Sub

    Friend Sub OnExitedEditable(ByVal sender As Object, e As ExitEditableEventArgs)
        RaiseEvent ExitedEditable(sender, e)
    End Sub

    Friend Sub OnBeforeCellResize(ByVal sender As Object, e As ResizeEventArgs)
        CommentPopUpA.Hide()
        CellToolTipA.Hide()
        RaiseEvent BeforeCellResize(sender, e)
    End Sub

    Friend Sub OnAfterCellResize(ByVal sender As Object, e As ResizeEventArgs)
        RaiseEvent AfterCellResize(sender, e)
    End Sub

    Friend Sub OnMouseMoveCell(ByVal sender As Object, e As CellEventArgs)
        RaiseEvent MouseMoveCell(sender, e)
    End Sub

    Friend Sub OnTopRowLeftColChange(ByVal sender As Object, e As CellEventArgs)
        CommentPopUpA.Hide()
        CellToolTipA.Hide()
        RaiseEvent TopRowLeftColChange(sender, e)
    End Sub

    Friend Sub OnAfterSort(ByVal sender As Object, ByRef e As SortEventArgs)
        RaiseEvent AfterSort(sender, e)
    End Sub

    Friend Sub OnBeforeSort(ByVal sender As Object, ByRef e As SortEventArgs)
        ' The editor is hidden before BeforeSort fires, so handlers see the grid with editing
        ' already closed.
        Me.FocusingA.HideEditer(True) '160418 Add for data sync
        CommentPopUpA.Hide()
        CellToolTipA.Hide()
        RaiseEvent BeforeSort(sender, e)
    End Sub

    Private Sub TimerDrag_Tick(ByVal sender As Object, e As EventArgs) Handles TimerDrag.Tick
        ' Each drag timer tick is passed to MouseA, which owns the drag state.
        MouseA.Ckg_TimerDrag_Tick(sender, e)
    End Sub

    'only for realy need

#End Region

End Class
