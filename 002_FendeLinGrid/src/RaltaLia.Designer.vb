<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Drawing.ToolboxBitmapAttribute(GetType(RaltaLia), "RaltaLiaIcon")>
Partial Public Class RaltaLia
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents VScrollBar1 As VScrollBar
    Friend WithEvents HScrollBar1 As HScrollBar
    Friend WithEvents TimerDrag As System.Windows.Forms.Timer
    Friend WithEvents KsFloatingTextBox As KsFloatingTextBox
    Friend WithEvents TextBoxEditer As TextBox
    Friend WithEvents ComboBoxEditer As ComboBox
    Friend WithEvents LabelComboBack As Label
    Friend WithEvents PrintDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents TimerBlinking As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents TextBoxKeyPreview As TextBox
    Friend WithEvents LabelTip As Label
    Friend WithEvents LabelToolTip As Label
    Friend LastImeModeA As ImeMode
    Friend OSMajorVersion As Integer
    Friend ResMan As System.Resources.ResourceManager
    Friend ExecuteAddInA As Infrastructure.ExecuteAddIn
    Friend KsFunction As Infrastructure.KsFunction
    Friend WithEvents CheckBoxEditer As Infrastructure.MyCheckBox
    Friend ClipboardA As Infrastructure.KsClipboard
    Friend KsgOperationA As Infrastructure.KfgOperation
    Friend DeleteRatio As Integer

    Friend CompoundArrayNothing() As Single = {0.0F, 1.0F}
    Friend DicGrid As Infrastructure.DictGrid
    Friend DicMerge As Infrastructure.DictMerge
    Friend DicValue As Infrastructure.DictValue
    Friend DicValComment As Infrastructure.DictValueString
    Friend DicValExpression As Infrastructure.DictValueString
    Friend DicValData As Infrastructure.DictValueString
    Friend DicValIcon As Infrastructure.DictValueIcon
    Friend DicValCellToolTip As Infrastructure.DictValueString
    Friend DicCanFocus As Infrastructure.DictBoolean
    Friend DicEditable As Infrastructure.DictBoolean
    Friend DicComboItem As Infrastructure.DictStringArray
    Friend DicFont As Infrastructure.DictFont
    Friend DicBackColor As Infrastructure.DictColor
    Friend DicVisible As Infrastructure.DictBoolean
    Friend DicHeight As Infrastructure.DictInt32
    Friend DicWidth As Infrastructure.DictInt32
    Friend DicAppearance As Infrastructure.DictInt32
    Friend DicBackColorGradient As Infrastructure.DictInt32
    Friend DicForeColor As Infrastructure.DictColor
    Friend DicStringFormat As Infrastructure.DictStringFormat
    Friend DicFormat As Infrastructure.DictString
    Friend DicResizing As Infrastructure.DictInt32
    Friend DicWallPaper As Infrastructure.DictImage
    Friend DicWallPaperMethod As Infrastructure.DictInt32
    Friend DicCellType As Infrastructure.DictInt32
    Friend DicIconSize As Infrastructure.DictInt32
    Friend DicImeMode As Infrastructure.DictInt32
    Friend DicMultiLine As Infrastructure.DictBoolean

    Friend DicFrameTopColor As Infrastructure.DictColor
    Friend DicFrameLeftColor As Infrastructure.DictColor
    Friend DicFrameBottomColor As Infrastructure.DictColor
    Friend DicFrameRightColor As Infrastructure.DictColor

    Friend DicFrameTopWidth As Infrastructure.DictInt32
    Friend DicFrameLeftWidth As Infrastructure.DictInt32
    Friend DicFrameBottomWidth As Infrastructure.DictInt32
    Friend DicFrameRightWidth As Infrastructure.DictInt32

    Friend DicFrameTopCompoundArray As Infrastructure.DictSingleArray
    Friend DicFrameLeftCompoundArray As Infrastructure.DictSingleArray
    Friend DicFrameBottomCompoundArray As Infrastructure.DictSingleArray
    Friend DicFrameRightCompoundArray As Infrastructure.DictSingleArray

    Friend ValuesA As Infrastructure.Values
    Private DefaultCellStyleA As Infrastructure.DefaultCell
    Friend DrawingA As Infrastructure.Drawing
    Friend MouseA As Infrastructure.Mouse
    Friend UserA As Infrastructure.User
    Friend CommentPopUpA As Infrastructure.CommentPopUp
    Friend CellToolTipA As Infrastructure.CellToolTip
    Friend FocusingA As Infrastructure.Focusing
    Private FunctionsA As Infrastructure.Functions

    Friend DrawWithScrollingA As Boolean
    Private SeqPriorityOrderA As Integer
    Private PrintingA As Infrastructure.Printing
    Private SortingA As Infrastructure.Sorting

    'コントロールイベントの定義------------
