' Builds the layout for the visible part of the grid before it is painted. A row pass and then a
' column pass each start at index 0 for the fixed headers, jump once to the scroll origin, and
' record index, size and pixel position until the frame area is filled. A 2D array of
' RectangleStyle is then built, one per visible row and column position, with values and styles
' from the CKG dictionaries. Merged ranges are resolved to their anchor cell, and each cell's
' drawn borders and inset content rectangle are worked out. A last pass uses the merges noted
' through AddMergeAlready in MC_AlreadyMerge to give each merge start cell one content rectangle
' over its whole visible span.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports FendeLin.Grid.Infrastructure.Messages
Imports FendeLin.Grid.Infrastructure.Style

Namespace Infrastructure
Partial Public Class Drawing

	Private Sub MakeDataForCell()

		' An empty grid leaves all three arrays with no elements (upper bound -1) and hides both
		' scrollbars, so later drawing loops run zero times.
		If CKG.DicGrid.Cols <= 0 OrElse CKG.DicGrid.Rows <= 0 Then

			ReDim Preserve DAT_ArrayRow(-1)
			ReDim Preserve DAT_ArrayCol(-1)
			ReDim DAT_ArrayCell(-1, -1)
			DAT_VerticalScrollVisible = False
			DAT_HorizontalScrollVisible = False
			Exit Sub
		End If

		' An empty row or column array is given room for 101 entries. It grows in steps of 100
		' inside the loop and is trimmed to the used count afterwards.
		If DAT_ArrayRow.GetUpperBound(0) < 0 Then
			ReDim Preserve DAT_ArrayRow(100)
		End If
		If DAT_ArrayCol.GetUpperBound(0) < 0 Then
			ReDim Preserve DAT_ArrayCol(100)
		End If

		' MC_TopViewRowPosA becomes the first position with a nonzero height, and the border rules
		' below use it to find the outer edge. MC_CountsA is the last filled position, so -1 means
		' none yet.
		MC_TopViewRowPosA = -1
		MC_CountsA = -1
		MC_Index = 0
		MC_OneTime = True
		Do
			' The fixed rows are walked from 0, and on reaching FixedRows the index jumps once to
			' TopRow. For example, FixedRows=1 and TopRow=5 visit 0, 5, 6, 7 and so on. With
			' FixedRows=0 the jump happens before the first row.
			If MC_OneTime AndAlso MC_Index >= CKG.DicGrid.FixedRows Then
				MC_Index = CKG.DicGrid.TopRow
				MC_OneTime = False
			End If
			' Hidden rows get no position, so positions stay packed and can differ from row
			' indexes.
			If CKG.DicVisible.GetValue(MC_Index, -1, CellKind.Row) Then
				MC_CountsA += 1

				DAT_ArrayRow(MC_CountsA).Index = MC_Index
				DAT_ArrayRow(MC_CountsA).UserResizing = CKG.Row(MC_Index).Resizing
				DAT_ArrayRow(MC_CountsA).Size = CKG.DicHeight.GetValue(MC_Index, -1, CellKind.Row)

				' Each row starts where the previous one ends. With a top of 10 and heights 20 and
				' 25, the locations are 10, 30 and 55.
				If MC_CountsA = 0 Then
					DAT_ArrayRow(MC_CountsA).Location = DAT_GridFlameStyle.AreaRect.Top
				Else
					DAT_ArrayRow(MC_CountsA).Location = DAT_ArrayRow(MC_CountsA - 1).Location + DAT_ArrayRow(MC_CountsA - 1).Size
				End If

				If MC_TopViewRowPosA = -1 AndAlso DAT_ArrayRow(MC_CountsA).Size > 0 Then
					MC_TopViewRowPosA = MC_CountsA
				End If

				' The first row that reaches or crosses the bottom is kept, even if only partly
				' visible. The array is cut there, the vertical scrollbar is shown, and the jump
				' skips the fits-on-screen defaults below.
				If DAT_ArrayRow(MC_CountsA).Location + DAT_ArrayRow(MC_CountsA).Size >= DAT_GridFlameStyle.AreaRect.Bottom Then
					ReDim Preserve DAT_ArrayRow(MC_CountsA)
					DAT_VerticalScrollVisible = True
					DAT_RowViewMaxIndex = MC_Index
					GoTo RowLoopEnd
				Else
					If MC_CountsA >= DAT_ArrayRow.GetUpperBound(0) Then
						ReDim Preserve DAT_ArrayRow(DAT_ArrayRow.GetUpperBound(0) + 100)
					End If
				End If
			End If
			MC_Index += 1
		Loop Until MC_Index >= CKG.DicGrid.Rows
		' Reached only when every remaining row fits. Here the scrollbar is needed only if the
		' view is scrolled past the fixed rows, and the last index is the one before where the
		' loop stopped.
		ReDim Preserve DAT_ArrayRow(MC_CountsA) 'For ScrollBar Value Set 

		If CKG.DicGrid.TopRow <= CKG.DicGrid.FixedRows Then
			DAT_VerticalScrollVisible = False
		Else
			DAT_VerticalScrollVisible = True
		End If
		DAT_RowViewMaxIndex = MC_Index - 1

