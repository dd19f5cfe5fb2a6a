Imports FendeLin.Grid.Infrastructure

Imports System.Windows.Forms.VisualStyles

''' <summary>
''' Event data for a change of current cell or selection. The grid fills the Friend fields before
''' raising the event.
''' </summary>
Public Class CellChangeEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Used only by the Cancel setter to fetch the Err030 text through ResMan. If the constructor
    ''' is given Nothing, that setter raises NullReferenceException instead of the intended
    ''' InvalidOperationException.
    ''' </summary>
    Private CKG As RaltaLia

    ''' <summary>
    ''' Every value here follows one pattern: a Friend backing field that the grid writes from
    ''' inside the assembly, and a public property that reads it. Handlers outside the assembly can
    ''' therefore see NewRow but cannot change it.
    ''' </summary>
    Friend NewRowA As Integer
    ReadOnly Property NewRow() As Integer
        Get
            ' Assigning to the property name sets the value the Get returns, the same VB idiom
            ' every getter in this file uses.
            NewRow = NewRowA
        End Get
    End Property
    ''' <summary>
    ''' NewRow1, NewRow2, NewCol1 and NewCol2 can be set by handlers, unlike NewRow, NewCol and all
    ''' the Last values.
    ''' </summary>
    Friend NewRow1A As Integer
    ''' <summary>
    ''' A handler's write goes straight into NewRow1A, so the grid sees it only if it reads the
    ''' field back after raising the event.
    ''' </summary>
    Property NewRow1() As Integer
        Get
            NewRow1 = NewRow1A
        End Get
        Set
            NewRow1A = Value
        End Set
    End Property
    ''' <summary>
    ''' NewRow2 has no check against NewRow1. A handler may set NewRow1 = 8 and NewRow2 = 3, and the
    ''' pair is stored as given.
    ''' </summary>
    Friend NewRow2A As Integer
    Property NewRow2() As Integer
        Get
            NewRow2 = NewRow2A
        End Get
        Set
            NewRow2A = Value
        End Set
    End Property

    ''' <summary>
    ''' NewCol mirrors NewRow: handlers can read it, and only assembly code can write it through
    ''' NewColA.
    ''' </summary>
    Friend NewColA As Integer
    ReadOnly Property NewCol() As Integer
        Get
            NewCol = NewColA
        End Get
    End Property
    Friend NewCol1A As Integer
    Property NewCol1() As Integer
        Get
            NewCol1 = NewCol1A
        End Get
        Set
            NewCol1A = Value
        End Set
    End Property
    Friend NewCol2A As Integer
    Property NewCol2() As Integer
        Get
            NewCol2 = NewCol2A
        End Get
        Set
            NewCol2A = Value
        End Set
    End Property

    ''' <summary>
    ''' The Last values hold the position before the change. With no setters, they stay as the grid
    ''' wrote them for every handler of the same event.
    ''' </summary>
    Friend LastRowA As Integer
    ReadOnly Property LastRow() As Integer
        Get
            LastRow = LastRowA
        End Get
    End Property
    Friend LastRow1A As Integer
    ReadOnly Property LastRow1() As Integer
        Get
            LastRow1 = LastRow1A
        End Get
    End Property
    Friend LastRow2A As Integer
    ReadOnly Property LastRow2() As Integer
        Get
            LastRow2 = LastRow2A
        End Get
    End Property

    Friend LastColA As Integer
    ReadOnly Property LastCol() As Integer
        Get
            LastCol = LastColA
        End Get
    End Property
    Friend LastCol1A As Integer
    ReadOnly Property LastCol1() As Integer
        Get
            LastCol1 = LastCol1A
        End Get
    End Property
    Friend LastCol2A As Integer
    ReadOnly Property LastCol2() As Integer
        Get
            LastCol2 = LastCol2A
        End Get
    End Property

    ''' <summary>
    ''' ShowInRect also has a public setter, so handlers can change it along with the 1 and 2
    ''' values.
    ''' </summary>
    Friend ShowInRectA As Boolean
    Property ShowInRect() As Boolean
        Get
            ShowInRect = ShowInRectA
        End Get
        Set
            ShowInRectA = Value
        End Set
    End Property
    ''' <summary>
    ''' IsVisible has no setter, so only assembly code can change it, through IsVisibleA.
    ''' </summary>
    Friend IsVisibleA As Boolean
    ReadOnly Property IsVisible() As Boolean
        Get
            IsVisible = IsVisibleA
        End Get
    End Property
    ''' <summary>
    ''' CancelA is Friend, so the grid can write it directly without passing the CanCancel guard in
    ''' the Cancel setter.
    ''' </summary>
    Friend CancelA As Boolean
    ''' <summary>
    ''' CanCancelA decides whether handlers may assign Cancel at all. Its default of False makes
    ''' every handler write to Cancel throw until the grid sets it to True.
    ''' </summary>
    Friend CanCancelA As Boolean
    ReadOnly Property CanCancel() As Boolean
        Get
            CanCancel = CanCancelA
        End Get
    End Property

    ''' <summary>
    ''' Setting Cancel when CanCancel is False throws InvalidOperationException with the Err030
    ''' message.
    ''' </summary>
    Property Cancel() As Boolean
        Get
            Cancel = CancelA
        End Get
        Set
            ' The guard ignores Value, so with CanCancel False even Cancel = False throws. CancelA
            ' stays unchanged because the throw comes before the assignment.
            If Not CanCancelA Then Throw New InvalidOperationException(CKG.ResMan.GetString(RaltaLiaErrNum.Err030.ToString))
            CancelA = Value
        End Set
    End Property

    ''' <summary>
    ''' The grid is kept only to look up the localized error message for Cancel.
    ''' </summary>
    Sub New(ByVal RaltaLiaA As RaltaLia)
        ' The parameterless EventArgs constructor carries no data; all state comes from fields set
        ' afterwards.
        MyBase.New()

        CKG = RaltaLiaA
    End Sub
