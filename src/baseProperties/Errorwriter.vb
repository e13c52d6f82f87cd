' Renders a message in red 12-point Courier New at the top left of a white 400 by 100 bitmap, then
' disposes its graphics, font and brush and returns the bitmap.
Imports System.Drawing
Namespace baseProperties
Friend Class ErrorWriter
    Public Function WriteErrorToBitmap(ByVal ErrorMsg As String) As Bitmap
        Dim ErrBmp As New Bitmap(400, 100, Drawing.Imaging.PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(ErrBmp)
        Dim bc As New SolidBrush(Color.Red)
        Dim ErrFont As New Font("courier New", 12, System.Drawing.FontStyle.Regular)

        g.Clear(Color.White)
        g.DrawString(ErrorMsg, ErrFont, bc, 0, 0)
        g.Dispose()
        ErrFont.Dispose()
        bc.Dispose()
        Return ErrBmp
    End Function
End Class
End Namespace
