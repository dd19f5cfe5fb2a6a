' Gathers helper routines for the grid: colour conversion between RGB and the 0–240 HLS scale,
' splitting and rebuilding separator-delimited strings, packing a row, column or cell into one
' Int64 key, stepping to the next visible row or column, sorting a 2-D array by one field, byte
' serialisation of icons, images and strings, and evaluation of comma-separated postfix
' arithmetic. The colour-shading, grid and visibility routines read grid size, visibility flags,
' drawing style and resource messages from the RaltaLia instance passed to the constructor, so
' that instance must be in place before they run. The array-returning GetElement feeds both
' SetElement and CalcRPN.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports FendeLin.Grid.Infrastructure.KsFunction

Namespace Infrastructure

    Partial Friend Class KsFunction
        Private CKG As RaltaLia

#Region " Function (Colors) "
        ''' <summary>
        ''' Sequential layout keeps the three Shorts in declaration order. Each setter rejects
        ''' values outside 0–240, the scale SHLWAPI's HLS functions use, so a bad value fails when
        ''' it is assigned.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure ColorHLS
            Private hls_H As Short
            Private hls_S As Short
            Private hls_L As Short

            Friend Property H() As Short
                Get
                    Return Me.hls_H
                End Get
                Set(ByVal value As Short)
                    If value < 0 OrElse value > 240 Then
                        Throw New ArgumentException("Value is out of range.(Range is 0 to 240)")
                    End If
                    Me.hls_H = value
                End Set
            End Property

            Friend Property L() As Short
                Get
                    Return Me.hls_L
                End Get
                Set(ByVal value As Short)
                    If value < 0 OrElse value > 240 Then
                        Throw New ArgumentException("Value is out of range.(Range is 0 to 240)")
                    End If
                    Me.hls_L = value
                End Set
            End Property

            Friend Property S() As Short
                Get
                    Return Me.hls_S
                End Get
                Set(ByVal value As Short)
                    If value < 0 OrElse value > 240 Then
                        Throw New ArgumentException("Value is out of range.(Range is 0 to 240)")
                    End If
                    Me.hls_S = value
                End Set
            End Property
        End Structure

        ''' <summary>
        ''' Converts a COLORREF-style integer (red in the low byte) into hue, luminance and
        ''' saturation on the 0–240 scale.
        ''' </summary>
        <DllImport("SHLWAPI", EntryPoint:="ColorRGBToHLS", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
        Private Shared Sub ColorRGBToHLS(ByVal clrRGB As Integer, ByRef pwHue As Short, ByRef pwLuminance As Short, ByRef pwSaturation As Short)

        End Sub

        ''' <summary>
        ''' Inverse of ColorRGBToHLS; luminance comes before saturation in its argument list.
        ''' </summary>
        <DllImport("SHLWAPI", EntryPoint:="ColorHLSToRGB", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
        Private Shared Function ColorHLSToRGB(ByVal wHue As Short, ByVal wLuminance As Short, ByVal wSaturation As Short) _
            As Integer

        End Function

        ' SHLWAPI exists only on Windows; elsewhere (Mono) its stand-in in stubs/SHLWAPI converts.
        Private Shared ReadOnly HasShlwapi As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT

        Friend Function ColorFromHLS(ByVal hls As ColorHLS) As Color
            ' The packed RGB integer comes from SHLWAPI when HasShlwapi is set and from HLSToRGB
            ' otherwise, then ColorFromIntRGB splits it into channels with full alpha.
            Return ColorFromIntRGB(If(HasShlwapi, ColorHLSToRGB(hls.H, hls.L, hls.S), HLSToRGB(hls.H, hls.L, hls.S)))
        End Function

        Friend Function HLSfromColor(ByVal color As Color) As ColorHLS
            Dim IntRgb As Integer = IntRGBfromColor(color)
            Dim HLS As ColorHLS
            ' H, L and S are properties, so VB passes them ByRef through temporaries and writes
            ' each result back via its setter, which runs the 0–240 check.
            If HasShlwapi Then ColorRGBToHLS(IntRgb, HLS.H, HLS.L, HLS.S) Else RGBToHLS(IntRgb, HLS.H, HLS.L, HLS.S)
            Return HLS
        End Function

        Friend Function IntRGBfromColor(ByVal color As Color) As Integer
            ' RGB packs red into the low byte, green into the next and blue into the third, so
            ' Color (10, 20, 30) becomes 10 + 20·256 + 30·65536 = 1971210. Alpha is dropped.
            Return RGB(color.R, color.G, color.B)
        End Function

        Friend Function ColorFromIntRGB(ByVal IntRGB As Integer) As Color
            ' Inverse of IntRGBfromColor: each channel is masked and divided down, so 1971210
            ' gives r = 10, g = 5120 / 256 = 20, b = 1966080 / 65536 = 30.
            Dim r As Double = IntRGB And &HFFL
            Dim g As Double = (IntRGB And &HFF00L) / &H100L
            Dim b As Double = (IntRGB And &HFF0000) / &H10000
            If r < 0 Then
                r = 0
            ElseIf r > 255 Then
                r = 255
            End If
            If g < 0 Then
                g = 0
            ElseIf g > 255 Then
                g = 255
            End If
            If b < 0 Then
                b = 0
            ElseIf r > 255 Then
                b = 255
            End If
            ' Alpha is fixed at 255, so no transparency of the source colour survives a round
            ' trip.
            Return Color.FromArgb(255, CInt(r), CInt(g), CInt(b))
        End Function

        Friend Function ColorLightnessChange(ByVal originColor As Color, ByVal ratio As Single) As Color
            Dim HLS As ColorHLS = HLSfromColor(originColor)

            ' Keeping ratio within ±1 keeps the computed L within 0–240, so the L setter below
            ' cannot throw.
            If ratio > 1.0F OrElse ratio < -1.0F Then
                Throw New ArgumentException(CKG.ResMan.GetString("Err010"))
            End If

            ' A positive ratio moves L toward 240 by that fraction of the headroom, and a negative
            ' one moves it toward 0 by that fraction of L. Example: L 120 with 0.5 becomes 120 +
            ' 60 = 180, and with −0.25 it becomes 120 − 30 = 90. A ratio of 0 returns the original
            ' colour and skips the grey step.
            Select Case ratio
                Case 0
                    Return originColor
                Case Is > 0.0F
                    HLS.L = HLS.L + CShort((240 - HLS.L) * ratio)
                Case Is < 0.0F
                    HLS.L = CShort(HLS.L - HLS.L * -ratio)
            End Select
            ' When ShadowStyle is Mono the shifted colour is returned as an opaque grey.
            If CKG.DrawingA.ShadowStyle = ShadowStyles.Color Then
                Return ColorFromHLS(HLS)
            Else
                Dim newColor As Color = ColorFromHLS(HLS)
                ' The 0.3/0.59/0.11 weighting collapses the shifted colour to one grey level;
                ' (200, 100, 0) gives about 119. Any ShadowStyle other than Color takes this
                ' branch.
                Dim t As Integer = CType(0.3 * newColor.R + 0.59 * newColor.G + 0.11 * newColor.B, Integer)
                Return Color.FromArgb(t, t, t)
            End If
        End Function
#End Region

#Region " Function (String) "
        ''' <summary>
        ''' Returns replace for Nothing or DBNull. Otherwise the value is cast to T, and a value of
        ''' an incompatible type causes an invalid cast.
        ''' </summary>
        Friend Function NVL(Of T)(ByVal value As Object, ByVal replace As T) As T
            If IsNothing(value) OrElse IsDBNull(value) Then Return replace

            Return CType(value, T)
        End Function

        ''' <summary>
        ''' Byte-backed with Up = 0, so the rest follow as Cut = 1, Round4Cut5Up = 2 and
        ''' BankersRounding = 3.
        ''' </summary>
        Friend Enum RoundingMethods As Byte
            [Up] = 0 '無条件に切上げ処理
            [Cut] '無条件に切捨て処理
            Round4Cut5Up '四捨五入。５の時は常に切り上がり
            BankersRounding '偶数への丸め。5の時は整数部が偶数になる方向へ
        End Enum

        ''' <summary>
        ''' Splits on every occurrence of separator and keeps empty fields, so "a,,b" gives {"a",
        ''' "", "b"} and "a," gives {"a", ""}. An empty or Nothing parameter gives {""}, and an
        ''' empty separator returns the whole string as one element. The result always has at least
        ''' one element.
        ''' </summary>
        Friend Function GetElement(ByVal parameter As String, ByVal separator As String) As String()
            Dim indexCounter As Integer = 0 '(区切り文字で区切っていった時の)インデックスカウンター

            Dim bookMark As Integer = 0
            Dim sepLen As Integer
            Dim commPosition As Integer
            Dim [paramArray]() As String = Nothing

            'パラメータが未指定の場合 (無条件に)
            If parameter = "" Then
                ReDim [paramArray](0)
                [paramArray](0) = ""
                Return [paramArray]
            End If

            'セパレータ文字が未指定の場合 (無条件に)
            If separator = "" Then
                ReDim [paramArray](0)
                [paramArray](0) = parameter
                Return [paramArray]
            End If

            sepLen = separator.Length

            Do
                commPosition = parameter.IndexOf(separator, bookMark)
                'これ以上セパレータが見つからない場合
                If commPosition = -1 Then
                    Try
                        ' The array starts as Nothing, so GetUpperBound throws for the first field
                        ' and the catch creates a one-element array; later fields grow it by one
                        ' with Preserve.
                        ReDim Preserve [paramArray]([paramArray].GetUpperBound(0) + 1)
                    Catch ex As Exception
                        ReDim [paramArray](0)
                    End Try
                    [paramArray]([paramArray].GetUpperBound(0)) = parameter.Substring(bookMark)
                    Exit Do
                End If

                '要素の抽出
                Try
                    ReDim Preserve [paramArray]([paramArray].GetUpperBound(0) + 1)
                Catch ex As Exception
                    ReDim [paramArray](0)
                End Try
                [paramArray]([paramArray].GetUpperBound(0)) = parameter.Substring(bookMark, commPosition - bookMark)

                ' Advancing by the full separator length stops a multi-character separator from
                ' being matched again.
                bookMark = commPosition + sepLen

                indexCounter += 1
            Loop

            Return [paramArray]
        End Function

        ' 文字列から、所定の順番の要素を取り出します（非同期向け）
        Friend Function GetElement(ByVal parameter As String, ByVal separator As String, ByVal index As Integer) As String
            ' Finds the zero-based index-th field without building an array. For "a,b,c", index 1
            ' stops when the counter reaches 1 and returns "b", and index 2 ends on the last field
            ' and returns "c". Index 5 runs out of separators with the counter at 2 and returns
            ' "".
            Dim indexCounter As Integer = 0 '(区切り文字で区切っていった時の)インデックスカウンター
            Dim sepLen As Integer '区切り文字の長さ
            Dim commPosition As Integer '区切文字検索結果
            Dim bookMark As Integer = 0
            Dim resultStr As String

            'パラメータが未指定の場合 (無条件に)
            If parameter = "" Or index < 0 Then
                Return ""
            End If

            'セパレータ文字が未指定の場合 (無条件に)
            If separator = "" Then
                ' With no separator the whole string counts as element 0, but it is returned for
                ' any non-negative index.
                Return parameter
            End If

            sepLen = separator.Length

            Do
                'セパレータの検索
                commPosition = parameter.IndexOf(separator, bookMark)

                'これ以上セパレータが見つからない場合
                If commPosition = -1 OrElse indexCounter = index Then
                    Exit Do
                End If

                bookMark = commPosition + sepLen

                indexCounter += 1

            Loop

            ' A counter below index means the field does not exist. A commPosition of -1 means the
            ' wanted field is the last one, so it runs to the end of the string.
            If indexCounter < index Then
                resultStr = ""
            ElseIf commPosition = -1 Then
                resultStr = parameter.Substring(bookMark)
            Else
                resultStr = parameter.Substring(bookMark, commPosition - bookMark)
            End If

            Return resultStr

        End Function

        ' 文字列中に含む所定の順番の要素を書き換えます（非同期向け）
        Friend Function SetElement(ByVal parameter As String, ByVal newElement As Object, ByVal separator As String,
                                 ByVal index As Integer) As String

            Dim prmArray() As String
            Dim upper As Integer

            ' Splits with the array overload, replaces or appends the field, then rejoins with the
            ' same separator; a Nothing element is written as an empty field.
            prmArray = GetElement(parameter, separator)
            upper = prmArray.GetUpperBound(0)

            If newElement Is Nothing Then
                newElement = ""
            End If

            If index <= upper Then
                prmArray(index) = newElement.ToString
            Else
                ' Growing past the end leaves Nothing slots, which the join writes as empty
                ' fields, so "a,b" with index 3 and "x" becomes "a,b,,x". The index must be
                ' non-negative.
                ReDim Preserve prmArray(index)
                prmArray(index) = newElement.ToString
                upper = index
            End If

            For i As Integer = 0 To upper
                If i = 0 Then
                    parameter = prmArray(i)
                Else
                    parameter += separator & prmArray(i)
                End If
            Next

            Return parameter
        End Function

        ' 配列内の要素から文字列を生成します（非同期向け）
        Friend Function SetElement(ByVal ArrayElements() As Object, ByVal separator As String) As String
            ' Joins each element's ToString with separator. An empty array (upper bound -1) gives
            ' "", and the elements must not be Nothing.
            Dim resultStr As String = ""

            For i As Integer = 0 To ArrayElements.GetUpperBound(0)
                If i = 0 Then
                    resultStr = ArrayElements(i).ToString
                Else
                    resultStr &= separator & ArrayElements(i).ToString
                End If
            Next

            Return resultStr
        End Function

        ' 文字列が Nothing または 空文字である
        Friend Function IsNothingOrBlank(ByVal str As String) As Boolean

            ' VB's = treats Nothing as equal to "", so the first test already covers both cases.
            If str = "" OrElse str Is Nothing Then
                Return True
            Else
                Return False
            End If

        End Function
#End Region

#Region " Function (Key) "
        Friend Function FromKeyInt64(ByVal key As Int64, ByRef row As Integer, ByRef col As Integer) As CellKind

            ' Decodes a key made by KeyInt64. A key below 10^18 is a cell, with row = key ÷ 10^9
            ' rounded down and col the remainder (3000000007 → row 3, col 7). A key below 2×10^18
            ' is a row key, and anything larger is a column key. The coordinate a row or column
            ' key lacks is set to -1.
            Select Case key
                Case Is < 1000000000000000000 '行列に対応するキー
                    Dim r As Long = CType(Math.Floor(key / 1000000000), Integer)
                    row = CType(r, Integer)
                    col = CType(key - r * 1000000000, Integer)
                    Return CellKind.Cell

                Case Is < 2000000000000000000 '行に対応するキー
                    row = CType(key - 1000000000000000000, Integer)
                    col = -1
                    Return CellKind.Row

                Case Else
                    col = CType(key - 2000000000000000000, Integer)
                    row = -1
                    Return CellKind.Column

            End Select

        End Function

        ''' <summary>
        ''' Row keys are 10^18 + row, column keys 2×10^18 + col, and cell keys row × 10^9 + col, so
        ''' row 3, col 7 packs to 3000000007. A cell key decodes back correctly only while col &lt;
        ''' 10^9 and the product stays below 10^18.
        ''' </summary>
        Friend Function KeyInt64(ByVal row As Long, ByVal col As Long, ByVal cellType As CellKind) As Int64

            Select Case cellType
                Case CellKind.Row   '行に対応するキー
                    Return 1000000000000000000 + row

                Case CellKind.Column     '列に対応するキー
                    Return 2000000000000000000 + col

                Case CellKind.Cell  '行列に対応するキー
                    Return row * 1000000000 + col

                Case Else
                    Throw New InvalidOperationException("An unexpected error has occured.")

            End Select
        End Function

        ''' <summary>
        ''' Tests whether a key of the given kind lies within the inclusive ranges row1..row2 and
        ''' col1..col2, using the KeyInt64 layout. Only on a match does it write the decoded values
        ''' to the optional ByRef outputs: a row key sets only row, and a column key sets only col.
        ''' </summary>
        Friend Function IsInKeyInt64(ByVal Key As Int64, ByVal row1 As Integer, ByVal col1 As Integer,
                                   ByVal row2 As Integer, ByVal col2 As Integer, ByVal cellType As CellKind,
                                   Optional ByRef row As Integer = -1, Optional ByRef col As Integer = -1) As Boolean

            Select Case cellType
                Case CellKind.Row   '行に対応するキー
                    Dim keyInt As Double = Key - 1000000000000000000
                    If keyInt >= row1 AndAlso keyInt <= row2 Then
                        row = CType(keyInt, Integer)
                        Return True
                    Else
                        Return False
                    End If

                Case CellKind.Column     '列に対応するキー
                    Dim keyInt As Double = Key - 2000000000000000000
                    If keyInt >= col1 AndAlso keyInt <= col2 Then
                        col = CType(keyInt, Integer)
                        Return True
                    Else
                        Return False
                    End If

                Case CellKind.Cell  '行列に対応するキー
                    Dim row_ As Double = Math.Floor(Key / 1000000000)
                    Dim col_ As Double = Key - row_ * 1000000000

                    If row_ >= row1 AndAlso row_ <= row2 AndAlso col_ >= col1 AndAlso col_ <= col2 Then
                        row = CType(row_, Integer)
                        col = CType(col_, Integer)
                        Return True
                    Else
                        Return False
                    End If

                Case Else
                    Throw New InvalidOperationException("An unexpected error has occured.")

            End Select


        End Function

#End Region

#Region " Function (Grid) "
        ''' <summary>
        ''' Unlike Functions.PositionFromIndex, this returns the raw PositionInfo with its
        ''' out-of-rectangle flags, and it reports a bad column with Err038.
        ''' </summary>
        Friend Function PosFromIndex(ByVal row As Integer, ByVal col As Integer) As PositionInfo

            ' 有効範囲チェック
            If row < 0 OrElse row >= CKG.DicGrid.Rows Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err035"))
            End If
            If col < 0 OrElse col >= CKG.DicGrid.Cols Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err038"))
            End If

            Return CKG.DrawingA.DAT_DicIndexToPosition.GetValue(row, col)

        End Function

        ''' <summary>
        ''' Steps down past rows whose Row entry in DicVisible is False. If it runs off the last row
        ''' it returns the input unchanged, so getting the input back means no move. Example: with 5
        ''' rows, starting at row 2 with rows 3 and 4 hidden, the result is 2.
        ''' </summary>
        Friend Function NextVisibleRow(ByVal row As Integer) As Integer

            Dim r As Integer = row
            Do
                r += 1
                If r >= CKG.DicGrid.Rows Then
                    Return row
                End If
            Loop While CKG.DicVisible.GetValue(r, -1, CellKind.Row) = False

            Return r

        End Function
        ''' <summary>
        ''' Mirror of NextVisibleRow going up. It never lands below FixedRows and returns the input
        ''' when no visible row lies above.
        ''' </summary>
        Friend Function PreviewVisibleRow(ByVal row As Integer) As Integer

            Dim r As Integer = row
            Do
                r -= 1
                If r < CKG.DicGrid.FixedRows Then
                    Return row
                End If
            Loop While CKG.DicVisible.GetValue(r, -1, CellKind.Row) = False

            Return r

        End Function

        ''' <summary>
        ''' Same scan as NextVisibleRow, but across columns, using the Column entry of DicVisible
        ''' and stopping at Cols.
        ''' </summary>
        Friend Function NextVisibleCol(ByVal col As Integer) As Integer

            Dim c As Integer = col
            Do
                c += 1
                If c >= CKG.DicGrid.Cols Then
                    Return col
                End If
            Loop While CKG.DicVisible.GetValue(-1, c, CellKind.Column) = False

            Return c

        End Function
        ''' <summary>
        ''' Leftward counterpart that stops before FixedCols and returns col unchanged when nothing
        ''' visible is found.
        ''' </summary>
        Friend Function PreviewVisibleCol(ByVal col As Integer) As Integer

            Dim c As Integer = col
            Do
                c -= 1
                If c < CKG.DicGrid.FixedCols Then
                    Return col
                End If
            Loop While CKG.DicVisible.GetValue(-1, c, CellKind.Column) = False

            Return c

        End Function