RowLoopEnd:
		' If every row is hidden this stays -1, and the cell build is skipped further down.
		DAT_RowViewMaxPos = MC_CountsA

		' The column pass mirrors the row pass, using FixedCols, LeftCol, widths and the left and
		' right edges of the frame area.
		MC_LeftViewColPosA = -1
		MC_CountsA = -1
		MC_Index = 0
		MC_OneTime = True
		Do
			If MC_OneTime AndAlso MC_Index >= CKG.DicGrid.FixedCols Then
				MC_Index = CKG.DicGrid.LeftCol
				MC_OneTime = False
			End If
			If CKG.DicVisible.GetValue(-1, MC_Index, CellKind.Column) Then
				MC_CountsA += 1

				DAT_ArrayCol(MC_CountsA).Index = MC_Index
				DAT_ArrayCol(MC_CountsA).UserResizing = CKG.Col(MC_Index).Resizing
				DAT_ArrayCol(MC_CountsA).Size = CKG.DicWidth.GetValue(-1, MC_Index, CellKind.Column)

				If MC_CountsA = 0 Then
					DAT_ArrayCol(MC_CountsA).Location = DAT_GridFlameStyle.AreaRect.Left
				Else
					DAT_ArrayCol(MC_CountsA).Location = DAT_ArrayCol(MC_CountsA - 1).Location + DAT_ArrayCol(MC_CountsA - 1).Size
				End If

				' MC_LeftViewColPosA marks the first column with a nonzero width; left borders at
				' or before it count as outer borders.
				If MC_LeftViewColPosA = -1 AndAlso DAT_ArrayCol(MC_CountsA).Size > 0 AndAlso CKG.DicVisible.GetValue(-1, MC_Index, CellKind.Column) Then
					MC_LeftViewColPosA = MC_CountsA
				End If

				' A partly visible last column is kept, and the horizontal scrollbar is shown.
				If DAT_ArrayCol(MC_CountsA).Location + DAT_ArrayCol(MC_CountsA).Size >= DAT_GridFlameStyle.AreaRect.Right Then
					ReDim Preserve DAT_ArrayCol(MC_CountsA)
					DAT_HorizontalScrollVisible = True
					DAT_ColViewMaxIndex = MC_Index
					GoTo ColLoopEnd
				Else
					If MC_CountsA >= DAT_ArrayCol.GetUpperBound(0) Then
						ReDim Preserve DAT_ArrayCol(DAT_ArrayCol.GetUpperBound(0) + 100)
					End If
				End If
			End If
			MC_Index += 1
		Loop Until MC_Index >= CKG.DicGrid.Cols
		ReDim Preserve DAT_ArrayCol(MC_CountsA) 'For ScrollBar Value Set 

		If CKG.DicGrid.LeftCol <= CKG.DicGrid.FixedCols Then
			DAT_HorizontalScrollVisible = False
		Else
			DAT_HorizontalScrollVisible = True
		End If
		DAT_ColViewMaxIndex = MC_Index - 1

