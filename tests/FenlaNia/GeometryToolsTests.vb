Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNiaTests
' Triangle areas of the TIN tools.
<TestFixture>
Public Class GeometryToolsTests
    Private Shared Function Pt(ByVal x As Double, ByVal y As Double, ByVal z As Double) As IPoint
        Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
        p.PutCoords(x, y)
        p.Z = z
        Return p
    End Function

    <Test>
    Public Sub TriangleAreaInPlanAndInSpace()
        Dim a As IPoint = Pt(0, 0, 0), b As IPoint = Pt(10, 0, 0), c As IPoint = Pt(0, 10, 10)
        Assert.AreEqual(50, GeometryTools.ET_area(a, b, c, False), 0.000001)
        Assert.AreEqual(50 * Math.Sqrt(2), GeometryTools.ET_area(a, b, c, True), 0.000001)
        Assert.AreEqual(50, GeometryTools.ET_area(a, c, b, False), 0.000001, "either orientation")
    End Sub
End Class
End Namespace
