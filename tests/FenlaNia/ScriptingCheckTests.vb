Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports HydrologyTests
Imports OSGeo.OGR

Namespace FenlaNiaTests
''' <summary>
''' The input checks of the scripting class (FenlaNia.ETSCore) that run before its licence gate: an input of the shape
''' the engine takes must pass them. What a check refuses, it writes to the product's log (ETLog.txt); the licence gate
''' that follows refuses and shows its message, which a timer closes as a user would.
''' </summary>
<TestFixture>
Public Class ScriptingCheckTests : Inherits WorkerFixture

    Private WithEvents watch As New Timer With {.Interval = 200}

    Private Sub watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If f.GetType().Name = "MessageBoxForm" Then f.Close()
        Next
    End Sub

    Private Shared ReadOnly Property LogText As String
        Get
            Dim sFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "FenlaNia", "ETLog.txt")
            If File.Exists(sFile) Then Return File.ReadAllText(sFile)
            Return String.Empty
        End Get
    End Property

    ' Runs the call and gives what it added to the log.
    Private Shared Function Logged(ByVal pCall As Action) As String
        Dim iStart As Integer = LogText.Length
        pCall()
        Return LogText.Substring(iStart)
    End Function

    <Test>
    Public Sub SourcePointsAndZonePolygonsPassTheShapeChecks()
        ' Cost sources and statistics points are points, zones and 3D outlines polygons, as the engine and the workers
        ' behind the checks take them. None of them may be refused as of the wrong shape.
        watch.Start()
        Try
            Dim pCore As New FenlaNia.ETSCore
            Dim pDem As IRasterDataset2 = Dem("dem.tif", Function(c, r) CSng(c + r))
            Dim pPoints As IFeatureClass = Features("pts", wkbGeometryType.wkbPoint, {MakePoint(1015, 1985)}, "W", {1.0})
            Dim pZones As IFeatureClass = Features("zones", wkbGeometryType.wkbPolygon, {MakePolygon(1000, 2000, 1030, 2000, 1030, 1970)}, "Z", {1.0})
            Dim sLog As String = Logged(Sub() pCore.CostDistanceSource(pPoints, Out("cd.tif"), "W", 10))
            Assert.IsFalse(sLog.Contains("CostDistanceAnalyst_InputClass_IsNotPolyLine"), "cost distance: " & sLog)
            sLog = Logged(Sub() pCore.CostAllocationSource(pPoints, Out("ca.tif"), "W", "W", 10))
            Assert.IsFalse(sLog.Contains("CostDistanceAnalyst_InputClass_IsNotPolyLine"), "cost allocation: " & sLog)
            sLog = Logged(Sub() pCore.PointStatistics(pPoints, pDem, Out("ps.shp"), "MEAN", 3, "P"))
            Assert.IsFalse(sLog.Contains("RASTER_NOT_DEM"), "point statistics: " & sLog)
            sLog = Logged(Sub() pCore.SnapPourPoints(pPoints, pDem, Out("sp.shp"), "", 10))
            Assert.IsFalse(sLog.Contains("not a point feature class"), "snap pour points: " & sLog)
            sLog = Logged(Sub() pCore.ZonalStatistics(pZones, pDem, Out("zs.shp"), "Z"))
            Assert.IsFalse(sLog.Contains("FEATURE_NOT_POLYGON"), "zonal statistics: " & sLog)
            sLog = Logged(Sub() pCore.Polygon3DCharsEsriTIN(pZones, Nothing, Out("c1.shp")))
            sLog &= Logged(Sub() pCore.Polygon3DCharsPolygonZTIN(pZones, Nothing, Out("c2.shp")))
            Assert.IsFalse(sLog.Contains("INVALID_SHAPE_TYPE"), "3D characteristics: " & sLog)
        Finally
            watch.Stop()
        End Try
    End Sub
End Class
End Namespace
