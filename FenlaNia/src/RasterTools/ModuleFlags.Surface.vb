' ModuleFlags: surface work on a DEM (slope, aspect, hillshade, curvature, contours, viewshed, cut/fill volumes) by the Hydrology engine.
Imports System.IO
Imports DormeRia
Imports ESRI.ArcGIS.Geodatabase
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports Hydro = Hydrology

Namespace RasterTools
Partial Friend Module ModuleFlags

    ' Slope of the DEM in degrees or percent rise, as giSlopeRaster computes it.
    Friend Function RasterSlopeFromRasterDataset(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal bDegrees As Boolean, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, "slope", 0, 0, 0, bDegrees, String.Empty, sMsg)
    End Function

    Friend Function ETG_Slopes(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal bPercentRise As Boolean, ByRef sMsg As String) As IRasterDataset2
        Return RasterSlopeFromRasterDataset(pIn, sOut, Not bPercentRise, sMsg)
    End Function

    ' Aspect of the DEM in degrees (giAspectRaster).
    Friend Function RasterAspectFromRasterDataset(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, "aspect", 0, 0, 0, False, String.Empty, sMsg)
    End Function

    Friend Function ETG_Raster_Aspect(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return RasterAspectFromRasterDataset(pIn, sOut, sMsg)
    End Function

    ' Hillshade for a sun at azimuth dAz and altitude dAlt (giHillshadeRaster).
    Friend Function RasterHillshadeFromRasterDataset(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, "hillshade", 0, dAz, dAlt, False, String.Empty, sMsg)
    End Function

    Friend Function ETG_CreateHillshade(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dAz As Double, ByVal dAlt As Double, ByRef sMsg As String) As IRasterDataset2
        Return RasterHillshadeFromRasterDataset(pIn, sOut, dAz, dAlt, sMsg)
    End Function

    ' Curvature of the kind sOption names, as giRasterCurvature passes it to the engine ("plan", "profile", "tangential").
    Friend Function ET_GeoSurface_FirstOrder(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sOption As String, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, "curvature", 0, 0, 0, False, sOption, sMsg)
    End Function

    Friend Function ETG_CreateDataset(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sOption As String, ByRef sMsg As String) As IRasterDataset2
        Return ET_GeoSurface_FirstOrder(pIn, sOut, sOption, sMsg)
    End Function

    Friend Function CreateFloatRasterDataset(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sOption As String, ByRef sMsg As String) As IRasterDataset2
        Return ET_GeoSurface_FirstOrder(pIn, sOut, sOption, sMsg)
    End Function

    ' General curvature, the tool's only kind: the engine's "plan" formula, -100 (d2z/dx2 + d2z/dy2). The output is
    ' always 32 bit float.
    Friend Function ET_CreateOutputRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sPixelType As String, ByRef sMsg As String) As IRasterDataset2
        Return ET_GeoSurface_FirstOrder(pIn, sOut, "plan", sMsg)
    End Function

    ' Contour lines from base level dBase every dInterval into a new line shapefile with the ELEVATION field the
    ' engine fills (giRasterToContours); 3D lines when bZ.
    Friend Function InterpolateContoursRasterDataset(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dBase As Double, ByVal dInterval As Double, _
                                                     ByVal iSmooth As Integer, ByVal bZ As Boolean) As IFeatureClass
        Dim oIn As clsRaster = Nothing, oLayer As clsLayer = Nothing, sFile As String = ShapeFile(sOut)
        Try
            oIn = New clsRaster(DatasetFile(pIn))
            Dim eGeom As wkbGeometryType = wkbGeometryType.wkbLineString
            If bZ Then eGeom = wkbGeometryType.wkbLineString25D
            oLayer = NewShapeLayer(sFile, eGeom, oIn.dataProj, "ELEVATION", OSGeo.OGR.FieldType.OFTReal)
            Dim bOK As Boolean = Hydro.ContourGenerator.ETR_RasterToContours(oIn, oLayer, dBase, dInterval, iSmooth, bZ, Nothing)
            Release({oLayer, oIn})
            oLayer = Nothing
            oIn = Nothing
            If bOK Then Return OpenShapeFile(sFile)
            Return Nothing
        Catch ex As Exception
            Release({oLayer, oIn})
            Return Nothing
        End Try
    End Function

    Friend Function ETR_Contour(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dBase As Double, ByVal dInterval As Double, ByVal iSmooth As Integer, ByVal bZ As Boolean) As IFeatureClass
        Return InterpolateContoursRasterDataset(pIn, sOut, dBase, dInterval, iSmooth, bZ)
    End Function

    Friend Function ETG_CreateContoursFromRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dInterval As Double, ByVal dBase As Double, ByVal iSmooth As Integer, ByVal bZ As Boolean) As IFeatureClass
        Return InterpolateContoursRasterDataset(pIn, sOut, dBase, dInterval, iSmooth, bZ)
    End Function

    ' Cells seen from the observers of pObservers (offset field sOffsetField) on the DEM (giViewshedRaster).
    Friend Function ViewAnalysisRaster(ByVal pObservers As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sOffsetField As String, _
                                       ByVal dTargetOffset As Double, ByVal bCurv As Boolean, ByVal dRetraction As Double, ByVal dRadio As Double, _
                                       ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, oIn As clsRaster
        Try
            oLayer = New clsLayer(DatasetFile(pObservers), sOffsetField, String.Empty)
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oOut As clsRaster = Nothing
        Try
            oOut = NewRasterLike(sOut, oIn, DataType.GDT_Int16, Int16.MinValue)
            If Hydro.ViewshedAnalysis.ETR_ViewshedRaster(oLayer, oIn, oOut, dTargetOffset, bCurv, dRetraction, dRadio, dCutOff, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oLayer, oIn)
        End Try
        Return Nothing
    End Function

    Friend Function ETS_ViewshedMaker(ByVal pObservers As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sOffsetField As String, _
                                      ByVal dTargetOffset As Double, ByVal bCurv As Boolean, ByVal dRetraction As Double, ByVal dRadio As Double, _
                                      ByVal dCutOff As Double, ByRef sMsg As String) As IRasterDataset2
        Return ViewAnalysisRaster(pObservers, pIn, sOut, sOffsetField, dTargetOffset, bCurv, dRetraction, dRadio, dCutOff, sMsg)
    End Function

    ' Cut and fill zones of a DEM against the level dLevel, or against pAfter when given (giRasterVolume); sOption is
    ' the engine's "CUTFILL", "FILLCUT" or "BOTH". The engine makes the output itself.
    Friend Function ETGeoWallStats_ET_Spatial_CutFill(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pAfter As IRasterDataset2, _
                                                      ByVal sOption As String, ByVal dLevel As Double, ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster = Nothing, oAfter As clsRaster = Nothing, oVolume As clsRaster = Nothing
        Try
            oIn = New clsRaster(DatasetFile(pIn))
            If pAfter IsNot Nothing Then oAfter = New clsRaster(DatasetFile(pAfter))
            Return EngineOutput(Hydro.RasterOperations.ETR_RasterVolume(oIn, oVolume, sOut, oAfter, sOption, dLevel, Nothing), oVolume, sOut, sMsg)
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        Finally
            Release({oIn, oAfter})
        End Try
    End Function

    ' Cut and fill between two DEMs, both kinds of zone.
    Friend Function FenlaNiaVolumeBetweenRasters(ByVal pBase As IRasterDataset2, ByVal sOut As String, ByVal pSecond As IRasterDataset2, _
                                                 ByVal sVerticalUnits As String, ByVal dLevel As Double, ByRef sMsg As String) As IRasterDataset2
        Return ETGeoWallStats_ET_Spatial_CutFill(pBase, sOut, pSecond, "BOTH", dLevel, sMsg)
    End Function

    ' Cut and fill of a DEM against the surface the polygons' field sElField gives (giRasterCutFillPg).
    Friend Function CutFillRaster(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sElField As String, ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, oIn As clsRaster = Nothing, oOut As clsRaster = Nothing
        Try
            oLayer = New clsLayer(DatasetFile(pPolygons), sElField, String.Empty)
            oIn = New clsRaster(DatasetFile(pIn))
            Return EngineOutput(Hydro.RasterOperations.ETR_CutFillRasterPg(oLayer, oIn, oOut, sOut, sElField, Nothing), oOut, sOut, sMsg)
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        Finally
            Release({oLayer, oIn})
        End Try
    End Function

    Friend Function RasterCutFill(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sElField As String, ByRef sMsg As String) As IRasterDataset2
        Return CutFillRaster(pPolygons, pIn, sOut, sElField, sMsg)
    End Function

    Friend Function Sample2Raster(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sElField As String, ByRef sMsg As String) As IRasterDataset2
        Return CutFillRaster(pPolygons, pIn, sOut, sElField, sMsg)
    End Function

    ' An output the engine created itself: closed with its statistics and opened, or Nothing.
    Private Function EngineOutput(ByVal bOK As Boolean, ByVal oOut As clsRaster, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        If bOK AndAlso oOut IsNot Nothing AndAlso oOut.dataset IsNot Nothing Then
            oOut.ComputeStatsAndClose()
            Return OpenRasterFile(sOut)
        End If
        sMsg = "The computation of " & Path.GetFileName(sOut) & " did not complete."
        Return Nothing
    End Function

End Module
End Namespace
