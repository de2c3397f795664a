Imports System.IO
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports FieldType = OSGeo.OGR.FieldType

Namespace FenlaNiaTests
''' <summary>Inputs of the ModuleFlags workers as the ArcObjects stand-in hands them out: files opened through its workspaces.</summary>
Public MustInherit Class WorkerFixture
    Protected sDir As String
    Protected Const N As Integer = 6

    <SetUp>
    Public Sub MakeFolder()
        sDir = NewFolder("worker")
    End Sub

    <TearDown>
    Public Sub DropFolder()
        TestData.RemoveFolder(sDir)
    End Sub

    Protected Function Out(ByVal sName As String) As String
        Return Path.Combine(sDir, sName)
    End Function

    ' A 6 by 6 Float32 GeoTIFF of 10 m cells (top left 1000, 2000) with z = f(column, row), nodata -9999.
    Protected Function Dem(ByVal sName As String, ByVal f As Func(Of Integer, Integer, Single)) As IRasterDataset2
        Dim z(N * N - 1) As Single
        For i As Integer = 0 To z.Length - 1
            z(i) = f(i Mod N, i \ N)
        Next
        WriteTif(Out(sName), N, N, z, DataType.GDT_Float32, Grid(1000, 2000, 10), -9999)
        Return RasterOf(sName)
    End Function

    ' A raster file of the test folder as the stand-in's raster dataset.
    Protected Function RasterOf(ByVal sName As String) As IRasterDataset2
        Dim pWorkspace As IRasterWorkspace = CType(New RasterWorkspaceFactory().OpenFromFile(sDir, 0), IRasterWorkspace)
        Return CType(pWorkspace.OpenRasterDataset(sName), IRasterDataset2)
    End Function

    ' A shapefile with one field holding values, opened as the stand-in's feature class.
    Protected Function Features(ByVal sName As String, ByVal eGeom As wkbGeometryType, ByVal geoms() As Geometry, ByVal sField As String, _
                                ByVal values() As Double, Optional ByVal eField As FieldType = FieldType.OFTReal) As IFeatureClass
        WriteShape(Out(sName & ".shp"), eGeom, geoms, sField, eField, values)
        Return CType(New ShapefileWorkspaceFactory().OpenFromFile(sDir, 0), IFeatureWorkspace).OpenFeatureClass(sName)
    End Function

    ' Points on the centres of the cells (column, row) of the 6 by 6 grid.
    Protected Function CellPoints(ByVal sName As String, ByVal cells(,) As Integer, ByVal values() As Double, _
                                  Optional ByVal eField As FieldType = FieldType.OFTInteger) As IFeatureClass
        Dim pts(cells.GetLength(0) - 1) As Geometry
        For k As Integer = 0 To pts.Length - 1
            pts(k) = MakePoint(1005 + 10 * cells(k, 0), 1995 - 10 * cells(k, 1))
        Next
        Return Features(sName, wkbGeometryType.wkbPoint, pts, "V", values, eField)
    End Function

    ' The cells of a worker's output raster, checking that one came back.
    Protected Shared Function Cells(ByVal pOut As IRasterDataset, ByVal sMsg As String) As Single()
        Assert.IsNotNull(pOut, sMsg)
        Return ReadSingles(pOut.CompleteName)
    End Function

    ' The file of a worker's output feature class, checking that one came back.
    Protected Shared Function FileOf(ByVal pOut As IFeatureClass, ByVal sMsg As String) As String
        Assert.IsNotNull(pOut, sMsg)
        Dim pDS As IDataset = CType(pOut, IDataset)
        Return Path.Combine(pDS.Workspace.PathName, pDS.Name & ".shp")
    End Function

    Protected Shared Sub AssertInner(ByVal expected As Double, ByVal result() As Single, ByVal sWhat As String)
        For y As Integer = 1 To N - 2
            For x As Integer = 1 To N - 2
                Assert.AreEqual(expected, result(x + N * y), 0.001, sWhat & " at cell " & x & "," & y)
            Next
        Next
    End Sub
End Class
End Namespace
