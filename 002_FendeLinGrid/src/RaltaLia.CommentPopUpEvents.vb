' Re-exposes the comment text box's Windows Forms events as events of the RaltaLia control, so
' hosts can subscribe on the grid control without touching the inner text box. Each Handles method
' forwards the original sender and event args unchanged, so handlers see the text box, not
' RaltaLia, as the sender. Three Friend methods let other code in the assembly raise the enter,
' exit and exited editable events through the control. Only the mouse wheel and visibility
' handlers do work of their own before forwarding.
Imports FendeLin.Grid.Infrastructure
Imports FendeLin.Grid.Infrastructure.Config
Partial Public Class RaltaLia
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Friend, so only code in the same assembly can raise this; the sender is forwarded as given,
    ''' so the caller decides what subscribers see as the source.
    ''' </summary>
    Friend Sub OnEnterCommentEditable(sender As Object, e As EnterCommentEditableEventArgs)
        RaiseEvent CommentPopUp_EnterEditable(sender, e)
    End Sub
    Friend Sub OnExitCommentEditable(sender As Object, e As ExitCommentEditableEventArgs)
        RaiseEvent CommentPopUp_ExitEditable(sender, e)
    End Sub
    ''' <summary>
    ''' Takes the same ExitCommentEditableEventArgs type as OnExitCommentEditable, so one args
    ''' instance can be passed to both the exit and the exited event.
    ''' </summary>
    Friend Sub OnExitedCommentEditable(sender As Object, e As ExitCommentEditableEventArgs)
        RaiseEvent CommentPopUp_ExitedEditable(sender, e)
    End Sub

    ''' <summary>
    ''' Handles ties these relays to whatever object the KsFloatingTextBox field currently holds, so
    ''' assigning a new text box to that field moves every relay in this file to the new instance.
    ''' </summary>
    Private Sub OnCommentPopUp_Click(sender As Object, e As EventArgs) Handles KsFloatingTextBox.Click
        RaiseEvent CommentPopUp_Click(sender, e)
    End Sub
    Private Sub OnCommentPopUp_DoubleClick(sender As Object, e As EventArgs) Handles KsFloatingTextBox.DoubleClick
        RaiseEvent CommentPopUp_DoubleClick(sender, e)
    End Sub
    Private Sub OnCommentPopUp_Enter(sender As Object, e As EventArgs) Handles KsFloatingTextBox.Enter
        RaiseEvent CommentPopUp_Enter(sender, e)
    End Sub
    Private Sub OnCommentPopUp_GotFocus(sender As Object, e As EventArgs) Handles KsFloatingTextBox.GotFocus
        RaiseEvent CommentPopUp_GotFocus(sender, e)
    End Sub
    Private Sub OnCommentPopUp_Invalidated(sender As Object, e As InvalidateEventArgs) Handles KsFloatingTextBox.Invalidated
        RaiseEvent CommentPopUp_Invalidated(sender, e)
    End Sub
    Private Sub OnCommentPopUp_Leave(sender As Object, e As EventArgs) Handles KsFloatingTextBox.Leave
        RaiseEvent CommentPopUp_Leave(sender, e)
    End Sub
    Private Sub OnCommentPopUp_LostFocus(sender As Object, e As EventArgs) Handles KsFloatingTextBox.LostFocus
        RaiseEvent CommentPopUp_LostFocus(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseCaptureChanged(sender As Object, e As EventArgs) Handles KsFloatingTextBox.MouseCaptureChanged
        RaiseEvent CommentPopUp_MouseCaptureChanged(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseClick(sender As Object, e As MouseEventArgs) Handles KsFloatingTextBox.MouseClick
        RaiseEvent CommentPopUp_MouseClick(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles KsFloatingTextBox.MouseDoubleClick
        RaiseEvent CommentPopUp_MouseDoubleClick(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseDown(sender As Object, e As MouseEventArgs) Handles KsFloatingTextBox.MouseDown
        RaiseEvent CommentPopUp_MouseDown(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseEnter(sender As Object, e As EventArgs) Handles KsFloatingTextBox.MouseEnter
        RaiseEvent CommentPopUp_MouseEnter(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseHover(sender As Object, e As EventArgs) Handles KsFloatingTextBox.MouseHover
        RaiseEvent CommentPopUp_MouseHover(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseLeave(sender As Object, e As EventArgs) Handles KsFloatingTextBox.MouseLeave
        RaiseEvent CommentPopUp_MouseLeave(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseMove(sender As Object, e As MouseEventArgs) Handles KsFloatingTextBox.MouseMove
        RaiseEvent CommentPopUp_MouseMove(sender, e)
    End Sub
    Private Sub OnCommentPopUp_MouseUp(sender As Object, e As MouseEventArgs) Handles KsFloatingTextBox.MouseUp
        RaiseEvent CommentPopUp_MouseUp(sender, e)
    End Sub
    ''' <summary>
    ''' Hides the comment pop-up and the cell tooltip before forwarding, so subscribers to
    ''' CommentPopUp_MouseWheel run with both already closed; the event still fires after the hides.
    ''' </summary>
    Private Sub OnCommentPopUp_MouseWheel(sender As Object, e As MouseEventArgs) Handles KsFloatingTextBox.MouseWheel
        CommentPopUpA.Hide()
        CellToolTipA.Hide()
        RaiseEvent CommentPopUp_MouseWheel(sender, e)
    End Sub
    Private Sub OnCommentPopUp_Move(sender As Object, e As EventArgs) Handles KsFloatingTextBox.Move
        RaiseEvent CommentPopUp_Move(sender, e)
    End Sub
    Private Sub OnCommentPopUp_Resize(sender As Object, e As EventArgs) Handles KsFloatingTextBox.Resize
        RaiseEvent CommentPopUp_Resize(sender, e)
    End Sub
    ''' <summary>
    ''' CommentPopUpA is notified before subscribers run, so handlers of CommentPopUp_VisibleChanged
    ''' observe its state after it has reacted to the visibility change.
    ''' </summary>
    Private Sub OnCommentPopUp_VisibleChanged(sender As Object, e As EventArgs) Handles KsFloatingTextBox.VisibleChanged
        CommentPopUpA.CommentPopUp_VisibleChanged()
        RaiseEvent CommentPopUp_VisibleChanged(sender, e)
    End Sub

End Class
