''' <summary>
''' Draws a pie chart into a new 24-bit Bitmap from an array of PieChartElement values, with size,
''' margins, colors and font held in private fields behind properties. DrawImage checks the size and
''' the elements, fits a square pie inside the margins and shrinks it to leave room for highlighted
''' slices to move outward. It then sweeps each slice from StartAngle in proportion to its share of
''' the total and places each label halfway between the center and the rim along the slice's
''' bisector. The caller owns the returned image.
''' </summary>
Public Class PieChart
    Public Structure PieChartElement
        ''' <summary>
        ''' DrawImage treats a negative value as 0, and a slice with a zero value draws nothing.
        ''' </summary>
        Public Value As Integer
        Public PieColor As Color
        Public Text As String
        ''' <summary>
        ''' Color.Empty means the label is drawn in black.
        ''' </summary>
        Public ForeColor As Color
        ''' <summary>
        ''' True moves the slice outward along its bisector by the gap DrawImage reserves around the
        ''' shrunk pie.
        ''' </summary>
        Public Highlight As Boolean
    End Structure

#Region "プロパティ定義"
    ''' <summary>
    ''' DrawImage throws unless both sides of this size are positive.
    ''' </summary>
    Private SizeA As Size
    Private BackColorA As Color = Color.White
    ''' <summary>
    ''' Color.Empty turns off the slice outlines.
    ''' </summary>
    Private FrameColorA As Color = Color.Black
    Private MarginsA As System.Drawing.Printing.Margins
    Private ElementsB() As PieChartElement
    Private FontA As Font = New Font(FontFamily.GenericSansSerif, 9)

    ''' <summary>
    ''' Degrees added to every slice's start angle; GDI+ measures pie angles clockwise from the
    ''' positive X axis.
    ''' </summary>
    Private StartAngleA As Single

    Public Property StartAngle() As Single
        Get
            StartAngle = StartAngleA
        End Get
        Set
            StartAngleA = Value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Font = FontA
        End Get
        Set
            FontA = Value
        End Set
    End Property
    Public Property FontStyle() As FontStyle
        Get
            FontStyle = FontA.Style
        End Get
        Set
            ' Each font setter builds a new Font from the current one with just one attribute
            ' changed.
            FontA = New Font(FontA.Name, FontA.Size, Value)
        End Set
    End Property
    Public Property FontSize() As Single
        Get
            FontSize = FontA.Size
        End Get
        Set
            ' A negative size is clamped to 0 before the Font is built.
            If Value < 0 Then
                Value = 0
            End If

            FontA = New Font(FontA.Name, Value, FontA.Style)
        End Set
    End Property
    Public Property FontName() As String
        Get
            FontName = FontA.Name
        End Get
        Set
            FontA = New Font(Value, FontA.Size, FontA.Style)
        End Set
    End Property



    Public Property Size() As Size
        Get
            Size = SizeA
        End Get
        Set
            SizeA = Value
        End Set
    End Property
    Public Property Height() As Integer
        Get
            Height = SizeA.Height
        End Get
        Set
            ' Writes into the SizeA field, so Height and Width change the same Size that the Size
            ' property returns.
            SizeA.Height = Value
        End Set
    End Property
    Public Property Width() As Integer
        Get
            Width = SizeA.Width
        End Get
        Set
            SizeA.Width = Value
        End Set
    End Property
    Public Property FrameColor() As Color
        Get
            FrameColor = FrameColorA
        End Get
        Set
            FrameColorA = Value
        End Set
    End Property

    Public Property Margins() As Printing.Margins
        Get
            Margins = MarginsA
        End Get
        Set
            MarginsA = Value
        End Set
    End Property
    Public Property BottomMargin() As Integer
        Get
            BottomMargin = MarginsA.Bottom
        End Get
        Set
            ' The margin setters change the Margins object in place, so a Margins instance
            ' assigned by a caller sees the change too.
            MarginsA.Bottom = Value
        End Set
    End Property
    Public Property TopMargin() As Integer
        Get
            TopMargin = MarginsA.Top
        End Get
        Set
            MarginsA.Top = Value
        End Set
    End Property
    Public Property LeftMargin() As Integer
        Get
            LeftMargin = MarginsA.Left
        End Get
        Set
            MarginsA.Left = Value
        End Set
    End Property
    Public Property RightMargin() As Integer
        Get
            RightMargin = MarginsA.Right
        End Get
        Set
            MarginsA.Right = Value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            BackColor = BackColorA
        End Get
        Set
            BackColorA = Value
        End Set
    End Property
    Public Property Elements() As PieChartElement()
        Get
            Elements = ElementsB
        End Get
        Set
            ' The array is stored by reference; DrawImage copies the elements before clamping
            ' them, so the caller's values stay unchanged.
            ElementsB = Value
        End Set
    End Property
