Namespace DormeRia
''' <summary>
''' One contour piece from (x1, y1) to (x2, y2) at height level.
''' </summary>
Public Class clsSegment
    Public x1, y1, x2, y2, level As Double
    Public Sub New(ByVal dX1 As Double, ByVal dY1 As Double, ByVal dX2 As Double, ByVal dY2 As Double, ByVal dLevel As Double)
        x1 = dX1
        y1 = dY1
        x2 = dX2
        y2 = dY2
        level = dLevel
    End Sub
End Class
End Namespace
