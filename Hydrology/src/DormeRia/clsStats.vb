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

    Public Sub New(ByVal dZ As Double)
        zVal = dZ
    End Sub

    Public Sub New(ByVal iCount As Integer, ByVal dMinValue As Double, ByVal dMaxValue As Double, ByVal dRangeValue As Double, ByVal dSumValue As Double, _
                   ByVal dMeanValue As Double, ByVal dMedianValue As Double, ByVal dStdValue As Double)
        count = iCount
        dMin = dMinValue
        dMax = dMaxValue
        dRange = dRangeValue
        dSum = dSumValue
        dMean = dMeanValue
        dMedian = dMedianValue
        dStd = dStdValue
    End Sub
End Class
End Namespace
