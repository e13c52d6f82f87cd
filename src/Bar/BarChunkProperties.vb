' One bar's value, label and colour; BuildChart writes its pixel Height and Width while drawing,
' and Add hands it to the owning collection.
Namespace Bar
Public Class BarChunkProperties
    Inherits Graphing.baseProperties.BaseChunk
    Public Sub new(Optional byval CallingClass as object = Nothing)
        parentClass = CallingClass
    End Sub
    Sub Add()
        parentClass.Add()
    End Sub

    Public Color As System.Drawing.Color = System.Drawing.Color.Black
    Friend Height As Integer = 0
    Friend Width As Integer = 0
    Private parentClass As BarChunkCollection
End Class
End Namespace
