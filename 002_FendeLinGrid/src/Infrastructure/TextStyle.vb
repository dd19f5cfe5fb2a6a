' Provides a styling view over a rectangular block of grid cells, reading and writing format
' strings, fonts and string formats in three per-cell stores that the RaltaLia object passed to
' the constructor exposes. Every getter reports the value of the top-left cell (Row1, Col1) only.
' Every setter writes one value to each cell from Row1 to Row2 and Col1 to Col2 inclusive. The
' font and string-format sub-properties derive that value from the top-left cell's current object,
' so they can spread the top-left cell's other settings across the whole block. Callers must set
' the Friend range and kind fields before using any property.
Imports System.Drawing

Namespace Infrastructure
    Public Class TextStyle
        ''' <summary>
        ''' Holds the RaltaLia object whose DicFormat, DicFont and DicStringFormat stores are all
        ''' keyed by row, column and cell kind; it is assigned only in the constructor.
        ''' </summary>
        Private CKG As RaltaLia

        ''' <summary>
        ''' This is the cell kind passed as the third key to every store lookup, so one range can
        ''' address different kinds of cell at the same coordinates.
        ''' </summary>
        Friend CellTypeA As CellKind
        ''' <summary>
        ''' The inclusive rectangle is Row1..Row2 by Col1..Col2. If Row2 is below Row1 or Col2 is
        ''' below Col1, the setter loops run zero times and nothing is written, though getters still
        ''' read (Row1, Col1).
        ''' </summary>
        Friend Row1 As Integer
        Friend Col1 As Integer
        Friend Row2 As Integer
        Friend Col2 As Integer
        ''' <summary>
        ''' These are the loop counters shared by all setters; they are kept as fields rather than
        ''' locals.
        ''' </summary>
        Private LoopR As Integer, LoopC As Integer

        ''' <summary>
        ''' Every value is copied through the public properties. Each one is read from this range's
        ''' top-left cell and written across the destination's whole range. StringFormat is assigned
        ''' first and is then overwritten by four copy-and-modify setters, so the destination
        ''' finishes with a fresh StringFormat copy rather than this range's stored instance.
        ''' </summary>
        Public Sub CopyTo(destinationTextStyles As TextStyle)
            destinationTextStyles.FormatString = FormatString
            destinationTextStyles.Font = Font
            destinationTextStyles.StringFormat = StringFormat
            destinationTextStyles.StringAlignment = StringAlignment
            destinationTextStyles.StringFormatFlags = StringFormatFlags
            destinationTextStyles.StringLineAlignment = StringLineAlignment
            destinationTextStyles.StringTrimming = StringTrimming
        End Sub

        Public Property FormatString As String
            Get
                Return CKG.DicFormat.GetValue(Row1, Col1, CellTypeA)
            End Get
            Set(value As String)
                ' The same value object is stored in every cell of the block.
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicFormat.Edit(LoopR, LoopC, CellTypeA, value)
                    Next
                Next
            End Set
        End Property
        Public Property Font As Font
            Get
                Return CKG.DicFont.GetValue(Row1, Col1, CellTypeA)
            End Get
            Set(value As Font)
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicFont.Edit(LoopR, LoopC, CellTypeA, value)
                    Next
                Next
            End Set
        End Property

        ''' <summary>
        ''' The setter keeps the top-left cell's font name and size, for example Arial 9, and
        ''' applies the new style. It then writes that single Font to all cells, so a cell that held
        ''' Tahoma 12 becomes Arial 9 in the new style.
        ''' </summary>
        Public Property FontStyle As FontStyle
            Get
                Return CKG.DicFont.GetValue(Row1, Col1, CellTypeA).Style
            End Get
            Set(value As FontStyle)
                Dim wFont As Font = CKG.DicFont.GetValue(Row1, Col1, CellTypeA)
                wFont = New Font(wFont.Name, wFont.Size, value)
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicFont.Edit(LoopR, LoopC, CellTypeA, wFont)
                    Next
                Next
            End Set
        End Property
        Public Property FontSize As Single
            Get
                Return CKG.DicFont.GetValue(Row1, Col1, CellTypeA).Size
            End Get
            Set(value As Single)
                ' Negative sizes are clamped, so -3 becomes 0 before the new Font is built.
                If value < 0 Then value = 0
                Dim wFont As Font = CKG.DicFont.GetValue(Row1, Col1, CellTypeA)
                wFont = New Font(wFont.Name, value, wFont.Style)
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicFont.Edit(LoopR, LoopC, CellTypeA, wFont)
                    Next
                Next
            End Set
        End Property
        Public Property FontName As String
            Get
                Return CKG.DicFont.GetValue(Row1, Col1, CellTypeA).Name
            End Get
            Set(value As String)
                ' The new Font keeps the top-left cell's size and style with the new name, and it
                ' replaces the font in every cell of the block.
                Dim wFont As Font = CKG.DicFont.GetValue(Row1, Col1, CellTypeA)
                wFont = New Font(value, wFont.Size, wFont.Style)
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicFont.Edit(LoopR, LoopC, CellTypeA, wFont)
                    Next
                Next
            End Set
        End Property

        Friend Property StringFormat As StringFormat
            Get
                Return CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA)
            End Get
            Set(value As StringFormat)
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicStringFormat.Edit(LoopR, LoopC, CellTypeA, value)
                    Next
                Next
            End Set
        End Property
        Public Property StringAlignment As StringAlignment
            Get
                Return CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA).Alignment
            End Get
            Set(value As StringAlignment)
                ' The copy constructor clones the top-left cell's StringFormat, so that stored
                ' object is not mutated. The clone carries the top-left cell's flags, trimming and
                ' line alignment into every cell.
                Dim wStringFormat As New StringFormat(CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA))
                wStringFormat.Alignment = value
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicStringFormat.Edit(LoopR, LoopC, CellTypeA, wStringFormat)

                    Next
                Next
            End Set
        End Property
        Public Property StringFormatFlags As StringFormatFlags
            Get
                Return CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA).FormatFlags
            End Get
            Set(value As StringFormatFlags)
                ' This works the same way as StringAlignment: it clones the top-left format,
                ' changes only FormatFlags, and writes that one clone everywhere.
                Dim wStringFormat As New StringFormat(CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA))
                wStringFormat.FormatFlags = value
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicStringFormat.Edit(LoopR, LoopC, CellTypeA, wStringFormat)
                    Next
                Next
            End Set
        End Property
        Public Property StringLineAlignment As StringAlignment
            Get
                Return CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA).LineAlignment
            End Get
            Set(value As StringAlignment)
                ' It clones the top-left format and changes only the vertical LineAlignment.
                Dim wStringFormat As New StringFormat(CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA))
                wStringFormat.LineAlignment = value
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicStringFormat.Edit(LoopR, LoopC, CellTypeA, wStringFormat)

                    Next
                Next
            End Set
        End Property
        Public Property StringTrimming As StringTrimming
            Get
                Return CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA).Trimming
            End Get
            Set(value As StringTrimming)
                ' It clones the top-left format and changes only Trimming.
                Dim wStringFormat As New StringFormat(CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA))
                wStringFormat.Trimming = value
                For LoopR = Row1 To Row2
                    For LoopC = Col1 To Col2
                        Call CKG.DicStringFormat.Edit(LoopR, LoopC, CellTypeA, wStringFormat)
                    Next
                Next
            End Set
        End Property
        ''' <summary>
        ''' This folds horizontal Alignment and vertical LineAlignment into one of nine combined
        ''' values, horizontal first. For example, Center with LineAlignment Far gives CenterFar.
        ''' The getter throws if either component lies outside Near, Center and Far.
        ''' </summary>
        Public Property Alignment As StringAlignmentHV
            Get
                ' The store is queried once for the horizontal value and again inside each branch
                ' for the vertical value.
                Select Case CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA).Alignment
                    Case StringAlignment.Near
                        Select Case CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA).LineAlignment
                            Case StringAlignment.Near
                                Return StringAlignmentHV.NearNear
                            Case StringAlignment.Center
                                Return StringAlignmentHV.NearCenter
                            Case StringAlignment.Far
                                Return StringAlignmentHV.NearFar
                            Case Else
                                Throw New InvalidOperationException("An unexpected error has occured.")
                        End Select
                    Case StringAlignment.Center
                        Select Case CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA).LineAlignment
                            Case StringAlignment.Near
                                Return StringAlignmentHV.CenterNear
                            Case StringAlignment.Center
                                Return StringAlignmentHV.CenterCenter
                            Case StringAlignment.Far
                                Return StringAlignmentHV.CenterFar
                            Case Else
                                Throw New InvalidOperationException("An unexpected error has occured.")
                        End Select
                    Case StringAlignment.Far
                        Select Case CKG.DicStringFormat.GetValue(Row1, Col1, CellTypeA).LineAlignment
                            Case StringAlignment.Near
                                Return StringAlignmentHV.FarNear
                            Case StringAlignment.Center
                                Return StringAlignmentHV.FarCenter
                            Case StringAlignment.Far
                                Return StringAlignmentHV.FarFar
                            Case Else
                                Throw New InvalidOperationException("An unexpected error has occured.")
                        End Select
                    Case Else
                        Throw New InvalidOperationException("An unexpected error has occured.")
                End Select
            End Get
            Set(value As StringAlignmentHV)
                ' Each case runs two full passes over the block. The horizontal setter runs first.
                ' The vertical setter then clones the top-left format, which already holds the new
                ' horizontal value, so both changes survive. A value outside the nine cases leaves
                ' the cells unchanged.
                Select Case value
                    Case StringAlignmentHV.NearNear
                        StringAlignment = StringAlignment.Near
                        StringLineAlignment = StringAlignment.Near
                    Case StringAlignmentHV.NearCenter
                        StringAlignment = StringAlignment.Near
                        StringLineAlignment = StringAlignment.Center
                    Case StringAlignmentHV.NearFar
                        StringAlignment = StringAlignment.Near
                        StringLineAlignment = StringAlignment.Far
                    Case StringAlignmentHV.CenterNear
                        StringAlignment = StringAlignment.Center
                        StringLineAlignment = StringAlignment.Near
                    Case StringAlignmentHV.CenterCenter
                        StringAlignment = StringAlignment.Center
                        StringLineAlignment = StringAlignment.Center
                    Case StringAlignmentHV.CenterFar
                        StringAlignment = StringAlignment.Center
                        StringLineAlignment = StringAlignment.Far
                    Case StringAlignmentHV.FarNear
                        StringAlignment = StringAlignment.Far
                        StringLineAlignment = StringAlignment.Near
                    Case StringAlignmentHV.FarCenter
                        StringAlignment = StringAlignment.Far
                        StringLineAlignment = StringAlignment.Center
                    Case StringAlignmentHV.FarFar
                        StringAlignment = StringAlignment.Far
                        StringLineAlignment = StringAlignment.Far
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Only the store owner is set here. Row1, Col1, Row2, Col2 and CellTypeA stay at their
        ''' defaults until the caller assigns them.
        ''' </summary>
        Public Sub New(RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
        End Sub
    End Class
End Namespace