End Class

''' <summary>
''' Holds read-only cell move data with no RaltaLia reference and no constructor arguments. All four
''' values come from Friend fields set inside the assembly and read 0 until then.
''' </summary>
Public Class CellEventArgs
    Inherits EventArgs

    Friend NewRowA As Integer
    ReadOnly Property NewRow() As Integer
        Get
            NewRow = NewRowA
        End Get
    End Property
    Friend NewColA As Integer
    ReadOnly Property NewCol() As Integer
        Get
            NewCol = NewColA
        End Get
    End Property
    Friend LastRowA As Integer
    ReadOnly Property LastRow() As Integer
        Get
            LastRow = LastRowA
        End Get
    End Property
    Friend LastColA As Integer
    ReadOnly Property LastCol() As Integer
        Get
            LastCol = LastColA
        End Get
    End Property
End Class

''' <summary>
''' Event data for a row or column resize. Split tells the direction.
''' </summary>
Public Class ResizeEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' As in CellChangeEventArgs, this is used only to look up the Err031 message when Cancel is
    ''' set without permission.
    ''' </summary>
    Private CKG As RaltaLia

    Friend RowA As Integer
    ReadOnly Property Row() As Integer
        Get
            Row = RowA
        End Get
    End Property

    Friend ColA As Integer
    ReadOnly Property Col() As Integer
        Get
            Col = ColA
        End Get
    End Property

    ''' <summary>
    ''' SplitA is written only through this Friend field; handlers read it via Split.
    ''' </summary>
    Friend SplitA As HV
    ReadOnly Property Split() As HV
        Get
            Split = SplitA
        End Get
    End Property

    Friend CancelA As Boolean
    Friend CanCancelA As Boolean
    ReadOnly Property CanCancel() As Boolean
        Get
            CanCancel = CanCancelA
        End Get
    End Property

    Property Cancel() As Boolean
        Get
            Cancel = CancelA
        End Get
        Set
            ' Setting Cancel when CanCancel is False throws with the Err031 message.
            If Not CanCancelA Then Throw New InvalidOperationException(CKG.ResMan.GetString(RaltaLiaErrNum.Err031.ToString))
            ' This line is reached only when CanCancelA is True, and the new value then replaces
            ' CancelA with no further check.
            CancelA = Value
        End Set
    End Property

    Sub New(ByVal RaltaLiaA As RaltaLia)
        MyBase.New()
        ' The reference must be set before any handler assigns Cancel, because the Err031 lookup
        ' goes through it.
        CKG = RaltaLiaA
    End Sub
End Class

