' Paints grid cells onto the BGraphics surface of the Drawing class. DrawCell takes a
' RectangleStyle and first draws up to four 3-pixel bevel edges chosen by the BackColorGradient
' bits. It then draws the wallpaper, icon, drop-down button, the content for the CellType and a
' red comment marker, shrinking the value area as each part claims space, and finally writes that
' area back to the style. DrawCellBackColor and the two OrgMerge functions resolve merged cells
' through DAT_ArrayCell, so a merged cell takes its back color or appearance from the cell its
' RowPos/ColPos point at. All intermediate values pass through class-level DC_ fields and a shared
' pen and brush, which every call overwrites.
Namespace Infrastructure

    Partial Public Class Drawing

        ''' <summary>
        ''' Returns the smaller of two integers; when they are equal val1 is returned, which holds
        ''' the same value.
        ''' </summary>
        Private Function Min(ByVal val1 As Integer, ByVal val2 As Integer) As Integer
            If val1 > val2 Then
                Return val2
            Else
                Return val1
            End If
        End Function

        ''' <summary>
        ''' Fills the cell's AreaRectForFlame with its back color, resolved through
        ''' OrgMergeBackColor so that a merged cell uses the color of the cell it points to. The
        ''' shared DC_SolidBrush keeps this color afterwards.
        ''' </summary>
        Private Sub DrawCellBackColor(ByVal DF_RowPos As Integer, ByVal DF_ColPos As Integer)
            DC_SolidBrush.Color = OrgMergeBackColor(DF_RowPos, DF_ColPos)
            DC_ValueAreaRect = DAT_ArrayCell(DF_RowPos, DF_ColPos).AreaRectForFlame
            BGraphics.FillRectangle(DC_SolidBrush, DC_ValueAreaRect)
        End Sub

        ''' <summary>
        ''' Draws one cell and leaves its content area in rectStyle.ValueAreaRect. BackColorGradient
        ''' is a bit set: 1 top, 2 left, 4 right, 8 bottom, and each set bit reserves a 3-pixel
        ''' bevel on that side. Later steps (wallpaper, icon, drop-down button, content, comment
        ''' marker) each place themselves inside the area left by earlier steps, so their order
        ''' matters.
        ''' </summary>
        Private Sub DrawCell(ByRef rectStyle As RectangleStyle)
            DC_ValueAreaRect = rectStyle.AreaRect
            ' Shrink the value area by 3 pixels for each bevel side; top and left also move the
            ' origin. Example: a 100x20 rect with bits 1 and 8 gives a 100x14 area starting 3
            ' pixels lower.
            If (rectStyle.BackColorGradient And 1) <> 0 Then
                DC_ValueAreaRect.Y += 3
                DC_ValueAreaRect.Height -= 3
            End If
            If (rectStyle.BackColorGradient And 2) <> 0 Then
                DC_ValueAreaRect.X += 3
                DC_ValueAreaRect.Width -= 3
            End If

            If (rectStyle.BackColorGradient And 4) <> 0 Then
                DC_ValueAreaRect.Width -= 3
            End If
            If (rectStyle.BackColorGradient And 8) <> 0 Then
                DC_ValueAreaRect.Height -= 3
            End If

            ' If the bevels would leave less than 3 pixels in either direction, no bevel is drawn
            ' at all and the content uses the whole rect.
            If DC_ValueAreaRect.Height < 3 Or DC_ValueAreaRect.Width < 3 Then
                DC_ValueAreaRect = rectStyle.AreaRect
            Else
                ' Top bevel: three horizontal lines at Top, Top+1 and Top+2, colored with the
                ' bright lightness steps 0 to 2.
                If (rectStyle.BackColorGradient And 1) <> 0 Then
                    DC_GradientLine(0).x1 = rectStyle.AreaRect.Left
                    DC_GradientLine(0).y1 = rectStyle.AreaRect.Top
                    DC_GradientLine(0).x2 = rectStyle.AreaRect.Right - 1  'One Pixel is important.
                    DC_GradientLine(0).y2 = DC_GradientLine(0).y1
                    DC_GradientLine(1).x1 = DC_GradientLine(0).x1
                    DC_GradientLine(1).y1 = rectStyle.AreaRect.Top + 1
                    DC_GradientLine(1).x2 = DC_GradientLine(0).x2
                    DC_GradientLine(1).y2 = DC_GradientLine(1).y1
                    DC_GradientLine(2).x1 = DC_GradientLine(0).x1
                    DC_GradientLine(2).y1 = rectStyle.AreaRect.Top + 2
                    DC_GradientLine(2).x2 = DC_GradientLine(0).x2
                    DC_GradientLine(2).y2 = DC_GradientLine(2).y1
                    ' With a left bevel as well, each deeper line starts one pixel further right,
                    ' giving a diagonal join with the left bevel; a right bevel trims the line
                    ' ends the same way.
                    If (rectStyle.BackColorGradient And 2) <> 0 Then
                        DC_GradientLine(1).x1 += 1
                        DC_GradientLine(2).x1 += 2
                    End If
                    If (rectStyle.BackColorGradient And 4) <> 0 Then
                        DC_GradientLine(1).x2 -= 1
                        DC_GradientLine(2).x2 -= 2
                    End If
                    For DC_LoopI = 0 To 2
                        ' Each line's color is BackColor with its lightness changed by the
                        ' matching BrightBackColorGradientA entry.
                        DC_Pen.Color = CkgKsFunc.ColorLightnessChange(rectStyle.BackColor, BrightBackColorGradientA(DC_LoopI))
                        BGraphics.DrawLine(DC_Pen, DC_GradientLine(DC_LoopI).x1, DC_GradientLine(DC_LoopI).y1, DC_GradientLine(DC_LoopI).x2, DC_GradientLine(DC_LoopI).y2)
                    Next
                End If

                ' Left bevel: three vertical lines at Left to Left+2 using the bright steps. With
                ' a top bevel, line k starts at Top+k+1, just below where top line k begins at
                ' x=Left+k, so the two edges meet on a diagonal without overdrawing each other; a
                ' bottom bevel trims the ends the same way.
                If (rectStyle.BackColorGradient And 2) <> 0 Then
                    DC_GradientLine(0).x1 = rectStyle.AreaRect.Left
                    DC_GradientLine(0).y1 = rectStyle.AreaRect.Top
                    DC_GradientLine(0).x2 = DC_GradientLine(0).x1
                    DC_GradientLine(0).y2 = rectStyle.AreaRect.Bottom - 1  'One Pixel is important.
                    DC_GradientLine(1).x1 = rectStyle.AreaRect.Left + 1
                    DC_GradientLine(1).y1 = DC_GradientLine(0).y1
                    DC_GradientLine(1).x2 = DC_GradientLine(1).x1
                    DC_GradientLine(1).y2 = DC_GradientLine(0).y2
                    DC_GradientLine(2).x1 = rectStyle.AreaRect.Left + 2
                    DC_GradientLine(2).y1 = DC_GradientLine(0).y1
                    DC_GradientLine(2).x2 = DC_GradientLine(2).x1
                    DC_GradientLine(2).y2 = DC_GradientLine(0).y2
                    If (rectStyle.BackColorGradient And 1) <> 0 Then
                        DC_GradientLine(0).y1 += 1
                        DC_GradientLine(1).y1 += 2
                        DC_GradientLine(2).y1 += 3
                    End If
                    If (rectStyle.BackColorGradient And 8) <> 0 Then
                        DC_GradientLine(0).y2 -= 1
                        DC_GradientLine(1).y2 -= 2
                        DC_GradientLine(2).y2 -= 3
                    End If
                    For DC_LoopI = 0 To 2
                        DC_Pen.Color = CkgKsFunc.ColorLightnessChange(rectStyle.BackColor, BrightBackColorGradientA(DC_LoopI))
                        BGraphics.DrawLine(DC_Pen, DC_GradientLine(DC_LoopI).x1, DC_GradientLine(DC_LoopI).y1, DC_GradientLine(DC_LoopI).x2, DC_GradientLine(DC_LoopI).y2)
                    Next
                End If

                ' Right bevel: vertical lines at Right-3, Right-2 and Right-1 using the shadow
                ' steps, so step 0 is the innermost line here, while in the top and left bevels it
                ' is the outermost. The top and bottom trims of 3, 2 and 1 keep the innermost line
                ' shortest.
                If (rectStyle.BackColorGradient And 4) <> 0 Then
                    DC_GradientLine(0).x1 = rectStyle.AreaRect.Right - 3
                    DC_GradientLine(0).y1 = rectStyle.AreaRect.Top
                    DC_GradientLine(0).x2 = DC_GradientLine(0).x1
                    DC_GradientLine(0).y2 = rectStyle.AreaRect.Bottom - 1  'One Pixel is important.
                    DC_GradientLine(1).x1 = rectStyle.AreaRect.Right - 2
                    DC_GradientLine(1).y1 = DC_GradientLine(0).y1
                    DC_GradientLine(1).x2 = DC_GradientLine(1).x1
                    DC_GradientLine(1).y2 = DC_GradientLine(0).y2
                    DC_GradientLine(2).x1 = rectStyle.AreaRect.Right - 1
                    DC_GradientLine(2).y1 = DC_GradientLine(0).y1
                    DC_GradientLine(2).x2 = DC_GradientLine(2).x1
                    DC_GradientLine(2).y2 = DC_GradientLine(0).y2
                    If (rectStyle.BackColorGradient And 1) <> 0 Then
                        DC_GradientLine(0).y1 += 3
                        DC_GradientLine(1).y1 += 2
                        DC_GradientLine(2).y1 += 1
                    End If
                    If (rectStyle.BackColorGradient And 8) <> 0 Then
                        DC_GradientLine(0).y2 -= 3
                        DC_GradientLine(1).y2 -= 2
                        DC_GradientLine(2).y2 -= 1
                    End If
                    For DC_LoopI = 0 To 2
                        DC_Pen.Color = CkgKsFunc.ColorLightnessChange(rectStyle.BackColor, ShadowBackColorGradientA(DC_LoopI))
                        BGraphics.DrawLine(DC_Pen, DC_GradientLine(DC_LoopI).x1, DC_GradientLine(DC_LoopI).y1, DC_GradientLine(DC_LoopI).x2, DC_GradientLine(DC_LoopI).y2)
                    Next
                End If

                ' Bottom bevel: horizontal lines at Bottom-3 to Bottom-1 with the shadow steps;
                ' left and right trims of 2, 1 and 0 make the innermost line shortest so it meets
                ' the side bevels on a diagonal.
                If (rectStyle.BackColorGradient And 8) <> 0 Then
                    DC_GradientLine(0).x1 = rectStyle.AreaRect.Left
                    DC_GradientLine(0).y1 = rectStyle.AreaRect.Bottom - 3
                    DC_GradientLine(0).x2 = rectStyle.AreaRect.Right - 1  'One Pixel is important.
                    DC_GradientLine(0).y2 = DC_GradientLine(0).y1
                    DC_GradientLine(1).x1 = DC_GradientLine(0).x1
                    DC_GradientLine(1).y1 = rectStyle.AreaRect.Bottom - 2
                    DC_GradientLine(1).x2 = DC_GradientLine(0).x2
                    DC_GradientLine(1).y2 = DC_GradientLine(1).y1
                    DC_GradientLine(2).x1 = DC_GradientLine(0).x1
                    DC_GradientLine(2).y1 = rectStyle.AreaRect.Bottom - 1
                    DC_GradientLine(2).x2 = DC_GradientLine(0).x2
                    DC_GradientLine(2).y2 = DC_GradientLine(2).y1
                    If (rectStyle.BackColorGradient And 2) <> 0 Then
                        DC_GradientLine(0).x1 += 2
                        DC_GradientLine(1).x1 += 1
                    End If
                    If (rectStyle.BackColorGradient And 4) <> 0 Then
                        DC_GradientLine(0).x2 -= 2
                        DC_GradientLine(1).x2 -= 1
                    End If
                    For DC_LoopI = 0 To 2
                        DC_Pen.Color = CkgKsFunc.ColorLightnessChange(rectStyle.BackColor, ShadowBackColorGradientA(DC_LoopI))
                        BGraphics.DrawLine(DC_Pen, DC_GradientLine(DC_LoopI).x1, DC_GradientLine(DC_LoopI).y1, DC_GradientLine(DC_LoopI).x2, DC_GradientLine(DC_LoopI).y2)
                    Next
                End If
            End If

            ' The wallpaper is looked up per row, column and CellKind.Cell and drawn into the
            ' value area, so it sits inside any bevel. The field is cleared afterwards so it
            ' doesn't keep the image between calls.
            DC_WallPaper = CKG.DicWallPaper.GetValue(rectStyle.RowIndex, rectStyle.ColIndex, CellKind.Cell)
            If Not (DC_WallPaper) Is Nothing Then
                DrawWallPaper(DC_ValueAreaRect, DC_WallPaper, CType(CKG.DicWallPaperMethod.GetValue(rectStyle.RowIndex, rectStyle.ColIndex, CellKind.Cell), WallPaperPositions))
            End If
            DC_WallPaper = Nothing
            If Not rectStyle.Icon Is Nothing Then
                ' DrawIcon returns the width it used; the value area is moved right and narrowed
                ' by that amount so the content starts after the icon.
                DC_TempInt32 = DrawIcon(rectStyle, DC_ValueAreaRect)
                DC_ValueAreaRect.X += DC_TempInt32
                DC_ValueAreaRect.Width -= DC_TempInt32
            End If
            ' Drop-down cells get a button at the right edge. When the area is at least as tall
            ' and as wide as the ComboBoxEditer's height, a 15x16 image is drawn, centered against
            ' the editor's height plus 2 pixels, with the image set chosen by OSMajorVersion being
            ' 5 or less. Smaller areas get only a 3x3 colored dot 5 pixels from the right.
            Select Case rectStyle.CellType
                Case Is = CellTypes.DropDown, CellTypes.DropDownList
                    If DC_ValueAreaRect.Height >= CKG.ComboBoxEditer.Height AndAlso DC_ValueAreaRect.Width >= CKG.ComboBoxEditer.Height Then
                        DC_TempRect.X = DC_ValueAreaRect.Right - 15
                        DC_TempRect.Y = DC_ValueAreaRect.Top + CInt((DC_ValueAreaRect.Height - CKG.ComboBoxEditer.Height) / 2) + 2
                        DC_TempRect.Height = 16
                        DC_TempRect.Width = 15
                        If CKG.OSMajorVersion <= 5 Then
                            BGraphics.DrawImage(My.Resources.combo, DC_TempRect)
                        Else
                            BGraphics.DrawImage(My.Resources.vistaCombo, DC_TempRect)
                        End If
                    Else
                        DC_TempRect.X = DC_ValueAreaRect.Right - 5
                        DC_TempRect.Y = DC_ValueAreaRect.Top + CInt((DC_ValueAreaRect.Height - 3) / 2)
                        DC_TempRect.Height = 3
                        DC_TempRect.Width = DC_TempRect.Height
                        DC_SolidBrush.Color = Color.FromArgb(193, 211, 251)
                        BGraphics.FillRectangle(DC_SolidBrush, DC_TempRect)
                    End If
                    ' 17 pixels are reserved for the button in both branches; a narrow cell can
                    ' end up with zero or negative width, which the text step below then skips.
                    DC_ValueAreaRect.Width -= 17
            End Select
            Select Case rectStyle.CellType
                Case Is = CellTypes.TextBox, CellTypes.DropDown, _
                     CellTypes.DropDownList, CellTypes.None
                    If DC_ValueAreaRect.Width > 0 AndAlso DC_ValueAreaRect.Height > 0 Then
                        ' With a Format, the value is tried as Date, then Decimal, then Double,
                        ' then as a composite format argument, and the first success wins; a value
                        ' Date.Parse accepts is formatted as a date even if it is also numeric. A
                        ' result equal to the format string itself counts as a failure and falls
                        ' back to the raw value. Example: Value "abc" with Format "[{0}]": all
                        ' three parses throw, and String.Format gives "[abc]".
                        If Not CKG.KsFunction.IsNothingOrBlank(rectStyle.Format) AndAlso rectStyle.Value <> "" Then
                            Try
                                ' Date.Parse, Decimal.Parse and Double.Parse here use the current
                                ' culture, so the same text can take a different branch under
                                ' another culture.
                                DC_TempDate = Date.Parse(rectStyle.Value)
                                DC_String = DC_TempDate.ToString(rectStyle.Format)
                                If DC_String = rectStyle.Format Then
                                    DC_String = rectStyle.Value
                                    DC_IsParseErr = True
                                Else
                                    DC_IsParseErr = False
                                End If
                            Catch ex As Exception
                                DC_IsParseErr = True
                            End Try


                            If DC_IsParseErr Then
                                Try
                                    DC_TempDecimal = Decimal.Parse(rectStyle.Value)
                                    DC_String = DC_TempDecimal.ToString(rectStyle.Format)
                                    If DC_String = rectStyle.Format Then
                                        DC_String = rectStyle.Value
                                        DC_IsParseErr = True
                                    Else
                                        DC_IsParseErr = False
                                    End If
                                Catch ex As Exception
                                    DC_IsParseErr = True
                                End Try
                            End If

                            If DC_IsParseErr Then
                                Try
                                    DC_TempDouble = Double.Parse(rectStyle.Value)
                                    DC_String = DC_TempDouble.ToString(rectStyle.Format)
                                    If DC_String = rectStyle.Format Then
                                        DC_String = rectStyle.Value
                                        DC_IsParseErr = True
                                    Else
                                        DC_IsParseErr = False
                                    End If
                                Catch ex As Exception
                                    DC_IsParseErr = True
                                End Try
                            End If

                            If DC_IsParseErr Then
                                'examine string by format.
                                Try
                                    ' When String.Format throws, for example on braces that don't
                                    ' form a valid placeholder, the raw value is drawn.
                                    DC_String = String.Format(rectStyle.Format, rectStyle.Value)
                                    If DC_String = rectStyle.Format Then
                                        DC_String = rectStyle.Value
                                        DC_IsParseErr = True
                                    End If
                                Catch ex As Exception
                                    DC_String = rectStyle.Value
                                End Try
                            End If

                        Else
                            ' Without a Format, or with an empty Value, the value is drawn
                            ' unchanged.
                            DC_String = rectStyle.Value
                        End If


                        DC_SolidBrush.Color = rectStyle.ForeColor
                        BGraphics.DrawString(DC_String, _
                                                      rectStyle.Font, DC_SolidBrush, DC_ValueAreaRect, rectStyle.StringFormat)
                    End If
                Case Is = CellTypes.CheckBox  '　チェックボックス
                    ' The checkbox size is decided by the smaller side of the value area.
                    If DC_ValueAreaRect.Width > DC_ValueAreaRect.Height Then
                        DC_TempInt32A = DC_ValueAreaRect.Height
                    Else
                        DC_TempInt32A = DC_ValueAreaRect.Width
                    End If
                    Select Case DC_TempInt32A
                        ' Above 13 pixels a checkbox image is drawn with its top-left corner
                        ' placed so that a 13x13 box is centered. "0" shows unchecked, an empty
                        ' value indeterminate and anything else checked; under VB string
                        ' comparison a Nothing value also equals "" and shows indeterminate. Any
                        ' exception while drawing falls back to the indeterminate image.
                        Case Is > 13
                            DC_CheckBoxPoint.X = DC_ValueAreaRect.Left + CInt((DC_ValueAreaRect.Width - 13) / 2)
                            DC_CheckBoxPoint.Y = DC_ValueAreaRect.Top + CInt((DC_ValueAreaRect.Height - 13) / 2)
                            If CKG.OSMajorVersion <= 5 Then
                                Try
                                    Select Case rectStyle.Value
                                        Case Is = "0"
                                            BGraphics.DrawImage(My.Resources.Unchecked, DC_CheckBoxPoint)
                                        Case Is = ""
                                            BGraphics.DrawImage(My.Resources.Indeterminate, DC_CheckBoxPoint)
                                        Case Else
                                            BGraphics.DrawImage(My.Resources.Checked, DC_CheckBoxPoint)
                                    End Select
                                Catch ex As Exception
                                    BGraphics.DrawImage(My.Resources.Indeterminate, DC_CheckBoxPoint)
                                End Try
                            Else
                                Try
                                    Select Case rectStyle.Value
                                        Case Is = "0"
                                            BGraphics.DrawImage(My.Resources.vistaUnchecked, DC_CheckBoxPoint)
                                        Case Is = ""
                                            BGraphics.DrawImage(My.Resources.vistaIndeterminate, DC_CheckBoxPoint)
                                        Case Else
                                            BGraphics.DrawImage(My.Resources.vistaChecked, DC_CheckBoxPoint)
                                    End Select
                                Catch ex As Exception
                                    BGraphics.DrawImage(My.Resources.vistaIndeterminate, DC_CheckBoxPoint)
                                End Try
                            End If
                        ' From 4 to 13 pixels only a centered 3x3 colored square is drawn; at 3
                        ' pixels or less nothing is drawn.
                        Case Is > 3
                            DC_TempRect.X = DC_ValueAreaRect.Left + CInt((DC_ValueAreaRect.Width - 3) / 2)
                            DC_TempRect.Y = DC_ValueAreaRect.Top + CInt((DC_ValueAreaRect.Height - 3) / 2)
                            DC_TempRect.Height = 3
                            DC_TempRect.Width = DC_TempRect.Height
                            If CKG.OSMajorVersion <= 5 Then
                                DC_SolidBrush.Color = Color.FromArgb(115, 194, 115)
                            Else
                                DC_SolidBrush.Color = Color.FromArgb(42, 147, 190)
                            End If
                            BGraphics.FillRectangle(DC_SolidBrush, DC_TempRect)
                    End Select
                    Exit Select '　チェックボックス対応
                    '※BEGIN:2008.06.10
                Case Is = CellTypes.ProgressBar
                    ' DC_BoolErr marks that the bar value could not be shown, so "N/A" is drawn
                    ' instead.
                    DC_BoolErr = False
                    ' An area wider than 5 gets a frame at Left+1 with Width-3, and since
                    ' DrawRectangle covers Width+1 pixels the outline ends one pixel short of the
                    ' area's last column. Widths 1 to 5 use Width-1 from Left, and zero or less
                    ' skips the bar.
                    Select Case DC_ValueAreaRect.Width
                        Case Is > 5
                            DC_TempRect.X = DC_ValueAreaRect.Left + 1
                            DC_TempRect.Width = DC_ValueAreaRect.Width - 3
                        Case Is > 0
                            DC_TempRect.X = DC_ValueAreaRect.Left
                            DC_TempRect.Width = DC_ValueAreaRect.Width - 1
                        Case Else
                            DC_TempRect.Width = 0
                    End Select
                    ' A height above 17 gets an 18-pixel frame centered vertically; heights 1 to
                    ' 17 use Height-1 from Top, and zero or less skips the bar.
                    Select Case DC_ValueAreaRect.Height
                        Case Is > 17
                            DC_TempRect.Y = DC_ValueAreaRect.Top + CInt((DC_ValueAreaRect.Height - 18) / 2)
                            DC_TempRect.Height = 18
                        Case Is > 0
                            DC_TempRect.Y = DC_ValueAreaRect.Top
                            DC_TempRect.Height = DC_ValueAreaRect.Height - 1
                        Case Else
                            DC_TempRect.Height = 0
                    End Select


                    If DC_TempRect.Height > 0 AndAlso DC_TempRect.Width > 0 Then
                        DC_Pen.Color = rectStyle.ForeColor
                        BGraphics.DrawRectangle(DC_Pen, DC_TempRect)
                        ' The fill rectangle sits inside the outline, one pixel in from its
                        ' top-left corner.
                        DC_TempRect2 = DC_TempRect
                        DC_TempRect2.X += 1
                        DC_TempRect2.Y += 1
                        DC_TempRect2.Height -= 1
                        DC_TempRect2.Width -= 1
                        Try
                            ' Data must be numeric and within 0 to 1; it scales the fill width.
                            ' Example: inner width 99 and Data 0.5 give CInt(49.5) = 50, since
                            ' CInt rounds halves to even. Value, not Data, is then drawn as the
                            ' label over the bar.
                            If IsNumeric(rectStyle.Data) Then  'Visual Basic Way
                                DC_BarVal = CSng(rectStyle.Data)
                                If DC_BarVal >= 0 AndAlso DC_BarVal <= 1 Then
                                    DC_TempRect2.Width = CInt(DC_TempRect2.Width * DC_BarVal)

                                    DC_SolidBrush.Color = DC_BarColorA

                                    BGraphics.FillRectangle(DC_SolidBrush, DC_TempRect2)

                                    If DC_TempRect.Height > 0 AndAlso DC_TempRect.Width > 0 Then
                                        DC_SolidBrush.Color = rectStyle.ForeColor
                                        'This area must display the value.
                                        BGraphics.DrawString(rectStyle.Value, _
                                                                      rectStyle.Font, DC_SolidBrush, DC_TempRect, rectStyle.StringFormat)
                                    End If
                                Else
                                    DC_BoolErr = True
                                End If
                            Else
                                DC_BoolErr = True
                            End If
                        Catch ex As Exception
                            DC_BoolErr = True
                        End Try
                        ' Out-of-range or non-numeric Data, or any exception, leaves the frame
                        ' with "N/A" as its label.
                        If DC_BoolErr AndAlso DC_TempRect.Height > 0 AndAlso DC_TempRect.Width > 0 Then
                            DC_SolidBrush.Color = rectStyle.ForeColor
                            'This area must display the value.
                            BGraphics.DrawString("N/A", _
                                                          rectStyle.Font, DC_SolidBrush, DC_TempRect, rectStyle.StringFormat)
                        End If
                    End If
                    '※END:2008.06.10
            End Select
            ' A non-empty Comment puts a red triangle in the top-right corner of the value area,
            ' with legs sized from the smaller side: 3 to 6 gives 2 pixels, 7 to 9 gives the side
            ' minus 5 (2, 3 or 4), and 10 or more gives 5.
            If rectStyle.Comment <> "" Then
                If DC_ValueAreaRect.Height < DC_ValueAreaRect.Width Then
                    DC_SmallWidthOrHeight = DC_ValueAreaRect.Height
                Else
                    DC_SmallWidthOrHeight = DC_ValueAreaRect.Width
                End If

                ' Points 0 and 2 share the right edge and points 0 and 1 the top edge; only the
                ' leg lengths change in the cases below.
                DC_CommentPoint(0).X = DC_ValueAreaRect.Right
                DC_CommentPoint(0).Y = DC_ValueAreaRect.Top
                DC_CommentPoint(1).Y = DC_ValueAreaRect.Top
                DC_CommentPoint(2).X = DC_ValueAreaRect.Right
                Select Case DC_SmallWidthOrHeight
                    Case 3 To 6 'In case of below 3 pixel of width or height, do nothing...
                        DC_CommentPoint(1).X = DC_ValueAreaRect.Right - 2
                        DC_CommentPoint(2).Y = DC_ValueAreaRect.Top + 2
                        BGraphics.FillPolygon(Brushes.Red, DC_CommentPoint)

                    Case 7, 8, 9
                        DC_CommentPoint(1).X = DC_ValueAreaRect.Right - (DC_SmallWidthOrHeight - 5)
                        DC_CommentPoint(2).Y = DC_ValueAreaRect.Top + (DC_SmallWidthOrHeight - 5)
                        BGraphics.FillPolygon(Brushes.Red, DC_CommentPoint)
                    Case Is >= 10
                        DC_CommentPoint(1).X = DC_ValueAreaRect.Right - 5
                        DC_CommentPoint(2).Y = DC_ValueAreaRect.Top + 5
                        BGraphics.FillPolygon(Brushes.Red, DC_CommentPoint)
                End Select
            End If
            ' The final area, after the bevels, icon and drop-down button, goes back into the
            ' ByRef rectStyle for the caller.
            rectStyle.ValueAreaRect = DC_ValueAreaRect

        End Sub

        ''' <summary>
        ''' For a merged cell, reads Appearance from the cell at that cell's RowPos/ColPos;
        ''' otherwise reads it from the cell itself. Only one hop is followed.
        ''' </summary>
        Private Function OrgMergeAppearance(ByVal rowpos As Integer, ByVal colpos As Integer) As Integer
            If DAT_ArrayCell(rowpos, colpos).MergeData.IsMerged Then
                Return DAT_ArrayCell(DAT_ArrayCell(rowpos, colpos).RowPos, DAT_ArrayCell(rowpos, colpos).ColPos).Appearance
            Else
                Return DAT_ArrayCell(rowpos, colpos).Appearance
            End If
        End Function

        ''' <summary>
        ''' Same lookup as OrgMergeAppearance, but for BackColor, which DrawCellBackColor uses.
        ''' </summary>
        Private Function OrgMergeBackColor(ByVal rowpos As Integer, ByVal colpos As Integer) As System.Drawing.Color
            If DAT_ArrayCell(rowpos, colpos).MergeData.IsMerged Then
                Return DAT_ArrayCell(DAT_ArrayCell(rowpos, colpos).RowPos, DAT_ArrayCell(rowpos, colpos).ColPos).BackColor
            Else
                Return DAT_ArrayCell(rowpos, colpos).BackColor
            End If
        End Function

    End Class


End Namespace
