' Gives per-cell access to a grid's value, comment, expression, text data, icon and tooltip
' stores, all held by a RaltaLia instance, and checks every coordinate against DicGrid.Rows and
' DicGrid.Cols before it reads or writes. Range overloads loop over an ordered rectangle, and
' single-cell overloads pass the same cell as both corners. The Values class also turns the value
' layer into delimited text or a 2-D array and back, and resizes the grid when it imports.
' Clipboard calls are handed on to CKG.ClipboardA. GridFrameStyle holds pen settings for one frame
' side, and a Position.All instance passes each write to all four sides. IsInvalidAccess stores a
' message that callers read right after it returns True.
Option Strict On
Option Explicit On
Imports FendeLin.Grid.Infrastructure

Namespace Infrastructure
    'コントロールモジュール
    Public Class Values
        '=====================
        '  内部参照専用変数
        '=====================
        Private CKG As RaltaLia
        ''' <summary>
        ''' Loop counters at class level, shared by every range setter below. ToCSV and ToArray
        ''' declare locals with the same names, and those locals hide these fields inside those two
        ''' methods.
        ''' </summary>
        Private LoopR As Integer
        Private LoopC As Integer

        '=====================
        '     内部変数
        '=====================
        Private CKfgDicValue As DictValue
        ''' <summary>
        ''' Stores for the non-value cell layers. Each is taken from the RaltaLia instance in the
        ''' constructor, and this class uses it only through GetValue, Edit and Delete.
        ''' </summary>
        Private CKfgDicComment As DictValueString
        Private CKfgDicExpression As DictValueString
        Private CKfgDicData As DictValueString
        Private CKfgDicIcon As DictValueIcon
        Private CKfgDicCellToolTip As DictValueString

        ''' <summary>
        ''' Holds the text of the latest IsInvalidAccess failure and is set to an empty string when
        ''' the check passes. Callers throw with it right after a True result, so any other check in
        ''' between would overwrite the message they report.
        ''' </summary>
        Friend IsInvalidAccessErrMessage As String    '内部参照用

    '==========================================================
    '                   オブジェクトアクセス
    '==========================================================

        ' セルの値をコピーする
        Public Sub CopyTo(sourceRow As Integer, sourceCol As Integer, destRow As Integer, destCol As Integer, CopyValue As Boolean, CopyComment As Boolean, CopyExpression As Boolean, CopyData As Boolean, CopyIcon As Boolean, CopyCellToolTip As Boolean)
            '---------------------------
            ' sourceRowのエラー処理
            '---------------------------
            If sourceRow < 0 OrElse sourceRow >= CKG.DicGrid.Rows Then
                ' Each coordinate is checked on its own and raises its own resource message, while
                ' the other methods share IsInvalidAccess. The bound is exclusive: with 5 rows,
                ' indexes 0 to 4 are accepted and 5 is rejected.
                Throw New ArgumentException(CKG.ResMan.GetString("Err025"))
            End If

            '---------------------------
            ' sourceColのエラー処理
            '---------------------------
            If sourceCol < 0 OrElse sourceCol >= CKG.DicGrid.Cols Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err026"))
            End If

            '---------------------------
            ' destRowのエラー処理
            '---------------------------
            If destRow < 0 OrElse destRow >= CKG.DicGrid.Rows Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err027"))
            End If

            '---------------------------
            ' destColのエラー処理
            '---------------------------
            If destCol < 0 OrElse destCol >= CKG.DicGrid.Cols Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err028"))
            End If

            ' Each enabled layer is copied through the single-cell properties, and those check the
            ' bounds again. The layers run in a fixed order, so if a later layer throws, the
            ' earlier layers are already written to the destination.
            If CopyValue Then
                ' The value goes through the single-cell ValueString setter. If the source read
                ' returns Nothing, the destination receives an empty string.
                Me.ValueString(destRow, destCol) = Me.ValueString(sourceRow, sourceCol)
            End If

            If CopyComment Then
                Me.Comment(destRow, destCol) = Me.Comment(sourceRow, sourceCol)
            End If

            If CopyExpression Then
                Me.Expression(destRow, destCol) = Me.Expression(sourceRow, sourceCol)
            End If

            If CopyData Then
                Me.Data(destRow, destCol) = Me.Data(sourceRow, sourceCol)
            End If

            If CopyIcon Then
                Me.Icon(destRow, destCol) = Me.Icon(sourceRow, sourceCol)
            End If

            If CopyCellToolTip Then
                Me.CellToolTip(destRow, destCol) = Me.CellToolTip(sourceRow, sourceCol)
            End If
        End Sub

        ' 値を削除する
        Public Sub DeleteValue(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, forceEditable As Boolean)
            Dim r, c As Integer
            ' The rectangle must be ordered (row1 <= row2 and col1 <= col2) and lie inside the
            ' grid. If not, InvalidAccessException carries the message that IsInvalidAccess just
            ' stored.
            If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

            ' With forceEditable, the whole rectangle is cleared in one store call whatever each
            ' cell's editability, and the method returns before the per-cell loop.
            If forceEditable = True Then
                CKfgDicValue.Delete(row1, col1, row2, col2)
                Exit Sub
            End If

            ' Otherwise a cell is removed only when DicEditable reports it editable as a plain
            ' cell. For rows 1 to 2 and columns 0 to 1 that makes four lookups, and a locked cell
            ' keeps its value while its neighbours are cleared.
            For r = row1 To row2
                For c = col1 To col2
                    If CKG.DicEditable.GetValue(r, c, CellKind.Cell) = True Then
                        CKfgDicValue.Delete(r, c)
                    End If
                Next
            Next
        End Sub

        Public Sub DeleteValue(row1 As Integer, col1 As Integer, forceEditable As Boolean)
            ' Single-cell form: the same cell is both corners, so the rectangle is 1x1 and the
            ' same editability rule applies.
            Me.DeleteValue(row1, col1, row1, col1, forceEditable)
        End Sub

        ' コメントを削除する
        Public Sub DeleteComment(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, forceEditable As Boolean)
            Dim r, c As Integer
            If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

            ' Uses the same forceEditable rule as DeleteValue, applied to the comment store.
            If forceEditable = True Then
                CKfgDicComment.Delete(row1, col1, row2, col2)
                Exit Sub
            End If

            For r = row1 To row2
                For c = col1 To col2
                    If CKG.DicEditable.GetValue(r, c, CellKind.Cell) = True Then
                        CKfgDicComment.Delete(r, c)
                    End If
                Next
            Next
        End Sub

        Public Sub DeleteComment(row1 As Integer, col1 As Integer, forceEditable As Boolean)
            Me.DeleteComment(row1, col1, row1, col1, forceEditable)
        End Sub

        ' 式を削除する
        Public Sub DeleteExpression(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            ' Expressions are removed with no editability check, so cells that DicEditable marks
            ' as not editable still lose their expression.
            If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
            CKfgDicExpression.Delete(row1, col1, row2, col2)
        End Sub

        Public Sub DeleteExpression(row1 As Integer, col1 As Integer)
            Me.DeleteExpression(row1, col1, row1, col1)
        End Sub

        ' テキストデータを削除する
        Public Sub DeleteData(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            ' As with DeleteExpression, no editability filter applies to text data.
            If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
            CKfgDicData.Delete(row1, col1, row2, col2)
        End Sub

        Public Sub DeleteData(row1 As Integer, col1 As Integer)
            Me.DeleteData(row1, col1, row1, col1)
        End Sub

        ' アイコンを削除する
        Public Sub DeleteIcon(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, forceEditable As Boolean)
            Dim r, c As Integer
            If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

            ' Icons follow the same forceEditable rule as values and comments.
            If forceEditable = True Then
                CKfgDicIcon.Delete(row1, col1, row2, col2)
                Exit Sub
            End If

            For r = row1 To row2
                For c = col1 To col2
                    If CKG.DicEditable.GetValue(r, c, CellKind.Cell) = True Then
                        CKfgDicIcon.Delete(r, c)
                    End If
                Next
            Next
        End Sub

        Public Sub DeleteIcon(row1 As Integer, col1 As Integer, forceEditable As Boolean)
            Me.DeleteIcon(row1, col1, row1, col1, forceEditable)
        End Sub

        ' セルのツールチップを削除する
        Public Sub DeleteCellToolTip(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            ' Tooltips are cleared across the whole range with no editability check, like
            ' expressions and data.
            If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
            CKfgDicCellToolTip.Delete(row1, col1, row2, col2)
        End Sub

        Public Sub DeleteCellToolTip(row1 As Integer, col1 As Integer)
            Me.DeleteCellToolTip(row1, col1, row1, col1)
        End Sub

        '==================
        '   オブジェクト
        '==================

        ' 値
        Default Public WriteOnly Property Value(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As Object
            Set(ByVal value As Object)
                ' Writes one value into every cell of the validated rectangle. It is stored in its
                ' ToString form, so the number 12 becomes "12" in each cell.
                If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

                For LoopR = row1 To row2
                    For LoopC = col1 To col2
                        CKfgDicValue.Edit(LoopR, LoopC, value.ToString)
                    Next
                Next
            End Set
        End Property

        ''' <summary>
        ''' Default property, so an indexer call such as Cell(r, c) reads and writes the value
        ''' store. The read returns the stored string typed as Object.
        ''' </summary>
        Default Public Property Value(row1 As Integer, col1 As Integer) As Object
            Get
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                Return CKfgDicValue.GetValue(row1, col1)
            End Get

            Set(ByVal value As Object)
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                ' Non-string values are stored as text, so writing 3.5 and reading it back gives a
                ' string formatted under the current culture.
                CKfgDicValue.Edit(row1, col1, value.ToString)
            End Set
        End Property

        '=================
        '     値文字列
        '=================
        Public WriteOnly Property ValueString(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As String
            Set(value As String)
                ' Unlike the single-cell setter, this range setter passes Nothing to the store
                ' unchanged instead of turning it into an empty string.
                If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

                For LoopR = row1 To row2
                    For LoopC = col1 To col2
                        CKfgDicValue.Edit(LoopR, LoopC, value)
                    Next
                Next
            End Set
        End Property

        Public Property ValueString(row1 As Integer, col1 As Integer) As String
            Get
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                Return CKfgDicValue.GetValue(row1, col1)
            End Get

            Set(value As String)
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

                ' Nothing becomes an empty string before it is stored, so this write never puts
                ' Nothing into the value store.
                If value Is Nothing Then
                    CKfgDicValue.Edit(row1, col1, "")
                Else
                    CKfgDicValue.Edit(row1, col1, value)
                End If
            End Set
        End Property


        ' CellValueに指定した値があればTrue、なければFalseを返す
        Public Function ContainsValue(value As String) As Boolean
            ' The search is done by the value store over its contents. No range or bounds check
            ' applies here.
            Return CKfgDicValue.ContainsValue(value)
        End Function

        '======================
        '       テキストデータ
        '======================
        Public WriteOnly Property Data(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As String
            Set(value As String)
                ' Fills every cell of the rectangle with the same text, with no editability check,
                ' in line with DeleteData.
                If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

                For LoopR = row1 To row2
                    For LoopC = col1 To col2
                        CKfgDicData.Edit(LoopR, LoopC, value)
                    Next
                Next
            End Set
        End Property

        Public Property Data(row1 As Integer, col1 As Integer) As String
            Get
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                Return CKfgDicData.GetValue(row1, col1)
            End Get

            Set(value As String)
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                ' The value is passed to the store as given; there is no Nothing-to-empty
                ' conversion here as in ValueString.
                CKfgDicData.Edit(row1, col1, value)
            End Set
        End Property

        '=====================
        '       コメント
        '=====================
        Public WriteOnly Property Comment(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As String
            Set(value As String)
                ' Range writes ignore DicEditable, while DeleteComment respects it unless
                ' forceEditable is set.
                If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

                For LoopR = row1 To row2
                    For LoopC = col1 To col2
                        CKfgDicComment.Edit(LoopR, LoopC, value)
                    Next
                Next
            End Set
        End Property

        Public Property Comment(row1 As Integer, col1 As Integer) As String
            Get
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                Return CKfgDicComment.GetValue(row1, col1)
            End Get

            Set(value As String)
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                CKfgDicComment.Edit(row1, col1, value)
            End Set
        End Property

        '=====================
        '       セルツールチップ
        '=====================
        Public WriteOnly Property CellToolTip(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As String
            Set(value As String)
                If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

                For LoopR = row1 To row2
                    For LoopC = col1 To col2
                        ' Every cell in the rectangle gets the same tooltip text.
                        CKfgDicCellToolTip.Edit(LoopR, LoopC, value)
                    Next
                Next
            End Set
        End Property

        Public Property CellToolTip(row1 As Integer, col1 As Integer) As String
            Get
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                Return CKfgDicCellToolTip.GetValue(row1, col1)
            End Get

            Set(value As String)
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                CKfgDicCellToolTip.Edit(row1, col1, value)
            End Set
        End Property

        '=====================
        '         式
        '=====================
        Public WriteOnly Property Expression(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As String
            Set(value As String)
                ' Only the text is stored. Nothing here evaluates the expression or changes the
                ' value layer.
                If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

                For LoopR = row1 To row2
                    For LoopC = col1 To col2
                        CKfgDicExpression.Edit(LoopR, LoopC, value)
                    Next
                Next
            End Set
        End Property

        Public Property Expression(row1 As Integer, col1 As Integer) As String
            Get
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                Return CKfgDicExpression.GetValue(row1, col1)
            End Get

            Set(value As String)
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                CKfgDicExpression.Edit(row1, col1, value)
            End Set
        End Property

        '=======================
        '      アイコン
        '=======================
        Public WriteOnly Property Icon(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As Icon
            Set(value As Icon)
                If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

                For LoopR = row1 To row2
                    For LoopC = col1 To col2
                        ' The same Icon argument is passed to Edit for every cell in the
                        ' rectangle.
                        CKfgDicIcon.Edit(LoopR, LoopC, value)
                    Next
                Next
            End Set
        End Property

        Public Property Icon(row1 As Integer, col1 As Integer) As Icon
            Get
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                Return CKfgDicIcon.GetValue(row1, col1)
            End Get

            Set(value As Icon)
                If Me.IsInvalidAccess(row1, col1) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)
                CKfgDicIcon.Edit(row1, col1, value)
            End Set
        End Property

        '=======================
        '     CSV
        '=======================
        ' すべての値をCSV形式の文字列で取り出す
        Public Function ToCSV() As String
            ' Whole-grid export covers rows 0 to Rows-1 and columns 0 to Cols-1. An empty grid
            ' makes a bound -1 and raises the Err047 resource message instead of returning an
            ' empty string. Tab is the default separator.
            Dim MaxRowA As Integer = CKG.DicGrid.Rows - 1
            Dim MaxColA As Integer = CKG.DicGrid.Cols - 1
            If MaxRowA < 0 Or MaxColA < 0 Then Throw New InvalidAccessException(CKG.ResMan.GetString("Err047"))
            Return Me.ToCSV(0, 0, MaxRowA, MaxColA, vbTab)
        End Function

        ' すべての値をCSV形式の文字列で取り出す
        Public Function ToCSV(separator As String) As String
            ' Same as the parameterless form but with a separator the caller chooses; the range
            ' overload rejects it if it is empty.
            Dim MaxRowA As Integer = CKG.DicGrid.Rows - 1
            Dim MaxColA As Integer = CKG.DicGrid.Cols - 1
            If MaxRowA < 0 Or MaxColA < 0 Then Throw New InvalidAccessException(CKG.ResMan.GetString("Err047"))
            Return Me.ToCSV(0, 0, MaxRowA, MaxColA, separator)
        End Function

        ' 範囲で指定された値をCSV形式の文字列で取り出す
        Public Function ToCSV(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As String
            Return Me.ToCSV(row1, col1, row2, col2, vbTab)
        End Function

        ' 範囲で指定された値をCSV形式の文字列で取り出す
        Public Function ToCSV(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, separator As String) As String
            ' These locals hide the class-level LoopR and LoopC fields, so exporting leaves the
            ' shared counters alone.
            Dim LoopR, LoopC As Integer
            Dim ReturnValueA As String = ""
            Dim valueA As String = ""

            If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

            ' An empty separator is rejected because IndexOf with an empty string returns 0 for
            ' every value, so every cell would fail the check below.
            If separator = "" Then Throw New ArgumentException("separatorが、空白です。")

            For LoopR = row1 To row2
                For LoopC = col1 To col2
                    valueA = CKfgDicValue.GetValue(LoopR, LoopC)
                    ' A cell that contains the separator or CRLF would break the row and column
                    ' layout, so export fails with the Err056 resource message. No quoting or
                    ' escaping is done.
                    If valueA.IndexOf(separator) >= 0 OrElse valueA.IndexOf(vbCrLf) >= 0 Then
                        Throw New InvalidAccessException(CKG.ResMan.GetString("Err056"))
                    End If
                    ' The separator goes only between cells. For cells a, b and c in one row the
                    ' line is a, separator, b, separator, c, with no separator at the start or
                    ' end.
                    If LoopC = col1 Then
                        ReturnValueA &= valueA
                    Else
                        ReturnValueA &= separator & valueA
                    End If
                Next
                ' CRLF is added after every row except the last. A 2x2 export with tab gives a,
                ' tab, b, CRLF, c, tab, d, with no line break at the end.
                If LoopR <> row2 Then ReturnValueA &= vbCrLf
            Next

            Return ReturnValueA
        End Function

        ' CSV形式の文字列を解析してすべてのセルに値と行／列の大きさを取り込む
        ' CKG0.Cell.FromCSV(CKG0.Cell.ToCSV)の終了直後は、意図的に変更しない限りCKG0とCKG1は同一になる
        Public Sub FromCSV(CSVString As String)
            ' Tab is the default separator, matching ToCSV's default, so text from the
            ' parameterless ToCSV can be read straight back.
            FromCSV(CSVString, vbTab)
        End Sub

        ' CSV形式の文字列を解析してすべてのセルに値と行／列の大きさを取り込む
        ' CKG0.Cell.FromCSV(CKG0.Cell.ToCSV)の終了直後は、意図的に変更しない限りCKG0とCKG1は同一になる
        Public Sub FromCSV(CSVString As String, separator As String)
            ' An empty string raises the Err047 resource message before the grid changes, so the
            ' grid keeps its size. Nothing matches here too, because VB string comparison treats
            ' Nothing as an empty string.
            If CSVString = "" Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err047"))
            End If

            ' Tracks the largest element upper bound over all rows, and the grid gets iC + 1
            ' columns from it.
            Dim iC As Integer = 0         '列の数（CSVString解析中）
            Dim nC, nR As Integer

            ' Rows are split on CRLF and each row on the separator through KsFunction.GetElement.
            ' All splitting finishes before the grid is touched, so an exception while splitting
            ' leaves the grid as it was.
            Dim RowArray() As String = CKG.KsFunction.GetElement(CSVString, vbCrLf)
            Dim TempArray(RowArray.GetUpperBound(0))() As String
            For nR = 0 To RowArray.GetUpperBound(0)
                TempArray(nR) = CKG.KsFunction.GetElement(RowArray(nR), separator)

                ' Example: if GetElement yields three elements for the first row and one for the
                ' second, the upper bounds are 2 and 0. iC ends at 2, and the grid becomes 2 rows
                ' by 3 columns.
                If iC < TempArray(nR).GetUpperBound(0) Then iC = TempArray(nR).GetUpperBound(0)
            Next

            ' The grid is first set to 0x0 and then to the parsed size, so the new dimensions
            ' start from an empty grid instead of being adjusted from the old ones.
            CKG.DicGrid.Rows = 0
            CKG.DicGrid.Cols = 0

            CKG.DicGrid.Rows = TempArray.GetUpperBound(0) + 1
            CKG.DicGrid.Cols = iC + 1

            For nR = 0 To TempArray.GetUpperBound(0)
                For nC = 0 To iC
                    ' A row shorter than the widest row runs past its last element. The exception
                    ' this raises, or any exception from Edit, is caught, and Exit For ends that
                    ' row, so its later cells are not written here. In the example above, the
                    ' second row writes only column 0.
                    Try
                        CKfgDicValue.Edit(nR, nC, ValueToCellValue(TempArray(nR)(nC)))
                    Catch ex As Exception
                        Exit For
                    End Try
                Next
            Next

        End Sub

        Public Function ToArray() As String(,)
            ' Whole-grid form of ToArray. An empty grid raises Err047, as in ToCSV.
            Dim MaxRowA As Integer = CKG.DicGrid.Rows - 1
            Dim MaxColA As Integer = CKG.DicGrid.Cols - 1
            If MaxRowA < 0 Or MaxColA < 0 Then Throw New InvalidAccessException(CKG.ResMan.GetString("Err047"))
            Return Me.ToArray(0, 0, MaxRowA, MaxColA)
        End Function

        ' 範囲で指定された値を二次元配列で返す
        Public Function ToArray(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As String(,)
            ' These locals hide the shared loop fields, as in ToCSV.
            Dim LoopR, LoopC As Integer

            If Me.IsInvalidAccess(row1, col1, row2, col2) Then Throw New InvalidAccessException(Me.IsInvalidAccessErrMessage)

            ' The array is sized to the rectangle and indexed from zero. Rows 2 to 4 and columns 1
            ' to 1 give a 3x1 array, and grid cell (3, 1) lands at (1, 0).
            Dim ReturnArray(row2 - row1, col2 - col1) As String

            For LoopR = row1 To row2
                For LoopC = col1 To col2
                    ReturnArray(LoopR - row1, LoopC - col1) = CKfgDicValue.GetValue(LoopR, LoopC)
                Next
            Next

            Return ReturnArray
        End Function

        ''' <summary>
        ''' Sets the grid to the array's dimensions and writes every element through
        ''' ValueToCellValue, so Nothing elements become empty strings. A zero-length dimension has
        ''' an upper bound of -1, which gives a grid size of 0 in that direction and no writes.
        ''' </summary>
        Public Sub FromArray(valArray(,) As String)
            Dim LoopR, LoopC As Integer
            Dim rows As Integer = valArray.GetUpperBound(0)
            Dim cols As Integer = valArray.GetUpperBound(1)

            ' As in FromCSV, the size is set to 0x0 before the new dimensions.
            CKG.DicGrid.Rows = 0
            CKG.DicGrid.Cols = 0

            CKG.DicGrid.Rows = rows + 1
            CKG.DicGrid.Cols = cols + 1

            ' There is no Try here, unlike FromCSV. An exception from Edit propagates and leaves
            ' the earlier cells already written.
            For LoopR = 0 To rows
                For LoopC = 0 To cols
                    CKfgDicValue.Edit(LoopR, LoopC, ValueToCellValue(valArray(LoopR, LoopC)))
                Next
            Next

        End Sub

        '=======================
        '     Clipboard
        '=======================

        ' 範囲で指定された値をクリップボードにコピーする
        Public Sub ToClipboard(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            ' These overloads only pass the rectangle on to CKG.ClipboardA; this class does no
            ' bounds check for clipboard calls.
            CKG.ClipboardA.ToClipboard(row1, col1, row2, col2)
        End Sub

        ' セルをクリップボードにコピーする
        Public Sub ToClipboard(row1 As Integer, col1 As Integer)
            ' Single-cell form: both corners are the same cell.
            CKG.ClipboardA.ToClipboard(row1, col1, row1, col1)
        End Sub

        ' クリップボードの内容を取り込む
        Public Sub FromClipBoard(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, withFocus As Boolean, forceRect As Boolean, forceEditable As Boolean)
            ' withFocus, forceRect and forceEditable are passed to ClipboardA unchanged.
            CKG.ClipboardA.FromClipBoard(row1, col1, row2, col2, withFocus, forceRect, forceEditable)
        End Sub

        ' クリップボードの内容を取り込む
        Public Sub FromClipBoard(row1 As Integer, col1 As Integer, withFocus As Boolean, forceRect As Boolean, forceEditable As Boolean)
            CKG.ClipboardA.FromClipBoard(row1, col1, row1, col1, withFocus, forceRect, forceEditable)
        End Sub

        '====================================================================
        '                       内部処理
        '====================================================================
        ' 値を文字列に変換する
        Private Function ValueToCellValue(value As Object) As String
            ' FromCSV and FromArray use this so that Nothing elements are stored as an empty
            ' string instead of failing on ToString.
            If value Is Nothing Then Return ""
            Return value.ToString
        End Function

        ' 引数で与えたフラグの位置にアクセスが可能な場合には「False」、可能でない場合は「True」を返す
        Friend Function IsInvalidAccess(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As Boolean
            ' Checks run in the order row1, row2, col1, col2 and stop at the first failure, so
            ' only one message is recorded. In a 3x3 grid, (0, 0, 2, 3) passes the row tests and
            ' fails on col2 because 3 >= Cols.
            If row1 < 0 OrElse row1 >= CKG.DicGrid.Rows Then
                IsInvalidAccessErrMessage = "row1が範囲を超えています。"
                Return True

            ElseIf row2 < row1 OrElse row2 >= CKG.DicGrid.Rows Then
                IsInvalidAccessErrMessage = "row2が範囲を超えているかrow1より小さい数が設定されています。.Cellクラスは、row1,row2(col1,col2)の順序を問いません。"
                Return True

            ElseIf col1 < 0 OrElse col1 >= CKG.DicGrid.Cols Then
                IsInvalidAccessErrMessage = "col1が範囲を超えています。"
                Return True

            ElseIf col2 < col1 OrElse col2 >= CKG.DicGrid.Cols Then
                IsInvalidAccessErrMessage = "col2が範囲を超えているかcol1より小さい数が設定されています。.Cellクラスは、row1,row2(col1,col2)の順序を問いません。"
                Return True
            Else
                ' Clearing the message on success keeps an older failure text out of
                ' IsInvalidAccessErrMessage.
                IsInvalidAccessErrMessage = ""        'エラーメッセージ内容を消去
                Return False
            End If
        End Function

        Friend Function IsInvalidAccess(row1 As Integer, col1 As Integer) As Boolean
            ' The single-cell check uses a 1x1 rectangle. Once row1 passes, row2 equals row1 and
            ' passes too, so only the row1 or col1 message can be reported.
            Return IsInvalidAccess(row1, col1, row1, col1)
        End Function

        '====================================================================
        '====================================================================
        '                       コンストラクト・デストラクト
        '====================================================================
        '====================================================================
        Friend Sub New(RaltaLiaA As RaltaLia)
            ' Keeps the owning RaltaLia and takes the six cell stores once. Later reads and writes
            ' use these stores, while grid size, editability and resources are read through CKG on
            ' each call.
            CKG = RaltaLiaA

            CKfgDicValue = CKG.DicValue
            CKfgDicComment = CKG.DicValComment
            CKfgDicExpression = CKG.DicValExpression
            CKfgDicData = CKG.DicValData
            CKfgDicIcon = CKG.DicValIcon
            CKfgDicCellToolTip = CKG.DicValCellToolTip
        End Sub

    End Class

    ''' <summary>
    ''' Pen settings for one side of the grid frame, chosen by the Position given at construction. A
    ''' Position.All instance keeps no settings of its own: each setter copies the value to
    ''' DicGrid's Top, Left, Right and Bottom frame styles. Each getter throws with the Err046
    ''' resource message because the four sides may hold different values.
    ''' </summary>
    Public Class GridFrameStyle
        Private CKG As RaltaLia
        Private PositionA As Position
        Private ColorA As Color
        Private WidthA As Integer
        Private CompoundArrayA() As Single
        Private DashOffsetA As Single
        Private DashPatternA() As Single
        Private DashStyleA As Drawing2D.DashStyle

        Public Property Color As Color
            Get
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                End If
                Return ColorA
            End Get
            Set(value As Color)
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    CKG.DicGrid.TopFrameStyle.Color = value
                    CKG.DicGrid.LeftFrameStyle.Color = value
                    CKG.DicGrid.RightFrameStyle.Color = value
                    CKG.DicGrid.BottomFrameStyle.Color = value
                Else
                    ColorA = value
                End If
            End Set
        End Property

        Public Property Width As Integer
            Get
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                End If
                Return WidthA
            End Get
            Set(value As Integer)
                ' Negative widths become 0 before either branch, so with Position.All each side
                ' also gets the corrected value; -3 becomes 0.
                If value < 0 Then value = 0

                Select Case PositionA
                    Case Global.FendeLin.Grid.Infrastructure.Position.All
                        CKG.DicGrid.TopFrameStyle.Width = value
                        CKG.DicGrid.LeftFrameStyle.Width = value
                        CKG.DicGrid.RightFrameStyle.Width = value
                        CKG.DicGrid.BottomFrameStyle.Width = value
                    Case Else
                        WidthA = value
                End Select
            End Set
        End Property

        Public Property CompoundArray As Single()
            Get
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                End If
                ' A compound array that was never set reads as CKG.CompoundArrayNothing instead of
                ' Nothing. DashPattern has no such substitute and can return Nothing.
                If CompoundArrayA Is Nothing Then Return CKG.CompoundArrayNothing
                Return CompoundArrayA
            End Get
            Set(value As Single())
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    CKG.DicGrid.TopFrameStyle.CompoundArray = value
                    CKG.DicGrid.LeftFrameStyle.CompoundArray = value
                    CKG.DicGrid.RightFrameStyle.CompoundArray = value
                    CKG.DicGrid.BottomFrameStyle.CompoundArray = value
                Else
                    CompoundArrayA = value
                End If
            End Set
        End Property

        Public Property DashOffset As Single
            Get
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                End If
                Return DashOffsetA
            End Get
            Set(value As Single)
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    CKG.DicGrid.TopFrameStyle.DashOffset = value
                    CKG.DicGrid.LeftFrameStyle.DashOffset = value
                    CKG.DicGrid.RightFrameStyle.DashOffset = value
                    CKG.DicGrid.BottomFrameStyle.DashOffset = value
                Else
                    DashOffsetA = value
                End If
            End Set
        End Property

        Public Property DashPattern As Single()
            Get
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                End If
                Return DashPatternA
            End Get
            Set(value As Single())
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    CKG.DicGrid.TopFrameStyle.DashPattern = value
                    CKG.DicGrid.LeftFrameStyle.DashPattern = value
                    CKG.DicGrid.RightFrameStyle.DashPattern = value
                    CKG.DicGrid.BottomFrameStyle.DashPattern = value
                Else
                    DashPatternA = value
                End If
            End Set
        End Property

        Public Property DashStyle As Drawing2D.DashStyle
            Get
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    Throw New InvalidOperationException(CKG.ResMan.GetString("Err046"))
                End If
                Return DashStyleA
            End Get
            Set(value As Drawing2D.DashStyle)
                If PositionA = Global.FendeLin.Grid.Infrastructure.Position.All Then
                    CKG.DicGrid.TopFrameStyle.DashStyle = value
                    CKG.DicGrid.LeftFrameStyle.DashStyle = value
                    CKG.DicGrid.RightFrameStyle.DashStyle = value
                    CKG.DicGrid.BottomFrameStyle.DashStyle = value
                Else
                    DashStyleA = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' position sets the mode for the object's whole life. PositionA is assigned only here, so
        ''' an All instance always forwards its writes.
        ''' </summary>
        Public Sub New(RaltaLiaA As RaltaLia, position As Position)
            CKG = RaltaLiaA
            PositionA = position
        End Sub

    End Class
End Namespace
