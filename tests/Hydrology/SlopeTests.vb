Imports System.IO
Imports DormeRia
Imports Hydrology
Imports OSGeo.GDAL

Namespace HydrologyTests
''' <summary>
''' Slope of a tilted plane: a 6 by 6 DEM with 10 m cells and z = 2 * column rises 2 m per 10 m
''' eastwards, a gradient of 0.2: 20 percent, or Atan(0.2) = 11.31 degrees, on every inner cell.
''' </summary>
<TestFixture>
Public Class SlopeTests
    Private sDir As String

    <SetUp>
    Public Sub MakeFolder()
        sDir = Path.Combine(Path.GetTempPath(), "slope_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Gdal.AllRegister()
    End Sub

    <TearDown>
    Public Sub RemoveFolder()
        Directory.Delete(sDir, True)
    End Sub

    ' A one-band Float32 GeoTIFF on the test grid, holding values when given.
    Private Function WriteTif(ByVal sName As String, ByVal values() As Single, ByVal dNoData As Double) As String
        Dim sPath As String = Path.Combine(sDir, sName)
        Using ds As Dataset = Gdal.GetDriverByName("GTiff").Create(sPath, 6, 6, 1, DataType.GDT_Float32, Nothing)
            ds.SetGeoTransform(New Double() {1000, 10, 0, 2000, 0, -10})
            ds.GetRasterBand(1).SetNoDataValue(dNoData)
            If values IsNot Nothing Then ds.GetRasterBand(1).WriteRaster(0, 0, 6, 6, values, 6, 6, 0, 0)
        End Using
        Return sPath
    End Function

    Private Function Slope(ByVal bDegrees As Boolean) As Single()
        Dim dem(35) As Single
        For i As Integer = 0 To 35
            dem(i) = 2 * (i Mod 6)
        Next
        Dim oRasterA As New clsRaster(WriteTif("dem.tif", dem, -9999))
        ' giSlopeRaster makes its output with createFromRaster, which finds the GDAL driver by a
        ' hidden name and so fails here; the same Float32 output is made through GDAL instead.
        Dim sOut As String = WriteTif("slope.tif", Nothing, Single.MinValue)
        Dim oRasterB As New clsRaster(sOut)
        oRasterB.CloseDataset()
        oRasterB.dataset = Gdal.Open(sOut, Access.GA_Update)
        oRasterB.bandList = New List(Of clsBand) From {New clsBand(oRasterB.dataset.GetRasterBand(1))}

        Assert.IsTrue(RasterOperations.ETR_Slope(oRasterA, oRasterB, bDegrees, Nothing))
        oRasterB.CloseDataset()
        oRasterA.CloseDataset()

        Dim result(35) As Single
        Using ds As Dataset = Gdal.Open(sOut, Access.GA_ReadOnly)
            ds.GetRasterBand(1).ReadRaster(0, 0, 6, 6, result, 6, 6, 0, 0)
        End Using
        Return result
    End Function

    <Test>
    Public Sub SlopeInDegreesOfPlane()
        Dim result() As Single = Slope(True)
        For y As Integer = 1 To 4
            For x As Integer = 1 To 4
                Assert.AreEqual(Math.Atan(0.2) * 180 / Math.PI, result(x + 6 * y), 0.001, "cell " & x & "," & y)
            Next
        Next
    End Sub

    <Test>
    Public Sub SlopeInPercentOfPlane()
        Dim result() As Single = Slope(False)
        For y As Integer = 1 To 4
            For x As Integer = 1 To 4
                Assert.AreEqual(20.0, result(x + 6 * y), 0.001, "cell " & x & "," & y)
            Next
        Next
    End Sub
End Class
End Namespace
