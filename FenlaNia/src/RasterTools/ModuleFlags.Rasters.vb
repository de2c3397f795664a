' ModuleFlags: raster edits by the Hydrology engine (clip, erase, resample, invert, smooth, clean, type, nodata,
' constant and random rasters, focal statistics, the raster calculator).
Imports DormeRia
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports OSGeo.GDAL
Imports Hydro = Hydrology

Namespace RasterTools
Partial Friend Module ModuleFlags

    ' The cells of the raster inside pExtent, on its own cells (giRasterClipWithEnvelope).
    Friend Function ET_ClipRasterWithEnvelope(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pExtent As IEnvelope, ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster
        Try
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oExtent As New clsExtent(Math.Max(oIn.xMin, pExtent.XMin), Math.Min(oIn.xMax, pExtent.XMax), Math.Max(oIn.yMin, pExtent.YMin), Math.Min(oIn.yMax, pExtent.YMax))
        Dim oOut As clsRaster = Nothing
        Try
            oOut = NewRasterWindow(sOut, oIn, oExtent)
            If Hydro.RasterConversions.ETR_ClipRaster(oIn, oOut, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oIn)
        End Try
        Return Nothing
    End Function

    Friend Function ClipRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pExtent As IEnvelope, ByRef sMsg As String) As IRasterDataset2
        Return ET_ClipRasterWithEnvelope(pIn, sOut, pExtent, sMsg)
    End Function

    Friend Function ClipRasterToEnvelope(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pExtent As IEnvelope, ByRef sMsg As String) As IRasterDataset2
        Return ET_ClipRasterWithEnvelope(pIn, sOut, pExtent, sMsg)
    End Function

    ' The cells of the raster inside the polygons, over the part of the raster the polygons cover (giRasterClipWithPolygons).
    Friend Function ET_ClipRasterWithPolygons(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return PolygonMaskStep(pPolygons, pIn, sOut, False, sMsg)
    End Function

    Friend Function ETS_ClipRasterDatasetWithPolygons(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return ET_ClipRasterWithPolygons(pPolygons, pIn, sOut, sMsg)
    End Function

    ' The raster with the cells inside the polygons set to nodata (giRasterErase).
    Friend Function ET_EraseRasterWithPolygons(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return PolygonMaskStep(pPolygons, pIn, sOut, True, sMsg)
    End Function

    ' Runs the engine's erase (bErase: on the raster's whole grid) or clip (on the part the polygons cover) of the
    ' raster with the polygons.
    Private Function PolygonMaskStep(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal bErase As Boolean, _
                                     ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, oIn As clsRaster, oExtent As clsExtent = Nothing
        Try
            oLayer = New clsLayer(DatasetFile(pPolygons), String.Empty, String.Empty)
            oIn = New clsRaster(DatasetFile(pIn))
            If Not bErase Then
                Dim pEnv As New OSGeo.OGR.Envelope
                oLayer.hLayer.GetExtent(pEnv, 0)
                oExtent = oIn.getExtent().intersect(New clsExtent(pEnv.MinX, pEnv.MaxX, pEnv.MinY, pEnv.MaxY))
                If oExtent Is Nothing Then Throw New ArgumentException("The polygons do not overlap the raster.")
            End If
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oOut As clsRaster = Nothing
        Dim bOK As Boolean
        Try
            If bErase Then
                oOut = NewRasterCopyGrid(sOut, oIn)
                bOK = Hydro.RasterConversions.ETR_EraseRasterPg(oLayer, oIn, oOut, Nothing)
            Else
                oOut = NewRasterWindow(sOut, oIn, oExtent)
                bOK = Hydro.RasterConversions.ETR_ClipRasterPg(oLayer, oIn, oOut, Nothing)
            End If
            If bOK Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oLayer, oIn)
        End Try
        Return Nothing
    End Function

    Friend Function ETS_EraseRasterWithPolygons(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return ET_EraseRasterWithPolygons(pPolygons, pIn, sOut, sMsg)
    End Function

    ' The raster on cells of dCell over pExtent, or over its own extent when pExtent is Nothing (giResampleRaster).
    ' The engine resamples by nearest cell and takes no method.
    Friend Function ResampleRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dCell As Double, ByVal pExtent As IEnvelope, ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster
        Try
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oExtent As clsExtent
        If pExtent Is Nothing Then
            oExtent = oIn.getExtent()
        Else
            oExtent = New clsExtent(pExtent.XMin, pExtent.XMax, pExtent.YMin, pExtent.YMax)
        End If
        Dim oOut As clsRaster = Nothing
        Try
            oOut = NewRasterOnExtent(sOut, oExtent, dCell, False, oIn.rasDataType, oIn.bandList(0).noDataValue, oIn.dataProj)
            If Hydro.RasterResampler.ETR_ResampleRaster(oIn, oOut, String.Empty, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oIn)
        End Try
        Return Nothing
    End Function

    Friend Function ETG_ResampleRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dCell As Double, ByVal pExtent As IEnvelope, ByRef sMsg As String) As IRasterDataset2
        Return ResampleRaster(pIn, sOut, dCell, pExtent, sMsg)
    End Function

    Friend Function ETG_ResampleDS(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pExtent As IEnvelope, ByVal sMethod As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ResampleRaster(pIn, sOut, dCell, pExtent, sMsg)
    End Function

    ' Runs the engine step sStep from the raster to a new raster on its grid: "invert", "smooth" with a window of iSize
    ' and "clean" keep its type and nodata; "slope" (in degrees when bDegrees), "aspect", "hillshade" (sun at azimuth
    ' dAz, altitude dAlt) and "curvature" (of the kind sOption) give 32 bit float.
    Private Function SameGridStep(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sStep As String, ByVal iSize As Integer, _
                                  ByVal dAz As Double, ByVal dAlt As Double, ByVal bDegrees As Boolean, ByVal sOption As String, _
                                  ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster
        Try
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oOut As clsRaster = Nothing, bOK As Boolean
        Try
            If sStep = "invert" Or sStep = "smooth" Or sStep = "clean" Then
                oOut = NewRasterCopyGrid(sOut, oIn)
            Else
                oOut = NewRasterLike(sOut, oIn, DataType.GDT_Float32, Single.MinValue)
            End If
            Select Case sStep
                Case "invert"
                    bOK = Hydro.RasterOperations.ETR_RasterInvert(oIn, oOut, Nothing)
                Case "smooth"
                    bOK = Hydro.RasterOperations.ETR_RasterSmooth(oIn, oOut, iSize, Nothing)
                Case "clean"
                    bOK = Hydro.RasterOperations.ETR_RasterCleanBoundaries(oIn, oOut, Nothing)
                Case "slope"
                    bOK = Hydro.RasterOperations.ETR_Slope(oIn, oOut, bDegrees, Nothing)
                Case "aspect"
                    bOK = Hydro.RasterOperations.ETR_Aspect(oIn, oOut, Nothing)
                Case "hillshade"
                    bOK = Hydro.RasterOperations.ETR_Hillshade(oIn, oOut, dAz, dAlt, Nothing)
                Case "curvature"
                    bOK = Hydro.RasterOperations.ETR_RasterCurvature(oIn, oOut, sOption, Nothing)
            End Select
            If bOK Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oIn)
        End Try
        Return Nothing
    End Function

    ' The DEM turned upside down (giRasterInvert).
    Friend Function InvertRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, "invert", 0, 0, 0, False, String.Empty, sMsg)
    End Function

    Friend Function ETG_CreateEmptyRasterDataset(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return InvertRaster(pIn, sOut, sMsg)
    End Function

    ' Smoothing with a 3 by 3 or 5 by 5 window (giRasterSmooth).
    Friend Function ET_SmoothRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, "smooth", iSize, 0, 0, False, String.Empty, sMsg)
    End Function

    Friend Function ET_GetSeq(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return ET_SmoothRaster(pIn, sOut, iSize, sMsg)
    End Function

    Friend Function CreateOutputRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return ET_SmoothRaster(pIn, sOut, iSize, sMsg)
    End Function

    ' Zone borders cleaned by the majority of the neighbours (giRasterCleanBoundaries).
    Friend Function CleanBoundaries(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, "clean", 0, 0, 0, False, String.Empty, sMsg)
    End Function

    Friend Function ETG_CleanBoundaries(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return CleanBoundaries(pIn, sOut, sMsg)
    End Function

    Friend Function ETG_CleanBorders(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return CleanBoundaries(pIn, sOut, sMsg)
    End Function

    ' The cell type a type name of the callers stands for: the tool's bit codes, the scripting names
    ' (float, single, double, integer, unsignedint) and the pixel type "32_BIT_FLOAT".
    Private Function TypeByName(ByVal sType As String) As DataType
        Select Case LCase(sType)
            Case "1_bit", "4_bit", "8_bit_unsigned"
                Return DataType.GDT_Byte
            Case "8_bit_signed"
                Return DataType.GDT_Int16
            Case "16_bit_unsigned", "unsignedint"
                Return DataType.GDT_UInt16
            Case "integer"
                Return DataType.GDT_Int32
            Case "double"
                Return DataType.GDT_Float64
        End Select
        Return DataType.GDT_Float32
    End Function

    ' The raster copied into cells of the type sType names (giChangeRasterType).
    Friend Function ChangeRasterType(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sType As String, ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster, eType As DataType = TypeByName(sType)
        Try
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oOut As clsRaster = Nothing
        Try
            oOut = NewRasterLike(sOut, oIn, eType, NoDataOf(eType))
            If Hydro.RasterOperations.ETR_RasterChangeDataType(oIn, oOut, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oIn)
        End Try
        Return Nothing
    End Function

    Friend Function ETG_ChangeRasterType(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sType As String, ByRef sMsg As String) As IRasterDataset2
        Return ChangeRasterType(pIn, sOut, sType, sMsg)
    End Function

    ' A copy of the raster whose nodata cells take dValue, or the cells of pFiller when given (giChangeNoData).
    Friend Function FM_ReplaceNoData(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pFiller As IRasterDataset2, ByVal dValue As Double, ByRef sMsg As String) As IRasterDataset2
        Dim oFiller As clsRaster = Nothing
        Try
            If pFiller IsNot Nothing Then oFiller = New clsRaster(DatasetFile(pFiller))
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oOut As clsRaster = Nothing
        Try
            Dim oIn As New clsRaster(DatasetFile(pIn))
            Dim oCopy As clsRaster = NewRasterCopyGrid(sOut, oIn)
            Dim dData(oIn.sizeX * oIn.sizeY - 1) As Double
            oIn.dataset.GetRasterBand(1).ReadRaster(0, 0, oIn.sizeX, oIn.sizeY, dData, oIn.sizeX, oIn.sizeY, 0, 0)
            oCopy.dataset.GetRasterBand(1).WriteRaster(0, 0, oIn.sizeX, oIn.sizeY, dData, oIn.sizeX, oIn.sizeY, 0, 0)
            oIn.CloseDataset()
            oOut = oCopy
            If Hydro.RasterCalculator.ETR_ReplaceNoData(oOut, oFiller, dValue, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oFiller)
        End Try
        Return Nothing
    End Function

    Friend Function ETR_ReplaceNoDataProcessing(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pFiller As IRasterDataset2, ByVal dValue As Double, ByRef sMsg As String) As IRasterDataset2
        Return FM_ReplaceNoData(pIn, sOut, pFiller, dValue, sMsg)
    End Function

    ' A raster over pExtent with cells of dCell all holding sngValue, in the type sType names (giCreateConstantRaster).
    ' Like gi*, the output gets no coordinate system.
    Friend Function CreateConstantRaster(ByVal sOut As String, ByVal sType As String, ByVal dCell As Double, ByVal sngValue As Single, _
                                         ByVal pExtent As IEnvelope, ByVal pSpatialReference As ISpatialReference2, ByRef sMsg As String) As IRasterDataset2
        Dim eType As DataType = TypeByName(sType)
        Dim oExtent As New clsExtent(pExtent.XMin, pExtent.XMax, pExtent.YMin, pExtent.YMax)
        Dim oOut As clsRaster = Nothing
        Try
            Dim dNoData As Double
            If eType = DataType.GDT_Float64 Then
                dNoData = Double.MinValue
            Else
                dNoData = NoDataOf(eType)
            End If
            oOut = NewRasterOnExtent(sOut, oExtent, dCell, True, eType, dNoData, String.Empty)
            If oOut.FillAllCells(sngValue, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut)
        End Try
        Return Nothing
    End Function

    ' A raster over pExtent with random whole numbers from iMin to iMax, Int16 when they fit, else Int32 (giCreateRandomRaster).
    Friend Function CreateRandomRaster(ByVal sOut As String, ByVal dCell As Double, ByVal pExtent As IEnvelope, ByVal iMin As Integer, ByVal iMax As Integer, _
                                       ByVal pSpatialReference As ISpatialReference2, ByRef sMsg As String) As IRasterDataset2
        Dim eType As DataType = DataType.GDT_Int32
        If iMin > Int16.MinValue And iMax < Int16.MaxValue Then eType = DataType.GDT_Int16
        Dim oExtent As New clsExtent(pExtent.XMin, pExtent.XMax, pExtent.YMin, pExtent.YMax)
        Dim oOut As clsRaster = Nothing
        Try
            oOut = NewRasterOnExtent(sOut, oExtent, dCell, True, eType, NoDataOf(eType), String.Empty)
            If oOut.FillRandomInRange(iMin, iMax, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut)
        End Try
        Return Nothing
    End Function

    ' Focal statistic sStats over a sNeighborhood window of iSize cells (giFocalStatistics).
    Friend Function FM_FocalStatistics(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sStats As String, ByVal sNeighborhood As String, _
                                       ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster
        Try
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            sMsg = ex.Message
            Return Nothing
        End Try
        Dim oOut As clsRaster = Nothing
        Try
            oOut = NewRasterLike(sOut, oIn, DataType.GDT_Float32, Single.MinValue)
            If Hydro.RasterOperations.ETR_FocalStatistics(oIn, oOut, sStats, sNeighborhood, iSize, Nothing) Then Return EngineStepResult(sOut, oOut)
            sMsg = EngineStepFailure(sOut)
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            EngineStepCleanUp(sOut, oOut, oIn)
        End Try
        Return Nothing
    End Function

    Friend Function ETG_FocalStatistic(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sNeighborhood As String, ByVal sStats As String, _
                                       ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return FM_FocalStatistics(pIn, sOut, sStats, sNeighborhood, iSize, sMsg)
    End Function

    ' The expression over the rasters A to D (any may be Nothing) into sOut (giCalcRasters); the engine makes the output.
    Friend Function GP_RasterCalculator(ByVal sOut As String, ByVal pA As IRasterDataset2, ByVal pB As IRasterDataset2, ByVal pC As IRasterDataset2, _
                                        ByVal pD As IRasterDataset2, ByVal sExpression As String, ByVal bPerm As Boolean, ByVal bInt As Boolean, _
                                        ByVal bSilent As Boolean) As IRasterDataset2
        Dim oRasters() As clsRaster = Nothing
        Try
            Dim pInputs() As IRasterDataset2 = {pA, pB, pC, pD}
            Dim oOpened(3) As clsRaster
            For i As Integer = 0 To 3
                If pInputs(i) IsNot Nothing Then oOpened(i) = New clsRaster(DatasetFile(pInputs(i)))
            Next
            oRasters = oOpened
            Dim bOK As Boolean = Hydro.RasterCalculator.ETR_CalcRasters(sOut, oRasters(0), oRasters(1), oRasters(2), oRasters(3), sExpression, Nothing, bPerm, bInt, bSilent)
            Release(oRasters)
            oRasters = Nothing
            If bOK Then Return OpenRasterFile(sOut)
            Return Nothing
        Catch ex As Exception
            If oRasters IsNot Nothing Then Release(oRasters)
            Return Nothing
        End Try
    End Function

    Friend Function IXLABEX_RasterCalculator(ByVal sOut As String, ByVal pA As IRasterDataset2, ByVal pB As IRasterDataset2, ByVal pC As IRasterDataset2, _
                                             ByVal pD As IRasterDataset2, ByVal sExpression As String, ByVal bPerm As Boolean, ByVal bInt As Boolean, _
                                             ByVal bSilent As Boolean) As IRasterDataset2
        Return GP_RasterCalculator(sOut, pA, pB, pC, pD, sExpression, bPerm, bInt, bSilent)
    End Function

    Friend Function ETG_GetRasterFromMapAlgebra(ByVal sOut As String, ByVal pA As IRasterDataset2, ByVal pB As IRasterDataset2, ByVal pC As IRasterDataset2, _
                                                ByVal pD As IRasterDataset2, ByVal sExpression As String, ByVal bPerm As Boolean, ByVal bInt As Boolean, _
                                                ByVal bSilent As Boolean) As IRasterDataset2
        Return GP_RasterCalculator(sOut, pA, pB, pC, pD, sExpression, bPerm, bInt, bSilent)
    End Function

End Module
End Namespace
