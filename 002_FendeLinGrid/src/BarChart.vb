''' <summary>Represents the bar chart.</summary>
Public Class BarChart
    ''' <summary>
    ''' The defaults are vertical layout, Normal direction, range 0 to 100, a white background,
    ''' a black frame and no margins. SizeA starts at 0 x 0, so Size must be set before
    ''' DrawImage or it throws.
    ''' </summary>
    Private HV_A As HV = HV.Vertical
    Private MinimumA As Integer = 0
    Private MaximumA As Integer = 100
    Private SizeA As Size
    Private DirectionA As Direction = Direction.Normal
    Private BackColorA As Color = Color.White
    Private FrameColorA As Color = Color.Black
    ''' <summary>
    ''' The Margins property returns this same instance, so changes a caller makes to it affect
    ''' later drawing.
    ''' </summary>
    Private MarginsA As New Printing.Margins With {.Top = 0, .Left = 0, .Right = 0, .Bottom = 0}
    ''' <summary>
    ''' Starts as Nothing. An unassigned array makes DrawImage throw NullReferenceException, and
    ''' an empty one makes it throw ArgumentException.
    ''' </summary>
    Private ElementsB() As BarChartElement
    Private FontA As New Font(
                    FontFamily.GenericSansSerif,
                    9)

    ''' <summary>Gets or sets the bar char text's font. The default is the GenericSansSerif font (9pt).</summary>
    Public Property Font As Font
        Get
            Return FontA
        End Get
        Set(value As Font)
            FontA = value
        End Set
    End Property

    ''' <summary>Gets or sets the bar char text's font style.</summary>
    Public Property FontStyle As FontStyle
        Get
            Return FontA.Style
        End Get
        Set(value As FontStyle)
            ' Font objects cannot be changed, so FontStyle, FontSize and FontName each build a
            ' new Font from the other two current attributes.
            FontA = New Font(
                 FontA.Name,
                 FontA.Size,
                 value)
        End Set
    End Property

    ''' <summary>Gets or sets the bar char text's font size.</summary>
    Public Property FontSize As Single
        Get
            Return FontA.Size
        End Get
        Set(value As Single)
            If value < 0 Then value = 0
            FontA = New Font(
                 FontA.Name,
                 value,
                 FontA.Style)
        End Set
    End Property

    ''' <summary>Gets or sets the bar char text's font name.</summary>
    Public Property FontName As String
        Get
            Return FontA.Name
        End Get
        Set(value As String)
            FontA = New Font(
                 value,
                 FontA.Size,
                 FontA.Style)
        End Set
    End Property

    ''' <summary>Gets or sets the layout direction.</summary>
    Public Property HV As HV
        Get
            Return HV_A
        End Get
        Set(value As HV)
            HV_A = value
        End Set
    End Property

    ''' <summary>Gets or sets the minimum value. The minimum value must be less than the sum of BarChartElement objects in Elements property. However, the minimunm value must be greater than 0.</summary>
    Public Property Minimum As Integer
        Get
            Return MinimumA
        End Get
        Set(value As Integer)
            MinimumA = value
        End Set
    End Property

    ''' <summary>Gets or sets the maximum value. The maximum value must be greater than the sum of BarChartElement objects in Elements property. However, the maximunm value must be greater than 0.</summary>
    Public Property Maximum As Integer
        Get
            Return MaximumA
        End Get
        Set(value As Integer)
            MaximumA = value
        End Set
    End Property

    ''' <summary>Gets or sets the size of the BarChart object.</summary>
    Public Property Size As Size
        Get
            Return SizeA
        End Get
        Set(value As Size)
            SizeA = value
        End Set
    End Property

    ''' <summary>Gets or sets the height of the BarChart object.</summary>
    Public Property Height As Integer
        Get
            Return SizeA.Height
        End Get
        Set(value As Integer)
            ' SizeA is a field, so the change is made on the stored Size itself rather than on
            ' a copy.
            SizeA.Height = value
        End Set
    End Property

    ''' <summary>Gets or sets the width of the BarChart object.</summary>
    Public Property Width As Integer
        Get
            Return SizeA.Width
        End Get
        Set(value As Integer)
            SizeA.Width = value
        End Set
    End Property

    ''' <summary>Gets or sets the layout direction.</summary>
    Public Property Direction As Direction
        Get
            Return DirectionA
        End Get
        Set(value As Direction)
            DirectionA = value
        End Set
    End Property

    ''' <summary>Gets or sets the frame color. If this property is Drawing.Color.Empty, the frame in no drawn.</summary>
    Public Property FrameColor As Color
        Get
            Return FrameColorA
        End Get
        Set(value As Color)
            FrameColorA = value
        End Set
    End Property

    ''' <summary>Gets or sets the margins around the bar chart.</summary>
    Public Property Margins As Printing.Margins
        Get
            Return MarginsA
        End Get
        Set(value As Printing.Margins)
            MarginsA = value
        End Set
    End Property

    ''' <summary>Gets or sets the bottom margin.</summary>
    Public Property BottomMargin As Integer
        Get
            Return MarginsA.Bottom
        End Get
        Set(value As Integer)
            MarginsA.Bottom = value
        End Set
    End Property

    ''' <summary>Gets or sets the top margin.</summary>
    Public Property TopMargin As Integer
        Get
            Return MarginsA.Top
        End Get
        Set(value As Integer)
            MarginsA.Top = value
        End Set
    End Property

    ''' <summary>Gets or sets the left margin.</summary>
    Public Property LeftMargin As Integer
        Get
            Return MarginsA.Left
        End Get
        Set(value As Integer)
            MarginsA.Left = value
        End Set
    End Property

    ''' <summary>Gets or sets the right margin.</summary>
    Public Property RightMargin As Integer
        Get
            Return MarginsA.Right
        End Get
        Set(value As Integer)
            MarginsA.Right = value
        End Set
    End Property

    ''' <summary>Gets or sets the back color.</summary>
    Public Property BackColor As Color
        Get
            Return BackColorA
        End Get
        Set(value As Color)
            BackColorA = value
        End Set
    End Property

    ''' <summary>Gets or sets an array of BarChartElement objects.</summary>
    Public Property Elements As BarChartElement()
        Get
            Return ElementsB
        End Get
        Set(value As BarChartElement())
            ' The caller's array is kept by reference. DrawImage works on copies of its
            ' elements, so drawing never changes the values in it.
            ElementsB = value
        End Set
    End Property

    ''' <summary>Draws the bar chart and returns an Image object. The Elements property cannot be omitted.</summary>
    ''' <returns>Returns an Image of the drawn bar chart.</returns>
    Public Function DrawImage() As Drawing.Image
        'Throw an exception when arguments are invalid.
        If SizeA.Height <= 0 OrElse
           SizeA.Width <= 0 Then Throw New ArgumentException("Size is invalid.")

        ' An empty array has an upper bound of -1.
        If ElementsB.GetUpperBound(0) < 0 Then Throw New ArgumentException("Elements is invalid.")
        ' Minimum not less than Maximum is rejected. The scale range used below is Maximum -
        ' Minimum.
        If MaximumA - MinimumA <= 0 Then Throw New ArgumentException("Maximum or Minimum is invalid.")

        'Working copies of ElementsB
        Dim Elements(ElementsB.GetUpperBound(0)) As BarChartElement

        'The rectangles of the bars
        Dim Bars(ElementsB.GetUpperBound(0)) As Rectangle

        'Other variables
        Dim I As Integer
        Dim ValueTotal As Integer = 0
        Dim D As Image
        Dim G As Graphics
        ' Offset is the part of the stack below Minimum that still has to be cut off. A zero
        ' or negative Minimum trims nothing but still widens the range Maximum - Minimum used
        ' for scaling.
        Dim Offset As Integer = Minimum
        Dim VisibleBar As Integer = 0
        Dim Brush As SolidBrush
        Dim Pen As Pen
        Dim FrameRectangle As Rectangle
        Dim Format As New StringFormat

        ' Text is centred both ways in its bar and cut with an ellipsis when it does not fit.
        Format.Alignment = StringAlignment.Center
        Format.LineAlignment = StringAlignment.Center
        Format.Trimming = StringTrimming.EllipsisCharacter

        Dim drawingSize As New Size()

        'Calculating the drawing region.
        drawingSize.Width = SizeA.Width - MarginsA.Left - MarginsA.Right
        ' Margins may use up the whole size. Only a negative remainder is rejected; a zero
        ' remainder gives bars with no extent.
        drawingSize.Height = SizeA.Height - MarginsA.Top - MarginsA.Bottom

        If drawingSize.Width < 0 OrElse drawingSize.Height < 0 Then
            Throw New ArgumentException("Margins is invalid.")
        End If

        'Modifing the values so that their sum is between the maximum and the minimum
        For I = 0 To Elements.GetUpperBound(0)
            ' BarChartElement is a Structure, so this copies the element, and the adjustments
            ' below leave ElementsB as the caller set it.
            Elements(I) = ElementsB(I)
            'Make sure the value is a positive integer.
            If Elements(I).Value < 0 Then Elements(I).Value = 0
            ' Running total of the clamped values, taken before Minimum is removed.
            ValueTotal += Elements(I).Value
            'Adjust the Value if the Sum is greater than the Maximum
            If ValueTotal > MaximumA Then
                ' The Maximum cap is applied to the raw values first, then Minimum is cut from
                ' the front. For example, a range of 10 to 100 with values 30, 50 and 40
                ' becomes 20, 50 and 20, and the 90 left equals Maximum - Minimum. Once the
                ' total reaches Maximum, every later element becomes 0.
                Elements(I).Value -= ValueTotal - MaximumA
                ValueTotal = MaximumA
            End If
            'Adjust the Value by the Minimum
            If Offset > 0 Then
                ' Minimum is taken from the first elements in order, possibly across several.
                ' With Minimum 40, values 30 and 50 become 0 and 40.
                If Elements(I).Value > Offset Then
                    Elements(I).Value -= Offset
                    Offset = 0
                Else
                    Offset -= Elements(I).Value
                    Elements(I).Value = 0
                End If
            End If
        Next
        'Drawing the bar chart
        D = New Drawing.Bitmap(
            SizeA.Width,
            SizeA.Height,
            Drawing.Imaging.PixelFormat.Format24bppRgb)
        G = Graphics.FromImage(D)

        ' Clears the whole bitmap, margins included. The pixel format has no alpha channel, so
        ' a transparent BackColor cannot leave the image transparent.
        G.Clear(BackColorA)

        'Drawing the bars
        For I = 0 To Elements.GetUpperBound(0)
            Select Case Me.HV
                Case HV.Horizontal
                    ' "/" on Integers gives a Double, which is rounded when stored in the
                    ' Integer Width. For example, width 200, range 90 and values 20, 50 and 20
                    ' give 44, 111 and 44 pixels, 199 in all, so rounding can leave a pixel or
                    ' two unfilled at the end of the stack.
                    Bars(I).Width = drawingSize.Width / (MaximumA - MinimumA) * Elements(I).Value
                    Bars(I).Height = drawingSize.Height
                    Bars(I).Y = MarginsA.Top
                    Select Case Me.Direction
                        Case Direction.Normal
                            If I = 0 Then
                                Bars(I).X = MarginsA.Left
                            Else
                                ' Each bar starts where the previous one ends, zero-sized bars
                                ' included. A zero value therefore keeps its place without
                                ' moving the others.
                                Bars(I).X = Bars(I - 1).X + Bars(I - 1).Width
                            End If
                        Case Direction.Reverse
                            If I = 0 Then
                                ' Reverse stacks from the right margin leftward.
                                Bars(I).X = SizeA.Width - MarginsA.Right - Bars(I).Width
                            Else
                                Bars(I).X = Bars(I - 1).X - Bars(I).Width
                            End If
                    End Select
                Case HV.Vertical
                    Bars(I).Height = drawingSize.Height / (MaximumA - MinimumA) * Elements(I).Value
                    Bars(I).Width = drawingSize.Width
                    Bars(I).X = MarginsA.Left
                    Select Case Me.Direction
                        Case Direction.Normal
                            If I = 0 Then
                                ' Normal stacks upward from the bottom margin; Reverse stacks
                                ' downward from the top margin.
                                Bars(I).Y = SizeA.Height - MarginsA.Bottom - Bars(I).Height
                            Else
                                Bars(I).Y = Bars(I - 1).Y - Bars(I).Height
                            End If
                        Case Direction.Reverse
                            If I = 0 Then
                                Bars(I).Y = MarginsA.Top
                            Else
                                Bars(I).Y = Bars(I - 1).Y + Bars(I - 1).Height
                            End If
                    End Select
            End Select
            ' Bars with value 0 are not filled, framed or labelled, and they do not count in
            ' VisibleBar.
            If Elements(I).Value > 0 Then
                'Draw the interior
                Brush = New SolidBrush(Elements(I).BarColor)
                G.FillRectangle(Brush, Bars(I))
                Brush.Dispose()
                'Draw the frame.
                FrameRectangle = Bars(I)
                Select Case Me.HV
                    Case HV.Horizontal
                        ' DrawRectangle covers Width + 1 by Height + 1 pixels, so each size is
                        ' cut by one to keep the frame inside the bar.
                        FrameRectangle.Height -= 1
                        Select Case Me.Direction
                            Case Direction.Normal
                                If VisibleBar = 0 Then
                                    FrameRectangle.Width -= 1
                                Else
                                    FrameRectangle.X -= 1
                                End If
                            Case Direction.Reverse
                                If VisibleBar = 0 Then
                                    ' Later bars are not adjusted, because their right edge
                                    ' already falls on the previous bar's left edge.
                                    FrameRectangle.Width -= 1
                                End If
                        End Select
                    Case HV.Vertical
                        FrameRectangle.Width -= 1
                        Select Case Me.Direction
                            Case Direction.Normal
                                If VisibleBar = 0 Then
                                    ' When stacking upward, later frames' bottom edges fall on
                                    ' the previous bar's top edge, so only the first drawn bar
                                    ' is shortened.
                                    FrameRectangle.Height -= 1
                                End If
                            Case Direction.Reverse
                                If VisibleBar = 0 Then
                                    FrameRectangle.Height -= 1
                                Else
                                    FrameRectangle.Y -= 1
                                End If
                        End Select
                End Select
                ' Only a FrameColor exactly equal to Color.Empty skips the frame.
                If FrameColorA <> Drawing.Color.Empty Then
                    Pen = New Pen(FrameColorA)
                    G.DrawRectangle(Pen, FrameRectangle)
                    Pen.Dispose()
                End If
                'Draw the text.
                If Elements(I).Text = "" Then
                Else
                    ' Reached only for non-empty text. In VB a Nothing string also equals "",
                    ' so it is skipped as well. Shrinking by one keeps the text off the frame
                    ' lines.
                    FrameRectangle.Inflate(-1, -1)
                    If Elements(I).ForeColor = Color.Empty Then
                        Brush = New SolidBrush(Color.Black)
                    Else
                        Brush = New SolidBrush(Elements(I).ForeColor)
                    End If
                    G.DrawString(Elements(I).Text,
                                 FontA,
                                 Brush,
                                 FrameRectangle,
                                 Format)
                    Brush.Dispose()
                End If
                VisibleBar += 1
            End If
        Next

        Format.Dispose()

        G.Dispose()

        ' G and Format are disposed here. The returned Bitmap belongs to the caller, who must
        ' dispose it.
        Return D
    End Function

    ''' <summary>Represents a bar in the chart.</summary>
    Structure BarChartElement
        ''' <summary>Represents the value of the element.</summary>
        Public Value As Integer

        ''' <summary>Represents the back color of the element.</summary>
        Public BarColor As Color

        ''' <summary>This property represents the string in the element.</summary>
        ''' <remarks>If the value is null string (""), this property is ignored.</remarks>
        Public Text As String

        ''' <summary>This property represents the color of the string in the element.</summary>
        ''' <remarks>If the value is Color.Empty, black is used.</remarks>
        Public ForeColor As Color

    End Structure

End Class
