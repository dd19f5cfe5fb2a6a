Partial Public Class RaltaLia
    Inherits UserControl


    Private Sub SetNewClass()
        ' Every helper built here gets the control itself, and InitializeKfg sets properties on
        ' DefaultCellStyleA, DicGrid, MouseA, DrawingA, CommentPopUpA, FocusingA, SortingA and
        ' CheckBoxEditer, so this must run before InitializeKfg or those property sets hit
        ' Nothing.
        ResMan = New Resources.ResourceManager("FendeLin.Grid.RaltaLia", System.Reflection.Assembly.GetExecutingAssembly())


        ' The ResourceManager above looks up resources embedded under the base name
        ' "FendeLin.Grid.RaltaLia" in the assembly that contains this control.
        KsFunction = New Infrastructure.KsFunction(Me)
        ExecuteAddInA = New Infrastructure.ExecuteAddIn(Me)
        DicGrid = New Infrastructure.DictGrid(Me)
        DicMerge = New Infrastructure.DictMerge(Me, 0)
        DicValue = New Infrastructure.DictValue(Me)
        ' Comment, Expression, Data and CellToolTip each get their own DictValueString and differ
        ' only in the enmVal key given; Icon uses a separate icon-typed store.
        DicValComment = New Infrastructure.DictValueString(Me, enmVal.Comment)
        DicValExpression = New Infrastructure.DictValueString(Me, enmVal.Expression)
        DicValData = New Infrastructure.DictValueString(Me, enmVal.Data)
        DicValIcon = New Infrastructure.DictValueIcon(Me, enmVal.Icon)
        DicValCellToolTip = New Infrastructure.DictValueString(Me, enmVal.CellToolTip)



        ' Each per-cell property has its own typed store keyed by its enmProperty value, and every
        ' one here passes FramePosition.NotFrame; the frame side is carried in the property key
        ' itself (FrameTopColor, FrameLeftWidth and so on) rather than in the FramePosition
        ' argument.
        DicCanFocus = New Infrastructure.DictBoolean(Me, enmProperty.CanFocus, FramePosition.NotFrame)
        DicEditable = New Infrastructure.DictBoolean(Me, enmProperty.Editable, FramePosition.NotFrame)
        DicComboItem = New Infrastructure.DictStringArray(Me, enmProperty.ComboItem, FramePosition.NotFrame)
        DicFont = New Infrastructure.DictFont(Me, enmProperty.Font, FramePosition.NotFrame)
        DicBackColor = New Infrastructure.DictColor(Me, enmProperty.BackColor, FramePosition.NotFrame)
        DicVisible = New Infrastructure.DictBoolean(Me, enmProperty.Visible, FramePosition.NotFrame)
        DicHeight = New Infrastructure.DictInt32(Me, enmProperty.Height, FramePosition.NotFrame)
        DicWidth = New Infrastructure.DictInt32(Me, enmProperty.Width, FramePosition.NotFrame)
        DicAppearance = New Infrastructure.DictInt32(Me, enmProperty.Appearance, FramePosition.NotFrame)
        DicBackColorGradient = New Infrastructure.DictInt32(Me, enmProperty.BackColorGradient, FramePosition.NotFrame)
        DicForeColor = New Infrastructure.DictColor(Me, enmProperty.ForeColor, FramePosition.NotFrame)
        DicStringFormat = New Infrastructure.DictStringFormat(Me, enmProperty.StringFormat, FramePosition.NotFrame)
        DicFormat = New Infrastructure.DictString(Me, enmProperty.Format, FramePosition.NotFrame)
        DicResizing = New Infrastructure.DictInt32(Me, enmProperty.Resizing, FramePosition.NotFrame)
        DicWallPaper = New Infrastructure.DictImage(Me, enmProperty.WallPaper, FramePosition.NotFrame)
        DicWallPaperMethod = New Infrastructure.DictInt32(Me, enmProperty.WallPaperMethod, FramePosition.NotFrame)

        DicCellType = New Infrastructure.DictInt32(Me, enmProperty.CellType, FramePosition.NotFrame)
        DicIconSize = New Infrastructure.DictInt32(Me, enmProperty.IconSize, FramePosition.NotFrame)
        DicImeMode = New Infrastructure.DictInt32(Me, enmProperty.ImeMode, FramePosition.NotFrame)
        DicMultiLine = New Infrastructure.DictBoolean(Me, enmProperty.MultiLine, FramePosition.NotFrame)

        DicFrameTopColor = New Infrastructure.DictColor(Me, enmProperty.FrameTopColor, FramePosition.NotFrame)
        DicFrameLeftColor = New Infrastructure.DictColor(Me, enmProperty.FrameLeftColor, FramePosition.NotFrame)
        DicFrameBottomColor = New Infrastructure.DictColor(Me, enmProperty.FrameBottomColor, FramePosition.NotFrame)
        DicFrameRightColor = New Infrastructure.DictColor(Me, enmProperty.FrameRightColor, FramePosition.NotFrame)

        DicFrameTopWidth = New Infrastructure.DictInt32(Me, enmProperty.FrameTopWidth, FramePosition.NotFrame)
        DicFrameLeftWidth = New Infrastructure.DictInt32(Me, enmProperty.FrameLeftWidth, FramePosition.NotFrame)
        DicFrameBottomWidth = New Infrastructure.DictInt32(Me, enmProperty.FrameBottomWidth, FramePosition.NotFrame)
        DicFrameRightWidth = New Infrastructure.DictInt32(Me, enmProperty.FrameRightWidth, FramePosition.NotFrame)

        DicFrameTopCompoundArray = New Infrastructure.DictSingleArray(Me, enmProperty.FrameTopCompoundArray, FramePosition.NotFrame)
        DicFrameLeftCompoundArray = New Infrastructure.DictSingleArray(Me, enmProperty.FrameLeftCompoundArray, FramePosition.NotFrame)
        DicFrameBottomCompoundArray = New Infrastructure.DictSingleArray(Me, enmProperty.FrameBottomCompoundArray, FramePosition.NotFrame)
        DicFrameRightCompoundArray = New Infrastructure.DictSingleArray(Me, enmProperty.FrameRightCompoundArray, FramePosition.NotFrame)

        ValuesA = New Infrastructure.Values(Me)
        DefaultCellStyleA = New Infrastructure.DefaultCell(Me)
        DrawingA = New Infrastructure.Drawing(Me)
        PrintingA = New Infrastructure.Printing(Me)
        MouseA = New Infrastructure.Mouse(Me)
        UserA = New Infrastructure.User(Me)
        CommentPopUpA = New Infrastructure.CommentPopUp(Me)
        FocusingA = New Infrastructure.Focusing(Me)
        FunctionsA = New Infrastructure.Functions(Me)

        ' The check box editor is created in code and added to Controls here, so it exists as a
        ' child before InitializeKfg sets its Enabled, Visible and FlatStyle.
        CheckBoxEditer = New Infrastructure.MyCheckBox("CheckBoxEditer")
        Controls.Add(CheckBoxEditer)

        SortingA = New Infrastructure.Sorting(Me)
        CellToolTipA = New Infrastructure.CellToolTip(Me)
        KsgOperationA = New Infrastructure.KfgOperation(Me)
        ClipboardA = New Infrastructure.KsClipboard(Me)
    End Sub

    Private Sub InitializeKfg()
        Dim CF As Infrastructure.CellFrameStyle = Nothing
        Dim Ind As Integer

        ' Both scroll bars start hidden with Minimum and Maximum at 0, so they carry no scroll
        ' range until other code sets one; TabStop False keeps Tab from moving focus onto them.
        HScrollBar1.Height = 16
        HScrollBar1.Visible = False
        HScrollBar1.TabStop = False
        HScrollBar1.Minimum = 0
        HScrollBar1.Maximum = 0


        VScrollBar1.Width = 16
        VScrollBar1.Visible = False
        VScrollBar1.TabStop = False
        VScrollBar1.Minimum = 0
        VScrollBar1.Maximum = 0

        ' Both tip labels size themselves to their text and start hidden.
        LabelTip.AutoSize = True
        LabelTip.Hide()
        LabelTip.BackColor = Color.FromArgb(247, 248, 250)


        LabelToolTip.AutoSize = True
        LabelToolTip.Visible = False
        LabelToolTip.BackColor = Color.FromArgb(247, 248, 250)


        ' All editors start disabled and hidden; the text editor is multiline and borderless.
        TextBoxEditer.Enabled = False
        TextBoxEditer.Visible = False
        TextBoxEditer.Multiline = True
        TextBoxEditer.BorderStyle = BorderStyle.None


        CheckBoxEditer.Enabled = False
        CheckBoxEditer.Visible = False
        CheckBoxEditer.FlatStyle = FlatStyle.Standard


        ComboBoxEditer.Enabled = False
        ComboBoxEditer.Visible = False
        ComboBoxEditer.FlatStyle = FlatStyle.Standard


        LabelComboBack.Visible = False
        LabelComboBack.Text = ""
        LabelComboBack.BorderStyle = BorderStyle.None
        LabelComboBack.AutoSize = False
        LabelComboBack.Enabled = False

        TimerDrag.Enabled = False
        TimerBlinking.Enabled = False

        DrawWithScrollingA = True

        ' ProductName comes from the assembly attributes, and the suffix is appended with no
        ' space, so a product named "Grid" gives "GridDocument".
        PrintDocument.DocumentName = ProductName & "Document"


        ' Defaults used by any cell that has no entry of its own: 60 wide by 24 high, white back,
        ' sunken frame. ForeColor and Font are copied from the control's values at construction
        ' time.
        With Me.DefaultCellStyleA

            .Editable = True
            .CanFocus = True
            .Height = 24
            .Width = 60
            .BackColor = Color.White
            .ForeColor = ForeColor
            .Appearance = CellFrameAppearance.Sunken
            .BackColorGradient = BackColorGradient.None
            .Visible = True
            .Resizing = ResizingMethods.Both

            .TextStyle.Font = Font
            ' Each control starts with a fresh StringFormat in its default cell style.
            .TextStyle.StringFormat = New StringFormat()
            .TextStyle.Alignment = StringAlignmentHV.NearCenter

            .WallPaperPosition = WallPaperPositions.CenterAdjust


            .CellType = CellTypes.TextBox
            .IconSize = IconSizes.ResizeOriginSize

            .ComboItem = Nothing
            .ImeMode = ImeMode.NoControl
            .MultiLine = False

            ' The loop picks each of the four side styles in turn and gives it the same settings:
            ' width 1, LightBlue, no compound array. Each Ind from 0 to 3 has its own Case, so CF
            ' is never Nothing when used below.
            For Ind = 0 To 3
                Select Case Ind
                    Case 0 : CF = .TopFrameStyle
                    Case 1 : CF = .LeftFrameStyle
                    Case 2 : CF = .RightFrameStyle
                    Case 3 : CF = .BottomFrameStyle
                End Select

                CF.Width = 1
                CF.Color = Color.LightBlue
                CF.CompoundArray = Nothing
            Next Ind

        End With

        ' The grid starts with no fixed rows or columns and both scroll bars enabled; the
        ' grid-wide frame is a solid 1-wide LightBlue line with no dash pattern or compound array.
        With Me.DicGrid

            .Appearance = GridFrameAppearance.Sunken
            .WallPaperMethodA = WallPaperPositions.CenterAdjust
            .FixedCols = 0
            .FixedRows = 0
            .HScrollBarEnabled = True
            .VScrollBarEnabled = True

            .AllFrameStyle.Width = 1
            .AllFrameStyle.Color = Color.LightBlue
            .AllFrameStyle.CompoundArray = Nothing

            .AllFrameStyle.DashOffset = 0
            .AllFrameStyle.DashPattern = Nothing
            .AllFrameStyle.DashStyle = Drawing2D.DashStyle.Solid

        End With

        ' Column and row resizing by mouse is allowed in both directions, and tips are shown while
        ' dragging a scroll bar or a size adjuster.
        With MouseA
            .SizeAdjuster.MaximumWidthRatio = 90

            .SizeAdjuster.DrawWithResizing = True
            .SizeAdjusterA.Space = 1
            .DragA.TimerIntervalA = 200

            .Resizing = ResizingMethods.Both

            .CanShowCellToolTip = True

            .ScrollBarTipVisible = True
            .SizeAdjusterTipVisible = True

        End With

        ' Scroll steps are 20 for a large change and 1 for a small one. Each gradient array is
        ' filled at indexes 0 to 2, three entries each.
        With Me.DrawingA
            .VScrollBarLargeChange = 20
            .VScrollBarSmallChange = 1
            .HScrollBarLargeChange = 20
            .HScrollBarSmallChange = 1

            .PriorityLine = HV.Horizontal
            .ShadowColorRatio = -0.3F
            .BrightColorRatio = 0.5F

            .BrightBackColorGradient(0) = -0.3F
            .BrightBackColorGradient(1) = -0.1F
            .BrightBackColorGradient(2) = 0.3F

            .ShadowBackColorGradient(0) = -0.1F
            .ShadowBackColorGradient(1) = -0.2F
            .ShadowBackColorGradient(2) = -0.4F
            .BarColor = Color.Lime
            .Panning = True
        End With

        ' The comment pop-up starts hidden as a multiline light-yellow text box with a close
        ' button and a 1-wide black arrow.
        With Me.CommentPopUpA
            .FloatingTextBox.BorderColor = Color.AliceBlue
            .FloatingTextBox.Visible = False
            .FloatingTextBox.BorderAreaColor = Color.AliceBlue
            .FloatingTextBox.TextBox.Multiline = True
            .FloatingTextBox.TextBox.BackColor = Color.LightYellow
            .ArrowColor = Color.Black
            .ArrowWidth = 1
            .CloseButtonVisible = True
        End With

        ' Focus defaults: a Lavender rectangle with a Black outline of width 2, and a Red outline
        ' for cut or copy. Focus moves to the right, cells become editable by double click or
        ' direct typing, and the headers of the selected row and column are shown in Orange.
        With Me.FocusingA
            .BlinkingInterval = 800
            .RectBackColorA = Color.Lavender
            .RectFlameColorA = Color.Black
            .CutCopyFlameColorA = Color.Red
            .RectLineWidthA = 2
            .Fill = False
            .FocusingMethod = FocusingMethods.ByRange
            .SelectionMethod = SelectionMethods.NotUse
            .ReflectionBackColor = True
            .ReflectionForeColor = True
            .ReflectionFont = True
            .EnterEditableMethod = EnterEditableMethods.EnterEditableByDoubleClickAndDirect
            .MovingDirectionOfFocus = MovingDirectionFocus.Right
            .SelectedColHeader = True
            .SelectedRowHeader = True
            .SelectedColHeaderColor = Color.Orange
            .SelectedRowHeaderColor = Color.Orange
            .UpdateOnLeaveA = True
        End With

        ' Sorting by mouse starts off, with string comparison and the last order kept for when it
        ' is turned on.
        With Me.SortingA
            .SortByMouse = SortByMouseMethods.none
            .SortTypeByMouse = SortType.ByString
            .UseLastOrder = True
        End With

    End Sub

    Public Sub New()
        ' SeqPriorityOrderA is set before InitializeComponent.
        SeqPriorityOrderA = 0

        InitializeComponent()

        ' The OS major version is read once here and kept in OSMajorVersion.
        OSMajorVersion = Environment.OSVersion.Version.Major
        DoubleBuffered = False
        ' Order matters: designer controls first, then the helper objects, then the defaults that
        ' configure them.
        SetNewClass()
        InitializeKfg()
        ' TextBoxKeyPreview stays a live child control but sits 400 pixels above the top edge,
        ' outside the visible area.
        TextBoxKeyPreview.Left = 0
        TextBoxKeyPreview.Top = -400
    End Sub


    ''' <summary>
    ''' Keyboard and double-click input on the control goes straight to FocusingA, which owns focus
    ''' movement and entering edit mode.
    ''' </summary>
    Private Sub RaltaLia_DoubleClick(sender As Object, e As EventArgs) Handles MyBase.DoubleClick
        FocusingA.DoubleClick()
    End Sub

    Private Sub RaltaLia_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        FocusingA.KeyDown(sender, e)
    End Sub

    Private Sub RaltaLia_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        FocusingA.KeyPress(sender, e)
    End Sub

    Private Sub RaltaLia_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        FocusingA.KeyUp(sender, e)
    End Sub

    ''' <summary>
    ''' In the designer only a placeholder is drawn. At run time the grid is redrawn first and the
    ''' comment pop-up's line is drawn after it.
    ''' </summary>
    Private Sub RaltaLia_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If DesignMode Then
            DrawingA.DrawForDesignMode()
        Else
            DrawingA.ReDraw()
            CommentPopUpA.DrawLine()
        End If
    End Sub

    Private Sub RaltaLia_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
    End Sub

    ''' <summary>
    ''' Each tick hands the blink step to FocusingA; the timer starts disabled in InitializeKfg.
    ''' </summary>
    Private Sub TimerBlinking_Tick(sender As Object, e As EventArgs) Handles TimerBlinking.Tick
        FocusingA.TimerBlinking()
    End Sub

    ''' <summary>
    ''' These Shadows declarations hide the inherited events of the same name. Code that holds a
    ''' RaltaLia reference subscribes to these cell-aware versions, while code holding a Control
    ''' reference still gets the base events.
    ''' </summary>
    Public Shadows Event MouseDown As CellMouseEventHandler
    Public Shadows Event MouseClick As CellMouseEventHandler
    Public Shadows Event MouseDoubleClick As CellMouseEventHandler
    Public Shadows Event MouseMove As CellMouseEventHandler
    Public Shadows Event MouseUp As CellMouseEventHandler
    Public Shadows Event MouseWheel As CellMouseEventHandler

    Public Shadows Event Click As CellsEventHandler
    Public Shadows Event DoubleClick As CellsEventHandler


    Public Shadows Event CursorChanged As EventHandler 'CursorChanged から現在繰り返されるイベント

    ''' <summary>
    ''' One handler covers the control, both scroll bars and the text editor, so subscribers can
    ''' only tell which one changed from sender.
    ''' </summary>
    Private Sub OnCursorChanged(sender As Object, e As EventArgs) Handles MyBase.CursorChanged, VScrollBar1.CursorChanged, HScrollBar1.CursorChanged, TextBoxEditer.CursorChanged
        RaiseEvent CursorChanged(sender, e)
    End Sub

    Private Sub OnMouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        Dim argsA As CellMouseEventArgs

        ' The arguments are built before MouseA.Ckg_MouseDown runs, so Row and Col are whatever
        ' MouseA held beforehand, typically set by the last MouseMove.
        argsA = New CellMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, MouseA.Row, MouseA.Col)
        ' DrawingA sees the press even before the handle exists; if Created is False the method
        ' stops there, so no mouse or sort handling runs and MouseDown is not raised.
        DrawingA.Ckg_MouseDown(sender, e)
        If Not Created Then Exit Sub
        ' MouseA processes the press before SortingA, and subscribers are notified last, after
        ' both have run.
        MouseA.Ckg_MouseDown(sender, e)
        SortingA.MouseDown(sender, e)
        RaiseEvent MouseDown(sender, argsA)
    End Sub

    Private Sub OnMouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick
        Dim argsA As CellMouseEventArgs

        ' No internal handling happens here. Row and Col are read from MouseA after MouseDown has
        ' already updated it for this press.
        argsA = New CellMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, MouseA.Row, MouseA.Col)
        RaiseEvent MouseClick(sender, argsA)
    End Sub

    Private Sub OnMouseDoubleClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDoubleClick
        Dim argsA As CellMouseEventArgs

        argsA = New CellMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, MouseA.Row, MouseA.Col)
        RaiseEvent MouseDoubleClick(sender, argsA)
    End Sub

    Private Sub OnMouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        Dim argsA As CellMouseEventArgs

        ' As with MouseDown, Row and Col are captured before MouseA.Ckg_MouseMove, so they
        ' describe the cell known from the previous move.
        argsA = New CellMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta, MouseA.Row, MouseA.Col)
        MouseA.Ckg_MouseMove(sender, e)
        ' The error trap is switched on only after MouseA has run, so an exception inside
        ' Ckg_MouseMove still propagates, but one thrown by a MouseMove subscriber is swallowed.
        On Error Resume Next
        RaiseEvent MouseMove(sender, argsA)
    End Sub

End Class
