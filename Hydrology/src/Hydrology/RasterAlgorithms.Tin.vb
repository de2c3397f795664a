Imports DormeRia
Imports OSGeo.OGR

Namespace Hydrology
Partial Friend Module RasterAlgorithms
    ''' <summary>
    ''' A 25D copy of pGeom with heights from inTin (a vertex off the TIN keeps its own z). With
    ''' bVertex the heights are set at the existing vertices only; without it a vertex is also
    ''' added wherever a line crosses a triangle edge, so the line follows the surface.
    ''' </summary>
    Private Function GeometryTo3D(ByVal pGeom As Geometry, ByRef inTin As clsTin, ByVal bVertex As Boolean) As Geometry
        Return RasterConversions.ETR_Copy3D(pGeom, inTin, bVertex, Nothing, Nothing)
    End Function

    ' The points with heights from oTin; without bVertex a point is first added at each crossing
    ' of a triangle edge.
    Friend Function TinZ(ByVal pPts As List(Of clsTPoint), ByVal oTin As clsTin, ByVal bVertex As Boolean) As List(Of clsTPoint)
        If bVertex Then
            Return oTin.getZfromTin(pPts, False, 0)
        Else
            Return oTin.getZfromTin(Densify(pPts, oTin), False, 0)
        End If
    End Function

    ' The points with a point added at each crossing of a triangle edge between neighbours.
    Private Function Densify(ByVal pPts As List(Of clsTPoint), ByVal oTin As clsTin) As List(Of clsTPoint)
        Dim outPts As New List(Of clsTPoint)
        For i As Integer = 0 To pPts.Count - 1
            If i > 0 Then
                Dim p0 As clsTPoint = pPts(i - 1), p1 As clsTPoint = pPts(i)
                For Each dT As Double In oTin.edgeCrossings(p0.x, p0.y, p1.x, p1.y)
                    outPts.Add(New clsTPoint(p0.x + dT * (p1.x - p0.x), p0.y + dT * (p1.y - p0.y), p0.z + dT * (p1.z - p0.z)))
                Next
            End If
            outPts.Add(pPts(i))
        Next
        Return outPts
    End Function
End Module
End Namespace
