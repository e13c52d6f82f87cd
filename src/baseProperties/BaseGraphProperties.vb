' Settings common to any chart: canvas size, background colour, whether a key is drawn, and the
' title's text, colour and font. The bar settings' constructor replaces the 200 by 200 size.
Imports System.Drawing
Namespace baseProperties
Public MustInherit Class BaseGraphProperties
    Public Width As Single = 200
    Public Height As Single = 200

    Public DisplayKey As Boolean = False
    Public bgColor As System.Drawing.Color = Color.White

    'Title Properties
    Public Title As String = ""
    Public TitleColor As System.Drawing.Color = Color.Black
    Public TitleFontName As String = "Ariel"
    Public TitleFontSize As Integer = 10
    Public TitleFontStyle As FontStyle = FontStyle.Regular
End Class
End Namespace
