' Declares the delegate signatures behind the control's public events and relays events from its
' internal components to those events, sometimes doing local work first. Print document events are
' re-raised with the original sender, and page printing also hands the page to PrintingA.
' Tooltip-label, clipboard and IME-mode events are relayed the same way, while keys typed into
' TextBoxKeyPreview go to FocusingA. A context-menu click builds an event args describing the
' focused range, lets subscribers cancel it, then dispatches on the item name to grid operations,
' redrawing afterwards where the grid changed.
Option Explicit On
Option Strict On

Imports System.Drawing.Printing
Imports System.ComponentModel
Imports FendeLin.Grid.Infrastructure

Partial Public Class RaltaLia
    Inherits System.Windows.Forms.UserControl

#Region "Embedded Type Definitions"
    Public Delegate Sub ResizeEventHandler(ByVal sender As Object, ByVal e As ResizeEventArgs)
    Public Delegate Sub EnterEditableEventHandler(ByVal sender As Object, ByVal e As EnterEditableEventArgs)
    Public Delegate Sub ExitEditableEventHandler(ByVal sender As Object, ByVal e As ExitEditableEventArgs)
    Public Delegate Sub CellChangeEventHandler(ByVal sender As Object, ByVal e As CellChangeEventArgs)
    Public Delegate Sub CellEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
    Public Delegate Sub CellMouseEventHandler(ByVal sender As Object, ByVal e As CellMouseEventArgs)
    Public Delegate Sub SortEventHandler(ByVal sender As Object, ByVal e As SortEventArgs)
    Public Delegate Sub EnterCommentEditableHandler(ByVal sender As Object, ByVal e As EnterCommentEditableEventArgs)
    Public Delegate Sub ExitCommentEditableHandler(ByVal sender As Object, ByVal e As ExitCommentEditableEventArgs)
    Public Delegate Sub CellsEventHandler(ByVal sender As Object, ByVal e As CellsEventArgs)
    ''' <summary>
    ''' The Editer delegates carry the standard WinForms args plus a CellTypes value naming the
    ''' editor that raised the event, as in TextBoxEditer_ImeModeChanged, which passes
    ''' CellTypes.TextBox.
    ''' </summary>
    Public Delegate Sub EditerEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByVal CellType As CellTypes)
    Public Delegate Sub EditerDrawItemEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerDragEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerGiveFeedbackEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerQueryContinueDragEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.QueryContinueDragEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerKeyEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerKeyPressEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerPreviewKeyDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerMouseEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerCancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerHelpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.HelpEventArgs, ByVal EditerType As CellTypes)
    Public Delegate Sub EditerQueryAccessibilityHelpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.QueryAccessibilityHelpEventArgs, ByVal EditerType As CellTypes)
    ''' <summary>
    ''' The scroll bar delegates follow the same pattern, appending an HV argument after the
    ''' standard args.
    ''' </summary>
    Public Delegate Sub ScrollBarInvalidateEventHandlerHV(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs, ByVal HV As HV)
    Public Delegate Sub ScrollBarKeyEventHandlerHV(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs, ByVal HV As HV)
    Public Delegate Sub ScrollBarKeyPressEventHandlerHV(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal HV As HV)
    Public Delegate Sub ScrollBarPreviewKeyDownEventHandlerHV(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs, ByVal HV As HV)
    Public Delegate Sub ScrollBarMouseEventHandlerHV(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal HV As HV)
    Public Delegate Sub ScrollBarScrollEventHandlerHV(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs, ByVal HV As HV)
    Public Delegate Sub ScrollBarEventHandler(ByVal sender As Object, ByVal e As System.EventArgs, ByVal HV As HV)
    ''' <summary>
    ''' Signature of ContextMenuStrip_Click, raised from OnContextMenuStrip_Click before any
    ''' built-in menu action runs.
    ''' </summary>
    Public Delegate Sub ContextMenuStripClickHandler(ByVal sender As Object, ByVal e As ContextMenuStripClickEventArgs)
#End Region

#Region "PrintDocument"
#End Region

#Region "CellToolTip"
#End Region

#Region "OnPrintDocument"
    ''' <summary>
    ''' Print handlers pass the original sender through, so subscribers receive the PrintDocument
    ''' itself rather than this control.
    ''' </summary>
    Private Sub OnPrintDocument_BeginPrintA(ByVal sender As Object, ByVal e As PrintEventArgs) Handles PrintDocument.BeginPrint
        RaiseEvent PrintDocument_BeginPrint(sender, e)
    End Sub
    Private Sub OnPrintDocument_DisposedA(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrintDocument.Disposed
        RaiseEvent PrintDocument_Disposed(sender, e)
    End Sub
    Private Sub OnPrintDocument_EndPrintA(ByVal sender As Object, ByVal e As PrintEventArgs) Handles PrintDocument.EndPrint
        ' Disposal comes before the re-raise, so subscribers get an already disposed document as
        ' sender. Because Component.Dispose raises Disposed, PrintDocument_Disposed reaches
        ' subscribers before PrintDocument_EndPrint does.
        PrintDocument.Dispose()
        RaiseEvent PrintDocument_EndPrint(sender, e)
    End Sub
    Private Sub OnPrintDocument_PrintPageA(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles PrintDocument.PrintPage
        ' Subscribers see the page event first, and PrintingA.PrintPage then receives the same
        ' args, so whatever a subscriber set on e is in place when that call runs.
        RaiseEvent PrintDocument_PrintPage(sender, e)
        PrintingA.PrintPage(sender, e)
    End Sub
    Private Sub OnPrintDocument_QueryPageSettingsA(ByVal sender As Object, ByVal e As QueryPageSettingsEventArgs) Handles PrintDocument.QueryPageSettings
        RaiseEvent PrintDocument_QueryPageSettings(sender, e)
    End Sub
#End Region

#Region "CellToolTip"
    Private Sub OnCellToolTip_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LabelToolTip.Click
        ' The tooltip is hidden before the event is raised, so it is already gone when subscribers
        ' run.
        CellToolTipA.Hide()
        RaiseEvent CellToolTip_Click(sender, e)
    End Sub
    Private Sub OnCellToolTip_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles LabelToolTip.GotFocus
        RaiseEvent CellToolTip_GotFocus(sender, e)
    End Sub
    Private Sub OnCellToolTip_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles LabelToolTip.LostFocus
        RaiseEvent CellToolTip_LostFocus(sender, e)
    End Sub
    Private Sub OnCellToolTip_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LabelToolTip.VisibleChanged
        ' CellToolTipA updates its own state before subscribers are notified of the visibility
        ' change.
        CellToolTipA.CellToolTip_VisibleChanged()
        RaiseEvent CellToolTip_VisibleChanged(sender, e)
    End Sub
#End Region

#Region "ContextMenuStrip"
    ''' <summary>
    ''' sender must be a ToolStripMenuItem, otherwise the CType below throws InvalidCastException
    ''' before any event is raised.
    ''' </summary>
    Friend Sub OnContextMenuStrip_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim e2 As New ContextMenuStripClickEventArgs(Me)
        Dim ClickedItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The reported area starts at the focused top-left cell. The bottom-right corner is
        ' widened to the merge end when the cell at Row2, Col2 is merged. For example, if that
        ' cell is merged with MergeRow 5 and MergeCol 6, the area ends at (5, 6) instead of at
        ' Row2, Col2.
        e2.CellArea.Row1 = FocusingA.IndexForPos.Row1
        e2.CellArea.Col1 = FocusingA.IndexForPos.Col1
        Dim aMerge As MergeInfo = DicMerge.GetValue(FocusingA.IndexForPos.Row2, FocusingA.IndexForPos.Col2)
        If aMerge.IsMerged() Then
            e2.CellArea.Row2 = aMerge.MergeRow
            e2.CellArea.Col2 = aMerge.MergeCol
        Else
            e2.CellArea.Row2 = FocusingA.IndexForPos.Row2
            e2.CellArea.Col2 = FocusingA.IndexForPos.Col2
        End If
        e2.Name = ClickedItem.Name
        e2.Text = ClickedItem.Text
        ' CancelA starts False, and a subscriber sets it True to skip the built-in action chosen
        ' by the item name below.
        e2.CanCancelA = True
        e2.CancelA = False
        RaiseEvent ContextMenuStrip_Click(sender, e2)
        If e2.CancelA Then Exit Sub

        ' Dispatch uses the item's Name, not its Text. A name matching no case still raised the
        ' event above but does nothing here.
        Select Case ClickedItem.Name
            Case "Adjust"
                DrawingA.WidthAdjust()
            Case "Cut"
                FocusingA.CutCopy(FocusingA.IndexForPos, FendeLin.Grid.Infrastructure.Focusing.CutCopyRect.CutCopy.Cut)
            Case "Copy"
                FocusingA.CutCopy(FocusingA.IndexForPos, FendeLin.Grid.Infrastructure.Focusing.CutCopyRect.CutCopy.Copy)
            Case "Paste"
                FocusingA.Paste(FocusingA.IndexForPos)
            Case "AddRow"
                FocusingA.HideEditer(True)
                ' The number of rows inserted is the height of the focused range. For example,
                ' Row1 = 2 and Row2 = 4 adds 4 - 2 + 1 = 3 rows. The editor is hidden first so it
                ' is not left over a cell that has moved.
                Me(FocusingA.IndexForPos.Row1).Add(FocusingA.IndexForPos.Row2 - FocusingA.IndexForPos.Row1 + 1)
                DrawingA.Draw()
            Case "AddCol"
                FocusingA.HideEditer(True)
                ' Same as AddRow, but the count is the width of the focused range in columns.
                Col(FocusingA.IndexForPos.Col1).Add(FocusingA.IndexForPos.Col2 - FocusingA.IndexForPos.Col1 + 1)
                DrawingA.Draw()
            Case "DelRow"
                ' Last must be computed before Remove, because removal changes DicGrid.Rows. With
                ' 10 rows and Row2 = 9 the range reaches the end, so focus is cleared after the
                ' rows are removed.
                Dim Last As Boolean = FocusingA.IndexForPos.Row2 = DicGrid.Rows - 1
                FocusingA.HideEditer(True)
                Me(FocusingA.IndexForPos.Row1, FocusingA.IndexForPos.Row2).Remove()
                If Last Then FocusingA.SetNoFocus()
                DrawingA.Draw()
            Case "DelCol"
                ' Same ordering as DelRow: the check against DicGrid.Cols is taken before the
                ' columns are removed.
                Dim Last As Boolean = FocusingA.IndexForPos.Col2 = DicGrid.Cols - 1
                FocusingA.HideEditer(True)
                Col(FocusingA.IndexForPos.Col1, FocusingA.IndexForPos.Col2).Remove()
                If Last Then FocusingA.SetNoFocus()
                DrawingA.Draw()
            Case "Comment"
                ' Only the top-left cell of the focused range is used, even when several cells are
                ' selected.
                MouseA.CommentPopUp.ShowByIndex(FocusingA.IndexForPos.Row1, FocusingA.IndexForPos.Col1)
            Case "DelComment"
                ' The comment is deleted only for the top-left cell of the range, then the grid is
                ' redrawn to drop the comment from the display.
                DicValComment.Delete(FocusingA.IndexForPos.Row1, FocusingA.IndexForPos.Col1)
                DrawingA.Draw()
        End Select

    End Sub
#End Region

#Region "TextBoxKeyPreview Events"
    Private Sub TextBoxKeyPreview_ImeModeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxKeyPreview.ImeModeChanged
        ' Copies the preview box's IME mode to both editors and records it in LastImeModeA, so the
        ' editors open with the mode the user last chose.
        TextBoxEditer.ImeMode = TextBoxKeyPreview.ImeMode
        ComboBoxEditer.ImeMode = TextBoxKeyPreview.ImeMode
        LastImeModeA = TextBoxKeyPreview.ImeMode
    End Sub
    Private Sub TextBoxKeyPreview_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBoxKeyPreview.KeyDown
        ' Keyboard input for the grid reaches FocusingA through TextBoxKeyPreview. The down, press
        ' and up events are each forwarded unchanged.
        FocusingA.KeyDown(sender, e)
    End Sub
    Private Sub TextBoxKeyPreview_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBoxKeyPreview.KeyPress
        FocusingA.KeyPress(sender, e)
    End Sub
    Private Sub TextBoxKeyPreview_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBoxKeyPreview.KeyUp
        FocusingA.KeyUp(sender, e)
    End Sub
#End Region

#Region "Clipboard Events"
    ''' <summary>
    ''' These Friend methods let other code in the assembly raise the clipboard events, since
    ''' RaiseEvent works only inside the declaring class.
    ''' </summary>
    Friend Sub OnClipboard_Cut(ByVal sender As Object, ByVal e As CellsEventArgs)
        RaiseEvent Clipboard_Cut(sender, e)
    End Sub
    Friend Sub OnClipboard_Copy(ByVal sender As Object, ByVal e As CellsEventArgs)
        RaiseEvent Clipboard_Copy(sender, e)
    End Sub
    Friend Sub OnClipboard_Paste(ByVal sender As Object, ByVal e As CellsEventArgs)
        RaiseEvent Clipboard_Paste(sender, e)
    End Sub
    Friend Sub OnClipboard_Exit(ByVal sender As Object, ByVal e As CellsEventArgs)
        RaiseEvent Clipboard_Exit(sender, e)
    End Sub
#End Region

#Region "_ImeModeChanged from TextBoxEditer"
    Private Sub TextBoxEditer_ImeModeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxEditer.ImeModeChanged
        RaiseEvent Editer_ImeModeChanged(sender, e, CellTypes.TextBox)
        ' Syncs in the reverse direction. Setting TextBoxKeyPreview.ImeMode raises its
        ' ImeModeChanged, which writes the same value back to TextBoxEditer. The values then
        ' already match.
        TextBoxKeyPreview.ImeMode = TextBoxEditer.ImeMode
    End Sub
#End Region

#Region "RaltaLia_Leave"
    Private Sub RaltaLia_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave
        ' The open editor is closed on leaving the control only when UpdateOnLeaveA is set.
        ' Otherwise it stays as it is.
        If FocusingA.UpdateOnLeaveA Then
            FocusingA.HideEditer(True)
        End If
    End Sub
#End Region

End Class
