' Relays the events of the floating comment pop-up text box to users of this control, re-raising
' each one as a matching CommentPopUp_ event with the same sender and arguments. Because each
' handler uses a Handles clause on KsFloatingTextBox, the wiring follows whatever instance that
' WithEvents field holds: assigning a new box rewires the handlers, and while the field is Nothing
' none of them run. Most handlers only forward the event. The mouse-wheel handler also hides the
' pop-up and cell tooltip, then passes the wheel movement to MouseA after subscribers have run.
Option Explicit On
Option Strict On
Option Infer Off

Imports FendeLin.Define
Imports FendeLin.Grid.KsCell
Imports Microsoft.VisualBasic.ControlChars
Imports System.Security
Imports System.Buffers
Imports FendeLin.Grid.RaltaLiaDefine
Imports FendeLin.Grid.KsFloatingTextBox

Partial Public Class RaltaLia
	Inherits System.Windows.Forms.UserControl

	' ========================================================================
	'	CommentPopUp_TextBoxEvents
	' ========================================================================

	'Click
	Private Sub OnCommentPopUp_TextBoxClick(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxClick
		' Sender is passed on as received, so subscribers get the object KsFloatingTextBox
		' supplied as sender, not this RaltaLia control.
		RaiseEvent CommentPopUp_TextBoxClick(sender, e)
	End Sub
	'CommentPopUp_TextBoxDoubleClick
	Private Sub OnCommentPopUp_TextBoxDoubleClick(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxDoubleClick
		RaiseEvent CommentPopUp_TextBoxDoubleClick(sender, e)
	End Sub
	'CommentPopUp_TextBoxDragDrop
	Private Sub OnCommentPopUp_TextBoxDragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles KsFloatingTextBox.TextBoxDragDrop
		' The same DragEventArgs instance reaches subscribers, so an Effect they set lands on the
		' object KsFloatingTextBox raised.
		RaiseEvent CommentPopUp_TextBoxDragDrop(sender, e)
	End Sub
	'CommentPopUp_TextBoxDragEnter
	Private Sub OnCommentPopUp_TextBoxDragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles KsFloatingTextBox.TextBoxDragEnter
		' Subscribers that want the drop accepted must set e.Effect here, because the relay sets
		' nothing itself.
		RaiseEvent CommentPopUp_TextBoxDragEnter(sender, e)
	End Sub
	'CommentPopUp_TextBoxDragLeave
	Private Sub OnCommentPopUp_TextBoxDragLeave(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxDragLeave
		RaiseEvent CommentPopUp_TextBoxDragLeave(sender, e)
	End Sub
	'CommentPopUp_TextBoxDragOver
	Private Sub OnCommentPopUp_TextBoxDragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles KsFloatingTextBox.TextBoxDragOver
		' Runs on each mouse move during a drag, so subscriber work here repeats many times per
		' drag.
		RaiseEvent CommentPopUp_TextBoxDragOver(sender, e)
	End Sub
	'CommentPopUp_TextBoxEnter
	Private Sub OnCommentPopUp_TextBoxEnter(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxEnter
		RaiseEvent CommentPopUp_TextBoxEnter(sender, e)
	End Sub
	'CommentPopUp_TextBoxGiveFeedback
	Private Sub OnCommentPopUp_TextBoxGiveFeedback(sender As Object, e As System.Windows.Forms.GiveFeedbackEventArgs) Handles KsFloatingTextBox.TextBoxGiveFeedback
		' A subscriber setting e.UseDefaultCursors changes the shared argument object rather than
		' a copy.
		RaiseEvent CommentPopUp_TextBoxGiveFeedback(sender, e)
	End Sub
	'GotFocus
	Private Sub OnCommentPopUp_TextBoxGotFocus(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxGotFocus
		RaiseEvent CommentPopUp_TextBoxGotFocus(sender, e)
	End Sub
	'CommentPopUp_TextBoxInvalidated
	Private Sub OnCommentPopUp_TextBoxInvalidated(sender As Object, e As System.Windows.Forms.InvalidateEventArgs) Handles KsFloatingTextBox.TextBoxInvalidated
		RaiseEvent CommentPopUp_TextBoxInvalidated(sender, e)
	End Sub
	'CommentPopUp_TextBoxKeyDown
	Private Sub OnCommentPopUp_TextBoxKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles KsFloatingTextBox.TextBoxKeyDown
		' Handled or SuppressKeyPress set by a subscriber changes the KeyEventArgs instance shared
		' with KsFloatingTextBox. Whether the text box then skips the key depends on that class
		' reading the flags back.
		RaiseEvent CommentPopUp_TextBoxKeyDown(sender, e)
	End Sub
	'CommentPopUp_TextBoxKeyPress
	Private Sub OnCommentPopUp_TextBoxKeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles KsFloatingTextBox.TextBoxKeyPress
		' Setting e.Handled in a subscriber marks the shared KeyPressEventArgs, the same object
		' the text box raised.
		RaiseEvent CommentPopUp_TextBoxKeyPress(sender, e)
	End Sub
	'CommentPopUp_TextBoxKeyUp
	Private Sub OnCommentPopUp_TextBoxKeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles KsFloatingTextBox.TextBoxKeyUp
		RaiseEvent CommentPopUp_TextBoxKeyUp(sender, e)
	End Sub
	'CommentPopUp_TextBoxLeave
	Private Sub OnCommentPopUp_TextBoxLeave(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxLeave
		RaiseEvent CommentPopUp_TextBoxLeave(sender, e)
	End Sub
	'CommentPopUp_TextBoxLostFocus
	Private Sub OnCommentPopUp_TextBoxLostFocus(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxLostFocus
		RaiseEvent CommentPopUp_TextBoxLostFocus(sender, e)
	End Sub
	'CommentPopUp_TextBoxModifiedChanged
	Private Sub OnCommentPopUp_TextBoxModifiedChanged(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxModifiedChanged
		RaiseEvent CommentPopUp_TextBoxModifiedChanged(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseCaptureChanged
	Private Sub OnCommentPopUp_TextBoxMouseCaptureChanged(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxMouseCaptureChanged
		RaiseEvent CommentPopUp_TextBoxMouseCaptureChanged(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseClick
	Private Sub OnCommentPopUp_TextBoxMouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles KsFloatingTextBox.TextBoxMouseClick
		RaiseEvent CommentPopUp_TextBoxMouseClick(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseDoubleClick
	Private Sub OnCommentPopUp_TextBoxMouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles KsFloatingTextBox.TextBoxMouseDoubleClick
		RaiseEvent CommentPopUp_TextBoxMouseDoubleClick(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseDown
	Private Sub OnCommentPopUp_TextBoxMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles KsFloatingTextBox.TextBoxMouseDown
		RaiseEvent CommentPopUp_TextBoxMouseDown(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseEnter
	Private Sub OnCommentPopUp_TextBoxMouseEnter(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxMouseEnter
		RaiseEvent CommentPopUp_TextBoxMouseEnter(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseHover
	Private Sub OnCommentPopUp_TextBoxMouseHover(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxMouseHover
		RaiseEvent CommentPopUp_TextBoxMouseHover(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseLeave
	Private Sub OnCommentPopUp_TextBoxMouseLeave(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxMouseLeave
		RaiseEvent CommentPopUp_TextBoxMouseLeave(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseMove
	Private Sub OnCommentPopUp_TextBoxMouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles KsFloatingTextBox.TextBoxMouseMove
		RaiseEvent CommentPopUp_TextBoxMouseMove(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseUp
	Private Sub OnCommentPopUp_TextBoxMouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles KsFloatingTextBox.TextBoxMouseUp
		RaiseEvent CommentPopUp_TextBoxMouseUp(sender, e)
	End Sub
	'CommentPopUp_TextBoxMouseWheel
	Private Sub OnCommentPopUp_TextBoxMouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles KsFloatingTextBox.TextBoxMouseWheel
		' The pop-up and the cell tooltip are hidden before anything else runs. A wheel turn that
		' later scrolls the grid would otherwise leave them showing at their old position.
		CommentPopUpA.Hide()
		CellToolTipA.Hide()
		' Subscribers run after the hiding but before the grid's own wheel handling. If a
		' subscriber throws, the exception leaves this method and Ckg_MouseWheel below is not
		' called.
		RaiseEvent CommentPopUp_TextBoxMouseWheel(sender, e)
		' The wheel event is passed on to MouseA with the original sender and arguments, so wheel
		' input over the pop-up is handled by the same routine MouseA uses for it. MouseA must be
		' set by the time the pop-up can receive wheel input.
		MouseA.Ckg_MouseWheel(sender, e)
	End Sub
	'CommentPopUp_TextBoxPreviewKeyDown
	Private Sub OnCommentPopUp_TextBoxPreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles KsFloatingTextBox.TextBoxPreviewKeyDown
		' A subscriber can set e.IsInputKey on the shared arguments so the key reaches KeyDown
		' instead of being treated as a navigation key.
		RaiseEvent CommentPopUp_TextBoxPreviewKeyDown(sender, e)
	End Sub
	'CommentPopUp_TextBoxQueryContinueDrag
	Private Sub OnCommentPopUp_TextBoxQueryContinueDrag(sender As Object, e As System.Windows.Forms.QueryContinueDragEventArgs) Handles KsFloatingTextBox.TextBoxQueryContinueDrag
		' e.Action set by a subscriber, such as Cancel, is written to the same
		' QueryContinueDragEventArgs the text box raised.
		RaiseEvent CommentPopUp_TextBoxQueryContinueDrag(sender, e)
	End Sub
	'CommentPopUp_TextBoxTextChanged
	''' <summary>
	''' This fires on every text change in the pop-up text box, including each typed character.
	''' </summary>
	Private Sub OnCommentPopUp_TextBoxTextChanged(sender As Object, e As System.EventArgs) Handles KsFloatingTextBox.TextBoxTextChanged
		' RaiseEvent calls subscribers one after another on this thread before returning, so slow
		' handlers delay the text box while the user types.
		RaiseEvent CommentPopUp_TextBoxTextChanged(sender, e)
	End Sub

	' ========================================================================
	'	ScrollBar Event
	' ========================================================================

End Class