ColLoopEnd:
		DAT_ColViewMaxPos = MC_CountsA

		' The cell array is sized by visible positions, not grid indexes. No Preserve is used, so
		' every cell from the previous layout is dropped.
		ReDim DAT_ArrayCell(DAT_RowViewMaxPos, DAT_ColViewMaxPos)

		' With no visible rows or no visible columns, the merge bookkeeping and index map are left
		' untouched.
		If DAT_RowViewMaxPos = -1 OrElse DAT_ColViewMaxPos = -1 Then
			Exit Sub
		End If

		' Merge tracking and the index-to-position map are rebuilt on every layout, since
		' scrolling changes which positions hold which cells.
		ReSetMergeAlready()
		DAT_DicIndexToPosition.Clear()

		For MC_LoopR = 0 To DAT_RowViewMaxPos
			For MC_LoopC = 0 To DAT_ColViewMaxPos

				' A new style object is made for each cell. RowPos and ColPos default to the
				' cell's own slot, and GetMergedRowCol is handed them for merged cells whose start
				' was already noted.
				DAT_ArrayCell(MC_LoopR, MC_LoopC) = New RectangleStyle

				DAT_ArrayCell(MC_LoopR, MC_LoopC).RowPos = MC_LoopR
				DAT_ArrayCell(MC_LoopR, MC_LoopC).ColPos = MC_LoopC

				DAT_ArrayCell(MC_LoopR, MC_LoopC).IsInnerFrame = True

				MC_RowIndex = DAT_ArrayRow(MC_LoopR).Index
				MC_ColIndex = DAT_ArrayCol(MC_LoopC).Index

				' The Org indices keep the real grid cell, and border widths, colors and alignment
				' are read from it. MC_RowIndex and MC_ColIndex may be moved to the merge anchor
				' for values and styles.
				MC_RowOrgIndex = MC_RowIndex
				MC_ColOrgIndex = MC_ColIndex

				MC_Merge = CKG.DicMerge.GetValue(MC_RowIndex, MC_ColIndex)
				MC_MergeDown = MC_Merge.MergeDown
				MC_MergeRight = MC_Merge.MergeRight

				' A covered cell whose anchor has not been noted yet in this pass takes the
				' anchor's merge data. This happens when the anchor is scrolled off or hidden. Its
				' spans are cut by its distance from the anchor: anchor (2,3) with MergeRight 4
				' seen first at (2,5) gives MergeRight 4-2=2.
				If MC_Merge.IsMerged Then
					If Not MergeAlready(MC_Merge.MergeRow, MC_Merge.MergeCol) Then
						MC_TempLastRow = MC_RowIndex
						MC_TempLastCol = MC_ColIndex

						MC_RowIndex = MC_Merge.MergeRow
						MC_ColIndex = MC_Merge.MergeCol

						MC_Merge = CKG.DicMerge.GetValue(MC_RowIndex, MC_ColIndex)
						MC_MergeDown = MC_Merge.MergeDown
						MC_MergeRight = MC_Merge.MergeRight

						MC_Merge.MergeRight -= MC_TempLastCol - MC_ColIndex
						MC_Merge.MergeDown -= MC_TempLastRow - MC_RowIndex
					Else
						' Here the anchor was already placed at an earlier position. This cell's
						' RowPos and ColPos are passed to GetMergedRowCol with the anchor index,
						' and the cell then points at the anchor.
						GetMergedRowCol(MC_Merge.MergeRow, MC_Merge.MergeCol, DAT_ArrayCell(MC_LoopR, MC_LoopC).RowPos, DAT_ArrayCell(MC_LoopR, MC_LoopC).ColPos)

						MC_RowIndex = MC_Merge.MergeRow
						MC_ColIndex = MC_Merge.MergeCol
					End If
				End If

				DAT_ArrayCell(MC_LoopR, MC_LoopC).RowIndex = MC_RowIndex
				DAT_ArrayCell(MC_LoopR, MC_LoopC).ColIndex = MC_ColIndex
				DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData = MC_Merge

				MC_IndexToPositionA.RowPos = MC_LoopR
				MC_IndexToPositionA.ColPos = MC_LoopC
				MC_IndexToPositionA.Merge = MC_Merge
				' The map is keyed by the effective index, so merged cells are found under their
				' anchor's row and column.
				DAT_DicIndexToPosition.Add(MC_RowIndex, MC_ColIndex, MC_IndexToPositionA)

				' Cells whose merge data still marks them as covered copy no value or style. Only
				' cells outside a merge and merge anchors carry content.
				If Not MC_Merge.IsMerged Then
					DAT_ArrayCell(MC_LoopR, MC_LoopC).BackColor = CKG.DicBackColor.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).BackColorGradient = CKG.DicBackColorGradient.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).Font = CKG.DicFont.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).Format = CKG.DicFormat.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).ForeColor = CKG.DicForeColor.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).StringFormat = CKG.DicStringFormat.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).CellType = CKG.DicCellType.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).Editable = CKG.DicEditable.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).ImeMode = CKG.DicImeMode.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)

					DAT_ArrayCell(MC_LoopR, MC_LoopC).Value = CKG.ValuesA.ValueString(MC_RowIndex, MC_ColIndex)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).Data = CKG.ValuesA.Data(MC_RowIndex, MC_ColIndex)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).Comment = CKG.ValuesA.Comment(MC_RowIndex, MC_ColIndex)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).Expression = CKG.ValuesA.Expression(MC_RowIndex, MC_ColIndex)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).Icon = CKG.ValuesA.Icon(MC_RowIndex, MC_ColIndex)
					DAT_ArrayCell(MC_LoopR, MC_LoopC).ToolTip = CKG.ValuesA.CellToolTip(MC_RowIndex, MC_ColIndex)
				End If
				' Appearance is read for every cell. When set, it adds one more pixel of inset to
				' the content rectangle on each side that has a border.
				DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance = CKG.DicAppearance.GetValue(MC_RowIndex, MC_ColIndex, CellKind.Cell)

				' Border widths come from the real cell, so each covered part of a merge keeps its
				' own outer edges.
				DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).TopFrameStyle.Width
				DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).LeftFrameStyle.Width
				DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomWidth = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).BottomFrameStyle.Width
				DAT_ArrayCell(MC_LoopR, MC_LoopC).RightWidth = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).RightFrameStyle.Width

				DAT_ArrayCell(MC_LoopR, MC_LoopC).StringAlignment = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).TextStyle.StringAlignment

				' All four edges start as drawn and are switched off by the rules below. Inner top
				' and left edges are left to the neighbor's bottom and right edges, so each shared
				' line is drawn once.
				MC_DrawFlameA.Top = True
				MC_DrawFlameA.Left = True
				MC_DrawFlameA.Right = True
				MC_DrawFlameA.Bottom = True

				' For a merge anchor, a top edge on the first visible row is halved when the grid
				' frame has a top width (3 becomes Floor(1.5)=1). Otherwise the top edge is not
				' drawn, and the left edge follows the same rule.
				If MC_Merge.IsMerge Then

					If MC_LoopR <= MC_TopViewRowPosA Then
						If CKG.Grid.TopFrameStyle.Width > 0 Then
							DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth = Math.Floor(DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth / 2)
						End If
					Else
						MC_DrawFlameA.Top = False
					End If

					If MC_LoopC <= MC_LeftViewColPosA Then
						If CKG.Grid.LeftFrameStyle.Width > 0 Then
							DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth = Math.Floor(DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth / 2)
						End If
					Else
						MC_DrawFlameA.Left = False
					End If

					' An anchor that spans further right or down has its inner right or bottom
					' width set to zero, so no line splits the merged area.
					If MC_Merge.MergeRight <> 0 Then
						DAT_ArrayCell(MC_LoopR, MC_LoopC).RightWidth = 0
					End If

					If MC_Merge.MergeDown <> 0 Then
						DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomWidth = 0
					End If

					AddMergeAlready(MC_RowIndex, MC_ColIndex, MC_LoopR, MC_LoopC)

				ElseIf MC_Merge.IsMerged Then

					' A covered cell keeps a top edge only on the merge's first row and a left
					' edge only on its first column. Other rows and columns get width 0.
					If MC_Merge.MergeRow = MC_RowOrgIndex Then
						If MC_LoopR <= MC_TopViewRowPosA Then
							If CKG.Grid.TopFrameStyle.Width > 0 Then
								DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth = Math.Floor(DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth / 2)
							End If
						Else
							MC_DrawFlameA.Top = False
						End If
					Else
						DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth = 0
					End If

					If MC_Merge.MergeCol = MC_ColOrgIndex Then
						If MC_LoopC <= MC_LeftViewColPosA Then
							If CKG.Grid.LeftFrameStyle.Width > 0 Then
								DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth = Math.Floor(DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth / 2)
							End If
						Else
							MC_DrawFlameA.Left = False
						End If
					Else
						DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth = 0
					End If

					' Only the merge's last row keeps a bottom edge. For example, an anchor on row
					' 4 with MergeOrgDown 2 covers rows 4 to 6, and only row 6 keeps it.
					If MC_Merge.MergeRow + MC_Merge.MergeOrgDown <> MC_RowOrgIndex Then
						DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomWidth = 0
					End If

					' Likewise, only the merge's last column keeps its right edge.
					If MC_Merge.MergeCol + MC_Merge.MergeOrgRight <> MC_ColOrgIndex Then
						DAT_ArrayCell(MC_LoopR, MC_LoopC).RightWidth = 0
					End If
				Else
					' A plain cell draws its top and left edges only at the outer edge of the
					' visible area, halved when the grid frame has that border.
					If MC_LoopR <= MC_TopViewRowPosA Then
						If CKG.Grid.TopFrameStyle.Width > 0 Then
							DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth = Math.Floor(DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth / 2)
						End If
					Else
						MC_DrawFlameA.Top = False
					End If

					If MC_LoopC <= MC_LeftViewColPosA Then
						If CKG.Grid.LeftFrameStyle.Width > 0 Then
							DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth = Math.Floor(DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth / 2)
						End If
					Else
						MC_DrawFlameA.Left = False
					End If

				End If

				' Any edge whose width ended up at or below zero is not drawn. This covers the
				' inner edges of merges that were zeroed above.
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth <= 0 Then
					MC_DrawFlameA.Top = False
				End If
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth <= 0 Then
					MC_DrawFlameA.Left = False
				End If
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomWidth <= 0 Then
					MC_DrawFlameA.Bottom = False
				End If
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).RightWidth <= 0 Then
					MC_DrawFlameA.Right = False
				End If

				DAT_ArrayCell(MC_LoopR, MC_LoopC).DrawFlame = MC_DrawFlameA

				' Color and compound array are copied only for edges that will be drawn, and the
				' dash style is cleared.
				If MC_DrawFlameA.Top Then
					DAT_ArrayCell(MC_LoopR, MC_LoopC).TopColor = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).TopFrameStyle.Color
					DAT_ArrayCell(MC_LoopR, MC_LoopC).TopCompoundArray = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).TopFrameStyle.CompoundArray
					DAT_ArrayCell(MC_LoopR, MC_LoopC).TopDashStyle = Nothing
				End If

				If MC_DrawFlameA.Left Then
					DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftColor = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).LeftFrameStyle.Color
					DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftCompoundArray = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).LeftFrameStyle.CompoundArray
					DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftDashStyle = Nothing
				End If

				If MC_DrawFlameA.Bottom Then
					DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomColor = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).BottomFrameStyle.Color
					DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomCompoundArray = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).BottomFrameStyle.CompoundArray
					DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomDashStyle = Nothing
				End If

				If MC_DrawFlameA.Right Then
					DAT_ArrayCell(MC_LoopR, MC_LoopC).RightColor = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).RightFrameStyle.Color
					DAT_ArrayCell(MC_LoopR, MC_LoopC).RightCompoundArray = CKG.Cell(MC_RowOrgIndex, MC_ColOrgIndex).RightFrameStyle.CompoundArray
					DAT_ArrayCell(MC_LoopR, MC_LoopC).RightDashStyle = Nothing
				End If

				' The frame rectangle is the whole slot, from the column and row location and
				' size; borders are drawn on it.
				MC_AreaRect.X = DAT_ArrayCol(MC_LoopC).Location
				MC_AreaRect.Y = DAT_ArrayRow(MC_LoopR).Location
				MC_AreaRect.Width = DAT_ArrayCol(MC_LoopC).Size
				MC_AreaRect.Height = DAT_ArrayRow(MC_LoopR).Size

				DAT_ArrayCell(MC_LoopR, MC_LoopC).AreaRectForFlame = MC_AreaRect

				' The content rectangle of a plain cell is inset by the border widths. Left and
				' top use Ceiling of half, and right and bottom use Floor of half. A left width of
				' 3 moves X by 2, and a right width of 3 cuts Width by 1, plus 1 each when
				' Appearance is set.
				If Not MC_Merge.IsMergeOrMerged Then
					If DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth > 0 Then
						MC_TempInt32 = Math.Ceiling(DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth / 2)
						MC_AreaRect.X += MC_TempInt32
						MC_AreaRect.Width -= MC_TempInt32
						If DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance Then
							MC_AreaRect.X += 1
							MC_AreaRect.Width -= 1
						End If
					End If

					If DAT_ArrayCell(MC_LoopR, MC_LoopC).RightWidth > 0 Then
						MC_AreaRect.Width -= Math.Floor(DAT_ArrayCell(MC_LoopR, MC_LoopC).RightWidth / 2)
						If DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance Then
							MC_AreaRect.Width -= 1
						End If
					End If

					If DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth > 0 Then
						MC_TempInt32 = Math.Ceiling(DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth / 2)
						MC_AreaRect.Y += MC_TempInt32
						MC_AreaRect.Height -= MC_TempInt32
						If DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance Then
							MC_AreaRect.Y += 1
							MC_AreaRect.Height -= 1
						End If
					End If

					If DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomWidth > 0 Then
						MC_AreaRect.Height -= Math.Floor(DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomWidth / 2)
						If DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance Then
							MC_AreaRect.Height -= 1
						End If
					End If

					' Thick borders on a small slot could give a negative size, so both sizes are
					' clamped to zero.
					If MC_AreaRect.Height < 0 Then
						MC_AreaRect.Height = 0
					End If
					If MC_AreaRect.Width < 0 Then
						MC_AreaRect.Width = 0
					End If
				End If

				' Merge cells keep the whole slot here. The last pass replaces this for each merge
				' start cell.
				DAT_ArrayCell(MC_LoopR, MC_LoopC).AreaRect = MC_AreaRect

			Next
		Next

		' Each noted merge is read from MC_AlreadyMerge. Entries 0 and 1 are the anchor row and
		' column, and entries 2 and 3 are the position where it was first placed.
		For MC_LoopI = 0 To MC_AlreadyMerge.GetUpperBound(1)

			MC_LoopR = MC_AlreadyMerge(2, MC_LoopI)
			MC_LoopC = MC_AlreadyMerge(3, MC_LoopI)

			MC_MaxTopWidth = 0
			MC_MaxLeftWidth = 0
			MC_MaxRightWidth = 0
			MC_MaxBottomWidth = 0

			MC_AreaRect.X = DAT_ArrayCol(MC_LoopC).Location
			MC_AreaRect.Y = DAT_ArrayRow(MC_LoopR).Location
			MC_AreaRect.Width = 0
			MC_AreaRect.Height = 0

			' The walk goes right along the first row while cells still point at the same anchor.
			' It adds up the column widths into the merged width and keeps the largest top border.
			' It stops at the array edge or at a cell from another merge.
			Do
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth > MC_MaxTopWidth Then
					MC_MaxTopWidth = DAT_ArrayCell(MC_LoopR, MC_LoopC).TopWidth
				End If
				MC_AreaRect.Width += DAT_ArrayCol(MC_LoopC).Size
				MC_LoopC += 1
			Loop Until MC_LoopC > DAT_ArrayCell.GetUpperBound(1) _
				OrElse (DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData.MergeRow <> MC_AlreadyMerge(0, MC_LoopI) OrElse DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData.MergeCol <> MC_AlreadyMerge(1, MC_LoopI))
			' MC_MaxRightPos is the last position still inside the merge.
			MC_MaxRightPos = MC_LoopC - 1

			MC_LoopC = MC_AlreadyMerge(3, MC_LoopI)

			' The walk goes down the first column, adding row heights and keeping the largest left
			' border.
			Do
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth > MC_MaxLeftWidth Then
					MC_MaxLeftWidth = DAT_ArrayCell(MC_LoopR, MC_LoopC).LeftWidth
				End If
				MC_AreaRect.Height += DAT_ArrayRow(MC_LoopR).Size
				MC_LoopR += 1
			Loop Until MC_LoopR > DAT_ArrayCell.GetUpperBound(0) _
				OrElse (DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData.MergeRow <> MC_AlreadyMerge(0, MC_LoopI) OrElse DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData.MergeCol <> MC_AlreadyMerge(1, MC_LoopI))
			MC_MaxBottomPos = MC_LoopR - 1

			MC_LoopR = MC_AlreadyMerge(2, MC_LoopI)
			MC_LoopC = MC_MaxRightPos

			' The walk goes down the merge's right column to find its largest right border.
			Do
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).RightWidth > MC_MaxRightWidth Then
					MC_MaxRightWidth = DAT_ArrayCell(MC_LoopR, MC_LoopC).RightWidth
				End If
				MC_LoopR += 1
			Loop Until MC_LoopR > DAT_ArrayCell.GetUpperBound(0) _
				OrElse (DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData.MergeRow <> MC_AlreadyMerge(0, MC_LoopI) OrElse DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData.MergeCol <> MC_AlreadyMerge(1, MC_LoopI))

			MC_LoopR = MC_MaxBottomPos
			MC_LoopC = MC_AlreadyMerge(3, MC_LoopI)

			' The walk goes along the merge's bottom row to find its largest bottom border.
			Do
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomWidth > MC_MaxBottomWidth Then
					MC_MaxBottomWidth = DAT_ArrayCell(MC_LoopR, MC_LoopC).BottomWidth
				End If
				MC_LoopC += 1
			Loop Until MC_LoopC > DAT_ArrayCell.GetUpperBound(1) _
				OrElse (DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData.MergeRow <> MC_AlreadyMerge(0, MC_LoopI) OrElse DAT_ArrayCell(MC_LoopR, MC_LoopC).MergeData.MergeCol <> MC_AlreadyMerge(1, MC_LoopI))

			MC_LoopR = MC_AlreadyMerge(2, MC_LoopI)
			MC_LoopC = MC_AlreadyMerge(3, MC_LoopI)

			' The merged rectangle is inset by the largest border on each side, using the same
			' ceiling and floor rules and the start cell's Appearance as plain cells do.
			If MC_MaxLeftWidth > 0 Then
				MC_TempInt32 = Math.Ceiling(MC_MaxLeftWidth / 2)
				MC_AreaRect.X += MC_TempInt32
				MC_AreaRect.Width -= MC_TempInt32
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance Then
					MC_AreaRect.X += 1
					MC_AreaRect.Width -= 1
				End If
			End If

			If MC_MaxRightWidth > 0 Then
				MC_AreaRect.Width -= Math.Floor(MC_MaxRightWidth / 2)
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance Then
					MC_AreaRect.Width -= 1
				End If
			End If

			If MC_MaxTopWidth > 0 Then
				MC_TempInt32 = Math.Ceiling(MC_MaxTopWidth / 2)
				MC_AreaRect.Y += MC_TempInt32
				MC_AreaRect.Height -= MC_TempInt32
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance Then
					MC_AreaRect.Y += 1
					MC_AreaRect.Height -= 1
				End If
			End If

			If MC_MaxBottomWidth > 0 Then
				MC_AreaRect.Height -= Math.Floor(MC_MaxBottomWidth / 2)
				If DAT_ArrayCell(MC_LoopR, MC_LoopC).Appearance Then
					MC_AreaRect.Height -= 1
				End If
			End If

			If MC_AreaRect.Height < 0 Then
				MC_AreaRect.Height = 0
			End If
			If MC_AreaRect.Width < 0 Then
				MC_AreaRect.Width = 0
			End If
			' Only the start cell gets the merged content rectangle; the other covered cells keep
			' their slot rectangles.
			DAT_ArrayCell(MC_LoopR, MC_LoopC).AreaRect = MC_AreaRect
		Next
	End Sub

End Class
End Namespace
