' Holds the enum values the chart classes share: how values are reported, bar orientation, and
' where the legend sits.
Option Strict On
Namespace baseProperties

#Region " Enums "

    Public Enum ChartType
        ValuePercent = 1
        ValueTotal = 2
    End Enum

    Public Enum BarTypes
        Horizontal = 1
        Vertical = 2
    End Enum

    Public Enum Location
        Right = 1
        bottom = 2
    End Enum

#End Region

End Namespace
