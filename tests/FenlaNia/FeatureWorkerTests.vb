Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports ModuleFlags = RasterTools.ModuleFlags

Namespace FenlaNiaTests
''' <summary>The ModuleFlags workers that give features values from a raster, on a 6 by 6 grid of 10 m cells
''' (top left 1000, 2000) holding z = column + 6 * row.</summary>
<TestFixture>
Public Class FeatureWorkerTests : Inherits WorkerFixture

    <Test>
    Public Sub PointStatisticsInSquare()
        ' Points on cells 8 (column 2, row 1) and 27 (column 3, row 4).
        Dim pPts As IFeatureClass = CellPoints("pts", {{2, 1}, {3, 4}}, {1, 2})
        Dim sMsg As String = String.Empty
        Dim pOut As IFeatureClass = ModuleFlags.ETG_PointStat(pPts, Dem("in.tif", Function(c, r) c + N * r), Out("stats.shp"), "SQUARE", 3, "P", sMsg)
        Dim rows As List(Of Double()) = ReadFields(FileOf(pOut, sMsg), "P_VALUE", "P_COUNT", "P_SUM")
        Assert.AreEqual(New Double() {8, 9, 72}, rows(0))
        Assert.AreEqual(New Double() {27, 9, 243}, rows(1))
    End Sub

    <Test>
    Public Sub ZonalStatisticsOfSquare()
        ' A square over columns 1-2, rows 1-2: 7, 8, 13 and 14.
        Dim pZones As IFeatureClass = Features("zones", wkbGeometryType.wkbPolygon, {MakePolygon(1008, 1968, 1032, 1968, 1032, 1992, 1008, 1992)}, "ID", {1})
        Dim sMsg As String = String.Empty
        Dim pOut As IFeatureClass = ModuleFlags.RunMyZoneStatistics(pZones, Dem("in.tif", Function(c, r) c + N * r), Out("zonal.shp"), "Z", sMsg)
        Assert.AreEqual(New Double() {4, 42, 7, 14}, ReadFields(FileOf(pOut, sMsg), "Z_COUNT", "Z_SUM", "Z_MIN", "Z_MAX")(0))
    End Sub

    <Test>
    Public Sub FeaturesTakeHeightsFromTheDem()
        ' A point on cell (3, 2) of z = 2 * column + 100 * row gets 206.
        Dim pPts As IFeatureClass = CellPoints("pt", {{3, 2}}, {1})
        Dim sMsg As String = String.Empty
        Dim pOut As IFeatureClass = ModuleFlags.ETG_FeaturesTo3DRaster(pPts, Dem("dem.tif", Function(c, r) 2 * c + 100 * r), Out("pt3d.shp"), 5, sMsg)
        Assert.AreEqual(206, ReadFeatures(FileOf(pOut, sMsg), "V")(0).Item1.GetZ(0))
    End Sub
End Class
End Namespace
