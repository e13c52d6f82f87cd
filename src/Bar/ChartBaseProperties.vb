' Holds the size, style and key settings for one bar chart, starting at 300 by 250 with shadows,
' outlines, value labels, vertical bars and a key on the right. The Friend fields after the banner
' are filled in during use. The collection's Add updates Max, Min, Total and BarTicks as bars
' arrive, BuildChart gathers them from the bar array if Max is still 0, and getMathInfo rounds Max
' and sets Divisor and Multiplier.
Imports Graphing.baseProperties
Namespace Bar
Public Class ChartBaseProperties
    Inherits Graphing.baseProperties.BaseGraphProperties

    Public Sub New()
        MyBase.New()
        Height = 250
        Width = 300
        BarShadow = True
        OutlineBar = True
        ShowValues = True
        BarType = BarTypes.Vertical
        KeyLocation = Location.Right
        KeyFontSize = 8
        KeyFontName = "Ariel"
        BoxAroundKey = False
        Max = 0
        Min = 0
        Total = 0
        ValueTicks = 0
        BarTicks = 0
        Divisor = 0
        Multiplier = 0
    End Sub
    Public Height As Single
    Public Width As Single
    Public BarShadow As Boolean
    Public OutlineBar As Boolean
    Public ShowValues As Boolean
    Public BarType As BarTypes
    Public KeyLocation As Location
    Public KeyFontSize As Integer
    Public KeyFontName As String
    Public BoxAroundKey As Boolean
    '======================
    '= Values Set in sub- =
    '======================
    Friend Max As Long
    Friend Min As Long
    Friend Total As Long
    Friend ValueTicks As Integer
    Friend BarTicks As Integer
    Friend Divisor As Long
    Friend Multiplier As String
End Class
End Namespace
