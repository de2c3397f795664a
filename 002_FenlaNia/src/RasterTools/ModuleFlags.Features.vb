' ModuleFlags: feature classes that take values from a raster (point and zonal statistics, features draped on a DEM)
' by the Hydrology engine.
Imports DormeRia
Imports ESRI.ArcGIS.Geodatabase
Imports Hydro = Hydrology

Namespace RasterTools
Partial Friend Module ModuleFlags

    ' Copies the features (bCopy) or only the fields of pFC into the shapefile sOut as gi* does, runs the engine
    ' step from the raster into it and opens the result; Nothing with the reason in sMsg.
    Private Function FeatureStep(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal bCopy As Boolean, _
                                 ByVal work As Func(Of clsLayer, clsRaster, clsLayer, Boolean), ByRef sMsg As String) As IFeatureClass
        Dim oLayerA As clsLayer = Nothing, oIn As clsRaster = Nothing, oLayerB As clsLayer = Nothing
        Dim sFile As String = ShapeFile(sOut)
        Try
            oLayerA = New clsLayer(DatasetFile(pFC), String.Empty, String.Empty)
            oIn = New clsRaster(DatasetFile(pIn))
            Dim oNew As New clsLayer
            If Not If(bCopy, oNew.createFromLayerCopy(sFile, oLayerA), oNew.createFromLayer(sFile, oLayerA)) Then Throw New InvalidOperationException("Cannot create " & sFile)
            oLayerB = oNew
            Dim bOK As Boolean = work(oLayerA, oIn, oLayerB)
            Release({oLayerB, oLayerA, oIn})
            oLayerA = Nothing : oIn = Nothing : oLayerB = Nothing
            If bOK Then Return OpenShapeFile(sFile)
            sMsg = "The computation of " & IO.Path.GetFileName(sFile) & " did not complete."
        Catch ex As Exception
            sMsg = ex.Message
            Release({oLayerB, oLayerA, oIn})
        End Try
        Return Nothing
    End Function

    ' The points with statistics of the cells in a sKernel ("square", "circle") window of iSize around each, in
    ' fields named after sPrefix (giPointStatistics).
    Friend Function FM_PointStatistics(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sKernel As String, _
                                       ByVal iSize As Integer, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FeatureStep(pFC, pIn, sOut, True, Function(a, r, b) Hydro.RasterOperations.ETR_PointStatistics(r, b, sKernel, iSize, sPrefix, Nothing), sMsg)
    End Function

    Friend Function ETG_PointStat(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sKernel As String, _
                                  ByVal iSize As Integer, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FM_PointStatistics(pFC, pIn, sOut, sKernel, iSize, sPrefix, sMsg)
    End Function

    ' The polygons with statistics of the cells inside each, in fields named after sPrefix (giZonalStatistics).
    Friend Function FM_ZonalStatistics(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FeatureStep(pFC, pIn, sOut, True, Function(a, r, b) Hydro.RasterOperations.ETR_ZonalStatistics(r, b, sPrefix, Nothing), sMsg)
    End Function

    Friend Function ETG_Calculate(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FM_ZonalStatistics(pFC, pIn, sOut, sPrefix, sMsg)
    End Function

    Friend Function RunMyZoneStatistics(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FM_ZonalStatistics(pFC, pIn, sOut, sPrefix, sMsg)
    End Function

    ' The features as 3D features taking z from the DEM, lines sampled every dSample (giFeaturesTo3DRaster).
    Friend Function ETG_AddFeaturesToRaster(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dSample As Double, ByRef sMsg As String) As IFeatureClass
        Return FeatureStep(pFC, pIn, sOut, False, Function(a, r, b) Hydro.RasterConversions.ETR_FeaturesTo3DRaster(a, r, b, dSample, Nothing), sMsg)
    End Function

    Friend Function ETG_FeaturesTo3DRaster(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dSample As Double, ByRef sMsg As String) As IFeatureClass
        Return ETG_AddFeaturesToRaster(pFC, pIn, sOut, dSample, sMsg)
    End Function

End Module
End Namespace
