' Exposes the grid control's public surface. Most members return a helper object kept in a field,
' or forward to DicGrid, so size and scroll state live in DicGrid rather than in the control. The
' Row, Col and Cell properties check indices against DicGrid's current Rows and Cols, swap
' reversed bounds, and return a new range object bound to this control. Focus calls are passed to
' FocusingA, and Draw goes through the Drawing property. SeqPriorityOrder hands out increasing
' numbers from a counter field that persists between calls.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports System.Resources
Imports System.Threading
Imports FendeLin.Grid.Infrastructure
Partial Public Class RaltaLia
    Inherits System.Windows.Forms.UserControl


#Region "Public Properties"
    ''' <summary>
    ''' GetExecutingAssembly returns the assembly that contains this code, so this reports the
    ''' library's own version rather than the host application's.
    ''' </summary>
    Public ReadOnly Property RaltaLiaVersion() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        End Get
    End Property
#End Region
#Region "properties and methods"
    ''' <summary>
    ''' Returns the instance held in ClipboardA on every call. Inside this class, an unqualified
    ''' Clipboard resolves to this property, not to the Windows Forms Clipboard type.
    ''' </summary>
    Public ReadOnly Property Clipboard() As KsClipboard
        Get
            Return ClipboardA
        End Get
    End Property
    Public ReadOnly Property CellToolTip() As CellToolTip
        Get
            Return CellToolTipA
        End Get
    End Property
    Public ReadOnly Property CommentPopUp() As CommentPopUp
        Get
            Return CommentPopUpA
        End Get
    End Property
#Region "Mouse"
    Public ReadOnly Property Mouse() As Mouse
        Get
            Return MouseA
        End Get
    End Property
#End Region
#Region "Grid"
#Region "Dimensioning"
    ''' <summary>
    ''' The setter only forwards to DicGrid. The Row and Cell properties read DicGrid.Rows on every
    ''' access, so a new value immediately changes which row indices they accept.
    ''' </summary>
    Public Property Rows() As Integer
        Get
            Return DicGrid.Rows
        End Get
        Set(ByVal value As Integer)
            DicGrid.Rows = value
        End Set
    End Property
    Public Property Cols() As Integer
        Get
            Return DicGrid.Cols
        End Get
        Set(ByVal value As Integer)
            DicGrid.Cols = value
        End Set
    End Property
    Public Property FixedCols() As Integer
        Get
            Return DicGrid.FixedCols
        End Get
        Set(ByVal value As Integer)
            DicGrid.FixedCols = value
        End Set
    End Property

    Public Property FixedRows() As Integer
        Get
            Return DicGrid.FixedRows
        End Get
        Set(ByVal value As Integer)
            DicGrid.FixedRows = value
        End Set
    End Property
    ''' <summary>
    ''' TopRow and LeftCol are stored in DicGrid, so reading and writing them here is the same as
    ''' going through the Grid property.
    ''' </summary>
    Public Property TopRow() As Integer
        Get
            Return DicGrid.TopRow
        End Get
        Set(ByVal value As Integer)
            DicGrid.TopRow = value
        End Set
    End Property
    Public Property LeftCol() As Integer
        Get
            Return DicGrid.LeftCol
        End Get
        Set(ByVal value As Integer)
            DicGrid.LeftCol = value
        End Set
    End Property
    ''' <summary>
    ''' Computed by the Drawing helper, which is reached through the Drawing property rather than
    ''' the DrawingA field.
    ''' </summary>
    Public ReadOnly Property SeenRowLines() As Integer
        Get
            Return Drawing.SeenRowLines
        End Get
    End Property
    Public ReadOnly Property SeenColLines() As Integer
        Get
            Return Drawing.SeenColLines
        End Get
    End Property
#End Region
#Region "  handling Grid interactivly"
#Region "  Drawing & Printing"
    Public ReadOnly Property Drawing() As Drawing
        Get
            Return DrawingA
        End Get
    End Property

    Public ReadOnly Property Printing() As Printing
        Get
            Return PrintingA
        End Get
    End Property
