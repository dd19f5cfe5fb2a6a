' Forwards nearly every event of the grid's check box and text box cell editors to the control's
' own Editer_ events, adding a CellTypes value so that one set of subscribers can tell the two
' editors apart. Every handler passes the same sender and event-args object, so changes a
' subscriber makes to e, such as Handled or Cancel, reach the editor itself. Some handlers also do
' their own work. Key events go to FocusingA, Enter on a single-line text cell goes to Focusing,
' and wheel turns go to OnMouseWheel. The text box KeyDown handles Ctrl+C, Ctrl+X and Ctrl+V
' itself by editing the Text property directly. Call order differs by event: KeyDown and KeyUp run
' the internal call before subscribers hear of the event, while KeyPress raises to subscribers
' first.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.Logging


Partial Public Class RaltaLia
    Inherits UserControl

#Region "EDITER_COMMON_EVENTS"
    ''' <summary>
    ''' The check box handlers are bound with Handles. Each one passes the event on as the matching Editer_ event, tagged with
    ''' CellTypes.CheckBox so a single subscriber can tell which editor raised it.
    ''' </summary>
    Private Sub CheckBoxEditer_ContextMenuStripChanged(sender As Object, e As EventArgs) Handles CheckBoxEditer.ContextMenuStripChanged
        RaiseEvent Editer_ContextMenuStripChanged(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_Disposed(sender As Object, e As EventArgs) Handles CheckBoxEditer.Disposed
        RaiseEvent Editer_Disposed(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_DragDrop(sender As Object, e As DragEventArgs) Handles CheckBoxEditer.DragDrop
        RaiseEvent Editer_DragDrop(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_DragEnter(sender As Object, e As DragEventArgs) Handles CheckBoxEditer.DragEnter
        RaiseEvent Editer_DragEnter(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_DragLeave(sender As Object, e As EventArgs) Handles CheckBoxEditer.DragLeave
        RaiseEvent Editer_DragLeave(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_DragOver(sender As Object, e As DragEventArgs) Handles CheckBoxEditer.DragOver
        RaiseEvent Editer_DragOver(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_Enter(sender As Object, e As EventArgs) Handles CheckBoxEditer.Enter
        RaiseEvent Editer_Enter(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_FontChanged(sender As Object, e As EventArgs) Handles CheckBoxEditer.FontChanged
        RaiseEvent Editer_FontChanged(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_ForeColorChanged(sender As Object, e As EventArgs) Handles CheckBoxEditer.ForeColorChanged
        RaiseEvent Editer_ForeColorChanged(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_GiveFeedback(sender As Object, e As GiveFeedbackEventArgs) Handles CheckBoxEditer.GiveFeedback
        RaiseEvent Editer_GiveFeedback(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_GotFocus(sender As Object, e As EventArgs) Handles CheckBoxEditer.GotFocus
        RaiseEvent Editer_GotFocus(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_HelpRequested(sender As Object, e As HelpEventArgs) Handles CheckBoxEditer.HelpRequested
        RaiseEvent Editer_HelpRequested(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_KeyDown(sender As Object, e As KeyEventArgs) Handles CheckBoxEditer.KeyDown
        ' FocusingA.KeyDown runs before the event is raised, so subscribers receive e after
        ' FocusingA has seen it, including any change it made to e.
        FocusingA.KeyDown(sender, e)
        RaiseEvent Editer_KeyDown(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CheckBoxEditer.KeyPress
        ' This order is the reverse of KeyDown and KeyUp: subscribers get the KeyPress first, so
        ' anything they set on e, such as Handled or KeyChar, is already in place when
        ' FocusingA.KeyPress receives it.
        RaiseEvent Editer_KeyPress(sender, e, CellTypes.CheckBox)
        FocusingA.KeyPress(sender, e)
    End Sub
    Private Sub CheckBoxEditer_KeyUp(sender As Object, e As KeyEventArgs) Handles CheckBoxEditer.KeyUp
        ' As with KeyDown, the internal call comes first and the event is raised afterwards with
        ' the same e.
        FocusingA.KeyUp(sender, e)
        RaiseEvent Editer_KeyUp(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_Leave(sender As Object, e As EventArgs) Handles CheckBoxEditer.Leave
        RaiseEvent Editer_Leave(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_LostFocus(sender As Object, e As EventArgs) Handles CheckBoxEditer.LostFocus
        RaiseEvent Editer_LostFocus(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_MouseCaptureChanged(sender As Object, e As EventArgs) Handles CheckBoxEditer.MouseCaptureChanged
        RaiseEvent Editer_MouseCaptureChanged(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_MouseClick(sender As Object, e As MouseEventArgs) Handles CheckBoxEditer.MouseClick
        RaiseEvent Editer_MouseClick(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_MouseDown(sender As Object, e As MouseEventArgs) Handles CheckBoxEditer.MouseDown
        RaiseEvent Editer_MouseDown(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_MouseEnter(sender As Object, e As EventArgs) Handles CheckBoxEditer.MouseEnter
        RaiseEvent Editer_MouseEnter(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_MouseHover(sender As Object, e As EventArgs) Handles CheckBoxEditer.MouseHover
        RaiseEvent Editer_MouseHover(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_MouseLeave(sender As Object, e As EventArgs) Handles CheckBoxEditer.MouseLeave
        RaiseEvent Editer_MouseLeave(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_MouseMove(sender As Object, e As MouseEventArgs) Handles CheckBoxEditer.MouseMove
        RaiseEvent Editer_MouseMove(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_MouseUp(sender As Object, e As MouseEventArgs) Handles CheckBoxEditer.MouseUp
        RaiseEvent Editer_MouseUp(sender, e, CellTypes.CheckBox)

    End Sub
    Private Sub CheckBoxEditer_MouseWheel(sender As Object, e As MouseEventArgs) Handles CheckBoxEditer.MouseWheel
        ' The wheel turn is passed to the two-argument OnMouseWheel before it is raised, so
        ' turning the wheel over the check box reaches the control's own wheel handling as well as
        ' subscribers. The text box does the same.
        OnMouseWheel(sender, e)
        RaiseEvent Editer_MouseWheel(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles CheckBoxEditer.PreviewKeyDown
        ' Subscribers receive the live PreviewKeyDownEventArgs, so setting IsInputKey here affects
        ' how the check box treats the key.
        RaiseEvent Editer_PreviewKeyDown(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles CheckBoxEditer.QueryAccessibilityHelp
        RaiseEvent Editer_QueryAccessibilityHelp(sender, e, CellTypes.CheckBox)
    End Sub
    ''' <summary>
    ''' Because e is passed through unchanged, a subscriber that sets e.Action controls whether a
    ''' drag started from the check box goes on.
    ''' </summary>
    Private Sub CheckBoxEditer_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles CheckBoxEditer.QueryContinueDrag
        RaiseEvent Editer_QueryContinueDrag(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_TextChanged(sender As Object, e As EventArgs) Handles CheckBoxEditer.TextChanged
        RaiseEvent Editer_TextChanged(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_Validated(sender As Object, e As EventArgs) Handles CheckBoxEditer.Validated
        RaiseEvent Editer_Validated(sender, e, CellTypes.CheckBox)
    End Sub
    ''' <summary>
    ''' A subscriber that sets e.Cancel to True cancels validation of the check box itself, because
    ''' the same CancelEventArgs is forwarded.
    ''' </summary>
    Private Sub CheckBoxEditer_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CheckBoxEditer.Validating
        RaiseEvent Editer_Validating(sender, e, CellTypes.CheckBox)
    End Sub
    Private Sub CheckBoxEditer_VisibleChanged(sender As Object, e As EventArgs) Handles CheckBoxEditer.VisibleChanged
        RaiseEvent Editer_VisibleChanged(sender, e, CellTypes.CheckBox)
    End Sub
    ''' <summary>
    ''' The text box also forwards Click, DoubleClick, MouseDoubleClick and BackColorChanged. The
    ''' check box handlers in this region raise none of these four Editer_ events.
    ''' </summary>
    Private Sub TextBoxEditer_Click(sender As Object, e As EventArgs) Handles TextBoxEditer.Click
        RaiseEvent Editer_Click(sender, e, CellTypes.TextBox)
    End Sub

    ''' <summary>
    ''' Handles Ctrl clipboard shortcuts and Enter before raising Editer_KeyDown. Unlike the check
    ''' box, this handler does not call FocusingA.KeyDown. It reaches Focusing.KeyDown only for
    ''' Enter on a cell that is not MultiLine.
    ''' </summary>
    Private Sub TextBoxEditer_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxEditer.KeyDown
        If e.Control Then
            ' The shortcuts are acted on only while the text box has focus. Any other Ctrl
            ' combination, including Ctrl+Enter, matches no case and falls through to the raise
            ' below.
            If TextBoxEditer.Focused Then
                Select Case e.KeyCode
                    Case Keys.C
                        ' Handled is set before the selection test, so Ctrl+C is marked as dealt
                        ' with even when nothing is selected and nothing is copied.
                        e.Handled = True
                        If TextBoxEditer.SelectionLength > 0 Then
                            System.Windows.Forms.Clipboard.SetDataObject(TextBoxEditer.SelectedText)
                        End If
                    Case Keys.X
                        e.Handled = True
                        If TextBoxEditer.SelectionLength > 0 Then
                            ' The start is saved because assigning Text replaces the content and
                            ' loses the selection. Example: Text "abcdef" with "cde" selected
                            ' (start 2, length 3) puts "cde" on the clipboard, leaves "abf", and
                            ' puts the caret back at 2.
                            Dim Start As Integer = TextBoxEditer.SelectionStart
                            System.Windows.Forms.Clipboard.SetDataObject(TextBoxEditer.SelectedText)
                            ' This assignment changes Text, so TextChanged fires and
                            ' Editer_TextChanged reaches subscribers during the key handling.
                            TextBoxEditer.Text = TextBoxEditer.Text.Remove(TextBoxEditer.SelectionStart, TextBoxEditer.SelectionLength)
                            TextBoxEditer.SelectionStart = Start
                        End If
                    Case Keys.V
                        e.Handled = True
                        ' With no selection the clipboard text is inserted at the caret. Example:
                        ' "abf" with the caret at 1 and clipboard "XY" becomes "aXYbf", and the
                        ' caret moves to 1 + 2 = 3, just after the pasted text.
                        If TextBoxEditer.SelectionLength = 0 Then
                            Dim Start As Integer = TextBoxEditer.SelectionStart
                            ' System.Windows.Forms.Clipboard.GetText gives an empty string when the clipboard holds no
                            ' text. Then nothing is inserted and the caret stays where it was.
                            Dim Text As String = System.Windows.Forms.Clipboard.GetText
                            TextBoxEditer.Text = TextBoxEditer.Text.Insert(TextBoxEditer.SelectionStart, Text)
                            TextBoxEditer.SelectionStart = Start + Text.Length
                        Else
                            ' With a selection, the selected text is removed first and the
                            ' clipboard text is then inserted at the old start. Example: "abcdef"
                            ' with start 1, length 2 and clipboard "Z" becomes "adef", then
                            ' "aZdef", and the caret ends at 2.
                            Dim Start As Integer = TextBoxEditer.SelectionStart
                            Dim Text As String = System.Windows.Forms.Clipboard.GetText
                            ' Text is assigned twice on this path, so TextChanged can fire twice
                            ' and subscribers can see the intermediate text with the selection
                            ' removed and nothing yet inserted.
                            TextBoxEditer.Text = TextBoxEditer.Text.Remove(TextBoxEditer.SelectionStart, TextBoxEditer.SelectionLength)
                            TextBoxEditer.Text = TextBoxEditer.Text.Insert(Start, Text)
                            TextBoxEditer.SelectionStart = Start + Text.Length
                        End If
                End Select
            End If
        ElseIf e.KeyCode = Keys.Enter Then
            ' Enter is passed to Focusing.KeyDown only when the focused cell, looked up with
            ' Focusing.Row and Focusing.Col, is not MultiLine. On a MultiLine cell the key is left
            ' to the text box and is not passed on here.
            If Not Cell(Focusing.Row, Focusing.Col).MultiLine Then
                Focusing.KeyDown(sender, e)
            End If
        End If
        ' The event is raised for every key after the handling above, so subscribers see Handled
        ' already True for Ctrl+C, Ctrl+X and Ctrl+V while the box is focused, whether or not
        ' anything was copied or changed.
        RaiseEvent Editer_KeyDown(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBoxEditer.KeyUp
        ' The text box routes KeyUp the same way as the check box: FocusingA first, then
        ' subscribers.
        FocusingA.KeyUp(sender, e)
        RaiseEvent Editer_KeyUp(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseWheel(sender As Object, e As MouseEventArgs) Handles TextBoxEditer.MouseWheel
        ' The wheel turn is passed on exactly as in the check box handler, so wheel turns over
        ' either editor go through the same OnMouseWheel.
        OnMouseWheel(sender, e)
        RaiseEvent Editer_MouseWheel(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_BackColorChanged(sender As Object, e As EventArgs) Handles TextBoxEditer.BackColorChanged
        RaiseEvent Editer_BackColorChanged(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_ContextMenuStripChanged(sender As Object, e As EventArgs) Handles TextBoxEditer.ContextMenuStripChanged
        RaiseEvent Editer_ContextMenuStripChanged(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_Disposed(sender As Object, e As EventArgs) Handles TextBoxEditer.Disposed
        RaiseEvent Editer_Disposed(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_DoubleClick(sender As Object, e As EventArgs) Handles TextBoxEditer.DoubleClick
        RaiseEvent Editer_DoubleClick(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_DragDrop(sender As Object, e As DragEventArgs) Handles TextBoxEditer.DragDrop
        RaiseEvent Editer_DragDrop(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_DragEnter(sender As Object, e As DragEventArgs) Handles TextBoxEditer.DragEnter
        RaiseEvent Editer_DragEnter(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_DragLeave(sender As Object, e As EventArgs) Handles TextBoxEditer.DragLeave
        RaiseEvent Editer_DragLeave(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_DragOver(sender As Object, e As DragEventArgs) Handles TextBoxEditer.DragOver
        RaiseEvent Editer_DragOver(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_Enter(sender As Object, e As EventArgs) Handles TextBoxEditer.Enter
        RaiseEvent Editer_Enter(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_FontChanged(sender As Object, e As EventArgs) Handles TextBoxEditer.FontChanged
        RaiseEvent Editer_FontChanged(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_ForeColorChanged(sender As Object, e As EventArgs) Handles TextBoxEditer.ForeColorChanged
        RaiseEvent Editer_ForeColorChanged(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_GiveFeedback(sender As Object, e As GiveFeedbackEventArgs) Handles TextBoxEditer.GiveFeedback
        RaiseEvent Editer_GiveFeedback(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_GotFocus(sender As Object, e As EventArgs) Handles TextBoxEditer.GotFocus
        RaiseEvent Editer_GotFocus(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_HelpRequested(sender As Object, e As HelpEventArgs) Handles TextBoxEditer.HelpRequested
        RaiseEvent Editer_HelpRequested(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBoxEditer.KeyPress
        ' Subscribers see the KeyPress before FocusingA.KeyPress, matching the check box order, so
        ' changes they make to e reach FocusingA.
        RaiseEvent Editer_KeyPress(sender, e, CellTypes.TextBox)
        FocusingA.KeyPress(sender, e)
    End Sub
    Private Sub TextBoxEditer_Leave(sender As Object, e As EventArgs) Handles TextBoxEditer.Leave
        RaiseEvent Editer_Leave(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_LostFocus(sender As Object, e As EventArgs) Handles TextBoxEditer.LostFocus
        RaiseEvent Editer_LostFocus(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseCaptureChanged(sender As Object, e As EventArgs) Handles TextBoxEditer.MouseCaptureChanged
        RaiseEvent Editer_MouseCaptureChanged(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseClick(sender As Object, e As MouseEventArgs) Handles TextBoxEditer.MouseClick
        RaiseEvent Editer_MouseClick(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles TextBoxEditer.MouseDoubleClick
        RaiseEvent Editer_MouseDoubleClick(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseDown(sender As Object, e As MouseEventArgs) Handles TextBoxEditer.MouseDown
        RaiseEvent Editer_MouseDown(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseEnter(sender As Object, e As EventArgs) Handles TextBoxEditer.MouseEnter
        RaiseEvent Editer_MouseEnter(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseHover(sender As Object, e As EventArgs) Handles TextBoxEditer.MouseHover
        RaiseEvent Editer_MouseHover(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseLeave(sender As Object, e As EventArgs) Handles TextBoxEditer.MouseLeave
        RaiseEvent Editer_MouseLeave(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseMove(sender As Object, e As MouseEventArgs) Handles TextBoxEditer.MouseMove
        RaiseEvent Editer_MouseMove(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_MouseUp(sender As Object, e As MouseEventArgs) Handles TextBoxEditer.MouseUp
        RaiseEvent Editer_MouseUp(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles TextBoxEditer.PreviewKeyDown
        RaiseEvent Editer_PreviewKeyDown(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_QueryAccessibilityHelp(sender As Object, e As QueryAccessibilityHelpEventArgs) Handles TextBoxEditer.QueryAccessibilityHelp
        RaiseEvent Editer_QueryAccessibilityHelp(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles TextBoxEditer.QueryContinueDrag
        RaiseEvent Editer_QueryContinueDrag(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_TextChanged(sender As Object, e As EventArgs) Handles TextBoxEditer.TextChanged
        ' Besides typing, the Text assignments made by the Ctrl+X and Ctrl+V handling in
        ' TextBoxEditer_KeyDown also end up here.
        RaiseEvent Editer_TextChanged(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_Validated(sender As Object, e As EventArgs) Handles TextBoxEditer.Validated
        RaiseEvent Editer_Validated(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxEditer.Validating
        ' The live CancelEventArgs is forwarded, so a subscriber setting Cancel keeps the text box
        ' from completing validation.
        RaiseEvent Editer_Validating(sender, e, CellTypes.TextBox)
    End Sub
    Private Sub TextBoxEditer_VisibleChanged(sender As Object, e As EventArgs) Handles TextBoxEditer.VisibleChanged
        RaiseEvent Editer_VisibleChanged(sender, e, CellTypes.TextBox)
    End Sub
#End Region
End Class
