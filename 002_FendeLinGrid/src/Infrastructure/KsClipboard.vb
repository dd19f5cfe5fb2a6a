' Copies a rectangle of grid cells out as tab-separated text and pastes text back into the grid.
' It also saves every cell's attributes (comment, expression, data, icon, tooltip, font and string
' format, colours, wallpaper) to a temporary binary file. ToClipboard writes the text, then
' ToKsgClip writes the file and records its path, a sequence number and a timestamp in the KsgClip
' store. FromClipBoard pastes the text values and then calls FromKsgClip, which reapplies the
' saved attributes only when the stored sequence matches this instance's last copy. The With*
' flags choose which saved attributes a paste applies, and IsMyClipboard compares the stored
' timestamp with this instance's last copy time.
Imports System.Runtime.InteropServices

Namespace Infrastructure
Public Class KsClipboard

	'  クラスの説明: Ksg形式のデータをクリップボードに受け渡しするときの機能を提供するクラス

	'  作成日： 2023/07/05 (Wed)

	'------------------------------------------------------------------------------
	'    メンバ変数
	'------------------------------------------------------------------------------
	Private MyClipTime As Date
	''' <summary>
	''' Counts this instance's copies, starting at 0 and going up by one before each file is
	''' written, so the first file carries 1; FromKsgClip only reads a file whose stored sequence
	''' equals this value.
	''' </summary>
	Private MyClipSeqA As Int32
	''' <summary>
	''' Path of the temporary file from the latest copy; the next copy deletes it before a new
	''' temporary file is created.
	''' </summary>
	Private MyClipFileA As String


	''' <summary>
	''' Key/value store for ClipFile (path of the last file), the file path itself (its sequence as
	''' text) and Seq (copy time as an OLE Automation date string).
	''' </summary>
	Private KsgClip As ClassKsgClip

	''' <summary>
	''' The With* flags all start True and are read only by FromKsgClip, so they filter what a paste
	''' applies; ToKsgClip always writes every attribute.
	''' </summary>
	Private WithCommentA As Boolean = True
	Private WithExpressionA As Boolean = True
	Private WithDataA As Boolean = True
	Private WithIconA As Boolean = True
	Private WithCellToolTipA As Boolean = True

	Private WithFontFamilyNameA As Boolean = True
	Private WithFontSizeA As Boolean = True
	Private WithFontStyleA As Boolean = True
	Private WithFormatStringA As Boolean = True
	Private WithStringAlignmentA As Boolean = True
	Private WithStringFormatFlagsA As Boolean = True
	Private WithStringLineAlignmentA As Boolean = True
	Private WithStringTrimmingA As Boolean = True
	Private WithBackColorA As Boolean = True
	Private WithBackColorGradientA As Boolean = True
	Private WithForeColorA As Boolean = True
	Private WithWallPaperA As Boolean = True
	'------------------------------------------------------------------------------
	'    プライベートメンバ変数
	'------------------------------------------------------------------------------
	Private CKG As RaltaLia


	'---------------------------------------------------------------------------------------
	'    プロパティ
	'---------------------------------------------------------------------------------------
	''' <summary>
	''' コメントをクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithComment() As Boolean
		Get
			Return WithCommentA
		End Get
		Set(ByVal Value As Boolean)
			WithCommentA = Value
		End Set
	End Property
	''' <summary>
	''' 式をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithExpression() As Boolean
		Get
			Return WithExpressionA
		End Get
		Set(ByVal Value As Boolean)
			WithExpressionA = Value
		End Set
	End Property
	''' <summary>
	''' データをクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithData() As Boolean
		Get
			Return WithDataA
		End Get
		Set(ByVal Value As Boolean)
			WithDataA = Value
		End Set
	End Property

	''' <summary>
	''' アイコンをクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithIcon() As Boolean
		Get
			Return WithIconA
		End Get
		Set(ByVal Value As Boolean)
			WithIconA = Value
		End Set
	End Property
	''' <summary>
	''' セルツールチップをクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithCellToolTip() As Boolean
		Get
			Return WithCellToolTipA
		End Get
		Set(ByVal Value As Boolean)
			WithCellToolTipA = Value
		End Set
	End Property
	''' <summary>
	''' フォントの書式をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithFontFamilyName() As Boolean
		Get
			Return WithFontFamilyNameA
		End Get
		Set(ByVal Value As Boolean)
			WithFontFamilyNameA = Value
		End Set
	End Property
	''' <summary>
	''' フォントサイズの書式をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithFontSize() As Boolean
		Get
			Return WithFontSizeA
		End Get
		Set(ByVal Value As Boolean)
			WithFontSizeA = Value
		End Set
	End Property
	''' <summary>
	''' フォントスタイルの書式をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithFontStyle() As Boolean
		Get
			Return WithFontStyleA
		End Get
		Set(ByVal Value As Boolean)
			WithFontStyleA = Value
		End Set
	End Property
	''' <summary>
	''' 書式文字列をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithFormatString() As Boolean
		Get
			Return WithFormatStringA
		End Get
		Set(ByVal Value As Boolean)
			WithFormatStringA = Value
		End Set
	End Property
	''' <summary>
	''' 配置（横）をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithStringAlignment() As Boolean
		Get
			Return WithStringAlignmentA
		End Get
		Set(ByVal Value As Boolean)
			WithStringAlignmentA = Value
		End Set
	End Property
	''' <summary>
	''' 書式オプションをクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithStringFormatFlags() As Boolean
		Get
			Return WithStringFormatFlagsA
		End Get
		Set(ByVal Value As Boolean)
			WithStringFormatFlagsA = Value
		End Set
	End Property
	''' <summary>
	''' 配置（縦）をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithStringLineAlignment() As Boolean
		Get
			Return WithStringLineAlignmentA
		End Get
		Set(ByVal Value As Boolean)
			WithStringLineAlignmentA = Value
		End Set
	End Property
	''' <summary>
	''' テキストトリミングをクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithStringTrimming() As Boolean
		Get
			Return WithStringTrimmingA
		End Get
		Set(ByVal Value As Boolean)
			WithStringTrimmingA = Value
		End Set
	End Property
	''' <summary>
	''' 背景色をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithBackColor() As Boolean
		Get
			Return WithBackColorA
		End Get
		Set(ByVal Value As Boolean)
			WithBackColorA = Value
		End Set
	End Property
	''' <summary>
	''' 背景色の配色方法をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithBackColorGradient() As Boolean
		Get
			Return WithBackColorGradientA
		End Get
		Set(ByVal Value As Boolean)
			WithBackColorGradientA = Value
		End Set
	End Property
	''' <summary>
	''' 文字色をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithForeColor() As Boolean
		Get
			Return WithForeColorA
		End Get
		Set(ByVal Value As Boolean)
			WithForeColorA = Value
		End Set
	End Property
	''' <summary>
	''' 壁紙をクリップボードに書き込むか否かを設定します。
	''' </summary>
	Public Property WithWallPaper() As Boolean
		Get
			Return WithWallPaperA
		End Get
		Set(ByVal Value As Boolean)
			WithWallPaperA = Value
		End Set
	End Property

	'---------------------------------------------------------------------------------------
	'    プロシージャ
	'---------------------------------------------------------------------------------------


	Private Sub MyClipSeqNext()
		' Called once per ToKsgClip before the number is written, so each saved file carries a
		' fresh sequence.
		MyClipSeqA += 1
	End Sub
	Private Function VarPtr(ByVal obj As Object) As Integer
		Dim handle As GCHandle = GCHandle.Alloc(obj, GCHandleType.Pinned)
		Dim address As Integer = handle.AddrOfPinnedObject().ToInt32()
		handle.Free()
		Return (address)
	End Function


	''' <summary>
	''' クリップボードに文字列を書き込みます。
	''' ※タブや改行文字を入れない場合は KsClipBoard クラスを使用してください。
	''' </summary>
	''' <param name="strValue"></param>
	Private Sub SetText(ByVal strValue As String)
		' Replaces the whole clipboard content with the string as plain text.
		Clipboard.SetDataObject(strValue)   '  Visual Basic originated
	End Sub
	''' <summary>
	''' クリップボードをクリアします。
	''' </summary>
	Friend Sub Clear()
		' Puts an empty string on the clipboard rather than emptying it, so GetText then returns
		' an empty string and ContainsText returns False.
		Clipboard.SetDataObject(String.Empty)
	End Sub

	''' <summary>
	''' クリップボードにテキストが存在するか否か返します。
	''' </summary>
	''' <returns></returns>
	Friend Function ContainsText() As Boolean
		' Only Unicode text is checked; an empty text entry counts the same as no text.
		If String.IsNullOrEmpty(GetText()) Then
			Return False
		Else
			Return True
		End If
	End Function
	''' <summary>
	''' クリップボードから文字列を取得します。
	''' </summary>
	''' <returns></returns>
	Private Function GetText() As String
		Dim rslt As String = String.Empty
		Dim iData As IDataObject = Clipboard.GetDataObject()   '  Visual Basic originated
		' Returns an empty string when no text format is present, or no data object at all (Mono's
		' empty clipboard).
		If iData IsNot Nothing AndAlso iData.GetDataPresent(DataFormats.UnicodeText) Then '  String 型で取得できるか
			rslt = iData.GetData(DataFormats.UnicodeText).ToString()
		Else
			rslt = String.Empty
		End If
		Return rslt
	End Function

	Friend Sub New(ByVal RaltaLiaA As RaltaLia)
		' Each instance keeps its own copy counter and file path, but the KsgClip entries it
		' writes and reads are keyed by fixed names.
		CKG = RaltaLiaA
		KsgClip = New ClassKsgClip
	End Sub

	Public Sub ToClipboard(ByVal row1 As Integer, ByVal col1 As Integer)
		' A single cell is handled as a 1×1 rectangle.
		ToClipboard(row1, col1, row1, col1)
	End Sub

	Public Sub ToClipboard(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
		' Throws InvalidAccessException before anything is touched when the grid rejects the
		' rectangle.
		If CKG.ValuesA.IsInvalidAccess(row1, col1, row2, col2) Then
			Throw New InvalidAccessException(CKG.ValuesA.IsInvalidAccessErrMessage)
		End If

		Dim I, J As Integer
		Dim TextLine As String = ""
		Dim CopiedText As String = ""
		' Builds tab-separated rows joined by CRLF; tabs inside a value are stripped, and each
		' line drops CRLF pairs after every cell is appended so values cannot break rows. For
		' values a, b / c, d in a 2×2 block the text is a, tab, b, CRLF, c, tab, d, CRLF.
		For I = row1 To row2
			TextLine = ""
			For J = col1 To col2
				If J <> col1 Then
					TextLine = TextLine & vbTab & CKG.DicValue.GetValue(I, J).Replace(vbTab, "")
				Else
					TextLine &= CKG.DicValue.GetValue(I, J).Replace(vbTab, "")
				End If
				TextLine = TextLine.Replace(vbCrLf, "")
			Next
			If I <> row1 Then
				CopiedText = CopiedText & vbCrLf & TextLine
			Else
				CopiedText &= TextLine
			End If
		Next I
		' A closing CRLF is always added; FromClipBoard leaves a blank last line out of the row
		' count, so this does not add a row.
		CopiedText &= vbCrLf
		CKG.ClipboardA.Clear()
		CKG.ClipboardA.SetText(CopiedText)

		' Runs after the text is on the clipboard, so the text and the attribute file describe the
		' same rectangle.
		ToKsgClip(row1, col1, row2, col2)
	End Sub
	Private Sub ToKsgClip(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
		' Only the previous file of this instance is removed; files written by other instances are
		' left.
		If IO.File.Exists(MyClipFileA) Then
			IO.File.Delete(MyClipFileA)
		End If
		MyClipFileA = My.Computer.FileSystem.GetTempFileName() ' 一時ファイル名を取得する
		' GetTempFileName already creates an empty file, which is why FileMode.Open succeeds here.
		Dim fs As New IO.FileStream(MyClipFileA, IO.FileMode.Open)
		Dim bw As New IO.BinaryWriter(fs)

		Dim rowI, colJ As Int32

		Dim IByte As Byte()
		Dim ColorA As System.Drawing.Color
		Dim IconA As System.Drawing.Icon
		Dim ImageA As System.Drawing.Image

		Dim crypt As New ClassCrypt(CKG)
		MyClipSeqNext()


		' Header is sequence, row count and column count, each an Int32; FromKsgClip reads the
		' same fields in the same order.
		bw.Write(MyClipSeqA)
		bw.Write(row2 - row1 + 1)
		bw.Write(col2 - col1 + 1)

		For rowI = row1 To row2
			For colJ = col1 To col2
				' Each cell record starts with its absolute row and column; FromKsgClip places
				' cells by their offset in the block, not by these numbers.
				bw.Write(rowI)
				bw.Write(colJ)
				bw.Write(crypt.Encrypt(CKG.KsFunction.NVL(CKG.DicValComment.GetValue(rowI, colJ), "")))
				bw.Write(crypt.Encrypt(CKG.KsFunction.NVL(CKG.DicValExpression.GetValue(rowI, colJ), "")))
				bw.Write(crypt.Encrypt(CKG.KsFunction.NVL(CKG.DicValData.GetValue(rowI, colJ), "")))

				' Missing per-cell styles fall back to the grid's DefaultCell values, so the file
				' always holds concrete values.
				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).IconSize, CKG.DefaultCell.IconSize))
				IconA = CKG.DicValIcon.GetValue(rowI, colJ)
				If IconA Is Nothing Then
					' An icon is stored as a length followed by its bytes; a length of 0 means no
					' icon and no bytes follow.
					bw.Write(0)
				Else
					IByte = CKG.KsFunction.IconToByte(IconA)
					bw.Write(IByte.GetLength(0))
					bw.Write(IByte)
				End If

				bw.Write(crypt.Encrypt(CKG.KsFunction.NVL(CKG.DicValCellToolTip.GetValue(rowI, colJ), "")))

				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).TextStyle.FontName, CKG.DefaultCell.TextStyle.FontName))
				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).TextStyle.FontSize, CKG.DefaultCell.TextStyle.FontSize))
				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).TextStyle.FontStyle, CKG.DefaultCell.TextStyle.FontStyle))
				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).TextStyle.FormatString, ""))

				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).TextStyle.StringAlignment, CKG.DefaultCell.TextStyle.StringAlignment))
				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).TextStyle.StringFormatFlags, CKG.DefaultCell.TextStyle.StringFormatFlags))
				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).TextStyle.StringLineAlignment, CKG.DefaultCell.TextStyle.StringLineAlignment))
				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).TextStyle.StringTrimming, CKG.DefaultCell.TextStyle.StringTrimming))

				ColorA = CKG.DicBackColor.GetValue(rowI, colJ, CellKind.Cell)
				' Colour is a flag byte: True means Color.Empty with nothing after it, False is
				' followed by A, R, G, B in that order (5 bytes in all), matching FromArgb on
				' read.
				If ColorA = System.Drawing.Color.Empty Then
					bw.Write(True)
				Else
					bw.Write(False)
					bw.Write(ColorA.A)
					bw.Write(ColorA.R)
					bw.Write(ColorA.G)
					bw.Write(ColorA.B)
				End If

				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).BackColorGradient, CKG.DefaultCell.BackColorGradient))

				ColorA = CKG.DicForeColor.GetValue(rowI, colJ, CellKind.Cell)
				If ColorA = System.Drawing.Color.Empty Then
					bw.Write(True)
				Else
					bw.Write(False)
					bw.Write(ColorA.A)
					bw.Write(ColorA.R)
					bw.Write(ColorA.G)
					bw.Write(ColorA.B)
				End If

				bw.Write(CKG.KsFunction.NVL(CKG.Cell(rowI, colJ).WallPaperPosition, CKG.DefaultCell.WallPaperPosition))
				ImageA = CKG.DicWallPaper.GetValue(rowI, colJ, CellKind.Cell)
				If ImageA Is Nothing Then
					bw.Write(0)
				Else
					IByte = CKG.KsFunction.ImageToByte(ImageA)
					' Wallpaper bytes are encrypted before their length is written, so the stored
					' length is that of the encrypted bytes.
					IByte = crypt.Encrypt(IByte)
					bw.Write(IByte.GetLength(0))
					bw.Write(IByte)
				End If
			Next
		Next

		' The file is closed before the KsgClip entries point at it, so a reader finding the path
		' always sees a finished file.
		bw.Close()
		fs.Close()
		fs.Dispose()

		KsgClip.SetEnv("ClipFile", MyClipFileA)
		' Keyed by the file path, so a sequence read later always belongs to the path stored under
		' ClipFile.
		KsgClip.SetEnv(MyClipFileA, MyClipSeqA.ToString)

		MyClipTime = Now

		' The timestamp is stored as an OLE Automation date string so IsMyClipboard can turn it
		' back into the same DateTime.
		KsgClip.SetEnv("Seq", MyClipTime.ToOADate.ToString())
	End Sub

	Public Sub FromClipBoard(ByVal row1 As Integer, ByVal col1 As Integer, ByVal withFocus As Boolean, ByVal forceRect As Boolean, ByVal forceEditable As Boolean)
		' A single target cell; the real size then comes from the clipboard text.
		FromClipBoard(row1, col1, row1, col1, withFocus, forceRect, forceEditable)
	End Sub

	Public Sub FromClipBoard(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer,
				ByVal withFocus As Boolean, ByVal forceRect As Boolean, ByVal forceEditable As Boolean)
		If CKG.ValuesA.IsInvalidAccess(row1, col1, row2, col2) Then
			Throw New InvalidAccessException(CKG.ValuesA.IsInvalidAccessErrMessage)
		End If
		' Goes through the grid's shared clipboard object; with no text at all, only the saved
		' attributes are applied to the requested rectangle.
		Dim sItem As String = CKG.ClipboardA.GetText
		If CKG.KsFunction.IsNothingOrBlank(sItem) Then	'  クリップボードにテキストがない場合、KsgClip から取得
			FromKsgClip(row1, col1, row2, col2, forceEditable)
			Exit Sub
		End If

		Dim I, J As Integer
		Dim MaxCol As Integer = 0		'  2 にすると最大が2（3個）
		' Rows come from splitting on CRLF. With text ending in CRLF the last element is blank and
		' is not counted, so two lines plus the closing CRLF give MaxRow 2.
		Dim strVar() As String = CKG.KsFunction.GetElement(sItem, vbCrLf)
		Dim sVar()() As String
		Dim MaxRow As Integer = strVar.GetUpperBound(0)
		If CKG.KsFunction.IsNothingOrBlank(strVar(MaxRow)) Then
			'最終行が空行だった場合は行数に含めない
		Else
			MaxRow += 1
		End If
		If forceRect = False Then
			' With forceRect False, the user is asked once when the row count differs; Yes sets
			' forceRect so the column check further down does not ask again.
			If row2 - row1 <> MaxRow - 1 Then
				Select Case MessageBox.Show("クリップボードに保存されているデータの大きさや形が、指定された領域と異なります。貼り付けますか?", "ご案内", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
					Case DialogResult.Yes
						forceRect = True
					Case Else
						Exit Sub
				End Select
			End If
		End If

		'  zero base のジャグ配列を取得
		ReDim sVar(MaxRow - 1)
		For I = 0 To MaxRow - 1
			' MaxCol keeps the largest upper bound over all rows, then becomes a count; rows a,
			' tab, b and c give upper bounds 1 and 0, so MaxCol is 2.
			sVar(I) = CKG.KsFunction.GetElement(strVar(I), vbTab)
			If MaxCol < sVar(I).GetUpperBound(0) Then MaxCol = sVar(I).GetUpperBound(0)
		Next I
		MaxCol += 1
		If forceRect = False Then   '  ForceRect = True だったら Yes を選んでいる
			If col2 - col1 <> MaxCol - 1 Then
				Select Case MessageBox.Show("クリップボードに保存されているデータの大きさや形が、指定された領域と異なります。貼り付けますか?", "ご案内", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
					Case DialogResult.Yes
						forceRect = True
					Case Else
						Exit Sub
				End Select
			End If
		End If

		'  貼り付ける領域の確定
		row2 = row1 + MaxRow - 1
		' The target rectangle is rebuilt from row1 and col1 with the clipboard's size, replacing
		' the caller's row2 and col2, then clipped to the last row and column of the grid.
		col2 = col1 + MaxCol - 1
		If row2 > CKG.DicGrid.Rows - 1 Then row2 = CKG.DicGrid.Rows - 1
		If col2 > CKG.DicGrid.Cols - 1 Then col2 = CKG.DicGrid.Cols - 1

		'  クリップボードのデータを書き込み

		For I = row1 To row2
			For J = col1 To col2

				' Read-only cells are skipped unless forceEditable is set.
				If forceEditable OrElse CKG.DicEditable.GetValue(I, J, CellKind.Cell) Then
					Try
						' Rows with fewer columns than MaxCol raise an index error inside the same
						' Try, so their missing cells stay unchanged.
						CKG.DicValue.Edit(I, J, sVar(I - row1)(J - col1))
					Catch ex As Exception
						'  イベントがキャンセルされた場合、Value に格納されない
					End Try
				End If
			Next J
		Next I
		' Attributes are reapplied over the same clipped rectangle after the values, and only if
		' this instance made the last copy.
		FromKsgClip(row1, col1, row2, col2, forceEditable)

		If withFocus Then
			' Focus is set on the pasted rectangle only when the caller asks for it.
			CKG.FocusingA.SetFocus(row1, col1, row2, col2, False)
		End If

	End Sub

	Private Sub FromKsgClip(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal forceEditable As Boolean)

		Dim MyClipFile As String = KsgClip.GetEnv("ClipFile", String.Empty)
		' With no entry the default is -1, which never equals this instance's counter because it
		' only goes up from 0.
		Dim MyClipSeq As Integer = KsgClip.GetEnv(MyClipFile, "-1")
		Dim savedClipSeq As DateTime = DateTime.FromOADate(CDbl(KsgClip.GetEnv("Seq", Now.AddDays(-1).ToOADate.ToString())))

		' Attributes are pasted only from this instance's latest copy and only while its temporary
		' file still exists.
		If MyClipSeq = MyClipSeqA AndAlso IO.File.Exists(MyClipFile) Then
			Dim fs As IO.FileStream
			Try
				' If the file cannot be opened, for example while another process holds it, the
				' paste of attributes is skipped without error.
				fs = New IO.FileStream(MyClipFile, IO.FileMode.Open)
			Catch ex As Exception
				Exit Sub
			End Try
			Dim br As New IO.BinaryReader(fs)

			' The sequence stored in the file must match the one kept in KsgClip; otherwise the
			' file is closed and nothing is applied.
			If MyClipSeq <> br.ReadUInt32 Then
				br.Close()
				fs.Close()
				fs.Dispose()
				Exit Sub
			End If

			Dim clip(,) As CopyData = New CopyData(,) {}

			Dim crypt As New ClassCrypt(CKG)
			Dim rowI, colJ As Integer

			Dim maxM As Integer = br.ReadInt32
			Dim maxN As Integer = br.ReadInt32
			' Zero-based block of maxM rows by maxN columns, read in the same row-major order
			' ToKsgClip wrote it.
			ReDim clip(maxM - 1, maxN - 1)

			For rowI = 0 To maxM - 1
				For colJ = 0 To maxN - 1
					Dim copyD As New CopyData
					Dim IByte As Byte()

					copyD.LoopR = br.ReadInt32
					copyD.LoopC = br.ReadInt32
					' The text fields are decrypted with a fresh ClassCrypt built from the same
					' grid as in ToKsgClip.
					copyD.Comment = crypt.Decrypt(br.ReadString)
					copyD.Expression = crypt.Decrypt(br.ReadString)
					copyD.Data = crypt.Decrypt(br.ReadString)

					copyD.IconSize = br.ReadInt32
					copyD.IconByteCounts = br.ReadInt32
					' A length of 0 leaves Icon as Nothing, and the paste then deletes the
					' target's icon.
					If copyD.IconByteCounts > 0 Then
						IByte = br.ReadBytes(copyD.IconByteCounts)
						copyD.Icon = CKG.KsFunction.IconFromByte(IByte)
					End If

					copyD.CellToolTip = crypt.Decrypt(br.ReadString)

					copyD.FontFamilyName = br.ReadString
					copyD.FontSize = br.ReadSingle
					copyD.FontStyle = br.ReadInt32
					copyD.FormatString = br.ReadString
					copyD.StringAlignment = br.ReadInt32
					copyD.StringFormatFlags = br.ReadInt32
					copyD.StringLineAlignment = br.ReadInt32
					copyD.StringTrimming = br.ReadInt32
					copyD.BackColorE = br.ReadBoolean
					If copyD.BackColorE = False Then
						' Reads A, R, G, B in the order they were written; a True flag means no
						' colour bytes follow.
						copyD.BackColor = System.Drawing.Color.FromArgb(br.ReadByte, br.ReadByte, br.ReadByte, br.ReadByte)
					Else
						copyD.BackColor = System.Drawing.Color.Empty
					End If
					copyD.BackColorGradient = br.ReadInt32
					copyD.ForeColorE = br.ReadBoolean
					If copyD.ForeColorE = False Then
						copyD.ForeColor = System.Drawing.Color.FromArgb(br.ReadByte, br.ReadByte, br.ReadByte, br.ReadByte)
					Else
						copyD.ForeColor = System.Drawing.Color.Empty
					End If
					copyD.WallPaperPosition = br.ReadInt32
					copyD.WallPaperByteCounts = br.ReadInt32
					If copyD.WallPaperByteCounts > 0 Then
						IByte = br.ReadBytes(copyD.WallPaperByteCounts)
						' Bytes are decrypted before being turned back into an image, the reverse
						' of the write order.
						IByte = crypt.Decrypt(IByte)
						copyD.WallPaper = CKG.KsFunction.ImageFromByte(IByte)
					End If

					clip(rowI, colJ) = copyD
				Next
			Next
			br.Close()
			fs.Close()
			fs.Dispose()

			' Offsets from row1 and col1 index the saved block, so the target rectangle is
			' clipped to maxM by maxN.
			If row2 > row1 + maxM - 1 Then row2 = row1 + maxM - 1
			' For a 3-row block pasted at row 5 with row2 = 9, row2 becomes 7, so offsets stay
			' inside the block.
			If col2 > col1 + maxN - 1 Then col2 = col1 + maxN - 1
			For rowI = row1 To row2
				For colJ = col1 To col2

					' Each flag below replaces one attribute; an empty saved string deletes the
					' target entry instead of storing an empty value.
					If forceEditable OrElse CKG.DicEditable.GetValue(rowI, colJ, CellKind.Cell) Then
						If WithCommentA Then
							If clip(rowI - row1, colJ - col1).Comment <> "" Then
								CKG.DicValComment.Edit(rowI, colJ, clip(rowI - row1, colJ - col1).Comment)
							Else
								CKG.DicValComment.Delete(rowI, colJ)
							End If
						End If

						If WithExpressionA Then
							If clip(rowI - row1, colJ - col1).Expression <> "" Then
								CKG.DicValExpression.Edit(rowI, colJ, clip(rowI - row1, colJ - col1).Expression)
							Else
								CKG.DicValExpression.Delete(rowI, colJ)
							End If
						End If

						If WithDataA Then
							If clip(rowI - row1, colJ - col1).Data <> "" Then
								CKG.DicValData.Edit(rowI, colJ, clip(rowI - row1, colJ - col1).Data)
							Else
								CKG.DicValData.Delete(rowI, colJ)
							End If
						End If

						If WithIconA Then
							' Icon size is copied even when the saved cell had no icon.
							CKG.DicIconSize.Edit(rowI, colJ, CellKind.Cell, clip(rowI - row1, colJ - col1).IconSize)
							If clip(rowI - row1, colJ - col1).Icon Is Nothing Then
								CKG.DicValIcon.Delete(rowI, colJ)
							Else
								CKG.DicValIcon.Edit(rowI, colJ, clip(rowI - row1, colJ - col1).Icon)
							End If
						End If

						If WithCellToolTipA Then
							If clip(rowI - row1, colJ - col1).CellToolTip <> "" Then
								CKG.DicValCellToolTip.Edit(rowI, colJ, clip(rowI - row1, colJ - col1).CellToolTip)
							Else
								CKG.DicValCellToolTip.Delete(rowI, colJ)
							End If
						End If

						If WithFontFamilyNameA Then
							' Font and string-format values are written straight into the cell's
							' TextStyle, with no delete when a value matches the default.
							CKG.Cell(rowI, colJ).TextStyle.FontName = clip(rowI - row1, colJ - col1).FontFamilyName
						End If
						If WithFontSizeA Then
							CKG.Cell(rowI, colJ).TextStyle.FontSize = clip(rowI - row1, colJ - col1).FontSize
						End If
						If WithFontStyleA Then
							CKG.Cell(rowI, colJ).TextStyle.FontStyle = clip(rowI - row1, colJ - col1).FontStyle
						End If
						If WithFormatStringA Then
							CKG.Cell(rowI, colJ).TextStyle.FormatString = clip(rowI - row1, colJ - col1).FormatString
						End If
						If WithStringAlignmentA Then
							CKG.Cell(rowI, colJ).TextStyle.StringAlignment = clip(rowI - row1, colJ - col1).StringAlignment
						End If
						If WithStringFormatFlagsA Then
							CKG.Cell(rowI, colJ).TextStyle.StringFormatFlags = clip(rowI - row1, colJ - col1).StringFormatFlags
						End If
						If WithStringLineAlignmentA Then
							CKG.Cell(rowI, colJ).TextStyle.StringLineAlignment = clip(rowI - row1, colJ - col1).StringLineAlignment
						End If
						If WithStringTrimmingA Then
							CKG.Cell(rowI, colJ).TextStyle.StringTrimming = clip(rowI - row1, colJ - col1).StringTrimming
						End If

						If WithBackColorA Then
							' Colours are stored as read, so a saved Color.Empty is written to the
							' dictionary rather than deleted.
							CKG.DicBackColor.Edit(rowI, colJ, CellKind.Cell, clip(rowI - row1, colJ - col1).BackColor)
						End If
						If WithBackColorGradientA Then
							CKG.DicBackColorGradient.Edit(rowI, colJ, CellKind.Cell, clip(rowI - row1, colJ - col1).BackColorGradient)
						End If
						If WithForeColorA Then
							CKG.DicForeColor.Edit(rowI, colJ, CellKind.Cell, clip(rowI - row1, colJ - col1).ForeColor)
						End If
						If WithWallPaperA Then
							' Wallpaper position and image travel together under one flag; a
							' missing image is stored as Nothing through Edit.
							CKG.DicWallPaperMethod.Edit(rowI, colJ, CellKind.Cell, clip(rowI - row1, colJ - col1).WallPaperPosition)
							If clip(rowI - row1, colJ - col1).WallPaper Is Nothing Then
								CKG.DicWallPaper.Edit(rowI, colJ, CellKind.Cell, Nothing)
							Else
								CKG.DicWallPaper.Edit(rowI, colJ, CellKind.Cell, clip(rowI - row1, colJ - col1).WallPaper)
							End If
						End If

					End If
				Next
			Next

		End If
	End Sub
	Friend Sub DeleteForCut(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal forceEditable As Boolean)
		Dim rowI, colJ As Int32
		For rowI = row1 To row2
			For colJ = col1 To col2
				' Every per-cell entry of each editable cell is removed, value and formats alike;
				' read-only cells are kept unless forceEditable is set.
				If forceEditable OrElse CKG.DicEditable.GetValue(rowI, colJ, CellKind.Cell) Then
					CKG.DicValue.Delete(rowI, colJ)
					CKG.DicValComment.Delete(rowI, colJ)
					CKG.DicValExpression.Delete(rowI, colJ)
					CKG.DicValData.Delete(rowI, colJ)
					CKG.DicValIcon.Delete(rowI, colJ)
					CKG.DicValCellToolTip.Delete(rowI, colJ)
					CKG.DicFont.Delete(rowI, colJ, CellKind.Cell)
					CKG.DicBackColor.Delete(rowI, colJ, CellKind.Cell)
					CKG.DicBackColorGradient.Delete(rowI, colJ, CellKind.Cell)
					CKG.DicForeColor.Delete(rowI, colJ, CellKind.Cell)
					CKG.DicStringFormat.Delete(rowI, colJ, CellKind.Cell)
					CKG.DicFormat.Delete(rowI, colJ, CellKind.Cell)
					CKG.DicWallPaper.Delete(rowI, colJ, CellKind.Cell)
					CKG.DicWallPaperMethod.Delete(rowI, colJ, CellKind.Cell)
					CKG.DicIconSize.Delete(rowI, colJ, CellKind.Cell)
				End If
			Next
		Next
	End Sub
	Friend Function IsMyClipboard() As Boolean
		Dim savedClipSeq As DateTime = DateTime.FromOADate(CDbl(KsgClip.GetEnv("Seq", Now.AddDays(-1).ToOADate.ToString())))
		Dim savedClipFile As String = KsgClip.GetEnv("ClipFile", String.Empty)
		Dim savedClipSeqA As Integer = CInt(KsgClip.GetEnv(savedClipFile, "-1"))
		' True only when the timestamp under Seq equals this instance's last copy time and a file
		' path is stored. Both sides pass through OLE Automation dates so they compare at the same
		' precision; with no entry the default of one day ago does not match.
		If DateTime.FromOADate(CDbl(KsgClip.GetEnv("Seq", Now.AddDays(-1).ToOADate.ToString()))) <> DateTime.FromOADate(MyClipTime.ToOADate()) OrElse savedClipFile = "" Then
			Return False
		Else
			Return True
		End If
	End Function

	'  クラスの説明: ClipBoard クラスで使用する CopyData クラス

	Private Class CopyData
		''' <summary>
		''' One cell read back from the file, in file order; the E flags are True when the colour
		''' was saved as Color.Empty, and ByteCounts hold the stored lengths (0 when nothing was
		''' saved).
		''' </summary>
		Public LoopR As Int32
		Public LoopC As Int32
		Public Comment As String
		Public Expression As String
		Public Data As String
		Public IconSize As Int32
		Public IconByteCounts As Int32
		Public Icon As Icon
		Public CellToolTip As String
		Public FontFamilyName As String
		Public FontSize As Single
		Public FontStyle As Int32
		Public FormatString As String
		Public StringAlignment As Int32
		Public StringFormatFlags As Int32
		Public StringLineAlignment As Int32
		Public StringTrimming As Int32
		Public BackColorE As Boolean
		Public BackColor As System.Drawing.Color
		Public BackColorGradient As Int32
		Public ForeColorE As Boolean
		Public ForeColor As System.Drawing.Color
		Public WallPaperPosition As Int32
		Public WallPaperByteCounts As Int32
		Public WallPaper As System.Drawing.Image
	End Class
End Class
End Namespace
