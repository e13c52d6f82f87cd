' Renders a pie chart onto a new bitmap from the chart settings and slice list, or saves that
' bitmap as a JPEG to a stream. The first Draw sizes the bitmap for the legend layout. It then
' draws title, shadow, outline and box before the slices, so the slices paint over them. Each
' legend entry is drawn in the same loop as its slice. Any error in a Draw jumps to
' ErrorHandler, writes a trace line and returns Nothing.
Option Strict On
Imports System.Drawing
Namespace Pie
    Public Class BuildChart
        Public Sub New()
        End Sub
        Public Function Draw(ByVal PieChart As ChartBaseProperties, ByVal PiePieces() As PieChunkProperties) As System.Drawing.Image
            On Error GoTo ErrorHandler
            Dim KeyRectangle As System.Drawing.Rectangle
            Dim Bmap As System.Drawing.Bitmap
            ' Bitmap size is the pie size plus room for the legend. A legend beside the pie adds
            ' 300 by 50, and is taller still past seven slices: its rows start at y 25, 15 px
            ' apart, and the key box reaches y 45 + 15 per slice. A legend below adds 195 wide and
            ' 58 high, for the title band and the 20 pixel gap above the legend and the key box's
            ' margin, plus KeyFontSize + 15 high per slice, so a 100x100 pie with 4 slices at size
            ' 8 gives 295 by 250. No legend adds 25 by 100.
            If PieChart.DisplayKey Then
                If PieChart.KeyLocation = baseProperties.Location.Right Then
                    Bmap = New System.Drawing.Bitmap(CType(PieChart.Width + 300, Integer), CType(Math.Max(PieChart.Height + 50, 46 + PiePieces.Length * 15), Integer), Imaging.PixelFormat.Format24bppRgb)
                ElseIf PieChart.KeyLocation = baseProperties.Location.bottom Then
                    Bmap = New System.Drawing.Bitmap(CType(PieChart.Width + 195, Integer), CType(PieChart.Height + 58 + (PiePieces.Length * (PieChart.KeyFontSize + 15)), Integer), Imaging.PixelFormat.Format24bppRgb)
                End If
            Else
                Bmap = New System.Drawing.Bitmap(CType(PieChart.Width + 25, Integer), CType(PieChart.Height + 100, Integer), Imaging.PixelFormat.Format24bppRgb)
            End If
            Dim Canvas As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Bmap)

            ' GDI+ measures angles clockwise from the positive x axis, so -90 starts the first
            ' slice at the top of the pie.
            Dim StartAngle As Single = -90
            Dim SweepAngle As Single = 0

            Dim sb As New System.Drawing.SolidBrush(PieChart.TitleColor)
            Dim p As New System.Drawing.Pen(Drawing.Color.Black, 2)
            Dim XOffset As Single = 1
            Dim YOffset As Single = 1
            ' PieRectangle bounds the pie below the 25 pixel title band; ShadowRectangle is the
            ' shadow ellipse, 2 pixels right of and 3 pixels above it.
            Dim PieRectangle As New System.Drawing.Rectangle(CType(XOffset + 5, Integer), CType(YOffset + 25, Integer), CType(PieChart.Width, Integer), CType(PieChart.Height, Integer))
            Dim ShadowRectangle As New System.Drawing.RectangleF(XOffset + 7, YOffset + 22, PieChart.Width, PieChart.Height)
            Dim YPos As Integer = 25
            Dim MaxLength As Integer = 0
            Canvas.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            Canvas.Clear(PieChart.bgColor)
            If PieChart.Title <> "" Then
                ' Create StringFormat object
                Dim RS As New System.Drawing.RectangleF(0, 0, PieChart.Width + 12, 25)
                Dim oFormat As New System.Drawing.StringFormat()
                Dim hTitleFont As New System.Drawing.Font(PieChart.TitleFontName, PieChart.TitleFontSize, PieChart.TitleFontStyle)
                sb.Color = PieChart.TitleColor
                oFormat.Alignment = StringAlignment.Center
                oFormat.LineAlignment = StringAlignment.Center
                Canvas.DrawString(PieChart.Title, hTitleFont, sb, RS, oFormat)
                RS = New System.Drawing.RectangleF
                'dispose of font data
                oFormat.Dispose()
                hTitleFont.Dispose()
            End If
            ' The shadow is filled before the slices so they cover all of it except the offset
            ' edge.
            If PieChart.shadow Then
                sb.Color = System.Drawing.Color.LightGray
                Canvas.FillEllipse(sb, ShadowRectangle)
            End If
            ' The 2 pixel whole-pie outline is drawn only when slices are not outlined one by one,
            ' since their outlines already trace the rim.
            If (PieChart.OutlinePie And Not PieChart.OutlinePiePieces) Then
                Canvas.DrawEllipse(p, PieRectangle)
            End If
            If PieChart.BoxAroundPie Then
                Dim RS As New System.Drawing.Rectangle(0, 20, CType(PieChart.Width + 12, Integer), CType(PieChart.Height + 12, Integer))
                p.Width = 1
                Canvas.DrawRectangle(p, RS)
                RS = New System.Drawing.Rectangle
            End If

            For Each cx As PieChunkProperties In PiePieces
                sb.Color = cx.Color
                ' Sweep in degrees, added to the start angle after drawing so the next slice
                ' begins where this one ends; if Percent values sum below 100, the rest of the
                ' circle is left showing the background or shadow.
                SweepAngle = CType(360 * (cx.Percent / 100), Single)
                Canvas.FillPie(sb, PieRectangle, StartAngle, SweepAngle)
                If PieChart.OutlinePiePieces Then
                    p.Color = System.Drawing.Color.Black
                    p.Width = 1
                    Canvas.DrawPie(p, PieRectangle, StartAngle, SweepAngle)
                    p.Color = cx.Color
                End If
                If PieChart.DisplayKey Then
                    Dim hfont As New System.Drawing.Font(PieChart.KeyFontName, PieChart.KeyFontSize, cx.FontStyle)
                    Dim Entry As String = cx.Percent & "% " & cx.KeyName
                    If Len(Entry) > MaxLength Then MaxLength = Len(Entry)
                    If PieChart.KeyLocation = baseProperties.Location.Right Then
                        p.Width = 1
                        ' sb still holds the slice color here, so the swatch matches the slice; it
                        ' switches to black only for the text, and the next iteration resets it.
                        Canvas.FillRectangle(sb, PieChart.Width + 25, YPos + 1, 10, 10)
                        p.Color = System.Drawing.Color.Black
                        Canvas.DrawRectangle(p, PieChart.Width + 25, YPos + 1, 10, 10)
                        sb.Color = Drawing.Color.Black
                        Canvas.DrawString(Entry, hfont, sb, PieChart.Width + 35, YPos)
                    ElseIf PieChart.KeyLocation = baseProperties.Location.bottom Then
                        p.Width = 1
                        Canvas.FillRectangle(sb, 5, PieChart.Height + YPos + 21, 10, 10)
                        p.Color = System.Drawing.Color.Black
                        Canvas.DrawRectangle(p, 5, PieChart.Height + YPos + 21, 10, 10)
                        sb.Color = Drawing.Color.Black
                        Canvas.DrawString(Entry, hfont, sb, 15, PieChart.Height + YPos + 20)
                    End If
                    hfont.Dispose()
                    ' Each legend line sits 15 pixels below the previous one; YPos ends at 25 + 15
                    ' per slice, and the key box uses that as its height.
                    YPos += 15
                End If
                StartAngle += SweepAngle
            Next
            If PieChart.DisplayKey And PieChart.BoxAroundKey Then
                p.Width = 1
                p.Color = System.Drawing.Color.Black
                If PieChart.KeyLocation = baseProperties.Location.Right Then
                    ' Box width is 15 pixels for the swatch, then estimates text as 0.9 ×
                    ' KeyFontSize pixels per character of the longest entry, percent included;
                    ' 10 characters at size 8 give 15 + 72 pixels.
                    KeyRectangle = New System.Drawing.Rectangle(CType(PieChart.Width + 20, Integer), 20, 15 + CInt(MaxLength * PieChart.KeyFontSize * 0.9), YPos)
                ElseIf PieChart.KeyLocation = baseProperties.Location.bottom Then
                    KeyRectangle = New System.Drawing.Rectangle(0, CType(PieChart.Height + 32, Integer), 15 + CInt(MaxLength * PieChart.KeyFontSize * 0.9), YPos)
                End If
                Canvas.DrawRectangle(p, KeyRectangle)
            End If
            ' The bitmap itself is returned undisposed, so the caller owns it.
            Canvas.Dispose()
            sb.Dispose()
            p.Dispose()
            Return Bmap
ErrorHandler:
            Trace.WriteLine("Failed to init Graph")
        End Function
        ''' <summary>
        ''' Renders with the first Draw, saves the bitmap to retStream as JPEG and disposes it. No
        ''' return value is set, so the caller gets Nothing and reads the image from the stream.
        ''' </summary>
        Public Function Draw(ByVal PieChart As ChartBaseProperties, ByVal PiePieces() As PieChunkProperties, ByVal retStream As IO.Stream) As Object
            On Error GoTo ErrorHandler
            Dim Bmap As Bitmap
            Bmap = CType(Draw(PieChart, PiePieces), System.Drawing.Bitmap)

            Bmap.Save(retStream, Imaging.ImageFormat.Jpeg)

            Bmap.Dispose()
            Exit Function
ErrorHandler:
            Trace.WriteLine("Failed to init Graph")
        End Function
    End Class
End Namespace
