' Test runner for the Graphing library: runs each test, prints PASS or FAIL with the reason, and
' ends with "N passed, N failed", exiting 1 when any test failed.
Module Tests

    Function Main() As Integer
        Dim tests As New Dictionary(Of String, Action) From {
            {"bar chart to Image", AddressOf BarToImage},
            {"bar chart to GIF stream", AddressOf BarToGifStream},
            {"pie chart to Image", AddressOf PieToImage},
            {"pie chart to JPEG stream", AddressOf PieToJpegStream},
            {"time line to Image", AddressOf TimeLineToImage},
            {"time line to GIF stream", AddressOf TimeLineToGifStream},
            {"time-line collection to Image", AddressOf CollectionToImage},
            {"time-line collection to GIF stream", AddressOf CollectionToGifStream},
            {"canvas grows for a key at the bottom or none", AddressOf KeyGrowth},
            {"bar scale rounds Max up to the top gridline", AddressOf BarScale},
            {"bar statistics gathered when bars bypass the collection", AddressOf BarStatisticsInDraw},
            {"pie errors give Nothing, or the error bitmap once they escape", AddressOf PieErrorPath},
            {"time lines share one rounded scale", AddressOf TimeLineScale}}
        Dim passed, failed As Integer
        For Each test As KeyValuePair(Of String, Action) In tests
            Try
                test.Value.Invoke()
                passed += 1
                Console.WriteLine("PASS " & test.Key)
            Catch ex As Exception
                failed += 1
                Console.WriteLine("FAIL " & test.Key & ": " & ex.Message)
            End Try
        Next
        Console.WriteLine(passed & " passed, " & failed & " failed")
        Return If(failed = 0, 0, 1)
    End Function

    ' Four bars at the default 300 by 250: the vertical bars sit at x 31, 90, 149 and 208, 48 wide.
    Sub BarToImage()
        Dim chart As Bar.BarChunkCollection = Bars({60, 73, 25, 42})
        chart.ChartBaseProperties.Title = "Sales"
        chart.ChartBaseProperties.DisplayKey = True
        Check(chart.Count = 4, "Count " & chart.Count & " after four bars")
        Dim bmp As Bitmap = CType(chart.Draw(), Bitmap)
        Size(bmp, 450, 286)
        For i As Integer = 0 To 3
            Colour(bmp, 55 + 59 * i, 230, Palette(i))
        Next
        ' The key's first swatch, 15 px right of the plot and below the title.
        Colour(bmp, 300, 33, Palette(0))
    End Sub

    Sub BarToGifStream()
        Dim stream As New MemoryStream
        Check(Bars({60, 73}).Draw(stream) Is Nothing, "Draw(stream) returned an image")
        Decoded(stream, ImageFormat.Gif, 300, 250)
    End Sub

    ' The 100 by 100 pie sits at 6, 26; slices sweep clockwise from the top. Legend rows are
    ' 15 px apart from y 25 on the right, or from y 145 below the pie.
    Sub PieToImage()
        Dim chart As Pie.PieChunkCollection = Slices({40, 25, 20, 15})
        chart.ChartBaseProperties.DisplayKey = True
        Check(chart.Count = 4, "Count " & chart.Count & " after four slices")
        Dim bmp As Bitmap = CType(chart.Draw(), Bitmap)
        Size(bmp, 400, 150)
        Dim middles() As Double = {-18, 99, 180, 243}
        For i As Integer = 0 To 3
            Dim angle As Double = middles(i) * Math.PI / 180
            Colour(bmp, CInt(56 + 30 * Math.Cos(angle)), CInt(76 + 30 * Math.Sin(angle)), Palette(i))
        Next
        Colour(bmp, 130, 31, Palette(0))
        chart.ChartBaseProperties.KeyLocation = Location.bottom
        Colour(CType(chart.Draw(), Bitmap), 10, 196, Palette(3))
        chart = Slices({10, 10, 10, 10, 10, 10, 10, 10, 10, 10})
        chart.ChartBaseProperties.DisplayKey = True
        Colour(CType(chart.Draw(), Bitmap), 130, 166, Palette(1))
    End Sub

    Sub PieToJpegStream()
        Dim chart As Pie.PieChunkCollection = Slices({40, 25, 20, 15})
        chart.ChartBaseProperties.DisplayKey = True
        chart.ChartBaseProperties.KeyLocation = Location.bottom
        Dim stream As New MemoryStream
        Check(chart.Draw(stream) Is Nothing, "Draw(stream) returned an image")
        Decoded(stream, ImageFormat.Jpeg, 295, 250)
    End Sub

    ' Max 47 rounds to 50; points sit at x 46, 98, 150, 202 and 254 and y 239 - 229 * value / 50.
    Sub TimeLineToImage()
        Dim line As TimeLine.TimeLine = Week()
        line.ChartBaseProperties.DisplayKey = True
        line.ChartBaseProperties.Title = "Visits"
        Dim bmp As Bitmap = CType(line.Draw(), Bitmap)
        Size(bmp, 450, 295)
        Colour(bmp, 72, 143, Color.Black)
        Colour(bmp, 228, 44, Color.Black)
    End Sub

    Sub TimeLineToGifStream()
        Dim stream As New MemoryStream
        Check(Week().Draw(stream) Is Nothing, "Draw(stream) returned an image")
        Decoded(stream, ImageFormat.Gif, 300, 250)
    End Sub

    ' Horizontal: three points a line at y 50, 127 and 203, and x 20 + 260 * value / 50.
    Sub CollectionToImage()
        Dim lines As TimeLine.TimeLineCollection = Sites({{10, 40, 20}, {30, 15, 35}, {5, 25, 45}})
        With lines.ChartBaseProperties
            .LineType = BarTypes.Horizontal
            .DisplayKey = True
            .KeyLocation = Location.bottom
            .BoxAroundKey = True
        End With
        Dim bmp As Bitmap = CType(lines.Draw(), Bitmap)
        Size(bmp, 300, 319)
        Colour(bmp, 150, 88, Palette(0))
        Colour(bmp, 137, 88, Palette(1))
        Colour(bmp, 98, 88, Palette(2))
        ' The key's swatch for the first line, under its title row.
        Colour(bmp, 29, 284, Palette(0))
    End Sub

    Sub CollectionToGifStream()
        Dim stream As New MemoryStream
        Check(Sites({{10, 40}, {30, 15}}).Draw(stream) Is Nothing, "Draw(stream) returned an image")
        Decoded(stream, ImageFormat.Gif, 300, 250)
    End Sub

    Sub KeyGrowth()
        Dim chart As Bar.BarChunkCollection = Bars({60, 73, 25, 42})
        chart.ChartBaseProperties.DisplayKey = True
        chart.ChartBaseProperties.KeyLocation = Location.bottom
        Size(chart.Draw(), 300, 342)
        chart = Bars({60, 73, 25, 42})
        chart.ChartBaseProperties.BarType = BarTypes.Horizontal
        chart.ChartBaseProperties.DisplayKey = True
        Size(chart.Draw(), 450, 286)
        Size(Slices({40, 25, 20, 15}).Draw(), 125, 200)
    End Sub

    ' 80 stays 80, so it meets the top gridline at y 10 and 40 rises halfway, to y 124.
    ' 456 takes the hundreds branch and rounds to 500, so its top stops at y 30. Bars of 0 draw
    ' on a scale of 10, as do time lines.
    Sub BarScale()
        Dim bmp As Bitmap = CType(Bars({80, 40}).Draw(), Bitmap)
        Colour(bmp, 79, 12, Palette(0))
        Colour(bmp, 196, 128, Palette(1))
        Background(bmp, 196, 120)
        bmp = CType(Bars({456}).Draw(), Bitmap)
        Colour(bmp, 100, 34, Palette(0))
        Background(bmp, 100, 26)
        Size(Bars({0, 0}).Draw(), 300, 250)
        Size(Sites({{0, 0}}).Draw(), 300, 250)
    End Sub

    Sub BarStatisticsInDraw()
        Dim first As New Bar.BarChunkProperties
        first.Value = 80
        first.Color = Palette(0)
        Dim second As New Bar.BarChunkProperties
        second.Value = 40
        second.Color = Palette(1)
        Dim bmp As Bitmap = CType(New Bar.BuildChart().Draw(New Bar.ChartBaseProperties, {first, second}), Bitmap)
        Colour(bmp, 79, 12, Palette(0))
        Colour(bmp, 196, 128, Palette(1))
    End Sub

    ' An empty pie fails inside BuildChart, which traps it; only a failure in its trap, here a
    ' trace listener that throws, escapes to the collection's Catch.
    Sub PieErrorPath()
        Check(New Pie.PieChunkCollection().Draw() Is Nothing, "an empty pie drew an image")
        Dim listener As New ThrowingListener
        Trace.Listeners.Add(listener)
        Try
            Dim bmp As Bitmap = CType(New Pie.PieChunkCollection().Draw(), Bitmap)
            Size(bmp, 400, 100)
            Check(Enumerable.Range(0, 400).Any(Function(x) bmp.GetPixel(x, 8).R > 200 AndAlso bmp.GetPixel(x, 8).G < 100), "no red message")
        Finally
            Trace.Listeners.Remove(listener)
        End Try
    End Sub

    ' The collection's Max, 80, is one scale for both lines: the first meets the top gridline at
    ' x 85, and the second's 40 sits halfway down, not at the top as on a scale of its own.
    Sub TimeLineScale()
        Dim bmp As Bitmap = CType(Sites({{80, 20}, {40, 10}}).Draw(), Bitmap)
        Colour(bmp, 85, 12, Palette(0))
        Colour(bmp, 85, 125, Palette(1))
        Background(bmp, 85, 30)
    End Sub

    Private ReadOnly Palette() As Color = {Color.Red, Color.Blue, Color.Green, Color.Orange}

    Private Function Bars(ByVal values() As Integer) As Bar.BarChunkCollection
        Dim chart As New Bar.BarChunkCollection
        For i As Integer = 0 To values.Length - 1
            chart.BarPiece.KeyName = "Bar " & i
            chart.BarPiece.Value = values(i)
            chart.BarPiece.Color = Palette(i)
            chart.BarPiece.Add()
        Next
        Return chart
    End Function

    Private Function Slices(ByVal percents() As Integer) As Pie.PieChunkCollection
        Dim chart As New Pie.PieChunkCollection
        For i As Integer = 0 To percents.Length - 1
            chart.PiePiece.KeyName = "Slice " & i
            chart.PiePiece.Percent = percents(i)
            chart.PiePiece.Color = Palette(i Mod 4)
            chart.PiePiece.Add()
        Next
        Return chart
    End Function

    Private Function Week() As TimeLine.TimeLine
        Dim line As New TimeLine.TimeLine
        line.ChartBaseProperties.LineWidth = 3
        For Each value As Integer In {12, 30, 24, 47, 38}
            line.LineChunk.KeyName = "Day " & value
            line.LineChunk.Value = value
            line.LineChunk.AddTimeChunk()
        Next
        Return line
    End Function

    Private Function Sites(ByVal values(,) As Integer) As TimeLine.TimeLineCollection
        Dim lines As New TimeLine.TimeLineCollection
        lines.ChartBaseProperties.LineWidth = 3
        For i As Integer = 0 To values.GetLength(0) - 1
            lines.TimeLine.Color = Palette(i)
            For j As Integer = 0 To values.GetLength(1) - 1
                lines.TimeLine.LineChunk.KeyName = "Site " & i
                lines.TimeLine.LineChunk.Value = values(i, j)
                lines.TimeLine.LineChunk.AddTimeChunk()
            Next
            lines.TimeLine.AddTimeLine()
        Next
        Return lines
    End Function

    Private Sub Check(ByVal condition As Boolean, ByVal message As String)
        If Not condition Then Throw New Exception(message)
    End Sub

    Private Sub Size(ByVal image As Image, ByVal width As Integer, ByVal height As Integer)
        Check(image IsNot Nothing, "no image")
        Check(image.Width = width AndAlso image.Height = height, "size " & image.Width & " by " & image.Height & ", not " & width & " by " & height)
    End Sub

    ' Anti-aliasing softens edges, so a pixel within one of the point counts when near the colour.
    Private Sub Colour(ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal expected As Color)
        For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
                Dim seen As Color = bmp.GetPixel(x + dx, y + dy)
                If Math.Abs(CInt(seen.R) - expected.R) < 40 AndAlso Math.Abs(CInt(seen.G) - expected.G) < 40 AndAlso Math.Abs(CInt(seen.B) - expected.B) < 40 Then Return
            Next
        Next
        Throw New Exception("no " & expected.Name & " near " & x & ", " & y & ": " & bmp.GetPixel(x, y).ToString)
    End Sub

    Private Sub Background(ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer)
        Dim seen As Color = bmp.GetPixel(x, y)
        Check(seen.R = 255 AndAlso seen.G = 255 AndAlso seen.B = 255, "not background at " & x & ", " & y & ": " & seen.ToString)
    End Sub

    Private Sub Decoded(ByVal stream As MemoryStream, ByVal format As ImageFormat, ByVal width As Integer, ByVal height As Integer)
        stream.Position = 0
        Dim image As Image = Image.FromStream(stream)
        Check(image.RawFormat.Equals(format), "stream holds " & image.RawFormat.ToString)
        Size(image, width, height)
    End Sub

    Private Class ThrowingListener
        Inherits TraceListener
        Public Overrides Sub Write(ByVal message As String)
            Throw New InvalidOperationException(message)
        End Sub
        Public Overrides Sub WriteLine(ByVal message As String)
            Throw New InvalidOperationException(message)
        End Sub
    End Class

End Module
