' ModuleFlags2: the hydrology workers of the wizards, tools and scripting class. Each opens its ArcObjects inputs as
' the Hydrology engine's clsRaster/clsLayer (as the gi* call of the job does), runs the engine call and hands back the
' output opened through ArcObjects, or Nothing with the reason in its message argument.
Imports System.IO
Imports DormeRia
Imports ESRI.ArcGIS.Geodatabase
Imports OSGeo.GDAL
Imports OGR = OSGeo.OGR
Imports Hydro = Hydrology

Namespace RasterTools
Partial Friend Module ModuleFlags2

    ' The engine's rasters of pInputs (Nothing for a missing one) as the gi* call opens them, or Nothing with the reason
    ' in sMsg. eType Unknown becomes the first raster's type, and dNoData its nodata.
    Private Function OpenGridInputs(ByRef eType As DataType, ByRef dNoData As Double, ByRef sMsg As String, ByVal ParamArray pInputs() As IRasterDataset2) As clsRaster()
        Dim oIn(pInputs.Length - 1) As clsRaster
        Try
            For i As Integer = 0 To pInputs.Length - 1
                If pInputs(i) IsNot Nothing Then oIn(i) = New clsRaster(ModuleFlags.DatasetFile(pInputs(i)))
            Next
            If eType = DataType.GDT_Unknown Then
                eType = oIn(0).rasDataType
                dNoData = oIn(0).bandList(0).noDataValue
            End If
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        End Try
        Return oIn
    End Function

    ' Runs the engine step sStep from the rasters pInputs to a new raster sOut on the first one's grid, of type eType
    ' with nodata dNoData (Unknown: the first raster's). dValue is the step's threshold, pPoint its start cell and
    ' oOutlets its outlet features. The output opened through ArcObjects, or Nothing with the reason in sMsg.
    Private Function GridStep(ByVal sStep As String, ByVal sOut As String, ByVal eType As DataType, ByVal dNoData As Double, ByVal dValue As Double, _
                              ByVal pPoint As ESRI.ArcGIS.Geometry.IPoint, ByVal oOutlets As clsLayer, ByRef sMsg As String, _
                              ByVal ParamArray pInputs() As IRasterDataset2) As IRasterDataset2
        Dim oIn() As clsRaster = OpenGridInputs(eType, dNoData, sMsg, pInputs)
        If oIn Is Nothing Then Return Nothing
        Dim oOut As clsRaster = Nothing
        Dim bOK As Boolean
        Try
            oOut = ModuleFlags.NewRasterLike(sOut, oIn(0), eType, dNoData)
            Select Case sStep
                Case "noflow"
                    bOK = Hydro.RasterFlowTools.ETR_NoFlowAreas(oIn(0), oOut, Nothing) >= 0
                Case "fill"
                    bOK = Hydro.RasterFlowTools.ETR_FillDepressions(oIn(0), oOut, Nothing)
                Case "dird8"
                    bOK = Hydro.D8FlowTools.ETR_FlowDirD8(oIn(0), oOut, Nothing)
                Case "dirdinf"
                    bOK = Hydro.DinfFlow.ETR_FlowDirDinf(oIn(0), oOut, Nothing)
                Case "accd8"
                    bOK = Hydro.D8FlowTools.ETR_FlowAccD8(oIn(0), oOut, Nothing)
                Case "accdinf"
                    If oIn(1) Is Nothing Then
                        bOK = Hydro.DinfFlow.ETR_FlowAccDinf(oIn(0), oOut, Nothing)
                    Else
                        bOK = Hydro.DinfFlow.ETR_FlowAccDinfM(oIn(0), oOut, CInt(dValue), oIn(1), Nothing)
                    End If
                Case "stream"
                    bOK = Hydro.RasterHydrologyTools.ETR_CreateStreamRaster(oIn(0), oOut, dValue, Nothing)
                Case "strahler"
                    bOK = Hydro.RasterHydrologyTools.ETR_StrahlerStreamOrder(oIn(0), oIn(1), oOut, Nothing)
                Case "link"
                    bOK = Hydro.RasterHydrologyTools.ETR_StreamLink(oIn(0), oIn(1), oOut, Nothing) > 0
                Case "watershed"
                    bOK = Hydro.RasterHydrologyTools.ETR_Watershed(oIn(0), oOut, oOutlets, Nothing)
                Case "pointshed"
                    bOK = Hydro.RasterHydrologyTools.ETR_PointWatershed(oIn(0), oOut, pPoint.X, pPoint.Y, Nothing)
                Case "trace"
                    bOK = Hydro.RasterHydrologyTools.ETR_FlowTrace(oIn(0), oOut, pPoint.X, pPoint.Y, Nothing)
            End Select
            If bOK Then Return ModuleFlags.EngineStepResult(sOut, oOut)
            sMsg = ModuleFlags.EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            ModuleFlags.EngineStepCleanUp(sOut, oOut, oIn)
        End Try
        Return Nothing
    End Function

    ' Cells without a downslope neighbour: 1 on flats, 2 in pits (giNoFlowAreas).
    Friend Function NoFlowAreas(ByVal pDem As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("noflow", sOut, DataType.GDT_Int16, Int16.MinValue, 0, Nothing, Nothing, sMsg, pDem)
    End Function

    ' The DEM with its depressions filled up to their spill height (giFillDepressions).
    Friend Function FillDepressions(ByVal pDem As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("fill", sOut, DataType.GDT_Float32, Single.MinValue, 0, Nothing, Nothing, sMsg, pDem)
    End Function

    Friend Function ETG_FillRasterSink(ByVal pDem As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return FillDepressions(pDem, sOut, sMsg)
    End Function

    Friend Function ETG_FillHydroDEM(ByVal pDem As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return FillDepressions(pDem, sOut, sMsg)
    End Function

    ' D8 flow directions of a DEM (giFlowDirD8).
    Friend Function FlowDirectionD8(ByVal pDem As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("dird8", sOut, DataType.GDT_Int32, Int32.MinValue, 0, Nothing, Nothing, sMsg, pDem)
    End Function

    ' D-infinity flow directions of a DEM, on its grid, type and nodata (giFlowDirDinf).
    Friend Function AppFlowDirectionDinf(ByVal pDem As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("dirdinf", sOut, DataType.GDT_Unknown, 0, 0, Nothing, Nothing, sMsg, pDem)
    End Function

    Friend Function CalculateFlowDirection(ByVal pDem As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return AppFlowDirectionDinf(pDem, sOut, sMsg)
    End Function

    ' D8 flow accumulation from D8 directions (giFlowAccD8).
    Friend Function AppFlowAccumulationD8(ByVal pDir As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("accd8", sOut, DataType.GDT_Float32, Single.MinValue, 0, Nothing, Nothing, sMsg, pDir)
    End Function

    Friend Function ETS_stpExecuteFlowAccum(ByVal pDir As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return AppFlowAccumulationD8(pDir, sOut, sMsg)
    End Function

    ' D-infinity flow accumulation; with D8 directions given, the mixed form with its threshold (giFlowAccDinf).
    Friend Function AppFlowAccumulationDinf(ByVal pDinf As IRasterDataset2, ByVal sOut As String, ByVal iThreshold As Integer, _
                                            ByVal pD8 As IRasterDataset2, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("accdinf", sOut, DataType.GDT_Float32, Single.MinValue, iThreshold, Nothing, Nothing, sMsg, pDinf, pD8)
    End Function

    Friend Function ETG_GetFlowAccDinf(ByVal pDinf As IRasterDataset2, ByVal sOut As String, ByVal iThreshold As Integer, _
                                       ByVal pD8 As IRasterDataset2, ByRef sMsg As String) As IRasterDataset2
        Return AppFlowAccumulationDinf(pDinf, sOut, iThreshold, pD8, sMsg)
    End Function

    ' Stream cells (1) where the accumulation reaches dThreshold (giCreateStreamRaster).
    Friend Function AppCreateStreamRaster(ByVal pAcc As IRasterDataset2, ByVal sOut As String, ByVal dThreshold As Double, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("stream", sOut, DataType.GDT_Int32, Int32.MinValue, dThreshold, Nothing, Nothing, sMsg, pAcc)
    End Function

    Friend Function ETG_CreateStreamRaster(ByVal pAcc As IRasterDataset2, ByVal sOut As String, ByVal dThreshold As Double, ByRef sMsg As String) As IRasterDataset2
        Return AppCreateStreamRaster(pAcc, sOut, dThreshold, sMsg)
    End Function

    Friend Function ETG_CreateStreamFromDEM(ByVal pAcc As IRasterDataset2, ByVal sOut As String, ByVal dThreshold As Double, ByRef sMsg As String) As IRasterDataset2
        Return AppCreateStreamRaster(pAcc, sOut, dThreshold, sMsg)
    End Function

    ' Strahler order of the stream cells along D8 directions (giStrahlerStreamOrder).
    Friend Function AppStrahlerStreamOrder(ByVal pStream As IRasterDataset2, ByVal pDir As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("strahler", sOut, DataType.GDT_Int32, Int32.MinValue, 0, Nothing, Nothing, sMsg, pStream, pDir)
    End Function

    Friend Function ETG_CreateStrahlerStreamOrderRaster(ByVal pDir As IRasterDataset2, ByVal pStream As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return AppStrahlerStreamOrder(pStream, pDir, sOut, sMsg)
    End Function

    ' One number per stream link between junctions (giStreamLink).
    Friend Function AppStreamLink(ByVal pStream As IRasterDataset2, ByVal pDir As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return GridStep("link", sOut, DataType.GDT_Int32, Int32.MinValue, 0, Nothing, Nothing, sMsg, pStream, pDir)
    End Function

    Friend Function ETG_CreateStreamLinkDataset(ByVal pDir As IRasterDataset2, ByVal pStream As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return AppStreamLink(pStream, pDir, sOut, sMsg)
    End Function

    ' The catchment of each outlet feature (their sField values), or of each outlet cell without features (giWatershed).
    Friend Function FM_Watershed(ByVal pDir As IRasterDataset2, ByVal sOut As String, ByVal pOutlets As IFeatureClass, ByVal sField As String, _
                                 ByRef sMsg As String) As IRasterDataset2
        Dim oOutlets As clsLayer = Nothing
        Try
            If pOutlets IsNot Nothing Then oOutlets = New clsLayer(ModuleFlags.DatasetFile(pOutlets), sField, String.Empty)
            Return GridStep("watershed", sOut, DataType.GDT_Int32, Int32.MinValue, 0, Nothing, oOutlets, sMsg, pDir)
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        Finally
            ModuleFlags.Release(oOutlets)
        End Try
    End Function

    Friend Function ETG_GP_CreateFlowDirectionLayer(ByVal pDir As IRasterDataset2, ByVal sOut As String, ByVal pOutlets As IFeatureClass, ByVal sField As String, _
                                                    ByRef sMsg As String) As IRasterDataset2
        Return FM_Watershed(pDir, sOut, pOutlets, sField, sMsg)
    End Function

    ' The catchment of the cell under pPoint (giPointWatershed); sName gets the output's name.
    Friend Function Raster_WatershedByPoint(ByVal pDir As IRasterDataset2, ByVal pPoint As ESRI.ArcGIS.Geometry.IPoint, ByVal sOut As String, ByRef sName As String) As IRasterDataset2
        Dim sMsg As String = String.Empty
        sName = sOut
        Return GridStep("pointshed", sOut, DataType.GDT_Int32, Int32.MinValue, 0, pPoint, Nothing, sMsg, pDir)
    End Function

    ' The D8 path downstream of the cell under pPoint (giFlowTrace); sName gets the output's name.
    Friend Function ETG_Execute_FlowTrace(ByVal pDir As IRasterDataset2, ByVal pPoint As ESRI.ArcGIS.Geometry.IPoint, ByVal sOut As String, ByRef sName As String) As IRasterDataset2
        Dim sMsg As String = String.Empty
        sName = sOut
        Return GridStep("trace", sOut, DataType.GDT_Int32, Int32.MinValue, 0, pPoint, Nothing, sMsg, pDir)
    End Function

    ' A point at each outlet cell of D8 directions (giExtractOutlets).
    Friend Function AppExtractOutlets(ByVal pDir As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IFeatureClass
        Dim oDir As clsRaster = Nothing, oOut As clsLayer = Nothing
        Try
            oDir = New clsRaster(ModuleFlags.DatasetFile(pDir))
            oOut = ModuleFlags.NewShapeLayer(sOut, OGR.wkbGeometryType.wkbPoint, oDir.dataProj, "Id", OGR.FieldType.OFTInteger)
            Dim bOK As Boolean = Hydro.RasterHydrologyTools.ETR_ExtractOutlets(oDir, oOut, Nothing)
            ModuleFlags.Release(oOut, oDir)
            oOut = Nothing
            oDir = Nothing
            If bOK Then Return ModuleFlags.OpenShapeFile(sOut)
            sMsg = "The outlets could not be extracted."
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            ModuleFlags.Release(oOut, oDir)
        End Try
        Return Nothing
    End Function

    Friend Function ETG_ExtractOutlets(ByVal pDir As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IFeatureClass
        Return AppExtractOutlets(pDir, sOut, sMsg)
    End Function

    Friend Function ETL_ExtractOutlets(ByVal pDir As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IFeatureClass
        Return AppExtractOutlets(pDir, sOut, sMsg)
    End Function

    ' The pour points moved within dDistance as sOption says, in a copy sOut of pPoints (giSnapPourPoints).
    Friend Function AppSnapPourPoints(ByVal pPoints As IFeatureClass, ByVal pRaster As IRasterDataset2, ByVal sOut As String, ByVal sOption As String, _
                                      ByVal dDistance As Double, ByRef sMsg As String) As IFeatureClass
        Dim oIn As clsLayer = Nothing, oOut As clsLayer = Nothing, oRaster As clsRaster = Nothing
        Try
            If Path.GetExtension(sOut) = String.Empty Then sOut &= ".shp"
            oIn = New clsLayer(ModuleFlags.DatasetFile(pPoints), String.Empty, String.Empty)
            oRaster = New clsRaster(ModuleFlags.DatasetFile(pRaster))
            Dim oNew As New clsLayer
            If Not oNew.createFromLayerCopy(sOut, oIn) Then Throw New IOException("Cannot create " & sOut)
            oOut = oNew
            oOut.hLayer.ResetReading()
            oOut.addField("Failed", OGR.FieldType.OFTReal)
            Dim bOK As Boolean = Hydro.RasterHydrologyTools.ETR_SnapPourPoints(oRaster, oOut, sOption, dDistance, Nothing)
            ModuleFlags.Release(oOut, oIn, oRaster)
            oOut = Nothing
            oIn = Nothing
            oRaster = Nothing
            If bOK Then Return ModuleFlags.OpenShapeFile(sOut)
            sMsg = "The pour points could not be snapped."
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            ModuleFlags.Release(oOut, oIn, oRaster)
        End Try
        Return Nothing
    End Function

    Friend Function ETG_SnapPourPoints(ByVal pPoints As IFeatureClass, ByVal pRaster As IRasterDataset2, ByVal sOut As String, ByVal sOption As String, _
                                       ByVal dDistance As Double, ByRef sMsg As String) As IFeatureClass
        Return AppSnapPourPoints(pPoints, pRaster, sOut, sOption, dDistance, sMsg)
    End Function

    Friend Function ET_GP_CreateSnapPourPoints(ByVal pPoints As IFeatureClass, ByVal pRaster As IRasterDataset2, ByVal sOut As String, ByVal sOption As String, _
                                               ByVal dDistance As Double, ByRef sMsg As String) As IFeatureClass
        Return AppSnapPourPoints(pPoints, pRaster, sOut, sOption, dDistance, sMsg)
    End Function

    ' The stream lines of a stream raster along D8 directions, with their nodes in sOutNode when named (giStreamRasterToFeatures).
    Friend Function AppStreamRasterToFeatures(ByVal pStream As IRasterDataset2, ByVal pDir As IRasterDataset2, ByVal sOutStream As String, _
                                              ByVal sOutNode As String, ByRef sMsg As String) As IFeatureClass
        Dim oStream As clsRaster = Nothing, oDir As clsRaster = Nothing, oLines As clsLayer = Nothing, oNodes As clsLayer = Nothing
        Try
            oStream = New clsRaster(ModuleFlags.DatasetFile(pStream))
            oDir = New clsRaster(ModuleFlags.DatasetFile(pDir))
            oLines = ModuleFlags.NewShapeLayer(sOutStream, OGR.wkbGeometryType.wkbLineString, oStream.dataProj, "Id", OGR.FieldType.OFTInteger)
            If sOutNode <> String.Empty Then oNodes = ModuleFlags.NewShapeLayer(sOutNode, OGR.wkbGeometryType.wkbPoint, oStream.dataProj, "Id", OGR.FieldType.OFTInteger)
            Dim bOK As Boolean = Hydro.RasterHydrologyTools.ETR_StreamRasterToFeatures(oStream, oDir, oLines, oNodes, Nothing)
            ModuleFlags.Release(oLines, oNodes, oStream, oDir)
            oLines = Nothing
            oNodes = Nothing
            oStream = Nothing
            oDir = Nothing
            If bOK Then Return ModuleFlags.OpenShapeFile(sOutStream)
            sMsg = "The stream features could not be created."
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            ModuleFlags.Release(oLines, oNodes, oStream, oDir)
        End Try
        Return Nothing
    End Function

    Friend Function ETG_RasterDatasetsToFeatures(ByVal pStream As IRasterDataset2, ByVal pDir As IRasterDataset2, ByVal sOutStream As String, _
                                                 ByVal sOutNode As String, ByRef sMsg As String) As IFeatureClass
        Return AppStreamRasterToFeatures(pStream, pDir, sOutStream, sOutNode, sMsg)
    End Function

    ' Streams (sMethod, dThreshold), their nodes and the watershed raster of a DEM in one pass; each output only when
    ' named. Returns the stream lines (giStreamsAndWatershed).
    Friend Function FM_StreamsAndWatershed(ByVal pDem As IRasterDataset2, ByVal sOutStream As String, ByVal sMethod As String, ByVal dThreshold As Double, _
                                           ByVal sOutNode As String, ByVal sWatershed As String, ByRef sMsg As String) As IFeatureClass
        Dim oDem As clsRaster = Nothing, oBasins As clsRaster = Nothing, oLines As clsLayer = Nothing, oNodes As clsLayer = Nothing
        Try
            oDem = New clsRaster(ModuleFlags.DatasetFile(pDem))
            If sOutStream <> String.Empty Then oLines = ModuleFlags.NewShapeLayer(sOutStream, OGR.wkbGeometryType.wkbLineString, oDem.dataProj, "Id", OGR.FieldType.OFTInteger)
            If sOutNode <> String.Empty Then oNodes = ModuleFlags.NewShapeLayer(sOutNode, OGR.wkbGeometryType.wkbPoint, oDem.dataProj, "Id", OGR.FieldType.OFTInteger)
            If sWatershed <> String.Empty Then oBasins = ModuleFlags.NewRasterLike(sWatershed, oDem, DataType.GDT_Int32, Int32.MinValue)
            Dim bOK As Boolean = Hydro.RasterHydrologyTools.ETR_StreamsAndWatershed(oDem, oLines, sMethod, dThreshold, oNodes, oBasins, Nothing)
            If bOK AndAlso oBasins IsNot Nothing Then
                oBasins.ComputeStatsAndClose()
                oBasins = Nothing
            End If
            ModuleFlags.Release(oLines, oNodes, oDem, oBasins)
            oLines = Nothing
            oNodes = Nothing
            oDem = Nothing
            oBasins = Nothing
            If bOK AndAlso sOutStream <> String.Empty Then Return ModuleFlags.OpenShapeFile(sOutStream)
            sMsg = "The streams and watersheds could not be created."
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            ModuleFlags.Release(oLines, oNodes, oDem, oBasins)
        End Try
        Return Nothing
    End Function

    Friend Function ETG_DrainageBasin(ByVal pDem As IRasterDataset2, ByVal sOutStream As String, ByVal sMethod As String, ByVal dThreshold As Double, _
                                      ByVal sOutNode As String, ByVal sWatershed As String, ByRef sMsg As String) As IFeatureClass
        Return FM_StreamsAndWatershed(pDem, sOutStream, sMethod, dThreshold, sOutNode, sWatershed, sMsg)
    End Function

End Module
End Namespace