#End Region

#Region " Sort Array"

        ''' <summary>
        ''' Quicksort over records stored column-wise: dimension 0 holds fields, dimension 1 holds
        ''' records, and key picks the field to compare. Whole records are swapped field by field
        ''' through temp, and the pivot is a copy of the middle record, so swaps cannot change it.
        ''' ByNumber compares with CLng, and any other SortType compares as strings.
        ''' </summary>
        Private Sub ArraySortA(ByRef arrayObj As Object(,), ByVal key As Integer, ByVal order As SortOrder,
                               ByVal sortType As SortType, Optional ByVal lower As Integer = -1, Optional ByVal upper As Integer = -1)
            Dim i As Integer
            Dim p As Integer
            Dim m As Integer
            Dim pivot() As Object
            Dim temp() As Object
            Dim upperData As Integer = arrayObj.GetUpperBound(0)

            ReDim pivot(upperData)
            ReDim temp(upperData)

            If lower = -1 Then
                lower = 0
            End If

            ' Passing an upper of -1 is the same as omitting it. An array with no records keeps
            ' upper at -1, so nothing is sorted.
            If upper = -1 Then
                upper = arrayObj.GetUpperBound(1)
            End If

            If Not upper = -1 Then

                For i = 0 To upperData
                    pivot(i) = arrayObj(i, (lower + upper) \ 2)
                Next

                '比較回数ループ
                p = lower
                m = upper

                ' Example, ascending by number with key values {3, 1, 2}: pivot 1 stops p at 0 and
                ' m at 1, and the swap gives {1, 3, 2}. The right part {3, 2} is then sorted,
                ' giving {1, 2, 3}.
                Do

                    If order = SortOrder.Ascending Then

                        Select Case sortType
                            Case SortType.ByNumber
                                Do While Not CLng(arrayObj(key, p)) >= CLng(pivot(key))
                                    p = p + 1
                                Loop
                                Do While Not CLng(arrayObj(key, m)) <= CLng(pivot(key))
                                    m = m - 1
                                Loop
                            Case Else
                                Do While Not (CStr(arrayObj(key, p)) >= CStr(pivot(key)))
                                    p = p + 1
                                Loop
                                Do While Not (CStr(arrayObj(key, m)) <= CStr(pivot(key)))
                                    m = m - 1
                                Loop
                        End Select

                    Else

                        Select Case sortType
                            Case SortType.ByNumber
                                Do While Not CLng(arrayObj(key, p)) <= CLng(pivot(key))
                                    p = p + 1
                                Loop
                                Do While Not CLng(arrayObj(key, m)) >= CLng(pivot(key))
                                    m = m - 1
                                Loop
                            Case Else
                                Do While Not (CStr(arrayObj(key, p)) <= CStr(pivot(key)))
                                    p = p + 1
                                Loop
                                Do While Not (CStr(arrayObj(key, m)) >= CStr(pivot(key)))
                                    m = m - 1
                                Loop
                        End Select

                    End If

                    ' Crossed pointers end the partition. Otherwise the out-of-place pair is
                    ' swapped and both pointers move inward.
                    If p < m Then
                        For i = 0 To upperData
                            temp(i) = arrayObj(i, p)
                            arrayObj(i, p) = arrayObj(i, m)
                            arrayObj(i, m) = temp(i)
                        Next
                        p = p + 1
                        m = m - 1
                    Else
                        Exit Do
                    End If

                Loop

                ' 分割統治法による再帰呼び出し
                If lower < p - 1 Then ArraySortA(arrayObj, key, order, sortType, lower, p - 1)
                ' A side is sorted again only if it holds at least two records.
                If upper > m + 1 Then ArraySortA(arrayObj, key, order, sortType, m + 1, upper)

            End If

        End Sub

