' Renders a bar chart into a 24-bit bitmap from chart settings and an array of bars. Draw enlarges
' the canvas for the key and fills in the statistics if needed. It then calls a background routine
' that rounds Max through getMathInfo, draws labelled gridlines and returns the plot rectangle.
' The matching bar routine scales each bar against that rounded Max inside the rectangle, and a
' key routine places colour swatches beside or below it. Each bar's Height and Width are written
' back into the caller's objects during a draw; Max is rounded for the draw alone, so a redraw
' keeps the scale.
Imports Graphing.baseProperties
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Bar
Public Class BuildChart

    Public Function Draw(ByVal BarChart As ChartBaseProperties, ByVal BarLine() As BarChunkProperties) As System.Drawing.Image

        Dim chartHeight, chartWidth As Single
        chartHeight = 0
        chartWidth = 0

        ' The canvas grows for the key: at the default 300 by 250 with key size 8, four bars give
        ' 300 by 342 for a bottom key (4 × 23 added) and 450 by 286 for a right key (half the
        ' width, plus 4 × 9). Both bar directions size it the same way.
        If BarChart.DisplayKey = True Then
            If BarChart.BarType = BarTypes.Vertical Then
                If BarChart.KeyLocation = Location.bottom Then
                    chartHeight = BarChart.Height + (BarLine.Length * (BarChart.KeyFontSize + 15))
                    chartWidth = BarChart.Width
                ElseIf BarChart.KeyLocation = Location.Right Then
                    chartHeight = BarChart.Height + (BarLine.Length * (BarChart.KeyFontSize + 1))
                    chartWidth = BarChart.Width + (BarChart.Width / 2)
                End If
            Else 'Horizontal
                If BarChart.KeyLocation = Location.bottom Then
                    chartHeight = BarChart.Height + (BarLine.Length * (BarChart.KeyFontSize + 15))
                    chartWidth = BarChart.Width
                ElseIf BarChart.KeyLocation = Location.Right Then
                    chartHeight = BarChart.Height + (BarLine.Length * (BarChart.KeyFontSize + 1))
                    chartWidth = BarChart.Width + (BarChart.Width / 2)
                End If
            End If
        Else
            chartHeight = BarChart.Height
            chartWidth = BarChart.Width
        End If
        ' The bitmap takes this enlarged size, but the background routines plot only within
        ' BarChart.Width by Height, leaving the extra strip for the key.
        Dim theBitmap As New Bitmap(chartWidth, chartHeight, PixelFormat.Format24bppRgb)
        'Get Max/Min/Total
        Dim vTicks As Single
        Dim bc As BarChunkProperties
        ' If Max is still 0, the collection's Add never raised it, for instance because the bars
        ' were not added through it; the statistics are then gathered here from the array.
        If BarChart.Max = 0 Then
            BarChart.BarTicks = BarLine.Length
            For Each bc In BarLine
                BarChart.Total += bc.Value
                If bc.Value > BarChart.Max Then BarChart.Max = bc.Value
                If bc.Value < BarChart.Min Or bc Is BarLine(0) Then BarChart.Min = bc.Value
            Next
        End If
        Dim DataMax As Long = BarChart.Max
        Dim g As System.Drawing.Graphics
        g = Graphics.FromImage(theBitmap)
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        g.Clear(BarChart.bgColor)

        Dim chartRect As Rectangle
        ' The background must run before the bars: its getMathInfo call rounds Max, and both bar
        ' routines scale against that Max and the rectangle it returns.
        If BarChart.BarType = BarTypes.Vertical Then
            chartRect = VerticalBackGround(g, BarChart.Width, BarChart.Height, vTicks, BarChart)
            DrawVerticalBars(chartRect, BarChart, BarLine, g)
        Else
            chartRect = HorizontalBackGround(g, BarChart.Width, BarChart.Height, vTicks, BarChart)
            'Call a procedure to draw the Bars
            DrawHorizontalBars(chartRect, BarChart, BarLine, g)
        End If
        If BarChart.DisplayKey = True Then
            If BarChart.KeyLocation = Location.Right Then
                'Call BuildRightKey
                BuildRightKey(g, chartRect, BarLine, BarChart, chartWidth)
            Else
                'Call BuildBottomKey
                BuildBottomKey(g, chartRect, BarLine, BarChart, chartHeight)
            End If
        End If
        g.Dispose()
        BarChart.Max = DataMax
        Return theBitmap

    End Function
    ''' <summary>
    ''' Saves the chart as a GIF into the caller's stream and disposes the bitmap, so this overload
    ''' always returns Nothing.
    ''' </summary>
    Public Function Draw(ByVal BarChart As ChartBaseProperties, ByVal BarLine() As BarChunkProperties, ByVal retStream As System.IO.Stream) As System.Drawing.Image
        Dim bm As System.Drawing.Bitmap = Draw(BarChart, BarLine)
        bm.Save(retStream, System.Drawing.Imaging.ImageFormat.Gif)
        bm.Dispose()
        Return Nothing
    End Function
    Protected Friend Sub BuildRightKey(ByRef g As System.Drawing.Graphics, ByVal ChartRectangle As Rectangle, ByVal BarLine() As BarChunkProperties, ByVal BarChart As ChartBaseProperties, ByVal imgWidth As Integer)

        ' With a 450-pixel canvas and the 260-pixel plot starting at x 20, KeyWidth is 450 − 300 =
        ' 150 and x is 295, so the box ends 5 px inside the right edge. Its height allows
        ' KeyFontSize + 15 px per bar.
        Dim KeyWidth As Integer = imgWidth - (ChartRectangle.Width + 40)
        Dim KeyHeight As Integer = BarLine.Length * (BarChart.KeyFontSize + 15)
        Dim cPen As New Pen(Color.Black)
        Dim x As Integer = ChartRectangle.Right + 15
        Dim y As Integer = ChartRectangle.Top
        Dim kColor As New SolidBrush(Color.Black)

        Dim KeyRectangle As New Rectangle(x, y, KeyWidth, KeyHeight)
        Dim TitleRectangle As RectangleF
        Dim sf As New StringFormat

        sf.Alignment = StringAlignment.Center
        ' Only the swatches move 4 px in and down; the box keeps the unshifted corner, which gives
        ' them a margin from its border.
        If BarChart.BoxAroundKey = True Then
            x = x + 4
            y = y + 4
            g.DrawRectangle(cPen, KeyRectangle)
        End If
        ' The title is centred across the key width at the plot's top, and only then do the
        ' swatches start TitleFontSize + 8 px lower (18 px at the default size).
        If BarChart.Title > "" Then
            TitleRectangle = New RectangleF(ChartRectangle.Right + 10, ChartRectangle.Top, KeyWidth, ChartRectangle.Height)
            y += BarChart.TitleFontSize + 8
            kColor.Color = BarChart.TitleColor
            g.DrawString(BarChart.Title, New Font(BarChart.TitleFontName, BarChart.TitleFontSize, BarChart.TitleFontStyle), kColor, TitleRectangle, sf)
        End If
        cPen.Color = Color.Black
        For Each bc As BarChunkProperties In BarLine
            kColor.Color = bc.Color
            g.FillRectangle(kColor, x, y, 10, 10)
            g.DrawRectangle(cPen, x, y, 10, 10)
            kColor.Color = Color.Black
            ' Key labels are always 8-point in the key font with the bar's style; KeyFontSize sets
            ' only the row spacing, KeyFontSize + 10.
            g.DrawString(bc.KeyName, New Font(BarChart.KeyFontName, 8, bc.FontStyle), kColor, x + 12, y - 1)
            y += BarChart.KeyFontSize + 10
        Next
        cPen.Dispose()
        kColor.Dispose()
        sf.Dispose()

    End Sub
    Protected Friend Sub BuildBottomKey(ByRef g As System.Drawing.Graphics, ByVal ChartRectangle As Rectangle, ByVal BarLine() As BarChunkProperties, ByVal BarChart As ChartBaseProperties, ByVal imgHeight As Integer)

        Dim KeyWidth As Integer = ChartRectangle.Width
        ' For vertical bars at the defaults with four bars, the plot ends at y 239, so the key
        ' starts at y 259 and KeyHeight is 342 − 260 = 82, reaching the canvas's last row.
        Dim KeyHeight As Integer = imgHeight - (BarChart.Height + 10)
        Dim cPen As New Pen(Color.Black)
        Dim x As Integer = ChartRectangle.Left
        Dim y As Integer = ChartRectangle.Bottom + 20
        Dim kColor As New SolidBrush(Color.Black)

        Dim KeyRectangle As New Rectangle(x, y, KeyWidth, KeyHeight)
        Dim TitleRectangle As RectangleF

        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        x = x + 4

        If BarChart.BoxAroundKey = True Then
            g.DrawRectangle(cPen, KeyRectangle)
        End If
        If BarChart.Title > "" Then
            TitleRectangle = New RectangleF(x, y, KeyWidth, KeyHeight)
            kColor.Color = BarChart.TitleColor
            g.DrawString(BarChart.Title, New Font(BarChart.TitleFontName, BarChart.TitleFontSize, BarChart.TitleFontStyle), kColor, TitleRectangle, sf)
        End If

        ' Unlike the right key, the swatches drop by TitleFontSize + 8 whether or not a title was
        ' drawn.
        y += BarChart.TitleFontSize + 8
        cPen.Color = Color.Black
        For Each bc As BarChunkProperties In BarLine
            kColor.Color = bc.Color
            g.FillRectangle(kColor, x, y, 10, 10)
            g.DrawRectangle(cPen, x, y, 10, 10)
            kColor.Color = Color.Black
            g.DrawString(bc.KeyName, New Font(BarChart.KeyFontName, 8, bc.FontStyle), kColor, x + 12, y - 1)
            y += BarChart.KeyFontSize + 10
        Next
        cPen.Dispose()
        kColor.Dispose()
        sf.Dispose()

    End Sub
    Protected Sub DrawVerticalBars(ByVal ChartRectangle As Rectangle, ByVal BarChart As ChartBaseProperties, ByVal BarLine() As BarChunkProperties, ByRef g As System.Drawing.Graphics)

        Dim increment As Integer
        ' A 260-pixel plot with four bars gives a gap of 220 / 20 = 11 px and a bar width of 65 −
        ' 16.5, stored as 48, so bars start at x 31, 90, 149 and 208.
        increment = ((ChartRectangle.Width - 40) / (BarChart.BarTicks * 5.0F))

        Dim barWidth As Integer = (ChartRectangle.Width / BarChart.BarTicks) - (increment * 1.5F)
        Dim x As Single = ChartRectangle.Left + increment
        Dim y As Single = ChartRectangle.Bottom

        Dim bColor As New SolidBrush(Color.Blue)
        Dim bPen As New Pen(Color.Black)
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        For Each bc As BarChunkProperties In BarLine
            ' Heights scale against the rounded Max, so no bar outgrows the plot. With a 229-pixel
            ' plot and Max rounded from 73 to 80, a value of 60 gives 171.75, stored as 172, so
            ' its top is at y 67.
            bc.Height = ChartRectangle.Height * (bc.Value / BarChart.Max)
            bc.Width = barWidth

            bColor.Color = bc.Color
            y = ChartRectangle.Bottom - bc.Height
            Dim rect As New Rectangle(x, y, bc.Width, bc.Height)
            If BarChart.BarShadow = True Then
                ' The grey shadow sits 5 px right and 3 px above, sharing the bar's bottom; it is
                ' painted first, so only its right and top edges show.
                Dim RectShadow = New Rectangle(x + 5, y - 3, bc.Width, bc.Height + 3)
                bColor.Color = Color.LightGray
                g.FillRectangle(bColor, RectShadow)
                RectShadow = Nothing
            End If
            bColor.Color = bc.Color
            g.FillRectangle(bColor, rect)
            If BarChart.OutlineBar = True Then
                g.DrawRectangle(bPen, rect)
            End If
            If BarChart.ShowValues = True Then
                ' Values are centred in a 20-pixel strip under the plot, across the bar's width
                ' shifted 2 px left.
                Dim ValueRectangle As New RectangleF(rect.Left - 2, ChartRectangle.Bottom, bc.Width, 20)
                bColor.Color = Color.Black
                g.DrawString(bc.Value.ToString, New Font("ariel", 8, System.Drawing.FontStyle.Regular), bColor, ValueRectangle, sf)
                ValueRectangle = Nothing
            End If
            x += bc.Width + increment
            rect = Nothing
        Next
        bColor.Dispose()
        bPen.Dispose()
        sf.Dispose()
    End Sub
    ''' <summary>
    ''' At 300 by 250 the rectangle is 20, 10, 260, 229, ending at x 280 and y 239.
    ''' </summary>
    Protected Friend Function VerticalBackGround(ByRef g As System.Drawing.Graphics, ByVal gWidth As Single, ByVal gHeight As Single, ByRef steps As Single, ByRef BarChart As ChartBaseProperties) As Rectangle
        Dim BackHeight, BackWidth As Integer
        Dim iCount As Integer
        Dim LineCount As Integer = 0
        Dim denomination As String = ""
        Dim BackLeft As Single = 20.0F
        Dim BackTop As Single = 10.0F
        Dim BackRight As Single = gWidth - 23
        Dim BackBottom As Single = 0
        Dim Pen As New Pen(Color.Black)
        Dim sBrush As New SolidBrush(Color.Black)
        getMathInfo(BarChart)
        '=================================
        '= Set heights for Background of =
        '= Chart                         =
        '=================================
        BackHeight = gHeight - 21
        BackWidth = gWidth - 40
        Dim ChartRectangle As New Rectangle(BackLeft, BackTop, BackWidth, BackHeight)
        ' The ByRef steps hands the caller the spacing: one tenth of the plot height, 22.9 px at
        ' the default size.
        steps = BackHeight / 10

        Dim CurrentMax As Long = BarChart.Max
        Dim VerticalTickValue As Long = (BarChart.Max / 10)
        Dim frmt As System.Drawing.StringFormat

        g.DrawRectangle(Pen, ChartRectangle)
        ' At the default size the step rounds to 23, so ten lines fall at y 10, 33, …, 217. They
        ' are labelled from Max down by Max/10, starting black and alternating with grey. A bar of
        ' 72 under Max 80 rises to y 33, meeting the second line.
        For iCount = CInt(BackTop) To BackHeight Step CInt(steps)
            If LineCount Mod 2 = 0 Then
                Pen.Width = 1
                Pen.Color = Color.Black
            Else
                Pen.Width = 1
                Pen.Color = Color.LightGray
            End If
            BackTop = iCount
            BackBottom = iCount
            ' Labels are divided by Divisor and rounded: for Max 500 and Divisor 10 they read 50,
            ' 45, 40 and so on.
            denomination = (System.Math.Round(CurrentMax / BarChart.Divisor)).ToString
            g.DrawString(denomination, New Font("ariel", 8, System.Drawing.FontStyle.Regular), sBrush, 0, BackTop - 5)
            g.DrawLine(Pen, BackLeft + 3, BackTop, BackRight, BackBottom)
            LineCount += 1
            CurrentMax -= VerticalTickValue
            If LineCount > 5000 Then Exit For
        Next

        sBrush.Color = Color.Red
        frmt = New StringFormat(StringFormatFlags.DirectionVertical)
        ' The red vertical caption at the plot's right edge names the label multiplier set by
        ' getMathInfo.
        g.DrawString("Scale (x" & BarChart.Multiplier & ")", New Font("Tahoma", 8, System.Drawing.FontStyle.Regular), sBrush, ChartRectangle.Right - 2, ChartRectangle.Bottom - 70, frmt)

        Pen.Dispose()
        sBrush.Dispose()
        Return ChartRectangle
    End Function

    ''' <summary>
    ''' Here the rectangle sits at x 20, y 12, and getMathInfo runs after it is built; the step is a
    ''' tenth of the plot width, 26 px by default.
    ''' </summary>
    Protected Friend Function HorizontalBackGround(ByRef g As System.Drawing.Graphics, ByVal gWidth As Single, ByVal gHeight As Single, ByRef steps As Single, ByRef BarChart As ChartBaseProperties) As Rectangle
        Dim BackHeight, BackWidth As Integer
        Dim iCount As Integer
        Dim LineCount As Integer = 0
        Dim denomination As String = ""
        Dim BackLeft As Single = 20.0F
        Dim BackTop As Single = 12.0F
        Dim BackRight As Single = gWidth - 23
        Dim BackBottom As Single = 0
        Dim Pen As New Pen(Color.Black)
        Dim sBrush As New SolidBrush(Color.Black)
        Const MaxBars As Integer = 10

        Dim strfmt As System.Drawing.StringFormat
        '=================================
        '= Set heights for Background of =
        '= Chart                         =
        '=================================
        Dim NewLeft As Single = 0.0F
        Dim CurrentMax As Long = 0
        BackHeight = gHeight - 21
        BackWidth = gWidth - 40
        Dim ChartRectangle As New Rectangle(BackLeft, BackTop, BackWidth, BackHeight)
        steps = (ChartRectangle.Width / MaxBars)
        getMathInfo(BarChart)
        Dim HorizontalTickValue As Long = BarChart.Max / 10
        ' Lines run from x 46 to the right edge at 280, each labelled a further tenth of Max and
        ' starting light grey. The last one carries Max itself, where a full-length bar ends.
        For iCount = CInt(steps + ChartRectangle.Left) To ChartRectangle.Right Step CInt(steps)
            If (LineCount Mod 2 = 0) Then
                Pen.Width = 1
                Pen.Color = Color.LightGray
            Else
                Pen.Width = 1
                Pen.Color = Color.Black
            End If
            BackLeft = iCount
            BackRight = iCount
            CurrentMax += HorizontalTickValue
            denomination = (System.Math.Round(CurrentMax / BarChart.Divisor)).ToString
            ' Labels sit along the top at y 0, moved left 4 px for one character and 8 px
            ' otherwise to roughly centre them on their line.
            If denomination.Length = 1 Then
                NewLeft = BackLeft - 4
            Else
                NewLeft = BackLeft - 8
            End If
            g.DrawString(denomination, New Font("ariel", 8, System.Drawing.FontStyle.Regular), sBrush, NewLeft, 0)
            g.DrawLine(Pen, BackLeft, BackTop, BackRight, BackHeight + BackTop)
            LineCount += 1
            If LineCount > 5000 Then Exit For
        Next
        Pen.Color = Color.Black
        Pen.Width = 1
        g.DrawRectangle(Pen, ChartRectangle)

        sBrush.Color = Color.Red
        strfmt = New StringFormat(StringFormatFlags.DirectionVertical)
        g.DrawString("Scale (x" & BarChart.Multiplier & ")", New Font("Tahoma", 8, System.Drawing.FontStyle.Regular), sBrush, ChartRectangle.Right - 2, ChartRectangle.Bottom - 70, strfmt)
        Pen.Dispose()
        sBrush.Dispose()
        Return ChartRectangle
    End Function
    ''' <summary>
    ''' Picks the label Divisor and caption from the digit count of Max. It then adds half a unit of
    ''' the leading digit's place (tens below 100) and rounds to a whole unit: 73 becomes 80 with
    ''' Divisor 1, and 456 becomes 500 with Divisor 10 and caption "10".
    ''' </summary>
    Protected Sub getMathInfo(ByRef BarChart As ChartBaseProperties)

        'Take the largest value here and set number of chars
        With BarChart
            Select Case .Max
                Case 0 To 99
                    .Divisor = 1
                    .Multiplier = "1"
                    .Max += 5
                    ' Math.Round sends halves to even, so 100 becomes 200 while 200 stays 200. A
                    ' Max below 0 or above 9,999,999,999,999 matches no case and leaves Max,
                    ' Divisor and Multiplier unchanged. A Max of 0, all values 0 or below, takes a
                    ' scale of 10, as the charts divide by it.
                    .Max = System.Math.Round(.Max / 10) * 10
                    If .Max = 0 Then .Max = 10
                Case 100 To 999
                    .Divisor = 10
                    .Multiplier = "10"
                    .Max += 50
                    .Max = System.Math.Round(.Max / 100) * 100
                Case 1000 To 9999
                    .Divisor = 100
                    .Multiplier = "100"
                    .Max += 500
                    .Max = System.Math.Round(.Max / 1000) * 1000
                Case 10000 To 99999
                    .Divisor = 1000
                    .Multiplier = "1K"
                    .Max += 5000
                    .Max = System.Math.Round(.Max / 10000) * 10000
                Case 100000 To 999999
                    .Divisor = 10000
                    .Multiplier = "10K"
                    .Max += 50000
                    .Max = System.Math.Round(.Max / 100000) * 100000
                Case 1000000 To 9999999
                    .Divisor = 100000
                    .Multiplier = "100K"
                    .Max += 500000
                    .Max = System.Math.Round(.Max / 1000000) * 1000000
                Case 10000000 To 99999999
                    .Divisor = 1000000
                    .Multiplier = "1M"
                    .Max += 5000000
                    .Max = System.Math.Round(.Max / 10000000) * 10000000
                Case 100000000 To 999999999
                    .Divisor = 10000000
                    .Multiplier = "10M"
                    .Max += 50000000
                    .Max = System.Math.Round(.Max / 100000000) * 100000000
                Case 1000000000 To 9999999999
                    .Divisor = 100000000
                    .Multiplier = "100M"
                    .Max += 500000000
                    .Max = System.Math.Round(.Max / 1000000000) * 1000000000
                Case 10000000000 To 99999999999
                    .Divisor = 1000000000
                    .Multiplier = "1B"
                    .Max += 5000000000
                    .Max = System.Math.Round(.Max / 10000000000) * 10000000000
                Case 100000000000 To 999999999999
                    .Divisor = 10000000000
                    .Multiplier = "10B"
                    .Max += 50000000000
                    .Max = System.Math.Round(.Max / 100000000000) * 100000000000
                Case 1000000000000 To 9999999999999
                    .Divisor = 100000000000
                    .Multiplier = "100B"
                    .Max += 500000000000
                    .Max = System.Math.Round(.Max / 1000000000000) * 1000000000000
            End Select
        End With

    End Sub
    Protected Sub DrawHorizontalBars(ByVal ChartRectangle As Rectangle, ByVal BarChart As ChartBaseProperties, ByVal BarLine() As BarChunkProperties, ByRef g As System.Drawing.Graphics)

        Dim increment As Integer
        ' With a 229-pixel plot and four bars the gap is 9.45, stored as 9, and each bar is 43.75,
        ' stored as 44 px tall, so bars start at y 21, 74, 127 and 180.
        increment = ((ChartRectangle.Height - 40) / (BarChart.BarTicks * 5.0F))

        Dim barHeight As Integer = (ChartRectangle.Height / BarChart.BarTicks) - (increment * 1.5F)
        Dim x As Single = ChartRectangle.Left
        Dim y As Single = ChartRectangle.Top + increment

        Dim bColor As New SolidBrush(Color.Blue)
        Dim bPen As New Pen(Color.Black)
        Dim sf As New StringFormat(StringFormatFlags.DirectionVertical)
        sf.Alignment = StringAlignment.Center
        For Each bc As BarChunkProperties In BarLine
            ' The ratio is rounded to two decimals first, so lengths move in steps of 1% of the
            ' plot width: 73 of 80 gives 0.91 × 260 = 236.6, stored as 237.
            bc.Width = ChartRectangle.Width * System.Math.Round(bc.Value / BarChart.Max, 2)
            bc.Height = barHeight
            bColor.Color = bc.Color
            Dim rect As New Rectangle(x, y, bc.Width, bc.Height)
            ' The shadow starts at the bar's left edge, 3 px lower and 5 px longer, so it shows
            ' below the bar and past its end.
            Dim RectShadow As New Rectangle(x, y + 3, bc.Width + 5, bc.Height)
            If BarChart.BarShadow = True Then
                bColor.Color = Color.LightGray
                g.FillRectangle(bColor, RectShadow)
            End If
            bColor.Color = bc.Color
            g.FillRectangle(bColor, rect)
            If BarChart.OutlineBar = True Then
                bPen.Color = Color.Black
                bPen.Width = 1
                g.DrawRectangle(bPen, rect)
            End If
            If BarChart.ShowValues = True Then
                ' The zero-width rectangle at x 0 with the vertical text flag puts each value in
                ' the left margin, centred along its bar's height.
                Dim ValueRectangle As New RectangleF(0, y, 0, bc.Height)
                bColor.Color = Color.Black
                g.DrawString(bc.Value.ToString, New Font("ariel", 8, System.Drawing.FontStyle.Regular), bColor, ValueRectangle, sf)
                ValueRectangle = Nothing
            End If
            y += bc.Height + increment

        Next
        bPen.Dispose()
        bColor.Dispose()
    End Sub
End Class
End Namespace
