Namespace DormeRia
''' <summary>
''' A cell offset i1, i2 with its length in cells, as sorted by DistanceComparer.
''' </summary>
Public Class clsDist
    Public i1 As Integer
    Public i2 As Integer
    Public distance As Double
    Public Sub New(ByVal iX As Integer, ByVal iY As Integer, ByVal dDist As Double)
        i1 = iX
        i2 = iY
        distance = dDist
    End Sub
End Class

''' <summary>
''' A weighted distance, as sorted by DistanceWeightComparer.
''' </summary>
Public Class clsDistW
    Public distance As Double
End Class
End Namespace
