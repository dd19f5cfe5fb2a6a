' Shows the grid's tooltip label beside one cell and remembers which cell it belongs to. ShowByPos
' takes a position in the drawing arrays, and ShowByIndex takes a row and column index that
' PosFromIndex turns into a position. Both reject out-of-range or merged cells, store the position
' and index pair, then pass the cell rectangle to Show, which picks a spot inside the grid frame.
' All state lives in the host RaltaLia, whose label is read again on every access. When the label
' turns invisible, CellToolTip_VisibleChanged clears the stored cell and gives focus back to the
' open comment box or the grid.
Imports System.ComponentModel
Imports FendeLin.Grid.Common

Namespace Infrastructure
    Public Class CellToolTip
        ''' <summary>
        ''' Host grid that supplies the label, drawing arrays, resources and focus targets; it is
        ''' assigned only in the constructor, so every other member needs a non-null host.
        ''' </summary>
        Private CKG As RaltaLia

        ''' <summary>
        ''' Position of the shown cell within DAT_ArrayCell, while Row and Col hold that cell's
        ''' RowIndex and ColIndex; all four read -1 after IniData.
        ''' </summary>
        Public ReadOnly Property RowPos As Integer
            Get
                Return ShowRowPos
            End Get
        End Property
        Private ShowRowPos As Integer

        Public ReadOnly Property ColPos As Integer
            Get
                Return ShowColPos
            End Get
        End Property
        Private ShowColPos As Integer

        Public ReadOnly Property Row As Integer
            Get
                Return ShowRow
            End Get
        End Property
        Private ShowRow As Integer

        Public ReadOnly Property Col As Integer
            Get
                Return ShowCol
            End Get
        End Property
        Private ShowCol As Integer


        ''' <summary>指定のセル範囲に近接して表示します。</summary>
        ''' <param name="AreaRect">指定のセル範囲</param>
        Private Sub Show(AreaRect As Rectangle)

            ' Tries three placements in turn and keeps the first whose label lies strictly inside
            ' AreaRect2: right of the cell at its top, then above it right-aligned, then 20 px
            ' below its top right-aligned. For a cell with Right 200 and Top 50 and an 80 x 20
            ' label, the tries are (210, 50), then (119, 20), then (119, 70).
            LabelTip.Top = AreaRect.Top
            LabelTip.Left = AreaRect.Right + 10
            ' The comparisons are strict, so a label that touches the frame, or comes within one
            ' pixel of its right or bottom edge, counts as not fitting.
            If LabelTip.Top > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Top _
                    AndAlso LabelTip.Left > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Left _
                    AndAlso LabelTip.Right < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - 1 _
                    AndAlso LabelTip.Bottom < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - 1 _
                    Then

                LabelTip.Show()
                Return
            End If

            LabelTip.Top = AreaRect.Top - LabelTip.Height - 10
            LabelTip.Left = AreaRect.Right - LabelTip.Width - 1 'コメントは先頭のスペースぎりぎりに入力されるため、その分を足して「 - 1」
            If LabelTip.Top > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Top _
                    AndAlso LabelTip.Left > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Left _
                    AndAlso LabelTip.Right < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - 1 _
                    AndAlso LabelTip.Bottom < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - 1 _
                    Then

                LabelTip.Show()
                Return
            End If

            LabelTip.Top = AreaRect.Top + 20
            LabelTip.Left = AreaRect.Right - LabelTip.Width - 1 'コメントは先頭のスペースぎりぎりに入力されるため、その分を足して「 - 1」
            If LabelTip.Top > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Top _
                    AndAlso LabelTip.Left > CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Left _
                    AndAlso LabelTip.Right < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Right - 1 _
                    AndAlso LabelTip.Bottom < CKG.DrawingA.DAT_GridFlameStyle.AreaRect2.Bottom - 1 _
                    Then

                LabelTip.Show()
                Return
            End If

            ' Last resort: the label goes 20 px below the cell top, aligned to the cell's left
            ' edge, and is shown without checking the frame.
            LabelTip.Top = AreaRect.Top + 20
            LabelTip.Left = AreaRect.Left
            LabelTip.Show()
        End Sub

        ''' <summary>コメントらしきものを表示しているときにそれを隠します。</summary>
        Public Sub Hide()

            If LabelTip.Visible Then
                LabelTip.Hide()
            End If
        End Sub

        ''' <summary>指定のセルのコメントを表示します。</summary>
        ''' <param name="rowPos">行位置</param>
        ''' <param name="colPos">列位置</param>
        Public Sub ShowByPos(rowPos As Integer, colPos As Integer)

            ' Positions are bounded by the upper bounds of DAT_ArrayRow and DAT_ArrayCol; the
            ' error text comes from the resource manager.
            If CKG.DrawingA.DAT_ArrayRow.GetUpperBound(0) < rowPos _
                    OrElse rowPos < 0 _
                    OrElse CKG.DrawingA.DAT_ArrayCol.GetUpperBound(0) < colPos _
                    OrElse colPos < 0 _
                    Then

                Throw New InvalidAccessException(CKG.ResMan.GetString("Err041"))
            End If

            ' Merged cells are refused, so the tip is tied only to a single unmerged cell.
            If CKG.DrawingA.DAT_ArrayCell(rowPos, colPos).MergeData.IsMerged Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err042"))
            End If

            ShowRowPos = rowPos
            ShowColPos = colPos

            ShowRow = CKG.DrawingA.DAT_ArrayCell(rowPos, colPos).RowIndex
            ShowCol = CKG.DrawingA.DAT_ArrayCell(rowPos, colPos).ColIndex

            Show(CKG.DrawingA.DAT_ArrayCell(rowPos, colPos).AreaRect)
        End Sub


        ''' <summary>指定のセルのコメントを表示します。</summary>
        ''' <param name="row">行</param>
        ''' <param name="col">列</param>
        Public Sub ShowByIndex(row As Integer, col As Integer)

            Dim PosInfoA As PositionInfo
            PosInfoA = CKG.KsFunction.PosFromIndex(row, col)

            ' PosFromIndex reports -1 when the index has no position in the drawing arrays; that
            ' case and a merged result raise the same error.
            If PosInfoA.Merge.IsMerged OrElse PosInfoA.RowPos = -1 OrElse PosInfoA.ColPos = -1 Then
                Throw New InvalidAccessException(CKG.ResMan.GetString("Err043"))
            End If

            ShowRowPos = PosInfoA.RowPos
            ShowColPos = PosInfoA.ColPos
            ShowRow = row
            ShowCol = col


            Show(CKG.DrawingA.DAT_ArrayCell(ShowRowPos, ShowColPos).AreaRect)

        End Sub

        ''' <summary>内部データを無効化します。</summary>
        Friend Sub IniData()

            ' -1 marks that no cell is shown.
            ShowRowPos = -1
            ShowColPos = -1
            ShowRow = -1
            ShowCol = -1
        End Sub

        ''' <summary>VisibleChangedイベントをトラップします。</summary>
        Friend Sub CellToolTip_VisibleChanged()

            ' Only the hide transition is handled: the stored cell is cleared, then focus goes to
            ' the comment box if it is open, otherwise to TextBoxKeyPreview so the grid receives
            ' keys again; focus failures are swallowed.
            If CKG.LabelToolTip.Visible = False Then

                IniData()

                If CKG.KsFloatingTextBox.Visible Then

                    Try
                        CKG.KsFloatingTextBox.TextBox.Focus()

                    Catch ex As System.Exception
                        '実行時例外を無視する（focus を置くことが出来ない場合）
                    End Try


                Else

                    Try
                        CKG.TextBoxKeyPreview.Focus() 'Gridがフォーカスを取り戻す。
                    Catch ex As System.Exception
                        '実行時例外を無視する（focus を置くことが出来ない場合）
                    End Try

                End If

            End If

        End Sub


        Public Sub New(RaltaLiaA As RaltaLia)
            CKG = RaltaLiaA
        End Sub

        Public ReadOnly Property LabelTip As Label
            Get
                Return CKG.LabelToolTip
            End Get
        End Property

        Public Property Font As Font
            Get
                Return CKG.LabelToolTip.Font
            End Get
            Set(value As Font)
                CKG.LabelToolTip.Font = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return LabelTip.Text
            End Get
            Set(value As String)
                LabelTip.Text = value
            End Set
        End Property

    End Class
End Namespace