''' <summary>
''' Event data for leaving cell edit. Handlers can change NewValue and Update, while OldValue stays
''' read-only.
''' </summary>
Public Class ExitEditableEventArgs
    Inherits EventArgs
    Private CKG As RaltaLia

    Friend RowA As Integer
    ReadOnly Property Row() As Integer
        Get
            Row = RowA
        End Get
    End Property
    Friend ColA As Integer
    ReadOnly Property Col() As Integer
        Get
            Col = ColA
        End Get
    End Property

    Friend CellTypeA As CellTypes
    ReadOnly Property CellType() As CellTypes
        Get
            CellType = CellTypeA
        End Get
    End Property

    ''' <summary>
    ''' Update and NewValue are the only members here with public setters; Row, Col, CellType and
    ''' OldValue are fixed by the grid.
    ''' </summary>
    Friend UpdateA As Boolean
    Property Update() As Boolean
        Get
            Update = UpdateA
        End Get
        Set
            UpdateA = Value
        End Set
    End Property

    ''' <summary>
    ''' NewValue starts as whatever the grid puts in NewValueA. A handler may replace it with no
    ''' check on length or content, and Nothing is stored as given.
    ''' </summary>
    Friend NewValueA As String
    Property NewValue() As String
        Get
            NewValue = NewValueA
        End Get
        Set
            NewValueA = Value
        End Set
    End Property

    ''' <summary>
    ''' OldValue keeps the text from before the edit, so a handler can compare it with NewValue, for
    ''' example OldValue "12" against NewValue "15".
    ''' </summary>
    Friend OldValueA As String
    ReadOnly Property OldValue() As String
        Get
            OldValue = OldValueA
        End Get
    End Property

    Sub New(ByVal RaltaLiaA As RaltaLia)
        MyBase.New()
        CKG = RaltaLiaA
    End Sub
End Class

''' <summary>
''' Event data for entering cell edit. Cancel has no CanCancel guard here and can always be set.
''' </summary>
Public Class EnterEditableEventArgs
    Inherits EventArgs
    Private CKG As RaltaLia

    Friend RowA As Integer
    ReadOnly Property Row() As Integer
        Get
            Row = RowA
        End Get
    End Property
    Friend ColA As Integer
    ReadOnly Property Col() As Integer
        Get
            Col = ColA
        End Get
    End Property

    Friend CellTypeA As CellTypes
    ReadOnly Property CellType() As CellTypes
        Get
            CellType = CellTypeA
        End Get
    End Property


    ''' <summary>
    ''' Unlike CellChangeEventArgs, this class has no CanCancel field, so the setter stores any
    ''' value without throwing.
    ''' </summary>
    Friend CancelA As Boolean
    Property Cancel() As Boolean
        Get
            Cancel = CancelA
        End Get
        Set
            CancelA = Value
        End Set
    End Property

    Sub New(ByVal RaltaLiaA As RaltaLia)
        MyBase.New()
        CKG = RaltaLiaA
    End Sub
End Class

''' <summary>
''' Event data for leaving comment edit. Only NewValue can be changed by handlers.
''' </summary>
Public Class ExitCommentEditableEventArgs
    Inherits EventArgs
    Private CKG As RaltaLia

    Friend RowA As Integer
    ReadOnly Property Row() As Integer
        Get
            Row = RowA
        End Get
    End Property
    Friend ColA As Integer
    ReadOnly Property Col() As Integer
        Get
            Col = ColA
        End Get
    End Property

    ''' <summary>
    ''' NewValue is the only member here with a public setter; any string, including Nothing, is
    ''' stored as given.
    ''' </summary>
    Friend NewValueA As String
    Property NewValue() As String
        Get
            NewValue = NewValueA
        End Get
        Set
            NewValueA = Value
        End Set
    End Property

    Friend OldValueA As String
    ReadOnly Property OldValue() As String
        Get
            OldValue = OldValueA
        End Get
    End Property

    Sub New(ByVal RaltaLiaA As RaltaLia)
        MyBase.New()
        CKG = RaltaLiaA
    End Sub
End Class


