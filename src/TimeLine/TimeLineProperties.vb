' Collects time-line data in two staging layers and passes it to BuildChart for drawing. A
' TimeLineCollection keeps a staging TimeLine, and each TimeLine keeps a staging
' TimeChunkProperties. Callers fill the staging chunk and call AddTimeChunk to append it to the
' line, then call AddTimeLine to append the line to the collection. Each add swaps in a fresh
' staging object bound to the same parent. A single line or the whole collection can be drawn,
' each with its own ChartBaseProperties, through the BuildChart overload matching its array type.
Option Strict On
Imports System.IO
Namespace TimeLine

#Region " Enums "

#End Region

#Region " internal Classes "
    ''' <summary>
    ''' Display settings for a time-line chart; Width and Height default to 300 by 250 pixels, and
    ''' LineType reuses the bar orientation enum.
    ''' </summary>
    Public Class ChartBaseProperties

        Inherits baseProperties.BaseGraphProperties

        Public Height As Integer = 250
        Public Width As Integer = 300
        Public ShowValues As Boolean = True
        Public LineType As baseProperties.BarTypes = baseProperties.BarTypes.Vertical
        Public KeyLocation As baseProperties.Location = baseProperties.Location.Right
        Public KeyFontSize As Integer = 8
        Public KeyFontName As String = "Ariel"
        Public BoxAroundKey As Boolean = False

        'internal members
        Friend Max As Long = 0
        Friend Min As Long = 0
        Friend Total As Long = 0
        Friend ValueTicks As Integer = 0
        Friend BarTicks As Integer = 0
        Friend Divisor As Long = 0
        Friend Multiplier As String = "0"
        Public LineWidth As Integer = 1

    End Class

    ''' <summary>
    ''' A data point of a time line; AddTimeChunk forwards to parentClass, so it works only when
    ''' built with its owning TimeLine.
    ''' </summary>
    Public Class TimeChunkProperties
        Inherits Graphing.baseProperties.BaseChunk

        'internal members
        Private parentClass As Graphing.TimeLine.TimeLine

        Public Sub New(Optional ByVal CallingClass As Object = Nothing)
            parentClass = CType(CallingClass, Graphing.TimeLine.TimeLine)
        End Sub
        Public Sub AddTimeChunk()
            parentClass.Add()
        End Sub

    End Class

#End Region

    Public Class TimeLine

        Private parentClass As Graphing.TimeLine.TimeLineCollection
        Public Color As Drawing.Color = Drawing.Color.Black
        Private tcArray() As TimeChunkProperties
        ''' <summary>
        ''' Staging chunk handed out through LineChunk; Add stores a copy and then replaces it, so
        ''' callers must read LineChunk again after each add.
        ''' </summary>
        Private lLineChunk As TimeChunkProperties = New Graphing.TimeLine.TimeChunkProperties(Me)
        ''' <summary>
        ''' Settings used when this line is drawn on its own; the collection's ChartBaseProperties
        ''' are a separate object.
        ''' </summary>
        Public ChartBaseProperties As New Graphing.TimeLine.ChartBaseProperties

        Public Sub New(Optional ByVal CallingClass As Object = Nothing)
            parentClass = CType(CallingClass, Graphing.TimeLine.TimeLineCollection)
        End Sub

#Region " public Properties "

        Public Property LineChunk() As TimeChunkProperties
            Get
                Return lLineChunk
            End Get
            Set(ByVal Value As TimeChunkProperties)
                lLineChunk = Value
            End Set
        End Property

        ''' <summary>
        ''' tcArray stays Nothing until the first chunk is added, so Count needs at least one chunk.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return tcArray.Length
            End Get
        End Property
        Public ReadOnly Property a() As TimeChunkProperties()
            Get
                Return tcArray
            End Get
        End Property

#End Region