#Region "Grid Events Delegate Sub ----------------------------------"

    Public Event Drawn As EventHandler
    Public Event AfterCellChange As CellChangeEventHandler
    Public Event BeforeCellChange As CellChangeEventHandler
    Public Event EnterEditable As EnterEditableEventHandler
    Public Event ExitEditable As ExitEditableEventHandler
    Public Event ExitedEditable As ExitEditableEventHandler
    Public Event AfterCellResize As ResizeEventHandler
    Public Event BeforeCellResize As ResizeEventHandler
    Public Event MouseMoveCell As CellEventHandler
    Public Event TopRowLeftColChange As CellEventHandler
    Public Event AfterSort As SortEventHandler
    Public Event BeforeSort As SortEventHandler
#End Region
#Region "CommentPopUp Events Delegate Sub --------------------------------------"
    Public Event CommentPopUp_Click As EventHandler
    Public Event CommentPopUp_DoubleClick As EventHandler
    Public Event CommentPopUp_Enter As EventHandler
    Public Event CommentPopUp_GotFocus As EventHandler
    Public Event CommentPopUp_Invalidated As InvalidateEventHandler
    Public Event CommentPopUp_Leave As EventHandler
    Public Event CommentPopUp_LostFocus As EventHandler
    Public Event CommentPopUp_MouseCaptureChanged As EventHandler
    Public Event CommentPopUp_MouseClick As MouseEventHandler
    Public Event CommentPopUp_MouseDoubleClick As MouseEventHandler
    Public Event CommentPopUp_MouseDown As MouseEventHandler
    Public Event CommentPopUp_MouseEnter As EventHandler
    Public Event CommentPopUp_MouseHover As EventHandler
    Public Event CommentPopUp_MouseLeave As EventHandler
    Public Event CommentPopUp_MouseMove As MouseEventHandler
    Public Event CommentPopUp_MouseUp As MouseEventHandler
    Public Event CommentPopUp_MouseWheel As MouseEventHandler
    Public Event CommentPopUp_Move As EventHandler
    Public Event CommentPopUp_Resize As EventHandler
    Public Event CommentPopUp_VisibleChanged As EventHandler
    Public Event CommentPopUp_EnterEditable As EnterCommentEditableHandler
    Public Event CommentPopUp_ExitEditable As ExitCommentEditableHandler
    Public Event CommentPopUp_ExitedEditable As ExitCommentEditableHandler

    Public Event CommentPopUp_TextBoxClick As EventHandler
    Public Event CommentPopUp_TextBoxDoubleClick As EventHandler
    Public Event CommentPopUp_TextBoxDragDrop As DragEventHandler
    Public Event CommentPopUp_TextBoxDragEnter As DragEventHandler
    Public Event CommentPopUp_TextBoxDragLeave As EventHandler
    Public Event CommentPopUp_TextBoxDragOver As DragEventHandler
    Public Event CommentPopUp_TextBoxEnter As EventHandler
    Public Event CommentPopUp_TextBoxGiveFeedback As GiveFeedbackEventHandler
    Public Event CommentPopUp_TextBoxGotFocus As EventHandler
    Public Event CommentPopUp_TextBoxInvalidated As InvalidateEventHandler
    Public Event CommentPopUp_TextBoxKeyDown As KeyEventHandler
    Public Event CommentPopUp_TextBoxKeyPress As KeyPressEventHandler
    Public Event CommentPopUp_TextBoxKeyUp As KeyEventHandler
    Public Event CommentPopUp_TextBoxLeave As EventHandler
    Public Event CommentPopUp_TextBoxLostFocus As EventHandler
    Public Event CommentPopUp_TextBoxModifiedChanged As EventHandler
    Public Event CommentPopUp_TextBoxMouseCaptureChanged As EventHandler
    Public Event CommentPopUp_TextBoxMouseClick As MouseEventHandler
    Public Event CommentPopUp_TextBoxMouseDoubleClick As MouseEventHandler
    Public Event CommentPopUp_TextBoxMouseDown As MouseEventHandler
    Public Event CommentPopUp_TextBoxMouseEnter As EventHandler
    Public Event CommentPopUp_TextBoxMouseHover As EventHandler
    Public Event CommentPopUp_TextBoxMouseLeave As EventHandler
    Public Event CommentPopUp_TextBoxMouseMove As MouseEventHandler
    Public Event CommentPopUp_TextBoxMouseUp As MouseEventHandler
    Public Event CommentPopUp_TextBoxMouseWheel As MouseEventHandler
    Public Event CommentPopUp_TextBoxPreviewKeyDown As PreviewKeyDownEventHandler
    Public Event CommentPopUp_TextBoxQueryContinueDrag As QueryContinueDragEventHandler
    Public Event CommentPopUp_TextBoxTextChanged As EventHandler