''' <summary>
''' Event data for entering comment edit. Cancel can always be set.
''' </summary>
Public Class EnterCommentEditableEventArgs
    Inherits EventArgs
    Private CKG As RaltaLia

    Friend RowA As Integer
    ReadOnly Property Row() As Integer
        Get
            Row = RowA
        End Get
    End Property
    Friend ColA As Integer
    ReadOnly Property Col() As Integer
        Get
            Col = ColA
        End Get
    End Property

    ''' <summary>
    ''' As in EnterEditableEventArgs, there is no guard, so setting Cancel has no exception path and
    ''' never touches the RaltaLia reference.
    ''' </summary>
    Friend CancelA As Boolean
    Property Cancel() As Boolean
        Get
            Cancel = CancelA
        End Get
        Set
            CancelA = Value
        End Set
    End Property

    Sub New(ByVal RaltaLiaA As RaltaLia)
        MyBase.New()
        CKG = RaltaLiaA
    End Sub
End Class

''' <summary>
''' Event data for a sort with up to three keys, each with its own order and sort type. Every field
''' can be set by handlers.
''' </summary>
Public Class SortEventArgs
    Inherits EventArgs
    Private CKG As RaltaLia

    ''' <summary>
    ''' The key, order, sort type and HV backing fields in this class are Private, not Friend, so
    ''' the grid fills them through the public properties just as handlers do.
    ''' </summary>
    Private key1A As Integer
    ''' <summary>
    ''' The three keys have no range check and no link to one another, so key1 = 2 together with
    ''' key2 = 2 is stored as is.
    ''' </summary>
    Property key1() As Integer
        Get
            key1 = key1A
        End Get
        Set
            key1A = Value
        End Set
    End Property

    Private key2A As Integer
    Property key2() As Integer
        Get
            key2 = key2A
        End Get
        Set
            key2A = Value
        End Set
    End Property

    Private key3A As Integer
    Property key3() As Integer
        Get
            key3 = key3A
        End Get
        Set
            key3A = Value
        End Set
    End Property

    ''' <summary>
    ''' Each key has its own SortOrder and SortType, so key1 can be ascending while key2 is
    ''' descending.
    ''' </summary>
    Private key1orderA As SortOrder
    Property key1order() As SortOrder
        Get
            key1order = key1orderA
        End Get
        Set
            key1orderA = Value
        End Set
    End Property

    Private key2orderA As SortOrder
    Property key2order() As SortOrder
        Get
            key2order = key2orderA
        End Get
        Set
            key2orderA = Value
        End Set
    End Property

    Private key3orderA As SortOrder
    Property key3order() As SortOrder
        Get
            key3order = key3orderA
        End Get
        Set
            key3orderA = Value
        End Set
    End Property

    Private key1sorttypeA As SortType
    Property key1sorttype() As SortType
        Get
            key1sorttype = key1sorttypeA
        End Get
        Set
            key1sorttypeA = Value
        End Set
    End Property

    Private key2sorttypeA As SortType
    Property key2sorttype() As SortType
        Get
            key2sorttype = key2sorttypeA
        End Get
        Set
            key2sorttypeA = Value
        End Set
    End Property

    Private key3sorttypeA As SortType
    Property key3sorttype() As SortType
        Get
            key3sorttype = key3sorttypeA
        End Get
        Set
            key3sorttypeA = Value
        End Set
    End Property

    ''' <summary>
    ''' The property has the same name as its type HV, which VB allows.
    ''' </summary>
    Private HVA As HV
    Property HV() As HV
        Get
            HV = HVA
        End Get
        Set
            HVA = Value
        End Set
    End Property

    ''' <summary>
    ''' CancelA and CanCancelA are Friend, unlike the other backing fields here, so the grid sets
    ''' them directly.
    ''' </summary>
    Friend CancelA As Boolean
    Friend CanCancelA As Boolean
    ReadOnly Property CanCancel() As Boolean
        Get
            CanCancel = CanCancelA
        End Get
    End Property
    Property Cancel() As Boolean
        Get
            Cancel = CancelA
        End Get
        Set
            ' This shares the Err031 message with ResizeEventArgs and
            ' ContextMenuStripClickEventArgs.
            If Not CanCancelA Then Throw New InvalidOperationException(CKG.ResMan.GetString(RaltaLiaErrNum.Err031.ToString))
            CancelA = Value
        End Set
    End Property

    Sub New(ByVal RaltaLiaA As RaltaLia)
        MyBase.New()
        CKG = RaltaLiaA
    End Sub
End Class

