Option Compare Text

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports Utilities


''' <summary>
''' Legend overlay.
''' </summary>
<ComVisible(False)>
Public Class Legend

    Public MinHeat As Double = 0     ' low temperature
    Public MaxHeat As Double = 0     ' high temperature
    Public Title As String = "" ' legend title
    Public Ticks As Integer = 5 ' number of legend labels
    Public Margin As Integer = 7     ' top and left coordinate of worksheet text and heatmapped cells
    Public ScaleWidth As Integer = 20    ' width of temperature scale
    Public InnerMargin As Integer = 10   ' margin between temperature scale and longest populated cell's label
    Public borderwidth As Integer = 3
    Public HeaderFontSize As Single = 10
    Public BodyFontSize As Single = 8

    ''' <summary>
    ''' Generate a bitmap legend overlay.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property BitMap As Bitmap
        Get

            ' Image parameters
            Dim TitleFont As New Font("Arial", HeaderFontSize, FontStyle.Bold)
            Dim LegendFont As New Font("Arial", BodyFontSize)

            ' Dummy bitmap needed to obtain text metrics
            Dim B As New Bitmap(1, 1) ' Dummy bitmap needed to obtain text metrics
            ' Text can only be measured through a Graphics object, and sizing has to finish before
            ' the real bitmap can be made.
            Dim g As Graphics = Graphics.FromImage(B) ' Dummy graphics needed to obtain text metrics

            ' Image geometry 
            Dim iRight As Integer = Margin * 2
            ' Both dimensions start with one margin on each side.
            Dim iBottom As Integer = iRight

            ' Measure the title
            Dim TextHeight As Integer = CInt(g.MeasureString("X", TitleFont).Height)
            ' The title is measured even when it is empty because its width is needed later to
            ' centre it.
            Dim TitleWidth As Integer = CInt(g.MeasureString(Title, TitleFont).Width)

            ' Measure the legend values
            Dim LegendHeight As Integer = CInt(g.MeasureString("X", LegendFont).Height)

            ' Add width of title to total width (if there is one)
            If Title <> "" Then
                iRight += CInt(g.MeasureString(Title, TitleFont).Width)
                iBottom = iBottom + TextHeight + Margin
            End If

            ' Add height of the labels to the bottom
            iBottom += Ticks * LegendHeight * 2

            ' Check the width of the numbers
            Dim TickValues(Ticks) As Double
            Dim Precision As Integer = Integer.MaxValue
            For i As Integer = 1 To Ticks
                ' Ticks are spread evenly from MaxHeat down to MinHeat, e.g. 100 and 0 with 5
                ' ticks give 100, 75, 50, 25, 0.
                Dim temp As Double = MaxHeat - (i - 1) * (MaxHeat - MinHeat) / (Ticks - 1)
                If temp <> 0 Then
                    ' Precision ends up as the decade of the smallest non-zero label, e.g. 0.25
                    ' gives Log10 -0.60, whose floor is -1, and 0.05 gives -1.30, whose floor is -2.
                    Dim P As Integer = CInt(Math.Floor(Math.Log10(Math.Abs(temp))))
                    If P < Precision Then Precision = P
                End If
                TickValues(i) = temp
            Next

            ' Determine label format (count the number which can be accomodated at start as there is no check later)
            Dim LegendFormat As String = "#,##0"
            ' Decimals are added only when some label is below 1; if every label is zero,
            ' Precision stays at MaxValue and no decimals are used.
            If Precision < 0 Then
                ' For Precision -2 the format becomes "#,##0.00".
                LegendFormat += "." + ("000000000000").Substring(0, -Precision)
            End If

            ' Define label strings
            Dim Labels(Ticks) As String
            Dim LabelWidths(Ticks) As Integer
            Dim maxW As Integer = 0
            For i As Integer = 1 To Ticks
                Labels(i) = TickValues(i).ToString(LegendFormat)
                LabelWidths(i) = CInt(g.MeasureString(Labels(i), LegendFont).Width)
                ' The widest label sets the right edge that all labels are aligned against.
                If LabelWidths(i) > maxW Then maxW = LabelWidths(i)
            Next

            ' If the scale and labels are wider than the current width then widen the image
            If Margin * 2 + ScaleWidth + InnerMargin + maxW > iRight Then
                ' The image grows only when the scale and labels are wider than the title.
                iRight = Margin * 2 + ScaleWidth + InnerMargin + maxW
            End If

            ' Dispose bitmap and graphics
            g.Dispose()
            B.Dispose()

            ' Create bitmap for target image
            B = New Bitmap(iRight, iBottom)
            ' A new bitmap is built on every read of BitMap.
            g = Graphics.FromImage(B)
            g.SmoothingMode = SmoothingMode.AntiAlias ' Smooth lines
            g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit ' Smooth text

            ' Margins etc
            Dim y As Integer
            Dim ScaleHeight As Integer

            ' Clear the target bitmap
            g.Clear(Color.White)

            ' Draw the title
            y = Margin
            If Title <> "" Then
                ' The title is centred over the full image width.
                g.DrawString(Title, TitleFont, Brushes.Black, New Point(CInt((iRight - TitleWidth) / 2), y))
                y += TextHeight + Margin
            End If

            ' Establish parameters for the legend
            ScaleHeight = LegendHeight * 2 * Ticks
            ' The scale is one pixel high per row and as tall as the whole label band,
            ' LegendHeight*2*Ticks.
            Dim s As New Size(ScaleWidth, 1)

            ' Fill the cells and add the temperature scale
            For h As Integer = 0 To ScaleHeight - 1
                ' The heat varies from the top down
                Dim colour As Color = HeatToColour(MaxHeat - h * (MaxHeat - MinHeat) / (ScaleHeight - 1), MinHeat, MaxHeat)
                ' The top row gets MaxHeat and the bottom row gets MinHeat.
                Using brush As New SolidBrush(colour)
                    g.FillRectangle(brush, New Rectangle(New Point(Margin, y + h), s))
                End Using
            Next h

            ' For each tick 
            For i As Integer = 1 To Ticks
                ' Add the temperature scale label
                g.DrawString(Labels(i), LegendFont, Brushes.Black, New Point(Margin + ScaleWidth + InnerMargin + maxW - LabelWidths(i), y))
                ' For example, LegendHeight 14 with 5 ticks gives a step of 28 + 3.5, which CInt
                ' rounds to 32.
                y = CInt(y + LegendHeight * 2 + LegendHeight / (Ticks - 1))
            Next

            ' draw border in three colours
            FillParallelogram(g, Color.FromArgb(255, 223, 223, 223), 0, 0, iRight - 1, 0, iRight - 1 - borderwidth, borderwidth, borderwidth, borderwidth)
            ' Light top and left edges with dark right and bottom edges make the legend look
            ' raised.
            FillParallelogram(g, Color.FromArgb(255, 129, 129, 129), iRight - 1, 0, iRight - 1, iBottom - 1, iRight - 1 - borderwidth, iBottom - 1 - borderwidth, iRight - 1 - borderwidth, borderwidth)
            FillParallelogram(g, Color.FromArgb(255, 88, 88, 88), 0, iBottom - 1, iRight - 1, iBottom - 1, iRight - 1 - borderwidth, iBottom - 1 - borderwidth, borderwidth, iBottom - 1 - borderwidth)
            FillParallelogram(g, Color.FromArgb(255, 211, 211, 211), 0, 1, 0, iBottom - 1, borderwidth, iBottom - 1 - borderwidth, borderwidth, borderwidth)

            g.Dispose()
            TitleFont.Dispose()
            LegendFont.Dispose()

            Return B

        End Get

    End Property

    Private Sub FillParallelogram(g As Graphics, colour As Color, x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, x3 As Integer, y3 As Integer, x4 As Integer, y4 As Integer)
        ' The four sides are closed into one figure so FillPath fills the whole quadrilateral.
        Dim ps As New GraphicsPath
        ps.AddLine(x1, y1, x2, y2)
        ps.AddLine(x2, y2, x3, y3)
        ps.AddLine(x3, y3, x4, y4)
        ps.AddLine(x4, y4, x1, y1)
        ps.CloseFigure()
        Using brush As New SolidBrush(colour)
            g.FillPath(brush, ps)
        End Using
        ps.Dispose()
    End Sub

End Class