#End Region
#Region "ScrollBar Events Delegate Sub ------------------------------"
    Public Event ScrollBar_Disposed As ScrollBarEventHandler
    Public Event ScrollBar_EnabledChanged As ScrollBarEventHandler
    Public Event ScrollBar_GotFocus As ScrollBarEventHandler
    Public Event ScrollBar_Invalidated As ScrollBarInvalidateEventHandlerHV
    Public Event ScrollBar_KeyDown As ScrollBarKeyEventHandlerHV
    Public Event ScrollBar_KeyPress As ScrollBarKeyPressEventHandlerHV
    Public Event ScrollBar_KeyUp As ScrollBarKeyEventHandlerHV
    Public Event ScrollBar_Leave As ScrollBarEventHandler
    Public Event ScrollBar_LostFocus As ScrollBarEventHandler
    Public Event ScrollBar_MouseCaptureChanged As ScrollBarEventHandler
    Public Event ScrollBar_MouseEnter As ScrollBarEventHandler
    Public Event ScrollBar_MouseHover As ScrollBarEventHandler
    Public Event ScrollBar_MouseLeave As ScrollBarEventHandler
    Public Event ScrollBar_MouseWheel As ScrollBarMouseEventHandlerHV
    Public Event ScrollBar_PreviewKeyDown As ScrollBarPreviewKeyDownEventHandlerHV
    Public Event ScrollBar_Scroll As ScrollBarScrollEventHandlerHV
    Public Event ScrollBar_VisibleChanged As ScrollBarEventHandler
    Public Event ScrollBar_ValueChanged As ScrollBarEventHandler
#End Region

