' Fields every chart piece shares: its value, key label and key font style.
Namespace baseProperties
Public MustInherit Class BaseChunk
    Public Value As Decimal = 0
    Public KeyName As String = ""
    Public FontStyle As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular
End Class
End Namespace
