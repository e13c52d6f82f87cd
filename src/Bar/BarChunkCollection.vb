' Collects bars one at a time and hands them to BuildChart to render. Callers fill in the BarPiece
' scratch object and call its Add. That copies the bar into a growing array, updates the running
' statistics in the chart settings and replaces BarPiece with a fresh object bound to this
' collection. Draw passes the settings and the copied array to a new BuildChart, which either
' returns the bitmap or writes a GIF to a stream.
Imports Graphing.baseProperties
Namespace Bar
Public Class BarChunkCollection

    Public Sub New()
    End Sub
    '===================================
    '= Public Props & Methods Declared =
    '===================================
    Public Property ChartBaseProperties() As ChartBaseProperties
        Get
            ChartBaseProperties = localBase
        End Get
        Set(ByVal MyChartBaseProps As ChartBaseProperties)
            localBase = MyChartBaseProps
        End Set
    End Property
    Public Property BarPiece() As BarChunkProperties
        Get
            BarPiece = lBarPiece
        End Get
        Set(ByVal MybcProps As BarChunkProperties)
            lBarPiece = MybcProps
        End Set
    End Property

    ''' <summary>
    ''' Gives Nothing rather than an empty array when no bar has been added.
    ''' </summary>
    Public ReadOnly Property TimeChunkArray() As BarChunkProperties()
        Get
            If bcArray IsNot Nothing AndAlso bcArray.Length > 0 Then
                TimeChunkArray = bcArray
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return lCount
        End Get
    End Property

    ''' <summary>
    ''' Stores the current scratch bar, then binds a new one to this collection so the caller can
    ''' fill the next bar through BarPiece.
    ''' </summary>
    Friend Function Add() As Integer
        Add(lBarPiece)
        lBarPiece = New BarChunkProperties(Me)
    End Function
    ''' <summary>
    ''' Copies the bar field by field into a new unbound object, so the array never shares an
    ''' instance with the caller. The first bar sets Min, and a lower one replaces it.
    ''' </summary>
    Friend Function Add(ByVal BarChunk As BarChunkProperties) As Integer
        localBase.BarTicks += 1
        localBase.Total += BarChunk.Value
        If BarChunk.Value > localBase.Max Then localBase.Max = BarChunk.Value
        If BarChunk.Value < localBase.Min Or bcArray Is Nothing Then localBase.Min = BarChunk.Value

        Dim TempChunk As New BarChunkProperties(Nothing)
        With TempChunk
            .Color = BarChunk.Color
            .FontStyle = BarChunk.FontStyle
            .Height = BarChunk.Height
            .KeyName = BarChunk.KeyName
            .Value = BarChunk.Value
            .Width = BarChunk.Width
        End With

        Dim ArrayIndex As Integer
        If bcArray Is Nothing Then
            ArrayIndex = 0
        Else
            ArrayIndex = bcArray.Length
        End If

        ' Grows the array by one on each call: with 2 bars stored, ArrayIndex is 2 and the array
        ' becomes length 3.
        ReDim Preserve bcArray(ArrayIndex)
        bcArray(ArrayIndex) = TempChunk
        lCount = bcArray.Length
        TempChunk = Nothing
        Return bcArray.Length
    End Function

    Public Sub Dispose()
        BarPiece = Nothing
        bcArray = Nothing
        localBase = Nothing
        lCount = 0
    End Sub
    Public Function Draw() As System.Drawing.Image
        Dim gbc As New Graphing.Bar.BuildChart
        Return gbc.Draw(localBase, bcArray)
    End Function

    Public Function Draw(ByVal retStream As System.IO.Stream) As System.Drawing.Image
        Dim gbc As New Graphing.Bar.BuildChart
        Return gbc.Draw(localBase, bcArray, retStream)
    End Function

    '===================================
    '= Private Props & Methods Declared =
    '===================================
    Private lBarPiece As New BarChunkProperties(Me)
    Private localBase As New Bar.ChartBaseProperties
    Private bcArray() As BarChunkProperties
    Private lCount As Integer = 0
End Class
End Namespace
