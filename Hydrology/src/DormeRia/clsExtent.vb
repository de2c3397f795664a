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
        xMin = dXMin
        xMax = dXMax
        yMin = dYMin
        yMax = dYMax
    End Sub

    ''' <summary>
    ''' The overlap of both extents, or Nothing when they share no area.
    ''' </summary>
    Public Function intersect(ByVal oOther As clsExtent) As clsExtent
        Dim oExtent As New clsExtent(Math.Max(xMin, oOther.xMin), Math.Min(xMax, oOther.xMax), Math.Max(yMin, oOther.yMin), Math.Min(yMax, oOther.yMax))
        If oExtent.xMin >= oExtent.xMax Or oExtent.yMin >= oExtent.yMax Then Return Nothing
        Return oExtent
    End Function

    Public Function isEqual(ByVal oOther As clsExtent) As Boolean
        Return xMin = oOther.xMin And xMax = oOther.xMax And yMin = oOther.yMin And yMax = oOther.yMax
    End Function

    Public Function contains(ByVal dX As Double, ByVal dY As Double) As Boolean
        Return dX >= xMin And dX <= xMax And dY >= yMin And dY <= yMax
    End Function
End Class
End Namespace
