' Relays events of the embedded combo box editor to this control's own Editer_ events, adding a
' cell type that tells subscribers which kind of cell the editor is serving. Each handler reads
' the editor's DropDownStyle at the moment the event fires. DropDown maps to CellTypes.DropDown
' and DropDownList maps to CellTypes.DropDownList, so one combo box can stand in for both cell
' kinds. No Case covers ComboBoxStyle.Simple, so while the editor has that style none of these
' handlers raises anything. Sender and event arguments are passed on unchanged, and only the
' drop-down handler does work of its own.
Partial Public Class RaltaLia

    Inherits System.Windows.Forms.UserControl

#Region "コンボボックスエディタのイベント"

    ''' <summary>
    ''' Because the style is read when the event is raised, the style set at that moment decides the
    ''' cell type subscribers see. For example, if the style is DropDownList when BackColor changes,
    ''' Editer_BackColorChanged is raised with CellTypes.DropDownList.
    ''' </summary>
    Private Sub ComboBoxEditer_BackColorChanged(sender As Object, e As EventArgs) Handles ComboBoxEditer.BackColorChanged
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_BackColorChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_BackColorChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    ''' <summary>
    ''' Click is raised under the same mapping, so a subscriber serving both cell kinds can branch
    ''' on the third argument instead of inspecting the combo box.
    ''' </summary>
    Private Sub ComboBoxEditer_Click(sender As Object, e As EventArgs) Handles ComboBoxEditer.Click
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_Click(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_Click(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    Private Sub ComboBoxEditer_ContextMenuStripChanged(sender As Object, e As EventArgs) Handles ComboBoxEditer.ContextMenuStripChanged
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_ContextMenuStripChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_ContextMenuStripChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    ''' <summary>
    ''' The style is still read from the editor that is being disposed, so subscribers learn which
    ''' cell type it was last set up for.
    ''' </summary>
    Private Sub ComboBoxEditer_Disposed(sender As Object, e As EventArgs) Handles ComboBoxEditer.Disposed
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_Disposed(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_Disposed(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    ''' <summary>
    ''' The same DragEventArgs instance is forwarded, so the data and drop position subscribers read
    ''' are exactly those the editor received.
    ''' </summary>
    Private Sub ComboBoxEditer_DragDrop(sender As Object, e As DragEventArgs) Handles ComboBoxEditer.DragDrop
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_DragDrop(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_DragDrop(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    ''' <summary>
    ''' A subscriber that sets e.Effect here, or in DragOver, changes the effect Windows Forms
    ''' reports for the drag, because the argument object is shared rather than copied.
    ''' </summary>
    Private Sub ComboBoxEditer_DragEnter(sender As Object, e As DragEventArgs) Handles ComboBoxEditer.DragEnter
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_DragEnter(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_DragEnter(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    Private Sub ComboBoxEditer_DragLeave(sender As Object, e As EventArgs) Handles ComboBoxEditer.DragLeave
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_DragLeave(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_DragLeave(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    Private Sub ComboBoxEditer_DragOver(sender As Object, e As DragEventArgs) Handles ComboBoxEditer.DragOver
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_DragOver(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_DragOver(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    ''' <summary>
    ''' Windows Forms raises DrawItem only when the editor's DrawMode is an owner-draw mode. In that
    ''' mode subscribers must paint the item themselves using the Graphics and bounds in e.
    ''' </summary>
    Private Sub ComboBoxEditer_DrawItem(sender As Object, e As DrawItemEventArgs) Handles ComboBoxEditer.DrawItem
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_DrawItem(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_DrawItem(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    Private Sub ComboBoxEditer_DropDown(sender As Object, e As EventArgs) Handles ComboBoxEditer.DropDown
        ' Resets this control's cursor before the relay runs, so a non-default cursor set on the
        ' control does not remain while the list is open.
        Me.Cursor = Cursors.Default
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_DropDown(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_DropDown(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    ''' <summary>
    ''' Subscribers can pair this with Editer_DropDown to track whether the list is open. The cursor
    ''' is not changed back here.
    ''' </summary>
    Private Sub ComboBoxEditer_DropDownClosed(sender As Object, e As EventArgs) Handles ComboBoxEditer.DropDownClosed
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_DropDownClosed(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_DropDownClosed(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    ''' <summary>
    ''' Enter fires when focus moves into the editor, so subscribers learn which cell kind is
    ''' starting to be edited.
    ''' </summary>
    Private Sub ComboBoxEditer_Enter(sender As Object, e As EventArgs) Handles ComboBoxEditer.Enter
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_Enter(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_Enter(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    ''' <summary>
    ''' Font and color changes are relayed with the current style, so a subscriber can keep
    ''' per-cell-type appearance in step with the shared editor.
    ''' </summary>
    Private Sub ComboBoxEditer_FontChanged(sender As Object, e As EventArgs) Handles ComboBoxEditer.FontChanged
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_FontChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_FontChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

    Private Sub ComboBoxEditer_ForeColorChanged(sender As Object, e As EventArgs) Handles ComboBoxEditer.ForeColorChanged
        Select Case ComboBoxEditer.DropDownStyle
            Case ComboBoxStyle.DropDown
                RaiseEvent Editer_ForeColorChanged(sender, e, CellTypes.DropDown)
            Case ComboBoxStyle.DropDownList
                RaiseEvent Editer_ForeColorChanged(sender, e, CellTypes.DropDownList)
        End Select
    End Sub

#End Region


End Class
