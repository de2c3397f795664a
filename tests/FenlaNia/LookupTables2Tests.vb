Imports System.IO
Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR
Imports RasterTools

Namespace FenlaNiaTests
' The data checks of the wizards (LookupTables2): input checks and the size limits of the unregistered product.
<TestFixture>
Public Class LookupTables2Tests
    Inherits WorkerFixture

    Private Const Geographic As String = "GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]]"
    Private Const Projected As String = "PROJCS[""UTM 33N""," & Geographic & ",PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0]," & _
        "PARAMETER[""central_meridian"",15],PARAMETER[""scale_factor"",0.9996],PARAMETER[""false_easting"",500000],PARAMETER[""false_northing"",0],UNIT[""metre"",1]]"

    ' A point shapefile whose .prj holds sWkt; with no points when nPoints is 0.
    Private Function PointsIn(ByVal sName As String, ByVal sWkt As String, Optional ByVal nPoints As Integer = 1) As IFeatureClass
        Dim pts As Geometry() = Enumerable.Range(0, nPoints).Select(Function(i) MakePoint(i, i)).ToArray()
        WriteShape(Out(sName & ".shp"), wkbGeometryType.wkbPoint, pts, "V", OSGeo.OGR.FieldType.OFTReal, New Double(nPoints - 1) {})
        If sWkt <> "" Then File.WriteAllText(Out(sName & ".prj"), sWkt)
        Return ModuleFlags.OpenShapeFile(Out(sName & ".shp"))
    End Function

    <Test>
    Public Sub OnlyProjectedInputIsAccepted()
        Dim sMsg As String = ""
        Assert.IsTrue(LookupTables2.ET_TestProjectedFL(PointsIn("utm", Projected), sMsg))
        Assert.AreEqual("", sMsg)
        Assert.IsFalse(LookupTables2.ET_TestProjectedFL(PointsIn("geo", Geographic), sMsg))
        StringAssert.Contains("projected", sMsg)
    End Sub

    <Test>
    Public Sub EmptyFeatureClassIsRefused()
        Dim sMsg As String = ""
        Assert.IsTrue(LookupTables2.ET_ValidateFeatureClass(PointsIn("one", ""), sMsg))
        Assert.IsFalse(LookupTables2.ET_ValidateFeatureClass(PointsIn("none", "", 0), sMsg))
        StringAssert.Contains("no features", sMsg)
    End Sub

    <Test>
    Public Sub InputLargerThanTheSizeLimitIsRefused()
        Dim sMsg As String = ""
        Assert.IsTrue(LookupTables2.ET_CalculateProgrBarMultiParts(1000, 1000, sMsg), "at the limit")
        Assert.AreEqual("", sMsg)
        Assert.IsFalse(LookupTables2.ET_CalculateProgrBarMultiParts(1000, 1001, sMsg), "above the limit")
        Assert.AreEqual(ProductConstants.InputDataSizeLimitMessage, sMsg)
    End Sub

    <Test>
    Public Sub FeatureCountWarningNamesTheLimitExceeded()
        Assert.AreEqual("", LookupTables2.ET_FeatureCountWarning(100, 100), "within the limit")
        Assert.AreEqual(ProductConstants.Layer1000FeatureLimitMessage, LookupTables2.ET_FeatureCountWarning(1000, 1001))
        Assert.AreEqual(ProductConstants.Layer300FeatureLimitMessage, LookupTables2.ET_FeatureCountWarning(300, 301))
        Assert.AreEqual(ProductConstants.Layer100FeatureLimitMessage, LookupTables2.ET_FeatureCountWarning(100, 101))
    End Sub

    <Test>
    Public Sub NothingToProcessWithoutFeatures()
        Assert.IsFalse(LookupTables2.ET_CheckNumofFeature(0))
        Assert.IsTrue(LookupTables2.ET_CheckNumofFeature(1))
    End Sub
End Class
End Namespace