#Region " public Methods "

        Friend Function Add() As Integer
            Add(lLineChunk)
            lLineChunk = New TimeChunkProperties(Me)
        End Function
        ''' <summary>
        ''' Stores a new chunk with only FontStyle, KeyName and Value copied, so later edits to the
        ''' passed object do not change the stored point. The copy has no parent, so AddTimeChunk
        ''' cannot be used on it.
        ''' </summary>
        Friend Function Add(ByVal oTimeChunk As TimeChunkProperties) As Object
            'creating a temp Object with passed Properties then adding the 
            'object to our Array
            Dim TimeChunk As New TimeChunkProperties(Nothing)
            With TimeChunk
                .FontStyle = oTimeChunk.FontStyle
                .KeyName = oTimeChunk.KeyName
                .Value = oTimeChunk.Value
            End With
            Dim ArrayIndex As Integer
            If tcArray Is Nothing Then
                ArrayIndex = 0
            Else
                ArrayIndex = tcArray.Length
            End If

            ' With 3 stored chunks, ArrayIndex is 3 and the array grows to 4 slots, the new chunk
            ' going last.
            ReDim Preserve tcArray(ArrayIndex)
            tcArray(ArrayIndex) = TimeChunk
            TimeChunk = Nothing
            Return tcArray.Length
        End Function

        ''' <summary>
        ''' A TimeLine built without a collection has no parent, so this returns without adding
        ''' anything.
        ''' </summary>
        Public Sub AddTimeLine()
            If parentClass Is Nothing Then Exit Sub
            parentClass.Add()
        End Sub

        Public Function Draw() As System.Drawing.Image
            Dim LocalBuilder As New Graphing.TimeLine.BuildChart
            Return LocalBuilder.Draw(Me.ChartBaseProperties, tcArray)
        End Function

        Public Function Draw(ByVal retStream As Stream) As System.Drawing.Image
            Dim LocalBuilder As New Graphing.TimeLine.BuildChart
            Return CType(LocalBuilder.Draw(Me.ChartBaseProperties, tcArray, retStream), System.Drawing.Image)
        End Function
        ''' <summary>
        ''' Clears only the stored chunks; LineChunk and the settings remain, and Count needs a new
        ''' chunk before it can be read.
        ''' </summary>
        Public Sub Dispose()
            tcArray = Nothing
        End Sub

#End Region

    End Class

    Public Class TimeLineCollection

        Private tlArray() As TimeLine
        ''' <summary>
        ''' Staging line handed out through the TimeLine property and replaced after each Add, so
        ''' callers must read it again before filling the next line.
        ''' </summary>
        Private lTimeLine As TimeLine = New Graphing.TimeLine.TimeLine(Me)

        'public members
        Public ChartBaseProperties As New Graphing.TimeLine.ChartBaseProperties

        Public Sub New()
        End Sub

#Region " public Properties "

        Public Property TimeLine() As TimeLine
            Get
                Return lTimeLine
            End Get
            Set(ByVal Value As TimeLine)
                lTimeLine = Value
            End Set
        End Property

        ''' <summary>
        ''' Like TimeLine.Count, this needs at least one added line, since tlArray starts as
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return tlArray.Length
            End Get
        End Property

        Public ReadOnly Property LineCollection() As TimeLine()
            Get
                Return tlArray
            End Get
        End Property

#End Region

#Region " public methods "

        Friend Function Add() As Integer
            Add(lTimeLine)
            lTimeLine = New TimeLine(Me)
        End Function
        ''' <summary>
        ''' Unlike the chunk Add, this stores the TimeLine itself, so chunks later added through an
        ''' old reference still reach the stored line.
        ''' </summary>
        Friend Function Add(ByVal oTimeLine As TimeLine) As Object
            Dim ArrayIndex As Integer
            If tlArray Is Nothing Then
                ArrayIndex = 0
            Else
                ArrayIndex = tlArray.Length
            End If
            ReDim Preserve tlArray(ArrayIndex)
            tlArray(ArrayIndex) = oTimeLine
            Return tlArray.Length
        End Function

        Public Function Draw() As System.Drawing.Image
            Dim LocalBuilder As New Graphing.TimeLine.BuildChart
            Return LocalBuilder.Draw(Me.ChartBaseProperties, tlArray)
        End Function
        Public Function Draw(ByVal retStream As Stream) As System.Drawing.Image
            Dim LocalBuilder As New Graphing.TimeLine.BuildChart
            Return CType(LocalBuilder.Draw(Me.ChartBaseProperties, tlArray, retStream), System.Drawing.Image)
        End Function
        Public Sub Dispose()
            tlArray = Nothing
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Renders time lines from chart settings and chunk arrays. The settings are mirrored into a
    ''' bar chart's settings, so that the bar builder's background routine rounds Max through
    ''' getMathInfo and draws the labelled gridlines, and its key routines draw the title and key.
    ''' The lines themselves are drawn here, point to point, against the rounded Max. Max, Min,
    ''' Total, BarTicks, Divisor, Multiplier and ValueTicks are written back into the caller's
    ''' settings during a draw.
    ''' </summary>
    Public Class BuildChart
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Draws every line on one scale, each in its own Color. The key has a row per line, a
        ''' swatch in the line's Color labelled with its chunks' distinct KeyNames, in the style of
        ''' its first chunk.
        ''' </summary>
        Public Function Draw(ByVal LineChart As Graphing.TimeLine.ChartBaseProperties, ByVal TimeLine() As Graphing.TimeLine.TimeLine) As System.Drawing.Image
            Dim Lines(TimeLine.Length - 1)() As TimeChunkProperties
            Dim LineColors(TimeLine.Length - 1) As Color
            Dim Key(TimeLine.Length - 1) As Bar.BarChunkProperties
            For i As Integer = 0 To TimeLine.Length - 1
                Lines(i) = TimeLine(i).a
                LineColors(i) = TimeLine(i).Color
                Key(i) = KeyRow(TimeLine(i).Color, String.Join(", ", Lines(i).Select(Function(tc) tc.KeyName).Distinct()), Lines(i)(0).FontStyle)
            Next
            Return DrawLines(LineChart, Lines, LineColors, Key)
        End Function
        ''' <summary>
        ''' Saves the chart as a GIF into the caller's stream and disposes the bitmap, so this
        ''' overload always returns Nothing.
        ''' </summary>
        Public Function Draw(ByVal LineChart As Graphing.TimeLine.ChartBaseProperties, ByVal TimeLine() As Graphing.TimeLine.TimeLine, ByVal retStream As Stream) As Object
            Dim bm As Bitmap = CType(Draw(LineChart, TimeLine), Bitmap)
            bm.Save(retStream, ImageFormat.Gif)
            bm.Dispose()
            Return Nothing
        End Function
        ''' <summary>
        ''' Draws the chunks as one line in black, the TimeLine.Color default, since this overload
        ''' gets only the chunks. The key has a row per chunk, its KeyName in its FontStyle.
        ''' </summary>
        Public Function Draw(ByVal LineChart As Graphing.TimeLine.ChartBaseProperties, ByVal TimeChunks() As Graphing.TimeLine.TimeChunkProperties) As System.Drawing.Image
            Dim Key(TimeChunks.Length - 1) As Bar.BarChunkProperties
            For i As Integer = 0 To TimeChunks.Length - 1
                Key(i) = KeyRow(Color.Black, TimeChunks(i).KeyName, TimeChunks(i).FontStyle)
            Next
            Return DrawLines(LineChart, New TimeChunkProperties()() {TimeChunks}, New Color() {Color.Black}, Key)
        End Function
        Public Function Draw(ByVal LineChart As Graphing.TimeLine.ChartBaseProperties, ByVal TimeChunks() As Graphing.TimeLine.TimeChunkProperties, ByVal retStream As Stream) As Object
            Dim bm As Bitmap = CType(Draw(LineChart, TimeChunks), Bitmap)
            bm.Save(retStream, ImageFormat.Gif)
            bm.Dispose()
            Return Nothing
        End Function

        Private Function KeyRow(ByVal RowColor As Color, ByVal KeyName As String, ByVal RowStyle As FontStyle) As Bar.BarChunkProperties
            Dim Row As New Bar.BarChunkProperties
            Row.Color = RowColor
            Row.KeyName = KeyName
            Row.FontStyle = RowStyle
            Return Row
        End Function

        Private Function DrawLines(ByVal LineChart As ChartBaseProperties, ByVal Lines()() As TimeChunkProperties, ByVal LineColors() As Color, ByVal Key() As Bar.BarChunkProperties) As Image

            ' Max, Min, Total and BarTicks are gathered afresh on every draw, over all the lines, so
            ' they share one scale; BarTicks is the longest line's point count.
            LineChart.Max = 0
            LineChart.Min = 0
            LineChart.Total = 0
            LineChart.BarTicks = 0
            For Each Line As TimeChunkProperties() In Lines
                If Line.Length > LineChart.BarTicks Then LineChart.BarTicks = Line.Length
                For Each tc As TimeChunkProperties In Line
                    LineChart.Total += CLng(tc.Value)
                    If tc.Value > LineChart.Max Then LineChart.Max = CLng(tc.Value)
                    If tc.Value < LineChart.Min Or tc Is Lines(0)(0) Then LineChart.Min = CLng(tc.Value)
                Next
            Next

            Dim BarChart As New Bar.ChartBaseProperties
            With BarChart
                .Width = LineChart.Width
                .Height = LineChart.Height
                .bgColor = LineChart.bgColor
                .DisplayKey = LineChart.DisplayKey
                .Title = LineChart.Title
                .TitleColor = LineChart.TitleColor
                .TitleFontName = LineChart.TitleFontName
                .TitleFontSize = LineChart.TitleFontSize
                .TitleFontStyle = LineChart.TitleFontStyle
                .KeyLocation = LineChart.KeyLocation
                .KeyFontSize = LineChart.KeyFontSize
                .KeyFontName = LineChart.KeyFontName
                .BoxAroundKey = LineChart.BoxAroundKey
                .Max = LineChart.Max
            End With

            ' The canvas grows for the key as a bar chart's does, a key row standing for a bar: at
            ' the default 300 by 250 with key size 8, three rows give 300 by 319 for a bottom key
            ' and 450 by 277 for a right key.
            Dim chartHeight As Integer = LineChart.Height
            Dim chartWidth As Integer = LineChart.Width
            If LineChart.DisplayKey = True Then
                If LineChart.KeyLocation = baseProperties.Location.bottom Then
                    chartHeight = LineChart.Height + (Key.Length * (LineChart.KeyFontSize + 15))
                ElseIf LineChart.KeyLocation = baseProperties.Location.Right Then
                    chartHeight = LineChart.Height + (Key.Length * (LineChart.KeyFontSize + 1))
                    chartWidth = CInt(LineChart.Width + (LineChart.Width / 2))
                End If
            End If
            Dim theBitmap As New Bitmap(chartWidth, chartHeight, PixelFormat.Format24bppRgb)
            Dim g As Graphics = Graphics.FromImage(theBitmap)
            g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            g.Clear(LineChart.bgColor)

            ' The background must run before the lines: its getMathInfo call rounds Max, and the
            ' lines scale against that Max and the rectangle it returns.
            Dim BarBuilder As New Bar.BuildChart
            Dim vTicks As Single
            Dim chartRect As Rectangle
            If LineChart.LineType = baseProperties.BarTypes.Vertical Then
                chartRect = BarBuilder.VerticalBackGround(g, BarChart.Width, BarChart.Height, vTicks, BarChart)
            Else
                chartRect = BarBuilder.HorizontalBackGround(g, BarChart.Width, BarChart.Height, vTicks, BarChart)
            End If
            LineChart.Max = BarChart.Max
            LineChart.Divisor = BarChart.Divisor
            LineChart.Multiplier = BarChart.Multiplier
            LineChart.ValueTicks = CInt(vTicks)

            For i As Integer = 0 To Lines.Length - 1
                DrawLine(g, chartRect, LineChart, Lines(i), LineColors(i))
            Next
            If LineChart.DisplayKey = True Then
                If LineChart.KeyLocation = baseProperties.Location.Right Then
                    BarBuilder.BuildRightKey(g, chartRect, Key, BarChart, chartWidth)
                Else
                    BarBuilder.BuildBottomKey(g, chartRect, Key, BarChart, chartHeight)
                End If
            End If
            g.Dispose()
            Return theBitmap

        End Function

        ''' <summary>
        ''' Each point sits in the middle of its slot along the time axis, one slot per BarTick: at
        ''' the default size with five points, Vertical puts them at x 46, 98, 150, 202 and 254,
        ''' each raised by its share of the rounded Max, so a value of Max meets the plot's top.
        ''' Horizontal runs them down the plot and out from its left edge.
        ''' </summary>
        Private Sub DrawLine(ByRef g As Graphics, ByVal ChartRectangle As Rectangle, ByVal LineChart As ChartBaseProperties, ByVal TimeChunks() As TimeChunkProperties, ByVal LineColor As Color)

            Dim lPen As New Pen(LineColor, LineChart.LineWidth)
            Dim sBrush As New SolidBrush(Color.Black)
            Dim vFont As New Font("ariel", 8, System.Drawing.FontStyle.Regular)
            Dim LastPoint, ThisPoint As PointF
            Dim Share, Slot As Single
            If LineChart.LineType = baseProperties.BarTypes.Vertical Then
                Slot = CSng(ChartRectangle.Width / LineChart.BarTicks)
            Else
                Slot = CSng(ChartRectangle.Height / LineChart.BarTicks)
            End If
            For i As Integer = 0 To TimeChunks.Length - 1
                Share = CSng(TimeChunks(i).Value / LineChart.Max)
                If LineChart.LineType = baseProperties.BarTypes.Vertical Then
                    ThisPoint = New PointF(ChartRectangle.Left + Slot * (i + 0.5F), ChartRectangle.Bottom - ChartRectangle.Height * Share)
                Else
                    ThisPoint = New PointF(ChartRectangle.Left + ChartRectangle.Width * Share, ChartRectangle.Top + Slot * (i + 0.5F))
                End If
                If i > 0 Then g.DrawLine(lPen, LastPoint, ThisPoint)
                ' Values are written just above and to the right of their point.
                If LineChart.ShowValues = True Then
                    g.DrawString(TimeChunks(i).Value.ToString, vFont, sBrush, ThisPoint.X + 2, ThisPoint.Y - 12)
                End If
                LastPoint = ThisPoint
            Next
            lPen.Dispose()
            sBrush.Dispose()
            vFont.Dispose()
        End Sub

    End Class

End Namespace
