' Reorders the columns or rows of a RaltaLia grid by up to three keys, either through the public
' HorizontalSort and VerticalSort overloads or by a left-click on a header cell. Each public
' overload checks its key indices and passes them to Sort. Sort raises OnBeforeSort and gets a
' sorted DataView of key values from SortDataView. It then backs up each cell's value, comment,
' expression, data, icon and tooltip, clears the movable region, writes the backups back in the
' view's order, redraws and raises OnAfterSort. MouseDown keeps a three-slot history of clicked
' keys in LastSorts and marks the clicked header with an arrow icon; the icon it replaced is
' restored on the next mouse-down.
Imports System.Text

Namespace Infrastructure
    Public Class Sorting

        ''' <summary>
        ''' The grid that every member reads and rewrites. It is set only by the constructor, so all
        ''' other members depend on it being non-Nothing.
        ''' </summary>
        Private CKG As RaltaLia

        ''' <summary>
        ''' Holds one cell's parts side by side: the same six kinds of per-cell data that Sort backs
        ''' up and moves, plus an ID.
        ''' </summary>
        Private Structure CellData
            Friend Value As String
            Friend Data As String
            Friend Comment As String
            Friend Expression As String
            Friend Icon As Icon
            Friend CellToolTip As String
            Friend ID As Integer
        End Structure

        ''' <summary>
        ''' True from the moment Sort passes its early exits until just before OnAfterSort. A second
        ''' call to Sort in that span returns at once, including one reached through the
        ''' Application.DoEvents call inside Sort.
        ''' </summary>
        Private IsSorting As Boolean

        ''' <summary>
        ''' Records which direction the click history in LastSorts belongs to. LastSortHV starts as
        ''' None, so the first header click always runs LastSortClear before it uses the history.
        ''' </summary>
        Private Enum HVLastSort
            Horizontal
            Vertical
            None = 9
        End Enum

        ''' <summary>
        ''' One entry in the click history. A Key of -1 marks an unused slot, which Sort and
        ''' SortDataView treat as "no key".
        ''' </summary>
        Friend Structure LastSort
            Friend Key As Integer
            Friend SortOrder As SortOrder
        End Structure

        ''' <summary>
        ''' Three slots, indices 0 to 2. Slot 0 is the primary key from the latest click, and slots
        ''' 1 and 2 hold the keys clicked before it. For example, clicking column 3 and then column
        ''' 5 leaves {5 Asc, 3 Asc, -1}.
        ''' </summary>
        Private LastSorts(2) As LastSort
        Private LastSortHV As HVLastSort = HVLastSort.None

