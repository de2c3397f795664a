Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports FieldType = OSGeo.OGR.FieldType
Imports ModuleFlags = RasterTools.ModuleFlags

Namespace FenlaNiaTests
''' <summary>The ModuleFlags workers that make rasters from features and TINs. Points at the centres of cells (0, 0) and
''' (5, 5) of 10 m cells give a 6 by 6 grid with top left (1000, 2000).</summary>
<TestFixture>
Public Class ConversionWorkerTests : Inherits WorkerFixture

    <Test>
    Public Sub FeaturesToRasterBurnsValues()
        ' Integer values 5 and 7 burnt into their cells; the extent raster is optional.
        Dim sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.FeaturesToRaster(CellPoints("pts", {{0, 0}, {5, 5}}, {5, 7}), Out("burn.tif"), "V", 10, "", Nothing, False, sMsg), sMsg)
        Assert.AreEqual(36, r.Length)
        Assert.AreEqual(5, r(0)) : Assert.AreEqual(7, r(35))
        Assert.AreEqual(2, r.Count(Function(v) v = 5 Or v = 7))
    End Sub

    <Test>
    Public Sub DensityOfPoints()
        Dim sMsg As String = String.Empty, pPts As IFeatureClass = CellPoints("pts", {{0, 0}, {5, 5}}, {10, 20}, FieldType.OFTReal)
        ' Radius one cell, coefficient 2: the point's cell gets 2 * 10 / (pi * 10^2). The tool's area units (1) are no cell
        ' size: the cells take the default size for the points' 50 by 50 m extent, 10 m.
        Dim d() As Single = Cells(ModuleFlags.Density(pPts, Out("dens.tif"), "V", 10, 1, 2, sMsg), sMsg)
        Assert.AreEqual(36, d.Length)
        Assert.AreEqual(20 / (Math.PI * 100), d(0), 0.00001)
        Assert.AreEqual(40 / (Math.PI * 100), d(35), 0.00001)
    End Sub

    <Test>
    Public Sub TinToRasterInterpolatesTheSurface()
        ' A TIN folder of two triangles over 0..60 by 0..60 on the plane z = x + 2 y: each cell centre gets x + 2 y.
        Dim z = Function(x As Double, y As Double) x + 2 * y
        Dim sTin As String = Out("tin")
        Directory.CreateDirectory(sTin)
        WriteShape(Path.Combine(sTin, "tin.shp"), wkbGeometryType.wkbPolygon25D, _
            {MakePolygonZ(0, 0, z(0, 0), 60, 0, z(60, 0), 60, 60, z(60, 60)), MakePolygonZ(0, 0, z(0, 0), 60, 60, z(60, 60), 0, 60, z(0, 60))}, _
            "ID", FieldType.OFTInteger, {1, 2})
        Dim sMsg As String = String.Empty
        Dim r() As Single = Cells(ModuleFlags.ET_TINToRaster(New TinClass(sTin), Out("tin.tif"), 10, sMsg), sMsg)
        Assert.AreEqual(36, r.Length)
        For k As Integer = 0 To r.Length - 1
            Assert.AreEqual(z(5 + 10 * (k Mod N), 55 - 10 * (k \ N)), r(k), 0.001, "cell " & k)
        Next
    End Sub
End Class
End Namespace