#End Region
#Region "  Grid"
    Public ReadOnly Property Grid() As DictGrid
        Get
            Return DicGrid
        End Get
    End Property
#End Region

    Public ReadOnly Property DefaultCell() As DefaultCell
        Get
            Return DefaultCellStyleA
        End Get
    End Property
#Region "  Row"
    ''' <summary>
    ''' This is the Default property, so grid(3) means Row(3). Valid indices run from 0 to Rows - 1;
    ''' with Rows = 10, an index of 10 throws. The returned range covers one row, with Row1 = Row2.
    ''' </summary>
    Default Public ReadOnly Property Row(ByVal row1 As Int32) As Row
        Get
            If row1 < 0 OrElse row1 >= (DicGrid.Rows) Then
                Throw New InvalidAccessException(ResMan.GetString("Err036"))
            End If
            Return New Row(Me) With {.Row1 = row1, .Row2 = row1}

        End Get
    End Property
    ''' <summary>
    ''' Both bounds are checked before anything else, and a bad row1 is reported first with Err036.
    ''' A reversed pair is then swapped, so Row(7, 2) gives Row1 = 2 and Row2 = 7. Because this is
    ''' also Default, grid(2, 7) works.
    ''' </summary>
    Default Public ReadOnly Property Row(ByVal row1 As Int32, ByVal row2 As Int32) As Row
        Get
            If row1 < 0 OrElse row1 >= (DicGrid.Rows) Then
                Throw New InvalidAccessException(ResMan.GetString("Err036"))

            ElseIf row2 < 0 OrElse row2 >= (DicGrid.Rows) Then
                Throw New InvalidAccessException(ResMan.GetString("Err037"))

            ElseIf row1 > row2 Then
                Dim r As Integer = row1
                row1 = row2
                row2 = r
            End If
            Return New Row(Me) With {.Row1 = row1, .Row2 = row2}

        End Get
    End Property


#End Region
#Region "  Col"
    ''' <summary>
    ''' Unlike Row, Col is not Default, so column ranges always need an explicit Col(...). Valid
    ''' indices run from 0 to Cols - 1.
    ''' </summary>
    Public ReadOnly Property Col(ByVal col1 As Int32) As Col
        Get
            If col1 < 0 OrElse col1 >= (DicGrid.Cols) Then
                Throw New InvalidAccessException(ResMan.GetString("Err038"))
            End If
            Return New Col(Me) With {.Col1 = col1, .Col2 = col1}

        End Get
    End Property

    ''' <summary>
    ''' Performs the same checks and swap as the two-row overload, so Col(5, 1) yields Col1 = 1 and
    ''' Col2 = 5.
    ''' </summary>
    Public ReadOnly Property Col(ByVal col1 As Int32, ByVal col2 As Int32) As Col
        Get
            If col1 < 0 OrElse col1 >= (DicGrid.Cols) Then
                Throw New InvalidAccessException(ResMan.GetString("Err038"))

            ElseIf col2 < 0 OrElse col2 >= (DicGrid.Cols) Then
                Throw New InvalidAccessException(ResMan.GetString("Err039"))

            ElseIf col1 > col2 Then
                Dim r As Integer = col1
                col1 = col2
                col2 = r
            End If
            Return New Col(Me) With {.Col1 = col1, .Col2 = col2}

        End Get
    End Property
#End Region
#Region "  Cell"
    ''' <summary>
    ''' Builds a rectangle collapsed to a single cell by setting both row bounds to row1 and both
    ''' column bounds to col1.
    ''' </summary>
    Public ReadOnly Property Cell(ByVal row1 As Int32, ByVal col1 As Int32) As Cell
        Get
            If row1 < 0 OrElse row1 >= (DicGrid.Rows) Then
                Throw New InvalidAccessException(ResMan.GetString("Err036"))
            End If
            If col1 < 0 OrElse col1 >= (DicGrid.Cols) Then
                Throw New InvalidAccessException(ResMan.GetString("Err038"))
            End If
            Return New Cell(Me) With {.Row1 = row1, .Row2 = row1, .Col1 = col1, .Col2 = col1}

        End Get
    End Property

    ''' <summary>
    ''' The arguments are two corners in the order row1, col1, row2, col2. Each index gets its own
    ''' error message. Rows and columns are then normalised independently, so Cell(4, 1, 2, 3) gives
    ''' rows 2 to 4 and columns 1 to 3.
    ''' </summary>
    Public ReadOnly Property Cell(ByVal row1 As Int32, ByVal col1 As Int32, ByVal row2 As Int32, ByVal col2 As Int32) As Cell
        Get
            If row1 < 0 OrElse row1 >= (DicGrid.Rows) Then
                Throw New InvalidAccessException(ResMan.GetString("Err036"))
            End If
            If col1 < 0 OrElse col1 >= (DicGrid.Cols) Then
                Throw New InvalidAccessException(ResMan.GetString("Err038"))
            End If
            If row2 < 0 OrElse row2 >= (DicGrid.Rows) Then
                Throw New InvalidAccessException(ResMan.GetString("Err037"))
            End If
            If col2 < 0 OrElse col2 >= (DicGrid.Cols) Then
                Throw New InvalidAccessException(ResMan.GetString("Err039"))
            End If
            If row1 > row2 Then
                Dim rr As Integer = row1
                row1 = row2
                row2 = rr
            End If
            If col1 > col2 Then
                Dim cc As Integer = col1
                col1 = col2
                col2 = cc
            End If
            Return New Cell(Me) With {.Row1 = row1, .Row2 = row2, .Col1 = col1, .Col2 = col2}
        End Get
    End Property