#Region "Editer Events Delegate Sub ------------------------------"
    Public Event Editer_KeyDown As EditerKeyEventHandler
    Public Event Editer_KeyUp As EditerKeyEventHandler
    Public Event Editer_MouseWheel As EditerMouseEventHandler
    Public Event Editer_DropDown As EditerEventHandler
    Public Event Editer_BackColorChanged As EditerEventHandler
    Public Event Editer_Click As EditerEventHandler
    Public Event Editer_CheckedChanged As EditerEventHandler
    Public Event Editer_CheckStateChanged As EditerEventHandler
    Public Event Editer_ContextMenuStripChanged As EditerEventHandler
    Public Event Editer_Disposed As EditerEventHandler
    Public Event Editer_DoubleClick As EditerEventHandler
    Public Event Editer_DragDrop As EditerDragEventHandler
    Public Event Editer_DragEnter As EditerDragEventHandler
    Public Event Editer_DragLeave As EditerEventHandler
    Public Event Editer_DragOver As EditerDragEventHandler
    Public Event Editer_Enter As EditerEventHandler
    Public Event Editer_FontChanged As EditerEventHandler
    Public Event Editer_ForeColorChanged As EditerEventHandler
    Public Event Editer_GiveFeedback As EditerGiveFeedbackEventHandler
    Public Event Editer_GotFocus As EditerEventHandler
    Public Event Editer_HelpRequested As EditerHelpEventHandler
    Public Event Editer_KeyPress As EditerKeyPressEventHandler
    Public Event Editer_Leave As EditerEventHandler
    Public Event Editer_LostFocus As EditerEventHandler
    Public Event Editer_MouseCaptureChanged As EditerEventHandler
    Public Event Editer_MouseClick As EditerMouseEventHandler
    Public Event Editer_MouseDoubleClick As EditerMouseEventHandler
    Public Event Editer_MouseDown As EditerMouseEventHandler
    Public Event Editer_MouseEnter As EditerEventHandler
    Public Event Editer_MouseHover As EditerEventHandler
    Public Event Editer_MouseLeave As EditerEventHandler
    Public Event Editer_MouseMove As EditerMouseEventHandler
    Public Event Editer_MouseUp As EditerMouseEventHandler
    Public Event Editer_PreviewKeyDown As EditerPreviewKeyDownEventHandler
    Public Event Editer_QueryAccessibilityHelp As EditerQueryAccessibilityHelpEventHandler
    Public Event Editer_QueryContinueDrag As EditerQueryContinueDragEventHandler
    Public Event Editer_TextChanged As EditerEventHandler
    Public Event Editer_Validated As EditerEventHandler
    Public Event Editer_Validating As EditerCancelEventHandler
    Public Event Editer_DrawItem As EditerDrawItemEventHandler
    Public Event Editer_DropDownClosed As EditerEventHandler
    Public Event Editer_SelectedIndexChanged As EditerEventHandler
    Public Event Editer_SelectedValueChanged As EditerEventHandler
    Public Event Editer_SelectionChangeCommitted As EditerEventHandler
    Public Event Editer_TextUpdate As EditerEventHandler
    Public Event Editer_VisibleChanged As EditerEventHandler
    Public Event Editer_ImeModeChanged As EditerEventHandler
#End Region

#Region "PrintDocument Events Delegate Sub ------------------------------"
    Public Event PrintDocument_PrintPage As System.Drawing.Printing.PrintPageEventHandler
    Public Event PrintDocument_BeginPrint As System.Drawing.Printing.PrintEventHandler
    Public Event PrintDocument_Disposed As EventHandler
    Public Event PrintDocument_EndPrint As System.Drawing.Printing.PrintEventHandler
    Public Event PrintDocument_QueryPageSettings As System.Drawing.Printing.QueryPageSettingsEventHandler
#End Region
#Region "CellToolTip Events Delegate Sub --------------------------------------"
    Public Event CellToolTip_Click As EventHandler
    Public Event CellToolTip_GotFocus As EventHandler
    Public Event CellToolTip_LostFocus As EventHandler
    Public Event CellToolTip_VisibleChanged As EventHandler
#End Region
#Region "ContextMenuStrip Events Delegate Sub --------------------------------------"
    Public Event ContextMenuStrip_Click As ContextMenuStripClickHandler
#End Region
#Region "Clipboard Events Delegate Sub ----------------------------------"
    Public Event Clipboard_Cut As CellsEventHandler
    Public Event Clipboard_Copy As CellsEventHandler
    Public Event Clipboard_Paste As CellsEventHandler
    Public Event Clipboard_Exit As CellsEventHandler
#End Region

End Class
