' ModuleFlags: rasters made from features and TINs (features, contours, density, IDW, TIN surfaces) by the Hydrology engine.
Imports System.IO
Imports DormeRia
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports Hydro = Hydrology

Namespace RasterTools
Partial Friend Module ModuleFlags

    ' The values of sField burnt into cells of dCell, features ordered by sPriorityField, over the extent of
    ' pExtentRaster when given (giFeaturesToRaster); polygons as thickness when bThick.
    Friend Function FeaturesToRaster(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dCell As Double, _
                                     ByVal sPriorityField As String, ByVal pExtentRaster As IRaster, ByVal bThick As Boolean, ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, eType As DataType, dNoData As Double, oExtent As clsExtent = Nothing
        Try
            oLayer = New clsLayer(DatasetFile(pFC), sField, sPriorityField)
            eType = FieldRasterType(oLayer, sField, dNoData)
            If eType = DataType.GDT_Unknown Then Throw New ArgumentException("The field " & sField & " holds no numbers.")
            If pExtentRaster IsNot Nothing Then
                Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope = CType(pExtentRaster, IRasterProps).Extent
                ' As in gi*, an extent counts only when none of its bounds is 0.
                If pEnv.XMin <> 0 And pEnv.XMax <> 0 And pEnv.YMin <> 0 And pEnv.YMax <> 0 Then oExtent = New clsExtent(pEnv.XMin, pEnv.XMax, pEnv.YMin, pEnv.YMax)
            End If
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oOut As clsRaster = Nothing
        Try
            oOut = NewRasterFromLayer(sOut, oLayer, oExtent, dCell, eType, dNoData)
            If Hydro.RasterConversions.ETR_FeaturesToRaster(oLayer, oOut, bThick, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oLayer)
        End Try
        Return Nothing
    End Function

    ' A surface interpolated between the contour lines, heights from sField (giContoursToRaster).
    Friend Function ETS_ContourToRaster(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep("contours", pFC, sField, False, DataType.GDT_Float32, sOut, dCell, String.Empty, 0, 0, 0, sMsg)
    End Function

    ' Density of the values of sField within dRadius, scaled by dCoef (giDensityRaster).
    Friend Function ETG_Densities(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dCell As Double, ByVal dRadius As Double, _
                                  ByVal dCoef As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep("density", pFC, sField, False, DataType.GDT_Float32, sOut, dCell, String.Empty, dRadius, dCoef, 0, sMsg)
    End Function

    ' The tool gives the radius first; its numeric "area units" value is no cell size, so the cells take the default size
    ' for the points (GridHelpers.ETG_GetDefaultCellSize), as the density wizard offers it.
    Friend Function Density(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dRadius As Double, ByVal dAreaUnits As Double, _
                            ByVal dCoef As Double, ByRef sMsg As String) As IRasterDataset2
        Return ETG_Densities(pFC, sOut, sField, GridHelpers.ETG_GetDefaultCellSize(pFC), dRadius, dCoef, sMsg)
    End Function

    ' Inverse distance weighted surface of sField: power dPower, at most iNumPoints points within dRadius (InverseDistanceWeightedRaster).
    Friend Function CreateIdwRaster(ByVal pFC As IFeatureClass, ByVal sOut As String, ByVal sField As String, ByVal dCell As Double, ByVal dPower As Double, _
                                    ByVal iNumPoints As Integer, ByVal dRadius As Double, ByRef sMsg As String) As IRasterDataset2
        Return SourceStep("idw", pFC, sField, False, DataType.GDT_Float32, sOut, dCell, String.Empty, dRadius, dPower, iNumPoints, sMsg)
    End Function

    ' The TIN's surface on cells of dCell over its extent, each cell from the triangle under its centre (giTinToRaster).
    ' The engine reads a TIN as a shapefile of 3D triangles, which is written from the TIN's triangles first.
    Friend Function ETG_TinToRaster(ByVal pTin As ITin, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Dim sTri As String = Path.Combine(Path.GetTempPath(), "tin" & Guid.NewGuid().ToString("N") & ".shp")
        Dim oTin As New clsTin
        Try
            Dim pTinAdv As ITinAdvanced = CType(pTin, ITinAdvanced)
            Ogr.RegisterAll()
            Using pDS As DataSource = Ogr.GetDriverByName("ESRI Shapefile").CreateDataSource(sTri, Nothing)
                Dim pLayer As Layer = pDS.CreateLayer("tin", Nothing, wkbGeometryType.wkbPolygon25D, Nothing)
                For i As Integer = 1 To pTinAdv.TriangleCount
                    Dim pTri As ITinTriangle = pTinAdv.GetTriangle(i)
                    If Not pTri.IsInsideDataArea Then Continue For
                    Dim pRing As New Geometry(wkbGeometryType.wkbLinearRing), pPolygon As New Geometry(wkbGeometryType.wkbPolygon25D)
                    For k As Integer = 0 To 3
                        pRing.AddPoint(pTri.Node(k Mod 3).X, pTri.Node(k Mod 3).Y, pTri.Node(k Mod 3).Z)
                    Next
                    pPolygon.AddGeometry(pRing)
                    Using pFeature As New Feature(pLayer.GetLayerDefn())
                        pFeature.SetGeometry(pPolygon)
                        pLayer.CreateFeature(pFeature)
                    End Using
                Next
            End Using
            If Not oTin.readTin(sTri, Nothing) Then Throw New ArgumentException("The TIN has no triangles.")
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        Finally
            For Each sFile As String In Directory.GetFiles(Path.GetTempPath(), Path.GetFileNameWithoutExtension(sTri) & ".*")
                File.Delete(sFile)
            Next
        End Try
        Dim oOut As clsRaster = Nothing
        Try
            oOut = NewRasterOnExtent(sOut, New clsExtent(oTin.xMin, oTin.xMax, oTin.yMin, oTin.yMax), dCell, True, DataType.GDT_Float32, Single.MinValue, String.Empty)
            If Hydro.RasterAlgorithms.ETR_TinToRaster(oTin, oOut, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut)
        End Try
        Return Nothing
    End Function

    Friend Function ET_TINToRaster(ByVal pTin As ITin, ByVal sOut As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ETG_TinToRaster(pTin, sOut, dCell, sMsg)
    End Function

    ' Linear interpolation is the engine's only way.
    Friend Function ETGP_TinConvertToRaster(ByVal pTin As ITin, ByVal sOut As String, ByVal dCell As Double, ByVal sMethod As String) As IRasterDataset2
        Return ETG_TinToRaster(pTin, sOut, dCell, String.Empty)
    End Function

End Module
End Namespace
