' Builds the drawing data for the grid's outermost frame by reading control size, border style,
' margins and the four side frame styles from CKG into the shared DAT_GridFlameStyle. It first
' derives the inner area rectangle, shrinking it for the border style and for any non-flat
' appearance. It then copies each side's width and colour, and copies the side's line details only
' when that side has a width.
Imports System.Drawing.Printing
Imports FendeLin.Grid.CellProperty
Imports FendeLin.Grid.ConstantEnum
Imports FendeLin.Grid.Infrastructure.Drawing

Namespace Infrastructure

    Partial Public Class Drawing

        Private Sub MakeDataForOuterFrame()

            'グリッドの最外枠を表す
            DAT_GridFlameStyle.IsInnerFrame = False
            DAT_GridFlameStyle.Appearance = CKG.DicGrid.AppearanceA
            DAT_GridFlameStyle.BackColor = CKG.BackColor
            ' The area starts past the left and top frame lines and the margins, e.g. left width 2
            ' and left margin 3 give X = 5.
            DAT_GridFlameStyle.AreaRect.X = CKG.DicGrid.LeftFrameStyle.Width + MarginsA.Left
            DAT_GridFlameStyle.AreaRect.Y = CKG.DicGrid.TopFrameStyle.Width + MarginsA.Top
            ' Worked example: control width 200, X = 5, right frame 2, right margin 3 give 200 - 5
            ' - 2 - 3 = 190 before the border adjustments below.
            DAT_GridFlameStyle.AreaRect.Width = CKG.Width - DAT_GridFlameStyle.AreaRect.Left - CKG.DicGrid.RightFrameStyle.Width - MarginsA.Right
            DAT_GridFlameStyle.AreaRect.Height = CKG.Height - DAT_GridFlameStyle.AreaRect.Top - CKG.DicGrid.BottomFrameStyle.Width - MarginsA.Bottom
            ' The control border takes 2 pixels per axis for FixedSingle and 4 for Fixed3D. Any
            ' other style leaves the size unchanged, so 190 stays 190 with no border.
            Select Case CKG.BorderStyle
                Case BorderStyle.FixedSingle
                    DAT_GridFlameStyle.AreaRect.Width -= 2
                    DAT_GridFlameStyle.AreaRect.Height -= 2

                Case BorderStyle.Fixed3D
                    DAT_GridFlameStyle.AreaRect.Width -= 4
                    DAT_GridFlameStyle.AreaRect.Height -= 4

            End Select
            ' A non-flat appearance moves the area in by 1 pixel on every side. Continuing the
            ' example with FixedSingle: X goes from 5 to 6 and width from 188 to 186.
            If DAT_GridFlameStyle.Appearance <> GridFrameAppearance.Flat Then
                DAT_GridFlameStyle.AreaRect.X += 1
                DAT_GridFlameStyle.AreaRect.Y += 1
                DAT_GridFlameStyle.AreaRect.Width -= 2
                DAT_GridFlameStyle.AreaRect.Height -= 2
            End If
            DAT_GridFlameStyle.TopWidth = CKG.DicGrid.TopFrameStyle.Width
            DAT_GridFlameStyle.TopColor = CKG.DicGrid.TopFrameStyle.Color
            ' With a width of 0, the compound array and dash fields are not written, so they keep
            ' whatever values they held before.
            If DAT_GridFlameStyle.TopWidth > 0 Then
                DAT_GridFlameStyle.TopCompoundArray = CKG.DicGrid.TopFrameStyle.CompoundArray
                DAT_GridFlameStyle.TopDashStyle = CKG.DicGrid.TopFrameStyle.DashStyle
                ' A nonzero dash style counts as dashed. Only then are the offset and pattern
                ' copied; otherwise the offset is set to 0 and the pattern is left as it was.
                If DAT_GridFlameStyle.TopDashStyle Then
                    DAT_GridFlameStyle.TopDashOffset = CKG.DicGrid.TopFrameStyle.DashOffset
                    DAT_GridFlameStyle.TopDashPattern = CKG.DicGrid.TopFrameStyle.DashPattern
                Else
                    DAT_GridFlameStyle.TopDashOffset = 0
                End If
            End If
            ' The left side follows the same width-gated rule as the top.
            DAT_GridFlameStyle.LeftWidth = CKG.DicGrid.LeftFrameStyle.Width
            DAT_GridFlameStyle.LeftColor = CKG.DicGrid.LeftFrameStyle.Color
            If DAT_GridFlameStyle.LeftWidth > 0 Then
                DAT_GridFlameStyle.LeftCompoundArray = CKG.DicGrid.LeftFrameStyle.CompoundArray
                DAT_GridFlameStyle.LeftDashStyle = CKG.DicGrid.LeftFrameStyle.DashStyle
                If DAT_GridFlameStyle.LeftDashStyle Then
                    DAT_GridFlameStyle.LeftDashOffset = CKG.DicGrid.LeftFrameStyle.DashOffset
                    DAT_GridFlameStyle.LeftDashPattern = CKG.DicGrid.LeftFrameStyle.DashPattern
                Else
                    DAT_GridFlameStyle.LeftDashOffset = 0
                End If
            End If
            ' The right side follows the same width-gated rule as the top.
            DAT_GridFlameStyle.RightWidth = CKG.DicGrid.RightFrameStyle.Width
            DAT_GridFlameStyle.RightColor = CKG.DicGrid.RightFrameStyle.Color
            If DAT_GridFlameStyle.RightWidth > 0 Then
                DAT_GridFlameStyle.RightCompoundArray = CKG.DicGrid.RightFrameStyle.CompoundArray
                DAT_GridFlameStyle.RightDashStyle = CKG.DicGrid.RightFrameStyle.DashStyle
                If DAT_GridFlameStyle.RightDashStyle Then
                    DAT_GridFlameStyle.RightDashOffset = CKG.DicGrid.RightFrameStyle.DashOffset
                    DAT_GridFlameStyle.RightDashPattern = CKG.DicGrid.RightFrameStyle.DashPattern
                Else
                    DAT_GridFlameStyle.RightDashOffset = 0
                End If
            End If
            ' The bottom side follows the same width-gated rule as the top.
            DAT_GridFlameStyle.BottomWidth = CKG.DicGrid.BottomFrameStyle.Width
            DAT_GridFlameStyle.BottomColor = CKG.DicGrid.BottomFrameStyle.Color
            If DAT_GridFlameStyle.BottomWidth > 0 Then
                DAT_GridFlameStyle.BottomCompoundArray = CKG.DicGrid.BottomFrameStyle.CompoundArray
                DAT_GridFlameStyle.BottomDashStyle = CKG.DicGrid.BottomFrameStyle.DashStyle
                If DAT_GridFlameStyle.BottomDashStyle Then
                    DAT_GridFlameStyle.BottomDashOffset = CKG.DicGrid.BottomFrameStyle.DashOffset
                    DAT_GridFlameStyle.BottomDashPattern = CKG.DicGrid.BottomFrameStyle.DashPattern
                Else
                    DAT_GridFlameStyle.BottomDashOffset = 0
                End If
            End If
            ' This records the rectangle after every adjustment above, so it has to stay the last
            ' step.
            DAT_GridFlameStyle.AreaRectForFlame = DAT_GridFlameStyle.AreaRect

        End Sub

    End Class
End Namespace