#End Region

#Region " Function (Serialize) "
        Friend Function IconFromByte(ByVal ByteArray() As Byte) As Icon

            Dim f As New MemoryStream(ByteArray)
            Return New Icon(f)

        End Function

        Friend Function IconToByte(ByVal Icon As Icon) As Byte()

            Dim f As New MemoryStream()
            Icon.Save(f)
            Return f.ToArray()

        End Function

        Friend Function ImageFromByte(ByVal ByteArray() As Byte) As Image

            ' Passing False for useIcm loads the image without colour-management correction.
            Return New System.Drawing.Bitmap(New MemoryStream(ByteArray), False)

        End Function

        Friend Function ImageToByte(ByVal Image As Image) As Byte()

            Dim f As New MemoryStream()
            ' The image is always saved as BMP whatever its source format, so ImageFromByte reads
            ' back a bitmap.
            Image.Save(f, System.Drawing.Imaging.ImageFormat.Bmp)
            Return f.ToArray()

        End Function

        Friend Function ToByte(ByVal value As String) As Byte()
            Dim UTF8 As New UTF8Encoding()
            ' VB array bounds are upper bounds, so the last index is the byte count - 1.
            Dim tmp() As Byte = New Byte(UTF8.GetByteCount(value) - 1) {}
            ' Fills the exactly sized array with every character; an empty string gives a
            ' zero-length array.
            UTF8.GetBytes(value, 0, value.Length, tmp, 0)
            Return tmp
        End Function

        Friend Function FromBytes(ByVal value() As Byte) As String

            ' Any decoding failure, such as a Nothing array, yields String.Empty instead of an
            ' exception.
            Try
                Dim UTF8 As New UTF8Encoding()
                Dim tmp As String = UTF8.GetString(value)
                ' A lone zero byte maps back to String.Empty.
                If tmp = vbNullChar Then
                    tmp = String.Empty
                End If
                Return tmp
            Catch ex As Exception
                Return String.Empty
            End Try

        End Function
