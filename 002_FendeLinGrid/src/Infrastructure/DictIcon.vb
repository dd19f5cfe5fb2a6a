' Keeps icons for a grid at three levels: single cells, whole rows or columns, and one default
' template. Every entry is keyed by the Int64 that KeyInt64 builds from row, column and kind. Cell
' icons live in DictionaryA; row and column icons live in DictionaryRC together with a priority
' order. GetValue resolves a cell in this order: the cell's own icon, then whichever of its row or
' column was set later, then the template. Edit and Delete report each stored or removed key to
' DicGrid under this instance's bit mask. Add and Remove re-key entries when rows or columns are
' inserted or deleted, so stored icons stay with their rows and columns.
Namespace Infrastructure
	''' <summary>セル・行・列ごとのアイコン管理</summary>
	Friend Class DictIcon
		''' <summary>
		''' Shared grid context: it supplies DicGrid (size and bit flags), SeqPriorityOrder,
		''' DeleteRatio and the error resources used below.
		''' </summary>
		Private ReadOnly CKG As RaltaLia
		Private ReadOnly CkgKsFunc As KsFunction
		''' <summary>
		''' Cell-level icons. Row and column icons go in DictionaryRC instead, so a cell lookup
		''' never picks up a row or column entry by mistake.
		''' </summary>
		Private ReadOnly DictionaryA As New Dictionary(Of Int64, Icon)
		Private ReadOnly DictionaryRC As New Dictionary(Of Int64, RCValue)
		''' <summary>
		''' Single-bit mask, 2 ^ bitFlg from the constructor, sent to DicGrid on every cell, row or
		''' column edit and delete so the grid can mark which keys carry a value from this instance.
		''' </summary>
		Private ReadOnly BitFlgA As Int64
		''' <summary>
		''' Fallback icon, returned whenever no cell, row or column entry decides the result. It is
		''' set only through Edit with DefaultCell.
		''' </summary>
		Private TemplateVal As Icon = Nothing
		Private ReadOnly FramePosA As FramePosition

		Friend ReadOnly Property BitFlg() As Int64
			Get
				Return BitFlgA
			End Get
		End Property

		''' <summary>
		''' Row entries are looked up with -1 as the column. On False, value and priorityOrder are
		''' left as the caller passed them.
		''' </summary>
		Friend Function TryGetRowValue(row As Integer, ByRef value As Icon, ByRef priorityOrder As Integer) As Boolean
			Dim rcv As RCValue = Nothing
			If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, -1, CellKind.Row), rcv) Then
				value = rcv.Value
				priorityOrder = rcv.PriorityOrder
				Return True
			Else
				Return False
			End If
		End Function

		Friend Function TryGetColValue(Col As Integer, ByRef value As Icon, ByRef priorityOrder As Integer) As Boolean
			Dim rcv As RCValue = Nothing
			If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(-1, Col, CellKind.Column), rcv) Then
				value = rcv.Value
				priorityOrder = rcv.PriorityOrder
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Reads only an explicit cell entry. There is no fallback to the row, column or template,
		''' unlike GetValue.
		''' </summary>
		Friend Function TryGetCellValue(row As Integer, col As Integer, ByRef value As Icon) As Boolean
			Return DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Cell), value)
		End Function

		''' <summary>
		''' Row and Column kinds fall back straight to TemplateVal. Cell kinds resolve through cell,
		''' then row or column by priority, then template. DefaultCell and any other kind return
		''' TemplateVal.
		''' </summary>
		Friend Function GetValue(row As Integer, col As Integer, cellTypeA As CellKind) As Icon
			Select Case cellTypeA
				Case CellKind.Row, CellKind.Column
					Dim rcv As RCValue = Nothing
					If DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), rcv) Then
						Return rcv.Value
					Else
						Return TemplateVal
					End If
				Case CellKind.Cell
					Dim ic As Icon = Nothing
					If DictionaryA.TryGetValue(CkgKsFunc.KeyInt64(row, col, cellTypeA), ic) Then
						Return ic
					Else
						Dim rowValue As RCValue = Nothing
						Dim colValue As RCValue = Nothing
						' RCValue is a structure, so a failed TryGetValue leaves it at its default
						' with PriorityOrder 0. Setting -1 marks the side as missing, so it cannot
						' outrank a stored order of 0 or more.
						If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Row), rowValue) Then
							rowValue.PriorityOrder = -1
						End If
						If Not DictionaryRC.TryGetValue(CkgKsFunc.KeyInt64(row, col, CellKind.Column), colValue) Then
							colValue.PriorityOrder = -1
						End If
						' Example: row set with order 5 and column with order 7 gives the column
						' icon. With neither set, both are -1, the tie falls through, and
						' TemplateVal is returned. Equal stored orders also yield TemplateVal.
						If rowValue.PriorityOrder > colValue.PriorityOrder Then
							Return rowValue.Value
						ElseIf colValue.PriorityOrder > rowValue.PriorityOrder Then
							Return colValue.Value
						Else
							Return TemplateVal
						End If
					End If
				Case CellKind.DefaultCell
					Return TemplateVal
				Case Else
					Return TemplateVal
			End Select
		End Function

		''' <summary>
		''' Records an icon for a cell, a whole row or column, or the template. Only cell, row and
		''' column edits are reported to DicGrid.
		''' </summary>
		Friend Sub Edit(row As Integer, col As Integer, cellTypeA As CellKind, newValue As Icon)
			Select Case cellTypeA
				Case CellKind.Row, CellKind.Column
					Dim key As Int64 = CkgKsFunc.KeyInt64(row, col, cellTypeA)
					Dim rcv As RCValue
					' Each row or column edit draws a new sequence number, so the most recent of a
					' cell's row and column edits wins in GetValue.
					rcv.PriorityOrder = CKG.SeqPriorityOrder()
					rcv.Value = newValue
					DictionaryRC(key) = rcv
					CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)
					' After a row or column is set, the existing cell icons in it are deleted so
					' the new row or column icon shows through. For a row, the range area is
					' (row-row)*Cols = 0, so the range Delete takes its key-scan branch.
					If CKG.DicGrid.Cols > 0 AndAlso CKG.DicGrid.Rows > 0 Then
						Select Case cellTypeA
							Case CellKind.Row
								Delete(row, 0, row, CKG.DicGrid.Cols, CellKind.Cell)
							Case CellKind.Column
								Delete(0, col, CKG.DicGrid.Rows, col, CellKind.Cell)
						End Select
					End If
				Case CellKind.Cell
					Dim key As Int64 = CkgKsFunc.KeyInt64(row, col, cellTypeA)
					DictionaryA(key) = newValue
					CKG.DicGrid.EditBitFLG(key, cellTypeA, BitFlgA)
				Case CellKind.DefaultCell
					TemplateVal = newValue
			End Select
		End Sub

		''' <summary>
		''' Keys at or above this threshold are removed from DictionaryRC, all others from
		''' DictionaryA. A key absent from the chosen dictionary is ignored by Remove.
		''' </summary>
		Friend Sub DelByDicIndex(key As Int64)
			If key >= 1000000000000000000L Then
				DictionaryRC.Remove(key)
			Else
				DictionaryA.Remove(key)
			End If
		End Sub

		''' <summary>
		''' Removes one stored entry and clears this instance's bit for the same key in DicGrid,
		''' keeping both sides in step.
		''' </summary>
		Private Sub Delete(key As Int64, cellTypeA As CellKind)
			DelByDicIndex(key)
			CKG.DicGrid.DeleteBitFLG(key, cellTypeA, BitFlgA)
		End Sub

		Friend Sub Delete(row As Integer, col As Integer, cellTypeA As CellKind)
			Delete(CkgKsFunc.KeyInt64(row, col, cellTypeA), cellTypeA)
		End Sub

		''' <summary>
		''' Deletes every entry of the given kind inside the inclusive range row1..row2, col1..col2.
		''' </summary>
		Friend Sub Delete(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, cellTypeA As CellKind)
			'セルタイプが行または列の場合は、もう一方の項番は不問
			Select Case cellTypeA
				Case CellKind.Column
					row1 = -1
					row2 = -1
				Case CellKind.Row
					col1 = -1
					col2 = -1
				Case CellKind.DefaultCell
					' The key for 0,0 of kind DefaultCell is deleted.
					' TemplateVal itself is not touched.
					Delete(0, 0, cellTypeA)
					Return
			End Select

			' Because the other index is forced to -1 for rows and columns, the inner loop below
			' runs once per index: a Row delete of rows 3..5 visits keys (3,-1), (4,-1) and
			' (5,-1).
			Dim keys(-1) As Int64
			' Row and column deletes visit every index in the range, since only cell keys are
			' scanned. For cells it compares the stored count times DeleteRatio with the range area.
			If cellTypeA = CellKind.Row OrElse cellTypeA = CellKind.Column OrElse DictionaryA.Count * CKG.DeleteRatio < (row2 - row1) * (col2 - col1) Then
				For row As Integer = row1 To row2
					For col As Integer = col1 To col2
						Delete(row, col, cellTypeA)
					Next
				Next
			Else
				' The keys are copied out first because Delete removes from DictionaryA inside the
				' loop, and changing a Dictionary while enumerating its Keys would throw.
				ReDim keys(DictionaryA.Count)
				DictionaryA.Keys.CopyTo(keys, 0)

				For i As Integer = 0 To keys.GetUpperBound(0)
					If CkgKsFunc.IsInKeyInt64(keys(i), row1, col1, row2, col2, cellTypeA) Then
						Delete(keys(i), cellTypeA)
					End If
				Next
			End If
		End Sub

		Private Sub Clear()
			DictionaryA.Clear()
		End Sub

		''' <summary>
		''' Shifts stored icons to make room for counts new rows or columns starting at firstIndex.
		''' The new positions are left empty. Only Row and Column are accepted.
		''' </summary>
		Friend Sub Add(firstIndex As Integer, counts As Integer, cellTypeA As CellKind)
			Select Case cellTypeA
				Case CellKind.Row
					' Dense path, used when there are more stored cells than positions from
					' firstIndex to the grid end minus one. It walks every position instead of
					' re-keying the stored keys.
					If DictionaryA.Count > (CKG.DicGrid.Rows - firstIndex) * CKG.DicGrid.Cols - 1 Then
						Dim keyA, keyD As Int64
						Dim ic As Icon = Nothing
						Dim rcv As RCValue = Nothing
						Dim row, col As Integer
						' Runs bottom-up so a source row is read before anything overwrites it.
						' Example: inserting 2 rows at 3 in a 10-row grid copies rows 7..3 into
						' rows 9..5. Missing sources delete the target.
						For row = CKG.DicGrid.Rows - 1 To firstIndex + counts Step -1
							'行
							keyD = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Row)
							keyA = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
							If DictionaryRC.TryGetValue(keyD, rcv) Then
								DictionaryRC(keyA) = rcv
							Else
								DictionaryRC.Remove(keyA)
							End If
							'セル
							For col = 0 To CKG.DicGrid.Cols - 1
								keyD = CkgKsFunc.KeyInt64(row - counts, col, CellKind.Cell)
								keyA = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
								If DictionaryA.TryGetValue(keyD, ic) Then
									DictionaryA(keyA) = ic
								Else
									DictionaryA.Remove(keyA)
								End If
							Next
						Next

						' The inserted rows, 3 and 4 in the example above, are then emptied of row
						' and cell entries.
						For row = firstIndex To firstIndex + counts - 1
							'行
							keyA = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
							DictionaryRC.Remove(keyA)
							'セル
							For col = 0 To CKG.DicGrid.Cols - 1
								keyA = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
								DictionaryA.Remove(keyA)
							Next
						Next
					Else
						Dim row, col As Integer
						Dim keys() As Int64
						' Sparse path: only existing keys are moved, each re-keyed to row +
						' counts. The old key is removed after the new one is written.
						If DictionaryA.Count > 0 Then
							ReDim keys(DictionaryA.Count - 1)
							DictionaryA.Keys.CopyTo(keys, 0)
							Array.Sort(keys)
							' Sorted keys are walked from the largest down. This shift relies on
							' that order to move entries before anything lands on their keys.
							For i As Integer = keys.GetUpperBound(0) To 0 Step -1
								CkgKsFunc.FromKeyInt64(keys(i), row, col)
								If row >= firstIndex Then
									DictionaryA(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Cell)) = DictionaryA(keys(i))
									DictionaryA.Remove(keys(i))
								End If
							Next
						End If
						If DictionaryRC.Count > 0 Then
							ReDim keys(DictionaryRC.Count - 1)
							DictionaryRC.Keys.CopyTo(keys, 0)
							Array.Sort(keys)
							For i As Integer = keys.GetUpperBound(0) To 0 Step -1
								' FromKeyInt64 returns the key's kind and outputs its row and
								' column. Only Row entries are shifted here; Column entries keep
								' their keys.
								If CkgKsFunc.FromKeyInt64(keys(i), row, col) = CellKind.Row Then
									If row >= firstIndex Then
										DictionaryRC(CkgKsFunc.KeyInt64(row + counts, col, CellKind.Row)) = DictionaryRC(keys(i))
										DictionaryRC.Remove(keys(i))
									End If
								End If
							Next
						End If
					End If

				Case CellKind.Column
					' Same scheme as rows, with the roles of row and column swapped and the grid's
					' Rows count as the height.
					If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
						Dim keyA, keyD As Int64
						Dim ic As Icon = Nothing
						Dim rcv As RCValue = Nothing
						Dim row, col As Integer
						For col = CKG.DicGrid.Cols - 1 To firstIndex + counts Step -1
							'列
							keyD = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Column)
							keyA = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
							If DictionaryRC.TryGetValue(keyD, rcv) Then
								DictionaryRC(keyA) = rcv
							Else
								DictionaryRC.Remove(keyA)
							End If
							'セル
							For row = 0 To CKG.DicGrid.Rows - 1
								keyD = CkgKsFunc.KeyInt64(row, col - counts, CellKind.Cell)
								keyA = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
								If DictionaryA.TryGetValue(keyD, ic) Then
									DictionaryA(keyA) = ic
								Else
									DictionaryA.Remove(keyA)
								End If
							Next
						Next

						For col = firstIndex To firstIndex + counts - 1
							'列
							keyA = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
							DictionaryRC.Remove(keyA)
							'セル
							For row = 0 To CKG.DicGrid.Rows - 1
								keyA = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
								DictionaryA.Remove(keyA)
							Next
						Next
					Else
						Dim row, col As Integer
						Dim keys() As Int64
						If DictionaryA.Count > 0 Then
							ReDim keys(DictionaryA.Count - 1)
							DictionaryA.Keys.CopyTo(keys, 0)
							Array.Sort(keys)
							For i As Integer = keys.GetUpperBound(0) To 0 Step -1
								CkgKsFunc.FromKeyInt64(keys(i), row, col)
								If col >= firstIndex Then
									DictionaryA(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Cell)) = DictionaryA(keys(i))
									DictionaryA.Remove(keys(i))
								End If
							Next
						End If
						If DictionaryRC.Count > 0 Then
							ReDim keys(DictionaryRC.Count - 1)
							DictionaryRC.Keys.CopyTo(keys, 0)
							Array.Sort(keys)
							For i As Integer = keys.GetUpperBound(0) To 0 Step -1
								If CkgKsFunc.FromKeyInt64(keys(i), row, col) = CellKind.Column Then
									If col >= firstIndex Then
										DictionaryRC(CkgKsFunc.KeyInt64(row, col + counts, CellKind.Column)) = DictionaryRC(keys(i))
										DictionaryRC.Remove(keys(i))
									End If
								End If
							Next
						End If
					End If

				' Add accepts only Row and Column. Any other kind raises InvalidOperationException
				' with the Err029 resource text.
				Case Else
					Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
			End Select
		End Sub

		''' <summary>
		''' Deletes the inclusive range firstIndex..lastIndex of rows or columns and moves later
		''' entries back by the range length, lastIndex - firstIndex + 1.
		''' </summary>
		Friend Sub Remove(firstIndex As Integer, lastIndex As Integer, cellTypeA As CellKind)
			Select Case cellTypeA
				Case CellKind.Row
					' Dense path: the stored cell count is compared with the positions after
					' lastIndex. Rows after the range are copied back, and a missing source
					' deletes the target.
					If DictionaryA.Count > (CKG.DicGrid.Rows - lastIndex - 1) * CKG.DicGrid.Cols - 1 Then
						Dim keyA, keyD As Int64
						Dim ic As Icon = Nothing
						Dim rcv As RCValue = Nothing
						Dim row, col As Integer
						' Runs top-down so each row is read before it is overwritten. Example:
						' removing rows 2..4 (3 rows) in a 10-row grid copies rows 5..9 into rows
						' 2..6.
						For row = lastIndex + 1 To CKG.DicGrid.Rows - 1
							'行
							keyD = CkgKsFunc.KeyInt64(row, col, CellKind.Row)
							keyA = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)
							If DictionaryRC.TryGetValue(keyD, rcv) Then
								DictionaryRC(keyA) = rcv
							Else
								DictionaryRC.Remove(keyA)
							End If
							'セル
							For col = 0 To CKG.DicGrid.Cols - 1
								keyD = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
								keyA = CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)
								If DictionaryA.TryGetValue(keyD, ic) Then
									DictionaryA(keyA) = ic
								Else
									DictionaryA.Remove(keyA)
								End If
							Next
						Next

					Else
						Dim keys() As Int64
						Dim row, col As Integer
						If DictionaryA.Count > 0 Then
							ReDim keys(DictionaryA.Count - 1)
							DictionaryA.Keys.CopyTo(keys, 0)
							Array.Sort(keys)
							' Ascending order suits a downward shift. Keys inside the range are
							' dropped, and keys after it are re-keyed by subtracting the range
							' length.
							For i As Integer = 0 To keys.GetUpperBound(0)
								CkgKsFunc.FromKeyInt64(keys(i), row, col)
								If row >= firstIndex And row <= lastIndex Then
									DictionaryA.Remove(keys(i))
								ElseIf row > lastIndex Then
									DictionaryA(CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Cell)) = DictionaryA(keys(i))
									DictionaryA.Remove(keys(i))
								End If
							Next
						End If
						If DictionaryRC.Count > 0 Then
							ReDim keys(DictionaryRC.Count - 1)
							DictionaryRC.Keys.CopyTo(keys, 0)
							Array.Sort(keys)
							For i As Integer = 0 To keys.GetUpperBound(0)
								' Only Row entries take part. Column entries in DictionaryRC keep
								' their keys.
								If CkgKsFunc.FromKeyInt64(keys(i), row, col) = CellKind.Row Then
									If row >= firstIndex And row <= lastIndex Then
										DictionaryRC.Remove(keys(i))
									ElseIf row > lastIndex Then
										DictionaryRC(CkgKsFunc.KeyInt64(row - (lastIndex - firstIndex + 1), col, CellKind.Row)) = DictionaryRC(keys(i))
										DictionaryRC.Remove(keys(i))
									End If
								End If
							Next
						End If
					End If

				Case CellKind.Column
					If DictionaryA.Count > (CKG.DicGrid.Cols - firstIndex) * CKG.DicGrid.Rows - 1 Then
						Dim keyA, keyD As Int64
						Dim ic As Icon = Nothing
						Dim rcv As RCValue = Nothing
						Dim row, col As Integer
						' Column counterpart of the row copy: columns after lastIndex move left by
						' the range length, top to bottom within each column.
						For col = lastIndex + 1 To CKG.DicGrid.Cols - 1
							'列
							keyD = CkgKsFunc.KeyInt64(row, col, CellKind.Column)
							keyA = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)
							If DictionaryRC.TryGetValue(keyD, rcv) Then
								DictionaryRC(keyA) = rcv
							Else
								DictionaryRC.Remove(keyA)
							End If
							'セル
							For row = 0 To CKG.DicGrid.Rows - 1
								keyD = CkgKsFunc.KeyInt64(row, col, CellKind.Cell)
								keyA = CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)
								If DictionaryA.TryGetValue(keyD, ic) Then
									DictionaryA(keyA) = ic
								Else
									DictionaryA.Remove(keyA)
								End If
							Next
						Next

					Else
						Dim keys() As Int64
						Dim row, col As Integer
						If DictionaryA.Count > 0 Then
							ReDim keys(DictionaryA.Count - 1)
							DictionaryA.Keys.CopyTo(keys, 0)
							Array.Sort(keys)
							' Ascending walk for the leftward shift. Cells in the removed columns
							' are deleted, and later ones are re-keyed left.
							For i As Integer = 0 To keys.GetUpperBound(0)
								CkgKsFunc.FromKeyInt64(keys(i), row, col)
								If col >= firstIndex And col <= lastIndex Then
									DictionaryA.Remove(keys(i))
								ElseIf col > lastIndex Then
									DictionaryA(CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Cell)) = DictionaryA(keys(i))
									DictionaryA.Remove(keys(i))
								End If
							Next
						End If
						If DictionaryRC.Count > 0 Then
							ReDim keys(DictionaryRC.Count - 1)
							DictionaryRC.Keys.CopyTo(keys, 0)
							Array.Sort(keys)
							For i As Integer = 0 To keys.GetUpperBound(0)
								If CkgKsFunc.FromKeyInt64(keys(i), row, col) = CellKind.Column Then
									If col >= firstIndex And col <= lastIndex Then
										DictionaryRC.Remove(keys(i))
									ElseIf col > lastIndex Then
										DictionaryRC(CkgKsFunc.KeyInt64(row, col - (lastIndex - firstIndex + 1), CellKind.Column)) = DictionaryRC(keys(i))
										DictionaryRC.Remove(keys(i))
									End If
								End If
							Next
						End If
					End If

				Case Else
					' Remove accepts only Row and Column, as Add does.
					Throw New InvalidOperationException(CKG.ResMan.GetString("Err029"))
			End Select
		End Sub

		''' <summary>
		''' Pairs a row or column icon with the sequence number from its last Edit. GetValue
		''' compares these numbers to choose between a cell's row and column.
		''' </summary>
		Private Structure RCValue
			Friend Value As Icon
			Friend PriorityOrder As Integer
		End Structure

		''' <summary>
		''' The bit index becomes a mask through a Double power and CLng: bitFlg 3 gives 2 ^ 3 =
		''' 8.0, stored as 8. FramePosA takes the optional argument, which defaults to NotFrame.
		''' </summary>
		Friend Sub New(RaltaLiaA As RaltaLia, bitFlg As Integer, Optional framePosition As FramePosition = FramePosition.NotFrame)
			CKG = RaltaLiaA
			CkgKsFunc = RaltaLiaA.KsFunction
			BitFlgA = CLng(2 ^ bitFlg)
			FramePosA = framePosition
		End Sub
	End Class
End Namespace
