Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR

Namespace FenlaNiaTests
' The tools that build or modify an ESRI TIN as the host runs them: the output TIN takes the extent of the input features.
<TestFixture>
Public Class GpTinEditToolTests
    Inherits GpGridFixture

    Private Function Extent(ByVal i As Integer) As Double()
        Dim e = CType(Value(i), IDEGeoDataset).Extent
        Return {e.XMin, e.YMin, e.XMax, e.YMax}
    End Function

    <Test>
    Public Sub BuildTinTakesPointsExtent()
        Assert.AreEqual("....", Flags(Check("BuildESRITIN", Points(), Out("tin"), "V", "masspoints"), 0, 1, 2, 3))
        Assert.AreEqual({1005.0, 1955, 1045, 1995}, Extent(1))
    End Sub

    ' The TIN's type is compared with hidden strings, so it is left empty here.
    <Test>
    Public Sub ModifyTinTakesFeaturesExtent()
        Assert.AreEqual("...", Flags(Check("ModifyESRITIN", "", Points(), Out("tin2"), "masspoints", "V"), 1, 2, 4))
        Assert.AreEqual({1005.0, 1955, 1045, 1995}, Extent(2))
    End Sub

    ' Polygons without z values are refused (the polygon type check of z polygons compares hidden strings).
    <Test>
    Public Sub PolygonZToTinWantsZ()
        Assert.AreEqual("E", Flags(Check("PolygonZToEsriTIN", Zones(), Out("tin3")), 0))
    End Sub
End Class
End Namespace
