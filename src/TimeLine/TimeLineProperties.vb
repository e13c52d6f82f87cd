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
        Friend Multiplier As String = CType(0, String)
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
            Dim lBound As Integer
            If tcArray Is Nothing Then
                lBound = 0
            Else
                lBound = tcArray.Length
            End If

            ' With 3 stored chunks, lBound is 3 and the array grows to 4 slots, the new chunk
            ' going last.
            ReDim Preserve tcArray(lBound)
            tcArray(lBound) = TimeChunk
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
        Friend Function Add(ByVal oTimeChunks As TimeLine) As Object
            Dim lBound As Integer
            If tlArray Is Nothing Then
                lBound = 0
            Else
                lBound = tlArray.Length
            End If
            ReDim Preserve tlArray(lBound)
            tlArray(lBound) = oTimeChunks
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

    Public Class BuildChart
        Public Sub New()
        End Sub

        Public Function Draw(ByVal LineChart As Graphing.TimeLine.ChartBaseProperties, ByVal TimeLine() As Graphing.TimeLine.TimeLine) As System.Drawing.Image
        End Function
        Public Function Draw(ByVal LineChart As Graphing.TimeLine.ChartBaseProperties, ByVal TimeLine() As Graphing.TimeLine.TimeLine, ByVal retStream As Stream) As Object
        End Function
        Public Function Draw(ByVal LineChart As Graphing.TimeLine.ChartBaseProperties, ByVal TimeChunks() As Graphing.TimeLine.TimeChunkProperties) As System.Drawing.Image
        End Function
        Public Function Draw(ByVal LineChart As Graphing.TimeLine.ChartBaseProperties, ByVal TimeChunks() As Graphing.TimeLine.TimeChunkProperties, ByVal retStream As Stream) As Object
        End Function

    End Class

End Namespace
