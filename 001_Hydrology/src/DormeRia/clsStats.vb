Namespace DormeRia
''' <summary>
''' Statistics of a cell neighbourhood or zone: the centre value zVal, count, min, max, range, sum,
''' mean, median, standard deviation, and majority, minority and variety.
''' </summary>
Public Class clsStats
    Public zVal As Double
    Public count As Integer
    Public dMin, dMax, dRange, dSum, dMean, dMedian, dStd As Double
    Public major, minor, variety As Integer

    Public Sub New(ByVal z As Double)
        zVal = z
    End Sub

    Public Sub New(ByVal n As Integer, ByVal min As Double, ByVal max As Double, ByVal range As Double, ByVal sum As Double, _
                   ByVal mean As Double, ByVal median As Double, ByVal std As Double)
        count = n : dMin = min : dMax = max : dRange = range : dSum = sum : dMean = mean : dMedian = median : dStd = std
    End Sub
End Class
End Namespace
