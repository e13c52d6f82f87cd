' Holds the settings and slices of a pie chart and hands them to the builder to render. Callers
' fill in the collection's staging PiePiece, then call its Add. That appends the object to the
' collection's array and replaces PiePiece with a fresh one bound to the same collection. Draw
' passes the chart settings and the slice array to BuildChart, and falls back to an error bitmap
' if an exception reaches it.
Namespace Pie

#Region " internal Classes "

    ''' <summary>
    ''' Layout settings for one pie; Width and Height are the pie ellipse size in pixels, and the
    ''' builder adds margins around them for the title and legend.
    ''' </summary>
    Public Class ChartBaseProperties
        Inherits baseProperties.BaseGraphProperties

        Public Width As Single = 100
        Public Height As Single = 100
        Public BoxAroundPie As Boolean = False
        Public BoxAroundKey As Boolean = False
        Public OutlinePie As Boolean = True
        Public OutlinePiePieces As Boolean = True
        Public KeyLocation As baseProperties.Location = baseProperties.Location.Right
        Public KeyFontSize As Integer = 8
        Public KeyFontName As String = "Ariel"
        Public shadow As Boolean = False

    End Class

    Public Class PieChunkProperties
        Inherits baseProperties.BaseChunk

        'public members
        Public Color As System.Drawing.Color = Drawing.Color.Black
        ''' <summary>
        ''' Share of the full circle out of 100; the builder sweeps 360 * Percent / 100 degrees, so
        ''' 25 gives a 90 degree slice, and nothing checks that slices sum to 100.
        ''' </summary>
        Public Percent As Integer = 0

        'internal members
        Private parentClass As PieChunkCollection

        ''' <summary>
        ''' Add forwards to parentClass, so the slice works only when built with its owning
        ''' PieChunkCollection; with Nothing there is no parent to forward to.
        ''' </summary>
        Public Sub New(Optional ByVal CallingClass As Object = Nothing)
            parentClass = CType(CallingClass, Graphing.Pie.PieChunkCollection)
        End Sub
        Public Sub Add()
            parentClass.Add()
        End Sub
    End Class
#End Region

    Public Class PieChunkCollection

        'public Objects
        Public PiePiece As New PieChunkProperties(Me)

        'Private Objects
        Private localBase As New ChartBaseProperties
        Private pcArray() As PieChunkProperties
        Private lCount As Integer = 0

#Region " public properties "

        Public Property ChartBaseProperties() As ChartBaseProperties
            Get
                Return localBase
            End Get
            Set(ByVal value As ChartBaseProperties)
                localBase = value
            End Set
        End Property

        Public ReadOnly Property PieChunkArray() As PieChunkProperties()
            Get
                If pcArray IsNot Nothing AndAlso pcArray.Length > 0 Then
                    Return pcArray
                End If
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return lCount
            End Get
        End Property


#End Region

#Region " public methods "

        Friend Function Add() As Integer
            On Error GoTo ErrorHandler
            Add(PiePiece)
            PiePiece = New PieChunkProperties(Me)
            Exit Function
ErrorHandler:
            Trace.WriteLine("Failed to init Graphing")
        End Function
        ''' <summary>
        ''' Grows the array by one with ReDim Preserve and stores the slice itself, not a copy; from
        ''' empty, ArrayIndex is 0 and the returned length is 1.
        ''' </summary>
        Friend Function Add(ByVal pieChunk As PieChunkProperties) As Integer
            On Error GoTo ErrorHandler
            Dim ArrayIndex As Integer
            If pcArray Is Nothing Then
                ArrayIndex = 0
            Else
                ArrayIndex = pcArray.Length
            End If
            ReDim Preserve pcArray(ArrayIndex)
            pcArray(ArrayIndex) = pieChunk
            lCount = pcArray.Length
            Return pcArray.Length
ErrorHandler:
            Trace.WriteLine("Failed to init Graphing")
        End Function

        Public Sub Dispose()
            pcArray = Nothing
            localBase = Nothing
            lCount = 0
        End Sub

        ''' <summary>
        ''' BuildChart traps its own errors with On Error and returns Nothing after a trace line, so
        ''' this Catch sees only exceptions that escape it.
        ''' </summary>
        Public Function Draw() As System.Drawing.Image
            Dim LocalBuilder As New Graphing.Pie.BuildChart
            Try
                Draw = LocalBuilder.Draw(Me.localBase, pcArray)
            Catch ex As Exception
                Dim errorWriter As New baseProperties.ErrorWriter
                Draw = errorWriter.WriteErrorToBitmap("Error writing graphic." & ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' The chart reaches the caller as a JPEG written to retStream; the builder disposes its
        ''' bitmap after saving.
        ''' </summary>
        Public Function Draw(ByVal retStream As IO.Stream) As System.Drawing.Image
            Dim LocalBuilder As New Graphing.Pie.BuildChart
            Try
                Draw = CType(LocalBuilder.Draw(Me.localBase, pcArray, retStream), System.Drawing.Image)
            Catch ex As Exception
                Dim errorWriter As New baseProperties.ErrorWriter
                Draw = errorWriter.WriteErrorToBitmap("Error writing graphic." & ex.ToString)
            End Try
        End Function

#End Region

    End Class
End Namespace
