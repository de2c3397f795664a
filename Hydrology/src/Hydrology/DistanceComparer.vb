' Orders clsDist items by their distance field, returning -1, 0 or 1, so a list sorted with this
' comparer runs from smallest to largest distance.
Imports DormeRia

Namespace Hydrology
Friend Class DistanceComparer
    Implements IComparer(Of clsDist)

    'ITEM COMPARER
    Public Function Compare(ByVal d1 As clsDist, ByVal d2 As clsDist) As Integer Implements System.Collections.Generic.IComparer(Of clsDist).Compare
        'declare function Compare of the interface IComparer
        If d1.distance = d2.distance Then
            Return 0
        ElseIf d1.distance < d2.distance Then
            Return -1
        Else
            Return 1
        End If
    End Function
End Class
End Namespace
