' Reads and writes the border colour, width and compound-array pattern of grid frame edges. Each
' edge belongs to a cell, a row, a column or the grid default, and each access is routed to four
' per-side stores held on the RaltaLia instance given to the constructor. A caller first sets
' PositionA, CellTypeA and the Row1/Col1/Row2/Col2 range, then uses a property. Getters read the
' single edge at Row1, Col1, while setters apply the value over the whole range. Edges shared by
' neighbours are stored once: the top of row r above zero lives in the bottom store of row r-1,
' and the left of column c above zero lives in the right store of column c-1. For individual
' cells, merge data from DicMerge widens writes across the merged span.
Namespace Infrastructure
''' <summary>
''' One instance describes one edge selection, and its Friend fields can be reassigned to retarget
''' it without creating a new object.
''' </summary>
Public Class CellFrameStyle

    ''' <summary>
    ''' Holds every frame store, the merge table and the resource manager. Nothing is cached here,
    ''' so each get or set goes straight to those dictionaries.
    ''' </summary>
    Private CKG As RaltaLia

    ''' <summary>
    ''' Side to read or write. Only the setters accept All; every getter throws with the Err046
    ''' resource message for it, because four sides cannot yield one value.
    ''' </summary>
    Friend PositionA As Position
    ''' <summary>
    ''' Selects the addressing scheme. DefaultCell writes only at Row1, Col1; Row loops Row1..Row2
    ''' at column Col1; Column loops Col1..Col2 at row Row1; Cell loops the full rectangle and
    ''' honours merges.
    ''' </summary>
    Friend CellTypeA As CellKind
    ''' <summary>
    ''' Inclusive range that starts at 0 until assigned. Getters use only Row1 and Col1. Setters
    ''' loop with For ... To, so if Row2 is below Row1, or Col2 below Col1, the loop body never runs
    ''' and nothing is written.
    ''' </summary>
    Friend Row1, Col1, Row2, Col2 As Integer

    ''' <summary>
    ''' Scratch counters for the range loops in the three setters. They are instance fields rather
    ''' than locals, so they keep the last loop value after a set and mean nothing between calls.
    ''' </summary>
    Private LoopR As Integer
    Private LoopC As Integer
    ''' <summary>
    ''' Merge record of the cell currently visited by a Cell-kind setter, fetched again from
    ''' DicMerge for each cell in the range.
    ''' </summary>
    Private MergeA As MergeInfo

    ''' <summary>
    ''' Counters for walking a merged span: LoopMR runs over rows LoopR..LoopR+MergeDown and LoopMC
    ''' over columns LoopC..LoopC+MergeRight.
    ''' </summary>
    Private LoopMR As Integer
    Private LoopMC As Integer

    ''' <summary>
    ''' Copies the three attributes through the properties. The source getter reads the single edge
    ''' at this instance's Row1, Col1 and side, and the destination setter spreads it over the
    ''' destination's own kind, range and side. A source whose PositionA is All throws at the first
    ''' getter, before anything is written. A failure on a later attribute leaves the earlier ones
    ''' already applied to the destination.
    ''' </summary>
    Public Sub CopyTo(destinationCellFrameStyle As CellFrameStyle)
        destinationCellFrameStyle.Color = Color
        destinationCellFrameStyle.Width = Width
        destinationCellFrameStyle.CompoundArray = CompoundArray
    End Sub

    ''' <summary>
    ''' Colour of the selected edge. Each access passes row, column and CellTypeA to a
    ''' DicFrame*Color store, so the four kinds keep separate entries for the same coordinates.
    ''' </summary>
    Public Property Color() As Color

        Get

            ' The getter reads exactly one store entry; the kind chooses first and the side second
            ' which store and coordinates are used.
            Select Case CellTypeA

                ' The default entry reads each side at Row1, Col1 with no neighbour shift: Top
                ' reads the top store directly even when Row1 is not 0.
                Case CellKind.DefaultCell

                    Select Case PositionA
                        Case Position.Top
                            Return CKG.DicFrameTopColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Left
                            Return CKG.DicFrameLeftColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Right
                            Return CKG.DicFrameRightColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            Return CKG.DicFrameBottomColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            ' Throws with the Err046 message from ResMan, because All names four
                            ' sides and there is no single colour to return.
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                    End Select

                ' For the Row kind, Left and Right share one entry, read from the left store to
                ' match the setter, which writes both. Top follows the shared-edge rule.
                Case CellKind.Row

                    Select Case PositionA
                        Case Position.Top
                            ' Row 0 has no row above it, so its top edge has its own entry; any
                            ' other row's top is the bottom of the row above. Example: Row1 = 4
                            ' reads DicFrameBottomColor at (3, Col1).
                            If Row1 = 0 Then
                                Return CKG.DicFrameTopColor.GetValue(Row1, Col1, CellTypeA)
                            Else
                                Return CKG.DicFrameBottomColor.GetValue(Row1 - 1, Col1, CellTypeA)
                            End If

                        Case Position.Left, Position.Right
                            Return CKG.DicFrameLeftColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            Return CKG.DicFrameBottomColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                    End Select

                ' The Column kind mirrors the Row kind: Top and Bottom collapse to the top store,
                ' and Left is the right edge of the previous column.
                Case CellKind.Column

                    Select Case PositionA
                        Case Position.Top, Position.Bottom
                            Return CKG.DicFrameTopColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Left
                            ' Column 0 owns its left edge. For Col1 = 2 the value comes from
                            ' DicFrameRightColor at (Row1, 1).
                            If (Col1 = 0) Then
                                Return CKG.DicFrameLeftColor.GetValue(Row1, Col1, CellTypeA)
                            Else
                                Return CKG.DicFrameRightColor.GetValue(Row1, Col1 - 1, CellTypeA)
                            End If

                        Case Position.Right
                            Return CKG.DicFrameRightColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                    End Select

                ' The Cell kind applies both shared-edge rules, while Right and Bottom read the
                ' cell's own entries. Merges are not consulted here, so a merged cell reports the
                ' edge stored at Row1, Col1 itself.
                Case CellKind.Cell

                    Select Case PositionA
                        Case Position.Top
                            ' Example: cell (0, 5) Top reads the top store at (0, 5), while cell
                            ' (2, 5) Top reads the bottom store at (1, 5).
                            If (Row1 = 0) Then
                                Return CKG.DicFrameTopColor.GetValue(Row1, Col1, CellTypeA)
                            Else
                                Return CKG.DicFrameBottomColor.GetValue(Row1 - 1, Col1, CellTypeA)
                            End If

                        Case Position.Left
                            If (Col1 = 0) Then
                                Return CKG.DicFrameLeftColor.GetValue(Row1, Col1, CellTypeA)
                            Else
                                Return CKG.DicFrameRightColor.GetValue(Row1, Col1 - 1, CellTypeA)
                            End If

                        Case Position.Right
                            Return CKG.DicFrameRightColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            Return CKG.DicFrameBottomColor.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                    End Select

            End Select

        End Get

        Set(value As Color)

            ' The setter writes the entries that the matching getter reads. For the range kinds it
            ' also writes each entry the range or a merged span covers.
            Select Case CellTypeA

                ' For the default cell, each side is written together with its opposite, Top with
                ' Bottom and Left with Right, so after a single-side set the opposite default
                ' holds the same value. All writes all four sides.
                Case CellKind.DefaultCell

                    Select Case PositionA

                        Case Position.Top
                            CKG.DicFrameTopColor.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameBottomColor.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Left
                            CKG.DicFrameLeftColor.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameRightColor.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Right
                            CKG.DicFrameRightColor.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameLeftColor.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Bottom
                            CKG.DicFrameBottomColor.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameTopColor.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.All
                            CKG.DicFrameTopColor.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameLeftColor.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameRightColor.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameBottomColor.Edit(Row1, Col1, CellTypeA, value)

                    End Select

                ' The Row kind walks rows Row1..Row2, always at column Col1, so all row entries
                ' written by one set share that column coordinate.
                Case CellKind.Row

                    For LoopR = Row1 To Row2

                        Select Case PositionA

                            Case Position.Top
                                ' Shared-edge rule per row. Example: rows 2..3 with Top write the
                                ' bottom store at rows 1 and 2 and never touch the top store,
                                ' because neither row is 0.
                                If (LoopR = 0) Then
                                    CKG.DicFrameTopColor.Edit(LoopR, Col1, CellTypeA, value)
                                Else
                                    CKG.DicFrameBottomColor.Edit(LoopR - 1, Col1, CellTypeA, value)
                                End If

                            ' Left and Right are one setting here, written to both stores, which
                            ' is why the getter can read either side from the left store.
                            Case Position.Left, Position.Right
                                CKG.DicFrameLeftColor.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameRightColor.Edit(LoopR, Col1, CellTypeA, value)

                            Case Position.Bottom
                                CKG.DicFrameBottomColor.Edit(LoopR, Col1, CellTypeA, value)

                            ' All sets the row's left, right and bottom directly, then its top
                            ' through the shared-edge rule. Within a range, each later row's top
                            ' lands on the bottom entry already written for the row before, with
                            ' the same value.
                            Case Position.All
                                CKG.DicFrameLeftColor.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameRightColor.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameBottomColor.Edit(LoopR, Col1, CellTypeA, value)
                                If (LoopR = 0) Then
                                    CKG.DicFrameTopColor.Edit(LoopR, Col1, CellTypeA, value)
                                Else
                                    CKG.DicFrameBottomColor.Edit(LoopR - 1, Col1, CellTypeA, value)
                                End If

                        End Select

                    Next

                ' The Column kind walks columns Col1..Col2, always at row Row1.
                Case CellKind.Column

                    For LoopC = Col1 To Col2

                        Select Case PositionA

                            ' Top and Bottom are one setting for a column and are written to both
                            ' stores; the getter reads the top store.
                            Case Position.Top, Position.Bottom
                                CKG.DicFrameTopColor.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameBottomColor.Edit(Row1, LoopC, CellTypeA, value)

                            Case Position.Left
                                ' Example: columns 0..2 with Left write the left store at column 0
                                ' and the right store at columns 0 and 1.
                                If (LoopC = 0) Then
                                    CKG.DicFrameLeftColor.Edit(Row1, LoopC, CellTypeA, value)
                                Else
                                    CKG.DicFrameRightColor.Edit(Row1, LoopC - 1, CellTypeA, value)
                                End If

                            Case Position.Right
                                CKG.DicFrameRightColor.Edit(Row1, LoopC, CellTypeA, value)

                            ' All writes the column's top, bottom and right directly, then its
                            ' left through the shared-edge rule, mirroring the Row kind's All
                            ' branch.
                            Case Position.All
                                CKG.DicFrameTopColor.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameBottomColor.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameRightColor.Edit(Row1, LoopC, CellTypeA, value)
                                If (LoopC = 0) Then
                                    CKG.DicFrameLeftColor.Edit(Row1, LoopC, CellTypeA, value)
                                Else
                                    CKG.DicFrameRightColor.Edit(Row1, LoopC - 1, CellTypeA, value)
                                End If

                        End Select

                    Next

                ' The Cell kind visits each cell of the rectangle row by row and looks up its
                ' merge record first, so an edge of a merged cell is extended across its span.
                Case CellKind.Cell

                    For LoopR = Row1 To Row2
                        For LoopC = Col1 To Col2

                            ' The loops below treat MergeRight and MergeDown as counts of extra
                            ' columns and extra rows beyond this cell, so a span covers
                            ' MergeRight+1 columns and MergeDown+1 rows.
                            MergeA = CKG.DicMerge.GetValue(LoopR, LoopC)

                            Select Case PositionA

                                Case Position.Top
                                    ' For the top of a merged span, each column from LoopC to
                                    ' LoopC+MergeRight gets the top edge, stored in the bottom
                                    ' store of the row above unless LoopR is 0. Example: cell (3,
                                    ' 1) with MergeRight 2 writes bottom entries (2, 1), (2, 2)
                                    ' and (2, 3).
                                    If MergeA.IsMerge() Then
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            If LoopR = 0 Then
                                                CKG.DicFrameTopColor.Edit(LoopR, LoopMC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameBottomColor.Edit(LoopR - 1, LoopMC, CellTypeA, value)
                                            End If
                                        Next
                                    End If
                                    ' The cell's own top edge is written whether or not the cell
                                    ' is merged; for a merged cell this repeats the first span
                                    ' column.
                                    If (LoopR = 0) Then
                                        CKG.DicFrameTopColor.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameBottomColor.Edit(LoopR - 1, LoopC, CellTypeA, value)
                                    End If

                                Case Position.Left
                                    If MergeA.IsMerge() Then
                                        ' For the left of a merged span, each row
                                        ' LoopR..LoopR+MergeDown is written, in the left store at
                                        ' column 0 and otherwise in the right store of column
                                        ' LoopC-1.
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            If LoopC = 0 Then
                                                CKG.DicFrameLeftColor.Edit(LoopMR, LoopC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameRightColor.Edit(LoopMR, LoopC - 1, CellTypeA, value)
                                            End If
                                        Next
                                    End If
                                    If LoopC = 0 Then
                                        CKG.DicFrameLeftColor.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameRightColor.Edit(LoopR, LoopC - 1, CellTypeA, value)
                                    End If

                                Case Position.Right
                                    ' The right side of a span sits at column LoopC+MergeRight on
                                    ' each spanned row. Example: cell (2, 3) with MergeRight 1 and
                                    ' MergeDown 2 writes right entries (2, 4), (3, 4) and (4, 4).
                                    If MergeA.IsMerge() Then
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            CKG.DicFrameRightColor.Edit(LoopMR, LoopC + MergeA.MergeRight, CellTypeA, value)
                                        Next
                                    End If
                                    ' The cell's own right entry at LoopC is still written, so a
                                    ' merged cell also stores the value on the right side of its
                                    ' first column.
                                    CKG.DicFrameRightColor.Edit(LoopR, LoopC, CellTypeA, value)

                                Case Position.Bottom
                                    ' The bottom side of a span sits at row LoopR+MergeDown.
                                    ' Example: cell (2, 3) with MergeRight 1 and MergeDown 2
                                    ' writes bottom entries (4, 3) and (4, 4), then (2, 3) on the
                                    ' next step.
                                    If MergeA.IsMerge() Then
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            CKG.DicFrameBottomColor.Edit(LoopR + MergeA.MergeDown, LoopMC, CellTypeA, value)
                                        Next
                                    End If
                                    CKG.DicFrameBottomColor.Edit(LoopR, LoopC, CellTypeA, value)

                                Case Position.All
                                    ' All on a merged cell first outlines the span: the column
                                    ' loop sets the top and bottom edges across it, and the row
                                    ' loop sets the left and right edges down it.
                                    If MergeA.IsMerge() Then
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            If LoopR = 0 Then
                                                CKG.DicFrameTopColor.Edit(LoopR, LoopMC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameBottomColor.Edit(LoopR - 1, LoopMC, CellTypeA, value)
                                            End If
                                            CKG.DicFrameBottomColor.Edit(LoopR + MergeA.MergeDown, LoopMC, CellTypeA, value)
                                        Next
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            If LoopC = 0 Then
                                                CKG.DicFrameLeftColor.Edit(LoopMR, LoopC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameRightColor.Edit(LoopMR, LoopC - 1, CellTypeA, value)
                                            End If
                                            CKG.DicFrameRightColor.Edit(LoopMR, LoopC + MergeA.MergeRight, CellTypeA, value)
                                        Next
                                    End If
                                    ' Then the cell's own four edges are written, top and left
                                    ' through the shared-edge rule and right and bottom directly.
                                    ' For an unmerged cell these four writes are all that All
                                    ' does.
                                    If LoopR = 0 Then
                                        CKG.DicFrameTopColor.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameBottomColor.Edit(LoopR - 1, LoopC, CellTypeA, value)
                                    End If
                                    If LoopC = 0 Then
                                        CKG.DicFrameLeftColor.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameRightColor.Edit(LoopR, LoopC - 1, CellTypeA, value)
                                    End If
                                    CKG.DicFrameRightColor.Edit(LoopR, LoopC, CellTypeA, value)
                                    CKG.DicFrameBottomColor.Edit(LoopR, LoopC, CellTypeA, value)

                            End Select

                        Next
                    Next

            End Select

        End Set

    End Property

    ''' <summary>
    ''' Width of the selected edge, held in the DicFrame*Width stores with the same kind-and-side
    ''' routing and shared-edge rules as Color. Here the getter throws for an unrecognised kind or
    ''' side, and the setter clamps negative values.
    ''' </summary>
    Public Property Width() As Integer

        Get

            ' Each branch either returns a stored width or throws, so this getter never falls
            ' through without a value.
            Select Case CellTypeA

                Case CellKind.DefaultCell

                    Select Case PositionA
                        Case Position.Top
                            Return CKG.DicFrameTopWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Left
                            Return CKG.DicFrameLeftWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Right
                            Return CKG.DicFrameRightWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            Return CKG.DicFrameBottomWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            ' All has no single width to return, so it raises the Err046 resource
                            ' message.
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))

                        Case Else
                            ' A side value outside the five handled ones ends here with a fixed
                            ' message.
                            Throw New InvalidOperationException("An unexpected error has occured.")
                    End Select

                Case CellKind.Row

                    Select Case PositionA
                        Case Position.Top
                            ' Example: a Row selection at Row1 = 0 reads the top store at (0,
                            ' Col1), while at Row1 = 6 it reads the bottom store at (5, Col1).
                            If Row1 = 0 Then
                                Return CKG.DicFrameTopWidth.GetValue(Row1, Col1, CellTypeA)
                            Else
                                Return CKG.DicFrameBottomWidth.GetValue(Row1 - 1, Col1, CellTypeA)
                            End If

                        ' Both vertical sides read the left store, because the Row setter keeps
                        ' left and right equal.
                        Case Position.Left, Position.Right
                            Return CKG.DicFrameLeftWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            Return CKG.DicFrameBottomWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))

                        Case Else
                            Throw New InvalidOperationException("An unexpected error has occured.")
                    End Select

                Case CellKind.Column

                    Select Case PositionA
                        ' Both horizontal sides of a column read the top store, which the Column
                        ' setter keeps equal to the bottom store.
                        Case Position.Top, Position.Bottom
                            Return CKG.DicFrameTopWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Left
                            ' A column's left edge is its own at Col1 = 0; otherwise it is the
                            ' right edge of column Col1-1.
                            If (Col1 = 0) Then
                                Return CKG.DicFrameLeftWidth.GetValue(Row1, Col1, CellTypeA)
                            Else
                                Return CKG.DicFrameRightWidth.GetValue(Row1, Col1 - 1, CellTypeA)
                            End If

                        Case Position.Right
                            Return CKG.DicFrameRightWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))

                        Case Else
                            Throw New InvalidOperationException("An unexpected error has occured.")
                    End Select

                ' The Cell kind reads only the cell at Row1, Col1; the outer edges of a merged
                ' span that the setter wrote are not consulted.
                Case CellKind.Cell

                    Select Case PositionA
                        Case Position.Top
                            If (Row1 = 0) Then
                                Return CKG.DicFrameTopWidth.GetValue(Row1, Col1, CellTypeA)
                            Else
                                Return CKG.DicFrameBottomWidth.GetValue(Row1 - 1, Col1, CellTypeA)
                            End If

                        Case Position.Left
                            If (Col1 = 0) Then
                                Return CKG.DicFrameLeftWidth.GetValue(Row1, Col1, CellTypeA)
                            Else
                                Return CKG.DicFrameRightWidth.GetValue(Row1, Col1 - 1, CellTypeA)
                            End If

                        Case Position.Right
                            Return CKG.DicFrameRightWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            Return CKG.DicFrameBottomWidth.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))

                        Case Else
                            Throw New InvalidOperationException("An unexpected error has occured.")
                    End Select

                ' A CellTypeA outside the four kinds throws here rather than returning 0.
                Case Else
                    Throw New InvalidOperationException("An unexpected error has occured.")
            End Select

        End Get

        Set(value As Integer)

            ' Negative widths are clamped before any store is touched, so -3 is written as 0.
            ' There is no upper cap.
            If value < 0 Then
                value = 0
            End If

            Select Case CellTypeA

                ' For the default entry, each side is paired with its opposite, so setting Bottom
                ' to 2 also sets the default Top to 2.
                Case CellKind.DefaultCell

                    Select Case PositionA

                        Case Position.Top
                            CKG.DicFrameTopWidth.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameBottomWidth.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Left
                            CKG.DicFrameLeftWidth.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameRightWidth.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Right
                            CKG.DicFrameRightWidth.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameLeftWidth.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Bottom
                            CKG.DicFrameBottomWidth.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameTopWidth.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.All
                            CKG.DicFrameTopWidth.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameLeftWidth.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameRightWidth.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameBottomWidth.Edit(Row1, Col1, CellTypeA, value)

                    End Select

                ' Rows Row1..Row2 at column Col1. Example: rows 0..1 with Top write the top store
                ' at (0, Col1) for row 0 and the bottom store at (0, Col1) for row 1.
                Case CellKind.Row

                    For LoopR = Row1 To Row2

                        Select Case PositionA

                            Case Position.Top
                                If (LoopR = 0) Then
                                    CKG.DicFrameTopWidth.Edit(LoopR, Col1, CellTypeA, value)
                                Else
                                    CKG.DicFrameBottomWidth.Edit(LoopR - 1, Col1, CellTypeA, value)
                                End If

                            Case Position.Left, Position.Right
                                CKG.DicFrameLeftWidth.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameRightWidth.Edit(LoopR, Col1, CellTypeA, value)

                            Case Position.Bottom
                                CKG.DicFrameBottomWidth.Edit(LoopR, Col1, CellTypeA, value)

                            ' All makes three direct writes, then writes the top through the
                            ' shared-edge rule; for a row above 0 that top write lands on the
                            ' bottom entry of the previous row.
                            Case Position.All
                                CKG.DicFrameLeftWidth.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameRightWidth.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameBottomWidth.Edit(LoopR, Col1, CellTypeA, value)
                                If (LoopR = 0) Then
                                    CKG.DicFrameTopWidth.Edit(LoopR, Col1, CellTypeA, value)
                                Else
                                    CKG.DicFrameBottomWidth.Edit(LoopR - 1, Col1, CellTypeA, value)
                                End If

                        End Select

                    Next

                ' Columns Col1..Col2 at row Row1.
                Case CellKind.Column

                    For LoopC = Col1 To Col2

                        Select Case PositionA

                            Case Position.Top, Position.Bottom
                                CKG.DicFrameTopWidth.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameBottomWidth.Edit(Row1, LoopC, CellTypeA, value)

                            ' Example: columns 3..4 with Left write the right store at (Row1, 2)
                            ' and (Row1, 3).
                            Case Position.Left
                                If (LoopC = 0) Then
                                    CKG.DicFrameLeftWidth.Edit(Row1, LoopC, CellTypeA, value)
                                Else
                                    CKG.DicFrameRightWidth.Edit(Row1, LoopC - 1, CellTypeA, value)
                                End If

                            Case Position.Right
                                CKG.DicFrameRightWidth.Edit(Row1, LoopC, CellTypeA, value)

                            Case Position.All
                                CKG.DicFrameTopWidth.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameBottomWidth.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameRightWidth.Edit(Row1, LoopC, CellTypeA, value)
                                If (LoopC = 0) Then
                                    CKG.DicFrameLeftWidth.Edit(Row1, LoopC, CellTypeA, value)
                                Else
                                    CKG.DicFrameRightWidth.Edit(Row1, LoopC - 1, CellTypeA, value)
                                End If

                        End Select

                    Next

                ' The Cell kind uses the same span logic as the Color setter, applied to the
                ' clamped width.
                Case CellKind.Cell

                    For LoopR = Row1 To Row2
                        For LoopC = Col1 To Col2

                            ' The merge record is looked up per cell, so each merged cell inside
                            ' the range extends the write across its own span.
                            MergeA = CKG.DicMerge.GetValue(LoopR, LoopC)

                            Select Case PositionA

                                Case Position.Top
                                    If MergeA.IsMerge Then
                                        ' Example: cell (0, 2) with MergeRight 1 has no row above,
                                        ' so the top store is written at (0, 2) and (0, 3).
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            If LoopR = 0 Then
                                                CKG.DicFrameTopWidth.Edit(LoopR, LoopMC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameBottomWidth.Edit(LoopR - 1, LoopMC, CellTypeA, value)
                                            End If
                                        Next
                                    End If
                                    If (LoopR = 0) Then
                                        CKG.DicFrameTopWidth.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameBottomWidth.Edit(LoopR - 1, LoopC, CellTypeA, value)
                                    End If

                                Case Position.Left
                                    If MergeA.IsMerge Then
                                        ' Example: cell (1, 0) with MergeDown 1 is in column 0,
                                        ' which keeps its own left entries, so the left store is
                                        ' written at (1, 0) and (2, 0).
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            If LoopC = 0 Then
                                                CKG.DicFrameLeftWidth.Edit(LoopMR, LoopC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameRightWidth.Edit(LoopMR, LoopC - 1, CellTypeA, value)
                                            End If
                                        Next
                                    End If
                                    If LoopC = 0 Then
                                        CKG.DicFrameLeftWidth.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameRightWidth.Edit(LoopR, LoopC - 1, CellTypeA, value)
                                    End If

                                Case Position.Right
                                    If MergeA.IsMerge Then
                                        ' The right edge of a span uses its last column,
                                        ' LoopC+MergeRight, on each spanned row.
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            CKG.DicFrameRightWidth.Edit(LoopMR, LoopC + MergeA.MergeRight, CellTypeA, value)
                                        Next
                                    End If
                                    CKG.DicFrameRightWidth.Edit(LoopR, LoopC, CellTypeA, value)

                                Case Position.Bottom
                                    If MergeA.IsMerge Then
                                        ' The bottom edge of a span uses its last row,
                                        ' LoopR+MergeDown, for each spanned column.
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            CKG.DicFrameBottomWidth.Edit(LoopR + MergeA.MergeDown, LoopMC, CellTypeA, value)
                                        Next
                                    End If
                                    CKG.DicFrameBottomWidth.Edit(LoopR, LoopC, CellTypeA, value)

                                Case Position.All
                                    ' All with a merge: the column loop sets top and bottom along
                                    ' the span and the row loop sets left and right down it,
                                    ' before the cell's own four edges are written.
                                    If MergeA.IsMerge Then
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            If LoopR = 0 Then
                                                CKG.DicFrameTopWidth.Edit(LoopR, LoopMC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameBottomWidth.Edit(LoopR - 1, LoopMC, CellTypeA, value)
                                            End If
                                            CKG.DicFrameBottomWidth.Edit(LoopR + MergeA.MergeDown, LoopMC, CellTypeA, value)
                                        Next
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            If LoopC = 0 Then
                                                CKG.DicFrameLeftWidth.Edit(LoopMR, LoopC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameRightWidth.Edit(LoopMR, LoopC - 1, CellTypeA, value)
                                            End If
                                            CKG.DicFrameRightWidth.Edit(LoopMR, LoopC + MergeA.MergeRight, CellTypeA, value)
                                        Next
                                    End If
                                    If LoopR = 0 Then
                                        CKG.DicFrameTopWidth.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameBottomWidth.Edit(LoopR - 1, LoopC, CellTypeA, value)
                                    End If
                                    If LoopC = 0 Then
                                        CKG.DicFrameLeftWidth.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameRightWidth.Edit(LoopR, LoopC - 1, CellTypeA, value)
                                    End If
                                    ' The right and bottom entries of the cell itself are set
                                    ' whether or not the cell is merged.
                                    CKG.DicFrameRightWidth.Edit(LoopR, LoopC, CellTypeA, value)
                                    CKG.DicFrameBottomWidth.Edit(LoopR, LoopC, CellTypeA, value)

                            End Select

                        Next
                    Next

            End Select

        End Set

    End Property

    ''' <summary>
    ''' Compound-array pattern of the selected edge, held in the DicFrame*CompoundArray stores and
    ''' routed like Color. A Nothing result reads back as CKG.CompoundArrayNothing, so callers get
    ''' that value instead of Nothing.
    ''' </summary>
    Public Property CompoundArray() As Single()

        Get

            ' Starts as Nothing. Each matched branch assigns it, and the check at the end replaces
            ' a Nothing result.
            Dim FloatArray As Single() = Nothing

            ' Same dispatch as the Color getter, except that each branch assigns to FloatArray
            ' instead of returning, so the Nothing check below applies to every kind.
            Select Case CellTypeA

                Case CellKind.DefaultCell

                    Select Case PositionA
                        Case Position.Top
                            FloatArray = CKG.DicFrameTopCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Left
                            FloatArray = CKG.DicFrameLeftCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Right
                            FloatArray = CKG.DicFrameRightCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            FloatArray = CKG.DicFrameBottomCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            ' All has no single pattern to return, so it raises the Err046
                            ' resource message.
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                    End Select

                Case CellKind.Row

                    Select Case PositionA
                        Case Position.Top
                            If Row1 = 0 Then
                                FloatArray = CKG.DicFrameTopCompoundArray.GetValue(Row1, Col1, CellTypeA)
                            Else
                                ' Example: Row1 = 3 reads the bottom store at (2, Col1).
                                FloatArray = CKG.DicFrameBottomCompoundArray.GetValue(Row1 - 1, Col1, CellTypeA)
                            End If

                        Case Position.Left, Position.Right
                            ' The Row kind keeps left and right as one setting, read from the left
                            ' store.
                            FloatArray = CKG.DicFrameLeftCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            FloatArray = CKG.DicFrameBottomCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                    End Select

                Case CellKind.Column

                    Select Case PositionA
                        Case Position.Top, Position.Bottom
                            ' The Column kind keeps top and bottom as one setting, read from the
                            ' top store.
                            FloatArray = CKG.DicFrameTopCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Left
                            If (Col1 = 0) Then
                                FloatArray = CKG.DicFrameLeftCompoundArray.GetValue(Row1, Col1, CellTypeA)
                            Else
                                ' Example: Col1 = 1 reads the right store at (Row1, 0).
                                FloatArray = CKG.DicFrameRightCompoundArray.GetValue(Row1, Col1 - 1, CellTypeA)
                            End If

                        Case Position.Right
                            FloatArray = CKG.DicFrameRightCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                    End Select

                Case CellKind.Cell

                    ' The Cell kind uses the shared-edge rules for top and left and the cell's own
                    ' entries for right and bottom.
                    Select Case PositionA
                        Case Position.Top
                            If (Row1 = 0) Then
                                FloatArray = CKG.DicFrameTopCompoundArray.GetValue(Row1, Col1, CellTypeA)
                            Else
                                FloatArray = CKG.DicFrameBottomCompoundArray.GetValue(Row1 - 1, Col1, CellTypeA)
                            End If

                        Case Position.Left
                            If (Col1 = 0) Then
                                FloatArray = CKG.DicFrameLeftCompoundArray.GetValue(Row1, Col1, CellTypeA)
                            Else
                                FloatArray = CKG.DicFrameRightCompoundArray.GetValue(Row1, Col1 - 1, CellTypeA)
                            End If

                        Case Position.Right
                            FloatArray = CKG.DicFrameRightCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.Bottom
                            FloatArray = CKG.DicFrameBottomCompoundArray.GetValue(Row1, Col1, CellTypeA)

                        Case Position.All
                            Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                    End Select

            End Select

            ' Nothing from a store, or from a kind or side that matched no branch, becomes
            ' CKG.CompoundArrayNothing.
            If FloatArray Is Nothing Then
                Return CKG.CompoundArrayNothing
            Else
                Return FloatArray
            End If

        End Get

        Set(value As Single())

            ' The setter passes value to the stores with no validation or clamping, unlike Width.
            Select Case CellTypeA

                ' For the default entry, opposite sides are paired as they are for Color and
                ' Width.
                Case CellKind.DefaultCell

                    Select Case PositionA

                        Case Position.Top
                            CKG.DicFrameTopCompoundArray.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameBottomCompoundArray.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Left
                            CKG.DicFrameLeftCompoundArray.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameRightCompoundArray.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Right
                            CKG.DicFrameRightCompoundArray.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameLeftCompoundArray.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.Bottom
                            CKG.DicFrameBottomCompoundArray.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameTopCompoundArray.Edit(Row1, Col1, CellTypeA, value)

                        Case Position.All
                            CKG.DicFrameTopCompoundArray.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameLeftCompoundArray.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameRightCompoundArray.Edit(Row1, Col1, CellTypeA, value)
                            CKG.DicFrameBottomCompoundArray.Edit(Row1, Col1, CellTypeA, value)

                    End Select

                ' Rows Row1..Row2 at column Col1, with the shared-edge rule applied to Top.
                Case CellKind.Row

                    For LoopR = Row1 To Row2

                        Select Case PositionA

                            Case Position.Top
                                If (LoopR = 0) Then
                                    CKG.DicFrameTopCompoundArray.Edit(LoopR, Col1, CellTypeA, value)
                                Else
                                    CKG.DicFrameBottomCompoundArray.Edit(LoopR - 1, Col1, CellTypeA, value)
                                End If

                            Case Position.Left, Position.Right
                                CKG.DicFrameLeftCompoundArray.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameRightCompoundArray.Edit(LoopR, Col1, CellTypeA, value)

                            Case Position.Bottom
                                CKG.DicFrameBottomCompoundArray.Edit(LoopR, Col1, CellTypeA, value)

                            ' All writes left, right and bottom directly, then the top into row
                            ' 0's own entry or into the bottom entry of the row above.
                            Case Position.All
                                CKG.DicFrameLeftCompoundArray.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameRightCompoundArray.Edit(LoopR, Col1, CellTypeA, value)
                                CKG.DicFrameBottomCompoundArray.Edit(LoopR, Col1, CellTypeA, value)
                                If (LoopR = 0) Then
                                    CKG.DicFrameTopCompoundArray.Edit(LoopR, Col1, CellTypeA, value)
                                Else
                                    CKG.DicFrameBottomCompoundArray.Edit(LoopR - 1, Col1, CellTypeA, value)
                                End If

                        End Select

                    Next

                ' Columns Col1..Col2 at row Row1.
                Case CellKind.Column

                    For LoopC = Col1 To Col2

                        Select Case PositionA

                            Case Position.Top, Position.Bottom
                                CKG.DicFrameTopCompoundArray.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameBottomCompoundArray.Edit(Row1, LoopC, CellTypeA, value)

                            Case Position.Left
                                If LoopC = 0 Then
                                    CKG.DicFrameLeftCompoundArray.Edit(Row1, LoopC, CellTypeA, value)
                                Else
                                    CKG.DicFrameRightCompoundArray.Edit(Row1, LoopC - 1, CellTypeA, value)
                                End If

                            Case Position.Right
                                CKG.DicFrameRightCompoundArray.Edit(Row1, LoopC, CellTypeA, value)

                            ' All writes top, bottom and right directly, then the left into column
                            ' 0's own entry or into the right entry of the previous column.
                            Case Position.All
                                CKG.DicFrameTopCompoundArray.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameBottomCompoundArray.Edit(Row1, LoopC, CellTypeA, value)
                                CKG.DicFrameRightCompoundArray.Edit(Row1, LoopC, CellTypeA, value)
                                If (LoopC = 0) Then
                                    CKG.DicFrameLeftCompoundArray.Edit(Row1, LoopC, CellTypeA, value)
                                Else
                                    CKG.DicFrameRightCompoundArray.Edit(Row1, LoopC - 1, CellTypeA, value)
                                End If

                        End Select

                    Next

                ' The Cell kind with merges follows the same span rules as the Color and Width
                ' setters.
                Case CellKind.Cell

                    For LoopR = Row1 To Row2
                        For LoopC = Col1 To Col2

                            ' The merge record is fetched per cell, so each cell in the range
                            ' brings its own span.
                            MergeA = CKG.DicMerge.GetValue(LoopR, LoopC)

                            Select Case PositionA

                                Case Position.Top
                                    If MergeA.IsMerge() Then
                                        ' Example: cell (4, 0) with MergeRight 2 writes bottom
                                        ' entries (3, 0), (3, 1) and (3, 2).
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            If LoopR = 0 Then
                                                CKG.DicFrameTopCompoundArray.Edit(LoopR, LoopMC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameBottomCompoundArray.Edit(LoopR - 1, LoopMC, CellTypeA, value)
                                            End If
                                        Next
                                    End If
                                    If (LoopR = 0) Then
                                        CKG.DicFrameTopCompoundArray.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameBottomCompoundArray.Edit(LoopR - 1, LoopC, CellTypeA, value)
                                    End If

                                Case Position.Left
                                    If MergeA.IsMerge() Then
                                        ' Example: cell (2, 5) with MergeDown 1 writes right
                                        ' entries (2, 4) and (3, 4).
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            If LoopC = 0 Then
                                                CKG.DicFrameLeftCompoundArray.Edit(LoopMR, LoopC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameRightCompoundArray.Edit(LoopMR, LoopC - 1, CellTypeA, value)
                                            End If
                                        Next
                                    End If
                                    If LoopC = 0 Then
                                        CKG.DicFrameLeftCompoundArray.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameRightCompoundArray.Edit(LoopR, LoopC - 1, CellTypeA, value)
                                    End If

                                Case Position.Right
                                    If MergeA.IsMerge() Then
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            ' The right side of the span is written at its last
                                            ' column for each spanned row.
                                            CKG.DicFrameRightCompoundArray.Edit(LoopMR, LoopC + MergeA.MergeRight, CellTypeA, value)
                                        Next
                                    End If
                                    CKG.DicFrameRightCompoundArray.Edit(LoopR, LoopC, CellTypeA, value)

                                Case Position.Bottom
                                    If MergeA.IsMerge() Then
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            ' The bottom side of the span is written at its last
                                            ' row for each spanned column.
                                            CKG.DicFrameBottomCompoundArray.Edit(LoopR + MergeA.MergeDown, LoopMC, CellTypeA, value)
                                        Next
                                    End If
                                    CKG.DicFrameBottomCompoundArray.Edit(LoopR, LoopC, CellTypeA, value)

                                Case Position.All
                                    ' The outline of the merged span comes first, then the cell's
                                    ' own four edges.
                                    If MergeA.IsMerge() Then
                                        For LoopMC = LoopC To LoopC + MergeA.MergeRight
                                            If LoopR = 0 Then
                                                CKG.DicFrameTopCompoundArray.Edit(LoopR, LoopMC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameBottomCompoundArray.Edit(LoopR - 1, LoopMC, CellTypeA, value)
                                            End If
                                            CKG.DicFrameBottomCompoundArray.Edit(LoopR + MergeA.MergeDown, LoopMC, CellTypeA, value)
                                        Next
                                        For LoopMR = LoopR To LoopR + MergeA.MergeDown
                                            If LoopC = 0 Then
                                                CKG.DicFrameLeftCompoundArray.Edit(LoopMR, LoopC, CellTypeA, value)
                                            Else
                                                CKG.DicFrameRightCompoundArray.Edit(LoopMR, LoopC - 1, CellTypeA, value)
                                            End If
                                            CKG.DicFrameRightCompoundArray.Edit(LoopMR, LoopC + MergeA.MergeRight, CellTypeA, value)
                                        Next
                                    End If
                                    If LoopR = 0 Then
                                        CKG.DicFrameTopCompoundArray.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameBottomCompoundArray.Edit(LoopR - 1, LoopC, CellTypeA, value)
                                    End If
                                    If LoopC = 0 Then
                                        CKG.DicFrameLeftCompoundArray.Edit(LoopR, LoopC, CellTypeA, value)
                                    Else
                                        CKG.DicFrameRightCompoundArray.Edit(LoopR, LoopC - 1, CellTypeA, value)
                                    End If
                                    ' The cell's own right and bottom entries complete the All
                                    ' write.
                                    CKG.DicFrameRightCompoundArray.Edit(LoopR, LoopC, CellTypeA, value)
                                    CKG.DicFrameBottomCompoundArray.Edit(LoopR, LoopC, CellTypeA, value)

                            End Select

                        Next
                    Next

            End Select

        End Set

    End Property

    ''' <summary>
    ''' Binds the instance to the RaltaLia whose stores, merge table, resource manager and
    ''' CompoundArrayNothing the properties use. The side, kind and range fields stay at their
    ''' defaults until the caller sets them.
    ''' </summary>
    Public Sub New(RaltaLiaA As RaltaLia)
        CKG = RaltaLiaA
    End Sub

End Class
End Namespace
