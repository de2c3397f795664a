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
        Dim oTin As clsTin = inTin
        Return RasterConversions.ETR_Copy3D(pGeom, Function(pts) oTin.getZfromTin(If(bVertex, pts, Densify(pts, oTin)), False, 0))
    End Function

    ' The points with a point added at each crossing of a triangle edge between neighbours.
    Private Function Densify(ByVal pts As List(Of clsTPoint), ByVal oTin As clsTin) As List(Of clsTPoint)
        Dim outPts As New List(Of clsTPoint)
        For i As Integer = 0 To pts.Count - 1
            If i > 0 Then
                Dim p0 As clsTPoint = pts(i - 1), p1 As clsTPoint = pts(i)
                For Each t As Double In oTin.edgeCrossings(p0.x, p0.y, p1.x, p1.y)
                    outPts.Add(New clsTPoint(p0.x + t * (p1.x - p0.x), p0.y + t * (p1.y - p0.y), p0.z + t * (p1.z - p0.z)))
                Next
            End If
            outPts.Add(pts(i))
        Next
        Return outPts
    End Function
End Module
End Namespace
