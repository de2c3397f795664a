Namespace DormeRia
''' <summary>
''' A cell offset i1, i2 with its length in cells, as sorted by DistanceComparer.
''' </summary>
Public Class clsDist
    Public i1 As Integer
    Public i2 As Integer
    Public distance As Double
    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal dist As Double)
        i1 = x : i2 = y : distance = dist
    End Sub
End Class

''' <summary>
''' A weighted distance, as sorted by DistanceWeightComparer.
''' </summary>
Public Class clsDistW
    Public distance As Double
End Class
End Namespace
