Imports FendeLin.Format
Imports System.ComponentModel

Partial Public Class RaltaLia
    Inherits UserControl

    'ComboBoxEditer イベント

    'GiveFeedback
    Private Sub ComboBoxEditer_GiveFeedback(sender As Object, e As System.Windows.Forms.GiveFeedbackEventArgs) Handles ComboBoxEditer.GiveFeedback
        ' Only the DropDown and DropDownList styles are forwarded. A Simple-style editor raises
        ' none of the Editer_ events, and every ComboBoxEditer handler below follows the same
        ' rule.
        Select Case Me.ComboBoxEditer.DropDownStyle
            ' The tag comes from DropDownStyle as it stands when the event fires, not from the
            ' style in use when the handler was bound. Changing the style between events therefore
            ' changes the CellTypes value subscribers receive for the same control.
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_GiveFeedback(sender, e, CellTypes.DropDown)
            ' Both drop-down styles share this one control, so the CellTypes tag lets a subscriber
            ' tell an editable DropDown cell from a DropDownList cell without inspecting the
            ' sender.
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_GiveFeedback(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'GotFocus
    Private Sub ComboBoxEditer_GotFocus(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.GotFocus
        Select Case Me.ComboBoxEditer.DropDownStyle
            ' GotFocus and the other plain forwarders below pass e through unchanged, so a host
            ' handler sees and can alter the same args object the combo box raised.
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_GotFocus(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_GotFocus(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'HelpRequested
    Private Sub ComboBoxEditer_HelpRequested(sender As Object, e As System.Windows.Forms.HelpEventArgs) Handles ComboBoxEditer.HelpRequested
        Select Case Me.ComboBoxEditer.DropDownStyle
            ' The HelpEventArgs goes to host handlers as is. A host handler that sets its Handled
            ' flag therefore changes how the help request is treated after this handler returns.
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_HelpRequested(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_HelpRequested(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'ImeModeChanged
    Private Sub ComboBoxEditer_ImeModeChanged(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.ImeModeChanged
        ' The host is told of the change before TextBoxKeyPreview is brought into line, so
        ' handlers still see its previous ImeMode.
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                ' Only the raise depends on the style. The TextBoxKeyPreview assignment below runs
                ' for every style, Simple included, so the preview box follows the combo box's
                ' ImeMode even when no Editer_ event was raised.
                RaiseEvent Editer_ImeModeChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_ImeModeChanged(sender, e, CellTypes.DropDownList)
        End Select

        'TextBoxKeyPreviewにComboBoxの入力モードを反映
        Me.TextBoxKeyPreview.ImeMode = Me.ComboBoxEditer.ImeMode
    End Sub


    'KeyDown
    Private Sub ComboBoxEditer_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ComboBoxEditer.KeyDown
        ' While the list is open the combo box keeps its own keys, so they act on the open list.
        If Me.ComboBoxEditer.DroppedDown Then
            ' In this branch host handlers raised below see Handled as False, and FocusingA is not
            ' called, so no grid key handling runs while the list is open.
            e.Handled = False
        Else
            ' With the list closed the key goes to FocusingA first and is then marked handled, so
            ' the combo box does not act on it itself.
            FocusingA.KeyDown(sender, e)
            ' This assignment comes after FocusingA.KeyDown, so any Handled value FocusingA set is
            ' overwritten with True. FocusingA itself sees the flag as it arrived, normally False.
            e.Handled = True

            ' F4 is marked handled as well, so the list is opened here explicitly.
            If e.KeyCode = Keys.F4 Then
                ' Opening the list here means the next KeyDown takes the DroppedDown branch above,
                ' so it goes to the open list and not to FocusingA. F4 itself has already been
                ' through FocusingA before the list opens.
                Me.ComboBoxEditer.DroppedDown = True
            End If
        End If

        ' Host handlers see e.Handled as set above and may change it.
        Select Case Me.ComboBoxEditer.DropDownStyle
            ' The DroppedDown branches above run for every style, Simple included. Only this raise
            ' is limited to the two drop-down styles.
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_KeyDown(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_KeyDown(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'KeyPress
    Private Sub ComboBoxEditer_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBoxEditer.KeyPress
        ' Unlike KeyDown, KeyPress does not look at DroppedDown. Host handlers and then FocusingA
        ' receive every character whether the list is open or closed, and FocusingA runs for the
        ' Simple style too.
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_KeyPress(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_KeyPress(sender, e, CellTypes.DropDownList)
        End Select

        ' FocusingA runs after the host handlers, so a Handled flag set by a host handler is
        ' visible to it.
        FocusingA.KeyPress(sender, e)
    End Sub

    'KeyUp
    Private Sub ComboBoxEditer_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ComboBoxEditer.KeyUp
        ' Here FocusingA runs before the host handlers, the reverse of the order in KeyPress.
        FocusingA.KeyUp(sender, e)

        ' FocusingA.KeyUp above runs for every style and whether or not the list is open. Only the
        ' Editer_KeyUp event is limited to the DropDown and DropDownList styles.
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_KeyUp(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_KeyUp(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'Leave
    Private Sub ComboBoxEditer_Leave(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.Leave
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_Leave(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_Leave(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'LostFocus
    Private Sub ComboBoxEditer_LostFocus(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.LostFocus
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_LostFocus(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_LostFocus(sender, e, CellTypes.DropDownList)
        End Select
    End Sub


    'MouseCaptureChanged
    Private Sub ComboBoxEditer_MouseCaptureChanged(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.MouseCaptureChanged
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseCaptureChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseCaptureChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseClick
    Private Sub ComboBoxEditer_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ComboBoxEditer.MouseClick
        ' Mouse events carry coordinates relative to the combo box, not to the grid, because e is
        ' passed through without translation.
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseClick(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseClick(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseDoubleClick
    Private Sub ComboBoxEditer_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ComboBoxEditer.MouseDoubleClick
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseDoubleClick(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseDoubleClick(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseDown
    Private Sub ComboBoxEditer_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ComboBoxEditer.MouseDown
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseDown(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseDown(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseEnter
    Private Sub ComboBoxEditer_MouseEnter(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.MouseEnter
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseEnter(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseEnter(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseHover
    Private Sub ComboBoxEditer_MouseHover(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.MouseHover
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseHover(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseHover(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseLeave
    Private Sub ComboBoxEditer_MouseLeave(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.MouseLeave
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseLeave(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseLeave(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseMove
    Private Sub ComboBoxEditer_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ComboBoxEditer.MouseMove
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseMove(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseMove(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseUp
    Private Sub ComboBoxEditer_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ComboBoxEditer.MouseUp
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseUp(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseUp(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'MouseWheel
    Private Sub ComboBoxEditer_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ComboBoxEditer.MouseWheel
        ' With the list open the selection moves one item per wheel notification, whatever the
        ' size of Delta. For example, with 5 items at index 4 a downward turn keeps index 4, and
        ' at index 0 an upward turn keeps index 0.
        If Me.ComboBoxEditer.DroppedDown Then
            ' Zero or positive Delta takes the upward branch, so a Delta of 0 behaves like an
            ' upward turn. Only a negative Delta moves toward later items.
            If e.Delta < 0 Then
                ' The selection stops at the last item. With no items, Count - 1 is -1 and nothing
                ' changes. With no selection (-1), a downward turn selects index 0.
                If Me.ComboBoxEditer.SelectedIndex < Me.ComboBoxEditer.Items.Count - 1 Then
                    ' Example: with 3 items at index 1, 1 < 2 so the index becomes 2. At index 2,
                    ' 2 < 2 fails and the index stays 2. Because each step changes SelectedIndex,
                    ' SelectedIndexChanged follows each step.
                    Me.ComboBoxEditer.SelectedIndex += 1
                End If
            Else
                ' Example: at index 3 an upward turn gives 2, and at index 0 nothing changes. With
                ' no selection (-1), an upward turn also does nothing, so it never picks an item.
                If Me.ComboBoxEditer.SelectedIndex > 0 Then
                    Me.ComboBoxEditer.SelectedIndex -= 1
                End If
            End If
        Else
            ' With the list closed the wheel must not change the selection, so it is marked
            ' handled and passed to the grid instead. The cast throws InvalidCastException if the
            ' args are not HandledMouseEventArgs.
            DirectCast(e, HandledMouseEventArgs).Handled = True
            ' Handled is set before this call, so both the grid's OnMouseWheel and the host
            ' handlers raised below see it as True.
            Me.OnMouseWheel(sender, e)
        End If

        ' Host handlers are raised after the selection has moved or the wheel has gone to the
        ' grid.
        Select Case Me.ComboBoxEditer.DropDownStyle
            ' In the open-list branch this code leaves Handled as it came in. Only the closed-list
            ' branch sets it.
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_MouseWheel(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_MouseWheel(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'PreviewKeyDown
    Private Sub ComboBoxEditer_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles ComboBoxEditer.PreviewKeyDown
        ' PreviewKeyDown comes before KeyDown, so host handlers here run before
        ' ComboBoxEditer_KeyDown decides between the open list and FocusingA.
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_PreviewKeyDown(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_PreviewKeyDown(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'QueryAccessibilityHelp
    Private Sub ComboBoxEditer_QueryAccessibilityHelp(sender As Object, e As System.Windows.Forms.QueryAccessibilityHelpEventArgs) Handles ComboBoxEditer.QueryAccessibilityHelp
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_QueryAccessibilityHelp(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_QueryAccessibilityHelp(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'QueryContinueDrag
    Private Sub ComboBoxEditer_QueryContinueDrag(sender As Object, e As System.Windows.Forms.QueryContinueDragEventArgs) Handles ComboBoxEditer.QueryContinueDrag
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_QueryContinueDrag(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_QueryContinueDrag(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'SelectedIndexChanged
    Private Sub ComboBoxEditer_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.SelectedIndexChanged
        ' This is also raised when the wheel steps through an open list in
        ' ComboBoxEditer_MouseWheel.
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_SelectedIndexChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_SelectedIndexChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'SelectedValueChanged
    Private Sub ComboBoxEditer_SelectedValueChanged(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.SelectedValueChanged
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_SelectedValueChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_SelectedValueChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'SelectionChangeCommitted
    Private Sub ComboBoxEditer_SelectionChangeCommitted(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.SelectionChangeCommitted
        ' The combo box raises SelectionChangeCommitted only for a change the user commits, not
        ' when SelectedIndex is assigned in code. The wheel steps in ComboBoxEditer_MouseWheel
        ' assign SelectedIndex, so they reach subscribers through SelectedIndexChanged but not
        ' through this event.
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_SelectionChangeCommitted(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_SelectionChangeCommitted(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'TextChanged
    Private Sub ComboBoxEditer_TextChanged(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.TextChanged
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_TextChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_TextChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'TextUpdate
    Private Sub ComboBoxEditer_TextUpdate(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.TextUpdate
        ' TextUpdate is raised for text the user edits in the box, while TextChanged above is
        ' raised for any change to Text. A subscriber can use the pair to tell typing apart from a
        ' selection or an assignment in code.
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_TextUpdate(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_TextUpdate(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'Validated
    Private Sub ComboBoxEditer_Validated(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.Validated
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_Validated(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_Validated(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'Validating
    Private Sub ComboBoxEditer_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ComboBoxEditer.Validating
        ' Host handlers can set e.Cancel to keep focus in the editor.
        Select Case Me.ComboBoxEditer.DropDownStyle
            ' The same CancelEventArgs instance reaches every host handler, so a later handler
            ' sees, and can undo, a Cancel set by an earlier one.
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_Validating(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_Validating(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    'VisibleChanged
    Private Sub ComboBoxEditer_VisibleChanged(sender As Object, e As System.EventArgs) Handles ComboBoxEditer.VisibleChanged
        Select Case Me.ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_VisibleChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_VisibleChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub


    'CheckBoxEditer イベント
    'BackColorChanged
    Private Sub CheckBoxEditer_BackColorChanged(sender As Object, e As System.EventArgs) Handles CheckBoxEditer.BackColorChanged
        ' Each CheckBoxEditer handler always reports CellTypes.CheckBox without checking any style.
        RaiseEvent Editer_BackColorChanged(sender, e, CellTypes.CheckBox)
    End Sub
    'CheckedChanged
    Private Sub CheckBoxEditer_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBoxEditer.CheckedChanged
        ' Checked is True for both the Checked and Indeterminate states. A three-state box moving
        ' from Checked to Indeterminate therefore raises CheckStateChanged below but not this
        ' event, and only a move to or from Unchecked raises both.
        RaiseEvent Editer_CheckedChanged(sender, e, CellTypes.CheckBox)
    End Sub
    'CheckStateChanged
    Private Sub CheckBoxEditer_CheckStateChanged(sender As Object, e As System.EventArgs) Handles CheckBoxEditer.CheckStateChanged
        ' Subscribers that must react to every state of a three-state cell should listen here
        ' rather than to Editer_CheckedChanged.
        RaiseEvent Editer_CheckStateChanged(sender, e, CellTypes.CheckBox)
    End Sub
    'Click
    Private Sub CheckBoxEditer_Click(sender As Object, e As System.EventArgs) Handles CheckBoxEditer.Click
        ' This is the same Editer_Click event that TextBoxEditer_Click raises with
        ' CellTypes.TextBox, so one host handler can serve both editors and branch on the tag.
        RaiseEvent Editer_Click(sender, e, CellTypes.CheckBox)
    End Sub

End Class