#End Region

    Public Function DrawImage() As Image
        If SizeA.Height <= 0 OrElse SizeA.Width <= 0 Then
            Throw New ArgumentException("Size is invalid.")
        End If
        ' An empty array has an upper bound of -1.
        If ElementsB.GetUpperBound(0) < 0 Then
            Throw New ArgumentException("Elements is invalid.")
        End If

        Dim fmt As StringFormat = New StringFormat
        Dim rect, rectS, rectT As Rectangle
        Dim Elm(ElementsB.GetUpperBound(0)) As PieChartElement
        Dim sum As Integer = 0
        Dim i As Integer
        Dim img As Image
        Dim g As Graphics
        Dim br As SolidBrush
        Dim pn As Pen
        Dim startDegree As Single = 0
        Dim sweepDegree As Single
        Dim CenterGap As Double = 0

        fmt.Alignment = StringAlignment.Center
        fmt.LineAlignment = StringAlignment.Center
        fmt.Trimming = StringTrimming.EllipsisCharacter

        '外形計算
        rectS.Width = SizeA.Width - MarginsA.Left - MarginsA.Right
        ' Example: a 200x150 image with margins of 10 gives a 180x130 area, which is squared to
        ' 130.
        rectS.Height = SizeA.Height - MarginsA.Top - MarginsA.Bottom
        If rectS.Width > rectS.Height Then
            rectS.Width = rectS.Height
        Else
            rectS.Height = rectS.Width
        End If
        ' The Integer height is scaled and rounded back, so 130 becomes 117, leaving 10% of the
        ' square as room for highlighted slices.
        rectS.Height *= 0.9
        ' Half of the trimmed part, less 2 pixels when that leaves more than 2: (130-117)/2 = 6.5,
        ' which becomes 4.5.
        CenterGap = (rectS.Width - rectS.Height) / 2

        If CenterGap > 2 Then
            CenterGap -= 2
        End If

        rectS.Width = rectS.Height
        ' The pie is centered on the whole image, not on the area inside the margins; CInt rounds
        ' halves to even, so 41.5 becomes 42 and 16.5 becomes 16.
        rectS.X = CInt((SizeA.Width - rectS.Width) / 2)
        rectS.Y = CInt((SizeA.Height - rectS.Height) / 2)
        If rectS.Width < 0 OrElse rectS.Height < 0 Then
            ' Margins larger than the image give a negative side and are rejected here.
            Throw New ArgumentException("Margins is invalid.")
        End If

        '合計数算出
        For i = 0 To Elm.GetUpperBound(0)
            ' Values are copied and then clamped, so negative values add nothing to the sum.
            Elm(i) = ElementsB(i)

            If Elm(i).Value < 0 Then
                Elm(i).Value = 0
            End If

            ' If the sum is 0, every value is 0 after clamping, so no slice is filled and only the
            ' background is left.
            sum += Elm(i).Value

        Next i

        'イメージ
        img = New Bitmap(SizeA.Width,
                         SizeA.Height,
                         Imaging.PixelFormat.Format24bppRgb)

        'グラフィック
        g = Graphics.FromImage(img)
        g.Clear(BackColorA)

        '各項目
        For i = 0 To Elm.GetUpperBound(0)
            If i = Elm.GetUpperBound(0) Then
                ' The last slice takes whatever is left of 360 degrees, so rounding in earlier
                ' shares leaves no gap; values 1, 1, 1 give 120, 120 and 360 - 240 = 120.
                sweepDegree = 360 - startDegree
            Else
                sweepDegree = 360.0 * Elm(i).Value / sum
            End If
            If startDegree + sweepDegree > 360 Then
                sweepDegree = 360 - startDegree
            End If

            '0超
            If Elm(i).Value > 0 Then
                Dim angle As Single
                ' Slice positions are counted from 0 and rotated by StartAngle only when drawn, so
                ' the 360-degree clamps still hold for any StartAngle.
                angle = startDegree + StartAngleA
                ' 項目外形
                If Elm(i).Highlight Then
                    rect = rectS
                    ' The slice rectangle moves by CenterGap along the bisector; a slice from 0 to
                    ' 90 degrees with a gap of 4.5 moves by about (3, 3).
                    rect.X += CInt(CenterGap * Math.Cos((angle + sweepDegree / 2) * Math.PI / 180))
                    rect.Y += CInt(CenterGap * Math.Sin((angle + sweepDegree / 2) * Math.PI / 180))
                Else
                    rect = rectS
                End If

                br = New SolidBrush(Elm(i).PieColor)
                g.FillPie(br, rect, angle, sweepDegree)
                br.Dispose()

                ' 項目枠線
                If FrameColorA <> Color.Empty Then
                    pn = New Pen(FrameColorA)
                    g.DrawPie(pn, rect, angle, sweepDegree)
                    pn.Dispose()
                End If

                '項目文字
                If Elm(i).Text <> "" Then
                    'フォアカラー
                    If Elm(i).ForeColor = Color.Empty Then
                        br = New SolidBrush(Color.Black)
                    Else
                        br = New SolidBrush(Elm(i).ForeColor)
                    End If

                    'フォントサイズ
                    Dim fntSize As SizeF
                    ' Only the measured height is used, to size the label box.
                    fntSize = g.MeasureString(Elm(i).Text, FontA)

                    'テキスト外形
                    rectT.Width = rect.Width / 3
                    ' The label box is a third of the pie's width and three text lines tall,
                    ' centered a quarter of the diameter from the middle along the bisector; the
                    ' StringFormat centers the text and shortens it with an ellipsis when it does
                    ' not fit.
                    rectT.Height = fntSize.Height * 3
                    rectT.X = rect.X + CInt(rect.Width / 2) +
                                    CInt(rect.Width / 4 * Math.Cos((angle + sweepDegree / 2) * Math.PI / 180))
                    rectT.Y = rect.Y + CInt(rect.Height / 2) +
                                    CInt(rect.Height / 4 * Math.Sin((angle + sweepDegree / 2) * Math.PI / 180))
                    ' Moves from the box's center point to its top-left corner.
                    rectT.X -= rectT.Width / 2
                    rectT.Y -= rectT.Height / 2

                    g.DrawString(Elm(i).Text,
                                 FontA,
                                 br,
                                 rectT,
                                 fmt)
                    br.Dispose()
                End If
            End If
            ' A slice with a zero value adds nothing here, unless it is the last one, which still
            ' takes the remainder.
            startDegree += sweepDegree

            If startDegree > 360 Then
                startDegree = 360
            End If
        Next i

        'リソース解放
        fmt.Dispose()
        ' Only the Graphics and the StringFormat are released; the Bitmap goes to the caller, who
        ' must dispose of it.
        g.Dispose()

        ' 戻り値
        Return img
    End Function

    Public Sub New()
        MyBase.New()

        FontA = New Font(FontFamily.GenericSansSerif, 9)
        ' A new Margins starts with its own non-zero default values, so all four sides are set to
        ' zero here.
        MarginsA = New System.Drawing.Printing.Margins

        MarginsA.Top = 0
        MarginsA.Left = 0
        MarginsA.Right = 0
        MarginsA.Bottom = 0
    End Sub

End Class
