Namespace DormeRia
''' <summary>
''' A map rectangle given as xMin, xMax, yMin, yMax.
''' </summary>
Public Class clsExtent
    Public xMin As Double
    Public xMax As Double
    Public yMin As Double
    Public yMax As Double

    Public Sub New(ByVal dXMin As Double, ByVal dXMax As Double, ByVal dYMin As Double, ByVal dYMax As Double)
        xMin = dXMin : xMax = dXMax : yMin = dYMin : yMax = dYMax
    End Sub

    ''' <summary>
    ''' The overlap of both extents, or Nothing when they share no area.
    ''' </summary>
    Public Function intersect(ByVal other As clsExtent) As clsExtent
        Dim ext As New clsExtent(Math.Max(xMin, other.xMin), Math.Min(xMax, other.xMax), Math.Max(yMin, other.yMin), Math.Min(yMax, other.yMax))
        If ext.xMin >= ext.xMax Or ext.yMin >= ext.yMax Then Return Nothing
        Return ext
    End Function

    Public Function isEqual(ByVal other As clsExtent) As Boolean
        Return xMin = other.xMin And xMax = other.xMax And yMin = other.yMin And yMax = other.yMax
    End Function

    Public Function contains(ByVal x As Double, ByVal y As Double) As Boolean
        Return x >= xMin And x <= xMax And y >= yMin And y <= yMax
    End Function
End Class
End Namespace
