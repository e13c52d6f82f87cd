' Example start of the Graphing library: draws bar, pie and time-line charts into files in the folder
' given on the command line (the current folder by default) and prints each file it wrote.

Module Program

    ''' <summary>
    ''' Set once at the start of Main; Save and the three stream writes all combine their file names
    ''' with it.
    ''' </summary>
    Private Folder As String

    Sub Main(ByVal args As String())
        ' With no argument the files land in the current folder; CreateDirectory leaves an
        ' existing folder alone, so a rerun overwrites the same files.
        Folder = If(args.Length > 0, args(0), ".")
        Directory.CreateDirectory(Folder)

        ' Sales and Shares build a new chart on each call, so settings made on one chart, such as
        ' the horizontal bar type, never reach the next.
        Dim vertical As Bar.BarChunkCollection = Sales()
        vertical.ChartBaseProperties.Title = "Sales"
        vertical.ChartBaseProperties.DisplayKey = True
        Save(vertical.Draw(), "bar-vertical.png")

        Dim horizontal As Bar.BarChunkCollection = Sales()
        With horizontal.ChartBaseProperties
            .BarType = BarTypes.Horizontal
            .DisplayKey = True
            .KeyLocation = Location.bottom
            .BoxAroundKey = True
        End With
        Save(horizontal.Draw(), "bar-horizontal.png")

        Dim gif As Bar.BarChunkCollection = Sales()
        ' This overload draws into the open file rather than returning an Image; the Using block
        ' closes the file before its path is printed.
        Using s As FileStream = File.Create(Path.Combine(Folder, "bar.gif"))
            gif.Draw(s)
        End Using
        Console.WriteLine(Path.Combine(Folder, "bar.gif"))

        Dim pie As Pie.PieChunkCollection = Shares()
        pie.ChartBaseProperties.Title = "Share"
        pie.ChartBaseProperties.DisplayKey = True
        Save(pie.Draw(), "pie.png")

        Dim jpeg As Pie.PieChunkCollection = Shares()
        With jpeg.ChartBaseProperties
            .DisplayKey = True
            .KeyLocation = Location.bottom
            .BoxAroundKey = True
        End With
        Using s As FileStream = File.Create(Path.Combine(Folder, "pie.jpg"))
            jpeg.Draw(s)
        End Using
        Console.WriteLine(Path.Combine(Folder, "pie.jpg"))

        Dim week As New TimeLine.TimeLine
        Fill(week, Color.Black, {"Mon", "Tue", "Wed", "Thu", "Fri"}, {12, 30, 24, 47, 38})
        week.ChartBaseProperties.Title = "Visits"
        week.ChartBaseProperties.DisplayKey = True
        Save(week.Draw(), "timeline.png")

        Dim lines As New TimeLine.TimeLineCollection
        ' With a single name, i Mod 1 is 0 for every point, so all five points of this line are
        ' labelled North.
        Fill(lines.TimeLine, Color.Red, {"North"}, {12, 30, 24, 47, 38})
        ' AddTimeLine follows each Fill, before the next Fill reuses lines.TimeLine for another
        ' colour and set of points.
        lines.TimeLine.AddTimeLine()
        Fill(lines.TimeLine, Color.Blue, {"South"}, {20, 18, 35, 29, 44})
        lines.TimeLine.AddTimeLine()
        Fill(lines.TimeLine, Color.Green, {"East"}, {5, 14, 9, 22, 31})
        lines.TimeLine.AddTimeLine()
        With lines.ChartBaseProperties
            .Title = "Visits by site"
            .LineType = BarTypes.Horizontal
            .LineWidth = 2
            .DisplayKey = True
            .KeyLocation = Location.bottom
            .BoxAroundKey = True
        End With
        Save(lines.Draw(), "timelines.png")
        ' The collection is drawn twice: once to an Image saved as PNG, once straight into the GIF
        ' file.
        Using s As FileStream = File.Create(Path.Combine(Folder, "timelines.gif"))
            lines.Draw(s)
        End Using
        Console.WriteLine(Path.Combine(Folder, "timelines.gif"))
    End Sub

    ' Fills a line through its staging LineChunk, naming the points from names in turn.
    Private Sub Fill(ByVal line As TimeLine.TimeLine, ByVal lineColor As Color, ByVal names() As String, ByVal values() As Integer)
        line.Color = lineColor
        For i As Integer = 0 To values.Length - 1
            ' Names cycle by index: five names give one per point, one name repeats for every
            ' point, and an empty array makes Mod divide by zero.
            line.LineChunk.KeyName = names(i Mod names.Length)
            line.LineChunk.Value = values(i)
            line.LineChunk.AddTimeChunk()
        Next
    End Sub

    Private Function Sales() As Bar.BarChunkCollection
        Dim chart As New Bar.BarChunkCollection
        Dim names() As String = {"North", "South", "East", "West"}
        Dim values() As Integer = {60, 73, 25, 42}
        Dim colors() As Color = {Color.Red, Color.Blue, Color.Green, Color.Orange}
        ' The bound 3 covers the four entries of each array.
        For i As Integer = 0 To 3
            chart.BarPiece.KeyName = names(i)
            chart.BarPiece.Value = values(i)
            chart.BarPiece.Color = colors(i)
            chart.BarPiece.Add()
        Next
        Return chart
    End Function

    Private Function Shares() As Pie.PieChunkCollection
        Dim chart As New Pie.PieChunkCollection
        Dim names() As String = {"Rent", "Food", "Travel", "Savings"}
        ' The four percents add up to 100.
        Dim percents() As Integer = {40, 25, 20, 15}
        Dim colors() As Color = {Color.Red, Color.Blue, Color.Green, Color.Orange}
        For i As Integer = 0 To 3
            chart.PiePiece.KeyName = names(i)
            chart.PiePiece.Percent = percents(i)
            chart.PiePiece.Color = colors(i)
            chart.PiePiece.Add()
        Next
        Return chart
    End Function

    Private Sub Save(ByVal chart As Image, ByVal name As String)
        Dim file As String = Path.Combine(Folder, name)
        ' PNG is written whatever the extension, and the image is disposed here, so the caller
        ' must not use it after Save.
        chart.Save(file, ImageFormat.Png)
        chart.Dispose()
        Console.WriteLine(file)
    End Sub

End Module