#End Region

#Region " Function (Others) "

        Friend Function EvalCalc(ByVal Expression As String) As Double
            ' CnvRPN's output goes to CalcRPN, which reads it as comma-separated postfix tokens.
            Return CalcRPN(CnvRPN(Expression))
        End Function

        ''' <summary>
        ''' Pairs an operator token with its precedence; a smaller Order binds tighter.
        ''' </summary>
        Private Structure Operators
            Friend OperatorName As String
            Friend Order As Integer
        End Structure

        ''' <summary>
        ''' Evaluates with a stack: numbers are pushed, and each operator pops the top two (VarA is
        ''' the deeper one) and pushes the result. "m" is Mod and "^" is power, so "3,4,+,2,*" gives
        ''' 7 and then 14. The bottom entry is returned, and any "NaN" text returns Double.NaN at
        ''' once.
        ''' </summary>
        Private Function CalcRPN(ByVal RPN As String) As Double
            Dim NumStack() As Double = {}
            Dim Result As Double
            If RPN.IndexOf("NaN") >= 0 Then
                Return Double.NaN
            End If
            Dim tokens() As String = GetElement(RPN, ",")
            For i As Integer = 0 To tokens.GetUpperBound(0)
                If IsNumeric(tokens(i)) Then
                    ReDim Preserve NumStack(NumStack.GetUpperBound(0) + 1)
                    NumStack(NumStack.GetUpperBound(0)) = CDbl(tokens(i))
                Else
                    Dim VarA As Double = NumStack(NumStack.GetUpperBound(0) - 1)
                    Dim VarB As Double = NumStack(NumStack.GetUpperBound(0))
                    ' Shrinks the stack by two. With exactly two entries the upper bound becomes
                    ' -1, an empty array, before the result is pushed back.
                    ReDim Preserve NumStack(NumStack.GetUpperBound(0) - 2)
                    Select Case tokens(i)
                        Case "*"
                            Result = VarA * VarB
                        Case "/"
                            Result = VarA / VarB
                        Case "+"
                            Result = VarA + VarB
                        Case "-"
                            Result = VarA - VarB
                        Case "m"
                            Result = VarA Mod VarB
                        Case "^"
                            Result = Math.Pow(VarA, VarB)
                    End Select
                    ReDim Preserve NumStack(NumStack.GetUpperBound(0) + 1)
                    NumStack(NumStack.GetUpperBound(0)) = Result
                End If
            Next
            Return NumStack(0)
        End Function

        ''' <summary>
        ''' True when OrgOper binds tighter than ComparOper: IsStrong("*", "+") compares 2 with 4
        ''' and is True, while equal orders such as "+" and "-" give False. Parentheses are 99, the
        ''' lowest. An unknown OrgOper throws, and an unknown ComparOper keeps order 0, so the
        ''' result is False.
        ''' </summary>
        Private Function IsStrong(ByVal OrgOper As String, ByVal ComparOper As String) As Boolean
            Dim OperatorList(7) As Operators
            OperatorList(0).OperatorName = "^"
            OperatorList(0).Order = 1
            OperatorList(1).OperatorName = "*"
            OperatorList(1).Order = 2
            OperatorList(2).OperatorName = "/"
            OperatorList(2).Order = 2
            OperatorList(3).OperatorName = "m"
            OperatorList(3).Order = 3
            OperatorList(4).OperatorName = "+"
            OperatorList(4).Order = 4
            OperatorList(5).OperatorName = "-"
            OperatorList(5).Order = 4
            OperatorList(6).OperatorName = ")"
            OperatorList(6).Order = 99
            OperatorList(7).OperatorName = "("
            OperatorList(7).Order = 99

            Dim OrgPrior, ComparPrior As Integer
            Dim Val As Boolean

            For i As Integer = 0 To 7
                If OperatorList(i).OperatorName = OrgOper Then
                    OrgPrior = OperatorList(i).Order
                    Val = True
                End If
                If OperatorList(i).OperatorName = ComparOper Then
                    ComparPrior = OperatorList(i).Order
                End If
            Next
            If Val = False Then
                Throw New ArgumentException("")
            End If
            If OrgPrior >= ComparPrior Then
                Return False
            Else
                Return True
            End If
        End Function


#End Region

        ''' <summary>
        ''' RaltaLiaA must be non-Nothing for methods that use CKG.
        ''' </summary>
        Friend Sub New(ByVal RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
        End Sub

    End Class

End Namespace