''' <summary>
''' Event data for a context menu click over a cell range. The row and column properties read from
''' CellArea.
''' </summary>
Public Class ContextMenuStripClickEventArgs
    Inherits EventArgs
    Private CKG As RaltaLia

    ''' <summary>
    ''' Name and Text are Friend fields, so code outside this assembly cannot read them.
    ''' </summary>
    Friend CellArea As CellArea
    ''' <summary>
    ''' Name and Text share one declaration, so both are String.
    ''' </summary>
    Friend Name, Text As String

    Friend CancelA As Boolean
    Friend CanCancelA As Boolean
    ReadOnly Property CanCancel() As Boolean
        Get
            CanCancel = CanCancelA
        End Get
    End Property

    Property Cancel() As Boolean
        Get
            Cancel = CancelA
        End Get
        Set
            ' The same rule as in ResizeEventArgs applies: with CanCancel False, any assignment
            ' throws and CancelA is left as it was.
            If Not CanCancelA Then Throw New InvalidOperationException(CKG.ResMan.GetString(RaltaLiaErrNum.Err031.ToString))
            CancelA = Value
        End Set
    End Property

    ''' <summary>
    ''' Row1 through Col2 read CellArea on every access; this object stores no separate row or
    ''' column values.
    ''' </summary>
    Public ReadOnly Property Row1() As Integer
        Get
            Return CellArea.Row1
        End Get
    End Property

    Public ReadOnly Property Row2() As Integer
        Get
            Return CellArea.Row2
        End Get
    End Property

    Public ReadOnly Property Col1() As Integer
        Get
            Return CellArea.Col1
        End Get
    End Property

    Public ReadOnly Property Col2() As Integer
        Get
            Return CellArea.Col2
        End Get
    End Property

    Sub New(ByVal RaltaLiaA As RaltaLia)
        MyBase.New()

        CKG = RaltaLiaA
    End Sub
End Class

''' <summary>
''' Mouse event data with the grid row and column under the pointer added. X and Y stay in pixels.
''' </summary>
Public Class CellMouseEventArgs
    Inherits MouseEventArgs

    ''' <summary>
    ''' Row and Col are set only by the constructor and have no setter, so they stay fixed once the
    ''' event data is built.
    ''' </summary>
    Private RowA As Integer
    Public ReadOnly Property Row() As Integer
        Get
            Row = RowA
        End Get
    End Property

    Private ColA As Integer
    Public ReadOnly Property Col() As Integer
        Get
            Col = ColA
        End Get
    End Property

    ''' <summary>
    ''' The first five arguments pass unchanged to MouseEventArgs, and Row and Col are stored here.
    ''' For example, New(MouseButtons.Left, 1, 40, 25, 0, 3, 2) gives X = 40, Y = 25, Row = 3, Col =
    ''' 2.
    ''' </summary>
    Public Sub New(ByVal button As MouseButtons, ByVal clicks As Integer, ByVal x As Integer, ByVal y As Integer, ByVal delta As Integer, ByVal Row As Integer, ByVal Col As Integer)
        MyBase.New(button, clicks, x, y, delta)

        RowA = Row
        ColA = Col
    End Sub
End Class

''' <summary>
''' Immutable cell range, stored exactly as given, so Row1 may be greater than Row2.
''' </summary>
Public Class CellsEventArgs
    Inherits EventArgs

    Private Row1A As Integer
    Public ReadOnly Property Row1() As Integer
        Get
            Row1 = Row1A
        End Get
    End Property
    Private Col1A As Integer
    Public ReadOnly Property Col1() As Integer
        Get
            Col1 = Col1A
        End Get
    End Property
    Private Row2A As Integer
    Public ReadOnly Property Row2() As Integer
        Get
            Row2 = Row2A
        End Get
    End Property
    Private Col2A As Integer
    Public ReadOnly Property Col2() As Integer
        Get
            Col2 = Col2A
        End Get
    End Property

    ''' <summary>
    ''' The arguments alternate row and column as Row1, Col1, Row2, Col2, so New(5, 2, 3, 7) gives
    ''' Row1 = 5, Col1 = 2, Row2 = 3, Col2 = 7.
    ''' </summary>
    Public Sub New(ByVal Row1 As Integer, ByVal Col1 As Integer, ByVal Row2 As Integer, ByVal Col2 As Integer)
        MyBase.New()

        Row1A = Row1
        Col1A = Col1
        Row2A = Row2
        Col2A = Col2
    End Sub
End Class