#End Region
    Public ReadOnly Property Values() As Values
        Get
            Return ValuesA
        End Get
    End Property

    Public ReadOnly Property User() As User
        Get
            Return UserA
        End Get
    End Property
    Public ReadOnly Property Focusing() As Focusing
        Get
            Return FocusingA
        End Get
    End Property

    Public ReadOnly Property Functions() As Functions
        Get
            Return FunctionsA
        End Get
    End Property
    Public ReadOnly Property Sorting() As Sorting
        Get
            Return SortingA
        End Get
    End Property
#End Region
#End Region
#End Region

    ''' <summary>
    ''' This property only stores the flag; its effect depends on the code that reads
    ''' DrawWithScrollingA.
    ''' </summary>
    Public Property DrawWithScrolling() As Boolean
        Get
            Return DrawWithScrollingA
        End Get
        Set(ByVal value As Boolean)
            DrawWithScrollingA = value
        End Set
    End Property
    Public Sub Draw()
        Drawing.Draw()
    End Sub
    Public Sub SetFocus(ByVal row As Int32, ByVal col As Int32, ByVal showInRect As Boolean)
        FocusingA.SetFocus(row, col, showInRect)
    End Sub
    ''' <summary>
    ''' Here showInRect is optional and defaults to False, whereas the two-coordinate overload above
    ''' requires it.
    ''' </summary>
    Public Sub SetFocus(ByVal row1 As Int32, ByVal col1 As Int32, ByVal row2 As Int32, ByVal col2 As Int32, Optional ByVal showInRect As Boolean = False)
        FocusingA.SetFocus(row1, col1, row2, col2, showInRect)
    End Sub
    ''' <summary>
    ''' Passes -1 for all four coordinates with showInRect False; FocusingA receives this as the
    ''' no-focus request.
    ''' </summary>
    Public Sub SetNoFocus()
        FocusingA.SetFocus(-1, -1, -1, -1, False)
    End Sub
    ''' <summary>
    ''' Increments the counter before returning it, so a counter at 0 yields 1 on the first call and
    ''' 2 on the next. Each call therefore gets a larger number than the call before.
    ''' </summary>
    Friend Function SeqPriorityOrder() As Int32
        SeqPriorityOrderA += 1
        Return SeqPriorityOrderA
    End Function
End Class
