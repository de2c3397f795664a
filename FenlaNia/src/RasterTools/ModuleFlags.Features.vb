' ModuleFlags: feature classes that take values from a raster (point and zonal statistics, features draped on a DEM)
' by the Hydrology engine.
Imports DormeRia
Imports ESRI.ArcGIS.Geodatabase
Imports Hydro = Hydrology

Namespace RasterTools
Partial Friend Module ModuleFlags

    ' Copies the features (bCopy) or only the fields of pFC into the shapefile sOut as gi* does, runs the engine
    ' step sStep from the raster into it and opens the result; Nothing with the reason in sMsg. sStep "point" gives
    ' point statistics (sKernel, iSize, sPrefix), "zonal" zonal statistics (sPrefix), any other the features in 3D
    ' (dSample).
    Private Function FeatureStep(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal bCopy As Boolean, _
                                 ByVal sStep As String, ByVal sKernel As String, ByVal iSize As Integer, ByVal sPrefix As String, _
                                 ByVal dSample As Double, ByRef sMsg As String) As IFeatureClass
        Dim oLayerA As clsLayer = Nothing, oIn As clsRaster = Nothing, oLayerB As clsLayer = Nothing
        Dim sFile As String = ShapeFile(sOut)
        Try
            oLayerA = New clsLayer(DatasetFile(pFC), String.Empty, String.Empty)
            oIn = New clsRaster(DatasetFile(pIn))
            Dim oNew As New clsLayer
            Dim bMade As Boolean
            If bCopy Then
                bMade = oNew.createFromLayerCopy(sFile, oLayerA)
            Else
                bMade = oNew.createFromLayer(sFile, oLayerA)
            End If
            If Not bMade Then Throw New InvalidOperationException("Cannot create " & sFile)
            oLayerB = oNew
            Dim bOK As Boolean
            Select Case sStep
                Case "point"
                    bOK = Hydro.RasterOperations.ETR_PointStatistics(oIn, oLayerB, sKernel, iSize, sPrefix, Nothing)
                Case "zonal"
                    bOK = Hydro.RasterOperations.ETR_ZonalStatistics(oIn, oLayerB, sPrefix, Nothing)
                Case Else
                    bOK = Hydro.RasterConversions.ETR_FeaturesTo3DRaster(oLayerA, oIn, oLayerB, dSample, Nothing)
            End Select
            Release({oLayerB, oLayerA, oIn})
            oLayerA = Nothing
            oIn = Nothing
            oLayerB = Nothing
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
        Return FeatureStep(pFC, pIn, sOut, True, "point", sKernel, iSize, sPrefix, 0, sMsg)
    End Function

    Friend Function ETG_PointStat(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sKernel As String, _
                                  ByVal iSize As Integer, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FM_PointStatistics(pFC, pIn, sOut, sKernel, iSize, sPrefix, sMsg)
    End Function

    ' The polygons with statistics of the cells inside each, in fields named after sPrefix (giZonalStatistics).
    Friend Function FM_ZonalStatistics(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FeatureStep(pFC, pIn, sOut, True, "zonal", String.Empty, 0, sPrefix, 0, sMsg)
    End Function

    Friend Function ETG_Calculate(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FM_ZonalStatistics(pFC, pIn, sOut, sPrefix, sMsg)
    End Function

    Friend Function RunMyZoneStatistics(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sPrefix As String, ByRef sMsg As String) As IFeatureClass
        Return FM_ZonalStatistics(pFC, pIn, sOut, sPrefix, sMsg)
    End Function

    ' The features as 3D features taking z from the DEM, lines sampled every dSample (giFeaturesTo3DRaster).
    Friend Function ETG_AddFeaturesToRaster(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dSample As Double, ByRef sMsg As String) As IFeatureClass
        Return FeatureStep(pFC, pIn, sOut, False, "3d", String.Empty, 0, String.Empty, dSample, sMsg)
    End Function

    Friend Function ETG_FeaturesTo3DRaster(ByVal pFC As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dSample As Double, ByRef sMsg As String) As IFeatureClass
        Return ETG_AddFeaturesToRaster(pFC, pIn, sOut, dSample, sMsg)
    End Function

End Module
End Namespace