#Region "Sort"
        ''' <summary>
        ''' Reorders the movable columns by the values in up to three key rows. Every given row must
        ''' lie in 0 to Rows-1; fixed rows are accepted as keys. Otherwise an InvalidAccessException
        ''' is thrown with the resource text Err035.
        ''' </summary>
        Public Overloads Sub HorizontalSort(row1 As Integer, row1order As SortOrder, row1sortType As SortType, row2 As Integer, row2order As SortOrder, row2sortType As SortType, row3 As Integer, row3order As SortOrder, row3sortType As SortType)
            If row1 < 0 OrElse row1 >= CKG.DicGrid.Rows OrElse row2 < 0 OrElse row2 >= CKG.DicGrid.Rows OrElse row3 < 0 OrElse row3 >= CKG.DicGrid.Rows Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err035"))
            Else
                Sort(row1, row1order, row1sortType, row2, row2order, row2sortType, row3, row3order, row3sortType, HV.Horizontal)
            End If
        End Sub

        ''' <summary>
        ''' Two-key form. The unused third key is passed as -1, so SortDataView neither fills nor
        ''' sorts on it.
        ''' </summary>
        Public Overloads Sub HorizontalSort(row1 As Integer, row1order As SortOrder, row1sortType As SortType, row2 As Integer, row2order As SortOrder, row2sortType As SortType)
            If row1 < 0 OrElse row1 >= CKG.DicGrid.Rows OrElse row2 < 0 OrElse row2 >= CKG.DicGrid.Rows Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err035"))
            Else
                Sort(row1, row1order, row1sortType, row2, row2order, row2sortType, -1, SortOrder.Ascending, SortType.ByString, HV.Horizontal)
            End If
        End Sub

        ''' <summary>
        ''' One-key form. Keys 2 and 3 are passed as -1, with placeholder order and type that are
        ''' never read.
        ''' </summary>
        Public Overloads Sub HorizontalSort(row1 As Integer, row1order As SortOrder, row1sortType As SortType)
            If row1 < 0 OrElse row1 >= CKG.DicGrid.Rows Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err035"))
            Else
                Sort(row1, row1order, row1sortType, -1, SortOrder.Ascending, SortType.ByString, -1, SortOrder.Ascending, SortType.ByString, HV.Horizontal)
            End If
        End Sub


        ''' <summary>
        ''' Reorders the movable rows by the values in up to three key columns. Each given column
        ''' must lie in 0 to Cols-1, or an InvalidAccessException is thrown with the resource text
        ''' Err038.
        ''' </summary>
        Public Overloads Sub VerticalSort(col1 As Integer, col1order As SortOrder, col1sorttype As SortType, col2 As Integer, col2order As SortOrder, col2sorttype As SortType, col3 As Integer, col3order As SortOrder, col3sorttype As SortType)
            If col1 < 0 OrElse col1 >= CKG.DicGrid.Cols OrElse col2 < 0 OrElse col2 >= CKG.DicGrid.Cols OrElse col3 < 0 OrElse col3 >= CKG.DicGrid.Cols Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err038"))
            Else
                Sort(col1, col1order, col1sorttype, col2, col2order, col2sorttype, col3, col3order, col3sorttype, HV.Vertical)
            End If
        End Sub

        ''' <summary>
        ''' Two-key form. The third key is -1, so only two keys reach the sort expression.
        ''' </summary>
        Public Overloads Sub VerticalSort(col1 As Integer, col1order As SortOrder, col1sorttype As SortType, col2 As Integer, col2order As SortOrder, col2sorttype As SortType)
            If col1 < 0 OrElse col1 >= CKG.DicGrid.Cols OrElse col2 < 0 OrElse col2 >= CKG.DicGrid.Cols Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err038"))
            Else
                Sort(col1, col1order, col1sorttype, col2, col2order, col2sorttype, -1, SortOrder.Ascending, SortType.ByString, HV.Vertical)
            End If
        End Sub

        ''' <summary>
        ''' One-key form. Keys 2 and 3 are -1 and are skipped by SortDataView.
        ''' </summary>
        Public Overloads Sub VerticalSort(col1 As Integer, col1order As SortOrder, col1sorttype As SortType)
            If col1 < 0 OrElse col1 >= CKG.DicGrid.Cols Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err038"))
            Else
                Sort(col1, col1order, col1sorttype, -1, SortOrder.Ascending, SortType.ByString, -1, SortOrder.Ascending, SortType.ByString, HV.Vertical)
            End If
        End Sub

        ''' <summary>
        ''' Turns Nothing or "" into DBNull, so empty cells sort as null rather than as an empty
        ''' string. In an ascending DataView sort, nulls come before any value.
        ''' </summary>
        Private Function EmptyToDbNull(value As String) As Object
            Return If(String.IsNullOrEmpty(value), DBNull.Value, CObj(value))
        End Function

        ''' <summary>
        ''' Builds one DataRow per movable column (horizontal) or per movable row (vertical). Each
        ''' DataRow holds the key cells' text, and lineNumber keeps the original absolute index. The
        ''' returned view's order is the new order, and Sort reads lineNumber from it to know which
        ''' original line lands at each position.
        ''' </summary>
        Private Function SortDataView(e As SortEventArgs) As DataView
            With CKG
                Dim dt As New DataTable

                ' Each key gets a decimal column and a string column. A ByNumber key whose text
                ' CDec can parse goes in the decimal column; any other text, or any ByString key,
                ' goes in the string column, and the other column stays null.
                dt.Columns.Add(New DataColumn("k1d", Type.GetType("System.Decimal")))
                dt.Columns.Add(New DataColumn("k1s", Type.GetType("System.String")))
                dt.Columns.Add(New DataColumn("k2d", Type.GetType("System.Decimal")))
                dt.Columns.Add(New DataColumn("k2s", Type.GetType("System.String")))
                dt.Columns.Add(New DataColumn("k3d", Type.GetType("System.Decimal")))
                dt.Columns.Add(New DataColumn("k3s", Type.GetType("System.String")))
                dt.Columns.Add(New DataColumn("lineNumber", Type.GetType("System.Decimal")))

                Dim dr As DataRow
                Select Case e.HV
                    Case HV.Horizontal
                        ' The loop runs over the movable columns only, and i is relative to
                        ' FixedCols. The key row is read at absolute column i + FixedCols.
                        For i As Integer = 0 To .Cols - 1 - .FixedCols
                            dr = dt.NewRow
                            If e.key1sortType = SortType.ByNumber Then
                                ' CDec parses with the current culture. Text it rejects, including
                                ' "", falls to the Catch and is stored as text or null instead, so
                                ' mixed columns never abort the sort.
                                Try
                                    dr(0) = CDec(.ValuesA.ValueString(e.key1, i + .FixedCols))
                                Catch ex As Exception
                                    dr(1) = EmptyToDbNull(.ValuesA.ValueString(e.key1, i + .FixedCols))
                                End Try
                            Else
                                dr(1) = EmptyToDbNull(.ValuesA.ValueString(e.key1, i + .FixedCols))
                            End If

                            ' Keys 2 and 3 are filled only when they are 0 or more. A -1 key
                            ' leaves both of its columns null in every DataRow, so it cannot
                            ' affect the order.
                            If e.key2 >= 0 Then
                                If e.key2sortType = SortType.ByNumber Then
                                    Try
                                        dr(2) = CDec(.ValuesA.ValueString(e.key2, i + .FixedCols))
                                    Catch ex As Exception
                                        dr(3) = EmptyToDbNull(.ValuesA.ValueString(e.key2, i + .FixedCols))
                                    End Try
                                Else
                                    dr(3) = EmptyToDbNull(.ValuesA.ValueString(e.key2, i + .FixedCols))
                                End If
                            End If

                            If e.key3 >= 0 Then
                                If e.key3sortType = SortType.ByNumber Then
                                    Try
                                        dr(4) = CDec(.ValuesA.ValueString(e.key3, i + .FixedCols))
                                    Catch ex As Exception
                                        dr(5) = EmptyToDbNull(.ValuesA.ValueString(e.key3, i + .FixedCols))
                                    End Try

                                Else
                                    dr(5) = EmptyToDbNull(.ValuesA.ValueString(e.key3, i + .FixedCols))
                                End If
                            End If

                            ' Stores the absolute column index, not i. Sort uses this value
                            ' directly as the source column when copying back.
                            dr(6) = i + .FixedCols
                            dt.Rows.Add(dr)
                        Next
                    Case HV.Vertical
                        ' The vertical case mirrors the horizontal one with the indices swapped.
                        ' It runs over the movable rows and reads each key column at absolute row
                        ' i + FixedRows.
                        For i As Integer = 0 To .Rows - 1 - .FixedRows
                            dr = dt.NewRow
                            If e.key1sortType = SortType.ByNumber Then
                                Try
                                    dr(0) = CDec(.ValuesA.ValueString(i + .FixedRows, e.key1))
                                Catch ex As Exception
                                    dr(1) = EmptyToDbNull(.ValuesA.ValueString(i + .FixedRows, e.key1))
                                End Try
                            Else
                                dr(1) = EmptyToDbNull(.ValuesA.ValueString(i + .FixedRows, e.key1))
                            End If


                            If e.key2 >= 0 Then
                                If e.key2sortType = SortType.ByNumber Then
                                    Try
                                        dr(2) = CDec(.ValuesA.ValueString(i + .FixedRows, e.key2))
                                    Catch ex As Exception
                                        dr(3) = EmptyToDbNull(.ValuesA.ValueString(i + .FixedRows, e.key2))
                                    End Try

                                Else
                                    dr(3) = EmptyToDbNull(.ValuesA.ValueString(i + .FixedRows, e.key2))
                                End If
                            End If

                            If e.key3 >= 0 Then
                                If e.key3sortType = SortType.ByNumber Then
                                    Try
                                        dr(4) = CDec(.ValuesA.ValueString(i + .FixedRows, e.key3))
                                    Catch ex As Exception
                                        dr(5) = EmptyToDbNull(.ValuesA.ValueString(i + .FixedRows, e.key3))
                                    End Try
                                Else
                                    dr(5) = EmptyToDbNull(.ValuesA.ValueString(i + .FixedRows, e.key3))
                                End If
                            End If

                            ' Stores the absolute row index, which Sort uses as the source row.
                            dr(6) = i + .FixedRows

                            dt.Rows.Add(dr)
                        Next
                End Select

                Dim dv As New DataView(dt)

                ' set the sort order
                Dim s As New StringBuilder
                ' When key1 is below 0, the expression stays empty and the view keeps insertion
                ' order, which is the grid's current order. The public overloads and MouseDown
                ' never pass a negative key1.
                If e.key1 >= 0 Then
                    Select Case e.key1sortType
                        ' ByNumber sorts on the text column first, then the number column. With
                        ' values "10", "9", "x" and "" ascending, the numbers and the empty cell
                        ' all have null text and so come first. Among those, the null number from
                        ' "" leads. The result is "", 9, 10, x, and descending gives x, 10, 9, "".
                        Case SortType.ByNumber
                            s.Append("k1s ")
                            Select Case e.key1order
                                Case SortOrder.Ascending : s.Append("ASC")
                                Case SortOrder.Descending : s.Append("DESC")
                            End Select
                            s.Append(",")
                            s.Append("k1d ")
                            Select Case e.key1order
                                Case SortOrder.Ascending : s.Append("ASC")
                                Case SortOrder.Descending : s.Append("DESC")
                            End Select
                        ' ByString sorts on the text column only. Numeric text then compares as
                        ' text, so "10" comes before "9".
                        Case SortType.ByString
                            s.Append("k1s ")
                            Select Case e.key1order
                                Case SortOrder.Ascending : s.Append("ASC")
                                Case SortOrder.Descending : s.Append("DESC")
                            End Select
                    End Select

                    ' A key 2 is added only after key 1, and a key 3 only after key 2. The
                    ' expression therefore never contains a dangling comma.
                    If e.key2 >= 0 Then
                        s.Append(",")
                        Select Case e.key2sortType
                            Case SortType.ByNumber
                                s.Append("k2s ")
                                Select Case e.key2order
                                    Case SortOrder.Ascending : s.Append("ASC")
                                    Case SortOrder.Descending : s.Append("DESC")
                                End Select
                                s.Append(",")
                                s.Append("k2d ")
                                Select Case e.key2order
                                    Case SortOrder.Ascending : s.Append("ASC")
                                    Case SortOrder.Descending : s.Append("DESC")
                                End Select
                            Case SortType.ByString
                                s.Append("k2s ")
                                Select Case e.key2order
                                    Case SortOrder.Ascending : s.Append("ASC")
                                    Case SortOrder.Descending : s.Append("DESC")
                                End Select
                        End Select

                        If e.key3 >= 0 Then
                            s.Append(",")
                            Select Case e.key3sortType
                                Case SortType.ByNumber
                                    s.Append("k3s ")
                                    Select Case e.key3order
                                        Case SortOrder.Ascending : s.Append("ASC")
                                        Case SortOrder.Descending : s.Append("DESC")
                                    End Select
                                    s.Append(",")
                                    s.Append("k3d ")
                                    Select Case e.key3order
                                        Case SortOrder.Ascending : s.Append("ASC")
                                        Case SortOrder.Descending : s.Append("DESC")
                                    End Select
                                Case SortType.ByString
                                    s.Append("k3s ")
                                    Select Case e.key3order
                                        Case SortOrder.Ascending : s.Append("ASC")
                                        Case SortOrder.Descending : s.Append("DESC")
                                    End Select
                            End Select
                        End If
                    End If
                End If

                dv.Sort = s.ToString
                Return dv
            End With
        End Function

        ''' <summary>
        ''' Performs the reorder for both directions. The keys are rows when HV is Horizontal and
        ''' columns when it is Vertical. Sort does not check the key ranges itself, so callers must
        ''' pass valid indices or -1 for unused keys 2 and 3.
        ''' </summary>
        Private Sub Sort(ByVal key1 As Integer, ByVal key1order As SortOrder, ByVal key1sorttype As SortType, ByVal key2 As Integer, ByVal key2order As SortOrder, ByVal key2sorttype As SortType, ByVal key3 As Integer, ByVal key3order As SortOrder, ByVal key3sorttype As SortType, ByVal HV As HV)
            With CKG
                Dim e As New SortEventArgs(CKG)

                ' Ensure duplicate processing is not executed
                If IsSorting Then Exit Sub

                'Line, column inspection
                Select Case HV
                    Case HV.Vertical
                        ' With no movable rows or columns there is nothing to reorder. These exits
                        ' come before IsSorting is set, so they leave it unchanged and raise no
                        ' events.
                        If CKG.Rows = CKG.FixedRows Then Exit Sub
                    Case HV.Horizontal
                        If CKG.Cols = CKG.FixedCols Then Exit Sub
                End Select

                IsSorting = True

                e.key1 = key1
                e.key2 = key2
                e.key3 = key3

                e.key1order = key1order
                e.key2order = key2order
                e.key3order = key3order

                e.key1sorttype = key1sorttype
                e.key2sorttype = key2sorttype
                e.key3sorttype = key3sorttype

                e.HV = HV

                ' Only the before-event may cancel. Cancelling resets IsSorting so that later
                ' sorts can run.
                e.CanCancelA = True
                e.CancelA = False
                .OnBeforeSort(Me, e)
                If e.CancelA Then
                    IsSorting = False
                    Exit Sub
                End If
                ' create a DataView object to sort the DataTable
                Dim dv As DataView = SortDataView(e)

                ' The backups are built before the grid's own dictionaries are cleared. The
                ' copy-back loop then reads only from these, never from cells it has already
                ' overwritten.
                Dim dicValue As New DictValue(CKG)
                Dim dicValComment As New DictValueString(CKG, -1)
                Dim dicValExpression As New DictValueString(CKG, -1)
                Dim dicValData As New DictValueString(CKG, -1)
                Dim dicIcon As New DictValueIcon(CKG, -1)
                Dim dicValToolTip As New DictValueString(CKG, -1)

                'Back up cell data
                For i As Integer = 0 To .Rows - 1
                    For j As Integer = 0 To .Cols - 1
                        dicValue.Edit(i, j, .DicValue.GetValue(i, j))
                        dicValComment.Edit(i, j, .DicValComment.GetValue(i, j))
                        dicValExpression.Edit(i, j, .DicValExpression.GetValue(i, j))
                        dicValData.Edit(i, j, .DicValData.GetValue(i, j))
                        dicIcon.Edit(i, j, .DicValIcon.GetValue(i, j))
                        dicValToolTip.Edit(i, j, .DicValCellToolTip.GetValue(i, j))
                    Next
                Next

                'Cell deletion
                Select Case e.HV
                    ' Horizontal clears every row from FixedCols onward. Fixed header rows inside
                    ' each column are included, so they travel with their column, while fixed
                    ' columns stay in place.
                    Case HV.Horizontal
                        .DicValue.Delete(0, .FixedCols, .Rows - 1, .Cols - 1)
                        .DicValComment.Delete(0, .FixedCols, .Rows - 1, .Cols - 1)
                        .DicValExpression.Delete(0, .FixedCols, .Rows - 1, .Cols - 1)
                        .DicValData.Delete(0, .FixedCols, .Rows - 1, .Cols - 1)
                        .DicValIcon.Delete(0, .FixedCols, .Rows - 1, .Cols - 1)
                        .DicValCellToolTip.Delete(0, .FixedCols, .Rows - 1, .Cols - 1)
                    ' Vertical clears every column from FixedRows onward, so row-header cells move
                    ' with their row.
                    Case HV.Vertical
                        .DicValue.Delete(.FixedRows, 0, .Rows - 1, .Cols - 1)
                        .DicValComment.Delete(.FixedRows, 0, .Rows - 1, .Cols - 1)
                        .DicValExpression.Delete(.FixedRows, 0, .Rows - 1, .Cols - 1)
                        .DicValData.Delete(.FixedRows, 0, .Rows - 1, .Cols - 1)
                        .DicValIcon.Delete(.FixedRows, 0, .Rows - 1, .Cols - 1)
                        .DicValCellToolTip.Delete(.FixedRows, 0, .Rows - 1, .Cols - 1)
                End Select

                Select Case e.HV
                    Case HV.Horizontal
                        ' Target column i + FixedCols gets the backed-up column whose index is
                        ' stored in view position i. For example, with FixedCols = 1 and a view
                        ' listing lineNumbers 3, 1, 2, column 1 receives old column 3, column 2
                        ' receives old column 1 and column 3 receives old column 2.
                        For i As Integer = 0 To dv.Count - 1
                            For j As Integer = 0 To .Rows - 1
                                .DicValue.Edit(j, i + .FixedCols, dicValue.GetValue(j, CInt(dv(i)(6))))
                                .DicValComment.Edit(j, i + .FixedCols, dicValComment.GetValue(j, CInt(dv(i)(6))))
                                .DicValExpression.Edit(j, i + .FixedCols, dicValExpression.GetValue(j, CInt(dv(i)(6))))
                                .DicValData.Edit(j, i + .FixedCols, dicValData.GetValue(j, CInt(dv(i)(6))))
                                .DicValIcon.Edit(j, i + .FixedCols, dicIcon.GetValue(j, CInt(dv(i)(6))))
                                .DicValCellToolTip.Edit(j, i + .FixedCols, dicValToolTip.GetValue(j, CInt(dv(i)(6))))
                            Next
                        Next
                    Case HV.Vertical
                        ' Target row i + FixedRows gets the backed-up row named by lineNumber at
                        ' view position i. All columns are written, including fixed ones.
                        For i As Integer = 0 To dv.Count - 1
                            For j As Integer = 0 To .Cols - 1
                                .DicValue.Edit(i + .FixedRows, j, dicValue.GetValue(CInt(dv(i)(6)), j))
                                .DicValComment.Edit(i + .FixedRows, j, dicValComment.GetValue(CInt(dv(i)(6)), j))
                                .DicValExpression.Edit(i + .FixedRows, j, dicValExpression.GetValue(CInt(dv(i)(6)), j))
                                .DicValData.Edit(i + .FixedRows, j, dicValData.GetValue(CInt(dv(i)(6)), j))
                                .DicValIcon.Edit(i + .FixedRows, j, dicIcon.GetValue(CInt(dv(i)(6)), j))
                                .DicValCellToolTip.Edit(i + .FixedRows, j, dicValToolTip.GetValue(CInt(dv(i)(6)), j))
                            Next
                        Next
                End Select

                dicValue = Nothing
                dicValComment = Nothing
                dicValExpression = Nothing
                dicValData = Nothing
                dicIcon = Nothing
                dicValToolTip = Nothing

                dv.Dispose()

                ' Resets the cursor before redrawing. MouseDown only starts a sort while the grid
                ' cursor is the default.
                .Cursor = Cursors.Default

                ' draw
                .DrawingA.Draw()

                ' Pending messages run here while IsSorting is still True, so a click handled
                ' during the pump reaches Sort and returns at the guard.
                Application.DoEvents()

                IsSorting = False

                ' The after-event is raised with cancellation turned off; the cells have already
                ' been rewritten by this point.
                e.CanCancelA = False
                e.CancelA = False
                .OnAfterSort(Me, e)

            End With
            ' Sort processing completion
        End Sub

#End Region

#Region "Sort by mouse"
        Private SortByMouseA As SortByMouseMethods
        ''' <summary>
        ''' Chooses which header clicks sort: column-header clicks for Vertical, row-header clicks
        ''' for Horizontal, both for Both.
        ''' </summary>
        Public Property SortByMouse As SortByMouseMethods
            Get
                Return SortByMouseA
            End Get
            Set(value As SortByMouseMethods)
                SortByMouseA = value
            End Set
        End Property
        Private SortTypeByMouseA As SortType
        ''' <summary>
        ''' The sort type used for all three keys of a mouse sort.
        ''' </summary>
        Public Property SortTypeByMouse As SortType
            Get
                Return SortTypeByMouseA
            End Get
            Set(value As SortType)
                SortTypeByMouseA = value
            End Set
        End Property
        Private UseLastOrderA As Boolean
        ''' <summary>
        ''' When False, each mouse sort uses only the clicked key, because slots 1 and 2 are reset
        ''' after every click. When True, earlier clicks act as secondary and tertiary keys.
        ''' </summary>
        Public Property UseLastOrder As Boolean
            Get
                Return UseLastOrderA
            End Get
            Set(value As Boolean)
                UseLastOrderA = value
            End Set
        End Property
        ''' <summary>
        ''' Resets all three slots to Key -1 so that none matches a clicked index, and marks the
        ''' history as having no direction.
        ''' </summary>
        Public Sub LastSortClear()
            LastSorts(0).Key = -1
            LastSorts(0).SortOrder = SortOrder.Descending
            LastSorts(1).Key = -1
            LastSorts(1).SortOrder = SortOrder.Descending
            LastSorts(2).Key = -1
            LastSorts(2).SortOrder = SortOrder.Descending

            LastSortHV = HVLastSort.None
        End Sub
        ''' <summary>
        ''' Restores the previous arrow cell first, so that at most one header carries an arrow.
        ''' Sorting starts only for a left click while the cursor is the default.
        ''' </summary>
        Friend Sub MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
            RestoreRememberedIcon()
            If e.Button = MouseButtons.Left AndAlso
                CKG.Cursor = Cursors.Default Then
                ' The first branch handles header rows. A click there that the SortByMouse setting
                ' does not allow falls through to the row-header test below.
                If CKG.MouseA.Row < CKG.DicGrid.FixedRows AndAlso (SortByMouseA = Grid.SortByMouseMethods.Vertical OrElse SortByMouseA = Grid.SortByMouseMethods.Both) Then 'Click on a cell in the column header
                    If CKG.MouseA.Row >= 0 Then
                        ' A click in the corner where fixed rows and fixed columns meet only
                        ' redraws.
                        If CKG.MouseA.Col >= CKG.DicGrid.FixedCols Then
                            ' Switching from a row sort to a column sort discards the old history,
                            ' because its keys were rows.
                            If LastSortHV <> HVLastSort.Vertical Then
                                LastSortClear()
                            End If

                            ' Clicking the same column again flips its order. Clicking a new
                            ' column pushes the history down one slot, dropping slot 2, and starts
                            ' the new key ascending.
                            If LastSorts(0).Key = CKG.MouseA.Col Then
                                If LastSorts(0).SortOrder = SortOrder.Ascending Then
                                    LastSorts(0).SortOrder = SortOrder.Descending
                                Else
                                    LastSorts(0).SortOrder = SortOrder.Ascending
                                End If
                            Else
                                LastSorts(2) = LastSorts(1)
                                LastSorts(1) = LastSorts(0)
                                LastSorts(0).Key = CKG.MouseA.Col
                                LastSorts(0).SortOrder = SortOrder.Ascending
                            End If

                            If UseLastOrderA = False Then
                                LastSorts(1).Key = -1
                                LastSorts(1).SortOrder = SortOrder.Descending
                                LastSorts(2).Key = -1
                                LastSorts(2).SortOrder = SortOrder.Descending
                            End If

                            ' The arrow always goes in row 0 of the clicked column, whichever
                            ' header row was clicked. The old icon and size are kept for RestoreRememberedIcon.
                            memIconRC(0) = 0 : memIconRC(1) = LastSorts(0).Key
                            memIconA = CKG.ValuesA.Icon(0, LastSorts(0).Key)
                            memIconSizeA = CKG.Cell(0, LastSorts(0).Key).IconSize
                            CKG.DicIconSize.Edit(0, LastSorts(0).Key, CellKind.Cell, IconSizes.Fix16)
                            If LastSorts(0).SortOrder = SortOrder.Ascending Then
                                CKG.ValuesA.Icon(0, LastSorts(0).Key) = My.Resources.ARWUP
                            Else
                                CKG.ValuesA.Icon(0, LastSorts(0).Key) = My.Resources.ARWDN
                            End If
                            ' The arrow is set before the sort, so it moves with column 0's row
                            ' like any other icon. This holds as long as row 0 is a fixed row,
                            ' which the horizontal branch does not move.
                            Sort(LastSorts(0).Key, LastSorts(0).SortOrder, SortTypeByMouseA, LastSorts(1).Key, LastSorts(1).SortOrder, SortTypeByMouseA, LastSorts(2).Key, LastSorts(2).SortOrder, SortTypeByMouseA, HV.Vertical)

                            LastSortHV = HVLastSort.Vertical
                        Else
                            CKG.DrawingA.Draw()
                        End If
                    End If
                ElseIf CKG.MouseA.Col < CKG.DicGrid.FixedCols AndAlso (SortByMouseA = Grid.SortByMouseMethods.Horizontal OrElse SortByMouseA = Grid.SortByMouseMethods.Both) Then 'When clicking on a cell in the row header column
                    If CKG.MouseA.Col >= 0 Then
                        If CKG.MouseA.Row >= CKG.DicGrid.FixedRows Then
                            ' Switching from column sorts to row sorts clears the history of
                            ' column keys.
                            If LastSortHV <> HVLastSort.Horizontal Then
                                LastSortClear()
                            End If
                            ' The toggle and push-down work the same way as in the column branch.
                            ' For example, clicking row 4 twice gives 4 Ascending and then 4
                            ' Descending.
                            If LastSorts(0).Key = CKG.MouseA.Row Then
                                If LastSorts(0).SortOrder = SortOrder.Ascending Then
                                    LastSorts(0).SortOrder = SortOrder.Descending
                                Else
                                    LastSorts(0).SortOrder = SortOrder.Ascending
                                End If
                            Else
                                LastSorts(2) = LastSorts(1)
                                LastSorts(1) = LastSorts(0)
                                LastSorts(0).Key = CKG.MouseA.Row
                                LastSorts(0).SortOrder = SortOrder.Ascending
                            End If

                            If UseLastOrderA = False Then
                                LastSorts(1).Key = -1
                                LastSorts(1).SortOrder = SortOrder.Descending
                                LastSorts(2).Key = -1
                                LastSorts(2).SortOrder = SortOrder.Descending
                            End If

                            ' The arrow always goes in column 0 of the clicked row, whichever
                            ' header column was clicked. The old icon and size are kept for
                            ' RestoreRememberedIcon.
                            memIconRC(1) = 0 : memIconRC(0) = LastSorts(0).Key
                            memIconA = CKG.ValuesA.Icon(LastSorts(0).Key, 0)
                            memIconSizeA = CKG.Cell(LastSorts(0).Key, 0).IconSize
                            ' Row arrows use ARWL for ascending and ARWR for descending.
                            If LastSorts(0).SortOrder = SortOrder.Ascending Then
                                CKG.ValuesA.Icon(LastSorts(0).Key, 0) = My.Resources.ARWL
                            Else
                                CKG.ValuesA.Icon(LastSorts(0).Key, 0) = My.Resources.ARWR
                            End If
                            CKG.DicIconSize.Edit(LastSorts(0).Key, 0, CellKind.Cell, IconSizes.Fix16)
                            ' The vertical counterpart passes rows as keys, with HV.Horizontal, so
                            ' the columns are reordered.
                            Sort(LastSorts(0).Key, LastSorts(0).SortOrder, SortTypeByMouseA, LastSorts(1).Key, LastSorts(1).SortOrder, SortTypeByMouseA, LastSorts(2).Key, LastSorts(2).SortOrder, SortTypeByMouseA, HV.Horizontal)
                            LastSortHV = HVLastSort.Horizontal
                        Else
                            CKG.DrawingA.Draw()
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Failures are ignored so that restoring a remembered cell can never stop the click from
        ''' being handled. A row of -1 means that no icon is remembered.
        ''' </summary>
        Private Sub RestoreRememberedIcon()
            ' Nothing is remembered, so there is nothing to restore.
            If memIconRC(0) = -1 Then Return
            Try
                CKG.ValuesA.Icon(memIconRC(0), memIconRC(1)) = memIconA
                CKG.DicIconSize.Edit(memIconRC(0), memIconRC(1), CellKind.Cell, memIconSizeA)
            Catch ex As Exception

            End Try
            memIconA = Nothing
            memIconRC(0) = -1
        End Sub
        ''' <summary>
        ''' The icon that the arrow replaced, which RestoreRememberedIcon puts back and then clears.
        ''' </summary>
        Private memIconA As Icon = Nothing
        ''' <summary>
        ''' The icon size that the remembered cell had before it was forced to Fix16.
        ''' </summary>
        Private memIconSizeA As IconSizes
        ''' <summary>
        ''' The row and column of the cell holding the arrow. It starts with row -1, so the first
        ''' mouse-down restores nothing.
        ''' </summary>
        Private memIconRC() As Integer = {-1, 0}

#End Region

        ''' <summary>
        ''' Stores the grid that every other member works on.
        ''' </summary>
        Public Sub New(ByVal RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
        End Sub

    End Class
End Namespace
