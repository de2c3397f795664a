Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports FieldType = OSGeo.OGR.FieldType
Imports WorkerAliases = RasterTools.WorkerAliases

Namespace FenlaNiaTests
''' <summary>The WorkerAliases forwarders that add a rule of their own, on the 6 by 6 grid of 10 m cells (top left 1000, 2000).</summary>
<TestFixture>
Public Class WorkerAliasTests : Inherits WorkerFixture

    <Test>
    Public Sub PointStatisticsToolUsesSquareWindowAndAnnouncedFields()
        ' A point on cell 8 (column 2, row 1) of z = column^2 + 6 * row: the 3 by 3 square around it holds 1, 4, 9, 7, 10,
        ' 15, 13, 16, 21 (sum 96, median 10); the chosen statistic, the mean 96 / 9, is the surface's height SURF_Z.
        Dim pPts As IFeatureClass = CellPoints("pts", {{2, 1}}, {1})
        Dim sMsg As String = String.Empty
        Dim pOut As IFeatureClass = WorkerAliases.ETX_CreatePointStatistics(pPts, Dem("in.tif", Function(c, r) c * c + N * r), Out("stats.shp"), "Mean", 3, "", sMsg)
        Dim sFile As String = FileOf(pOut, sMsg)
        Dim v() As Double = ReadFields(sFile, "_VALUE", "_COUNT", "_SUM", "_MEDIAN", "_MEAN", "SURF_Z")(0)
        Assert.AreEqual(New Double() {10, 9, 96, 10}, v.Take(4).ToArray())
        Assert.AreEqual(96 / 9, v(4), 0.0001)
        Assert.AreEqual(96 / 9, v(5), 0.0001, "the chosen statistic")
        ' The schema the tool shows before the run names fields the worker writes.
        Dim pFields As IFields = WorkerAliases.ETG_SetFieldsStats(New FieldsClass)
        Using ds As DataSource = Ogr.Open(sFile, 0)
            Dim defn As FeatureDefn = ds.GetLayerByIndex(0).GetLayerDefn()
            For i As Integer = 0 To pFields.FieldCount - 1
                Assert.GreaterOrEqual(defn.GetFieldIndex(pFields.Field(i).Name), 0, pFields.Field(i).Name)
            Next
        End Using
    End Sub

    <Test>
    Public Sub GridAllocationTakesFirstNumericField()
        ' Sources at cells (0, 0) and (4, 4) with a text field first and the ids 7 and 9 after it.
        WriteShape(Out("src.shp"), wkbGeometryType.wkbPoint, {MakePoint(1005, 1995), MakePoint(1045, 1955)}, "NAME", FieldType.OFTString, {1, 2})
        AddField(Out("src.shp"), "Id", FieldType.OFTInteger, {7, 9})
        Dim pSrc As IFeatureClass = CType(New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory().OpenFromFile(sDir, 0), IFeatureWorkspace).OpenFeatureClass("src")
        Dim sMsg As String = String.Empty
        Dim alloc() As Single = Cells(WorkerAliases.ETGet_GridAllocation(pSrc, Out("alloc.tif"), 10, sMsg), sMsg)
        Assert.AreEqual(7, alloc(1)) : Assert.AreEqual(9, alloc(23))
    End Sub
End Class
End Namespace
