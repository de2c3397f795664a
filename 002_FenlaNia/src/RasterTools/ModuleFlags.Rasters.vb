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
            sMsg = ex.Message : Return Nothing
        End Try
        Dim ext As New clsExtent(Math.Max(oIn.xMin, pExtent.XMin), Math.Min(oIn.xMax, pExtent.XMax), Math.Max(oIn.yMin, pExtent.YMin), Math.Min(oIn.yMax, pExtent.YMax))
        Return RunStep(sOut, Function() NewRasterWindow(sOut, oIn, ext), Function(o) Hydro.RasterConversions.ETR_ClipRaster(oIn, o, Nothing), sMsg, oIn)
    End Function

    Friend Function ClipRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pExtent As IEnvelope, ByRef sMsg As String) As IRasterDataset2
        Return ET_ClipRasterWithEnvelope(pIn, sOut, pExtent, sMsg)
    End Function

    Friend Function ClipRasterToEnvelope(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pExtent As IEnvelope, ByRef sMsg As String) As IRasterDataset2
        Return ET_ClipRasterWithEnvelope(pIn, sOut, pExtent, sMsg)
    End Function

    ' The cells of the raster inside the polygons, over the part of the raster the polygons cover (giRasterClipWithPolygons).
    Friend Function ET_ClipRasterWithPolygons(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, oIn As clsRaster, ext As clsExtent
        Try
            oLayer = New clsLayer(DatasetFile(pPolygons), String.Empty, String.Empty)
            oIn = New clsRaster(DatasetFile(pIn))
            Dim env As New OSGeo.OGR.Envelope
            oLayer.hLayer.GetExtent(env, 0)
            ext = oIn.getExtent().intersect(New clsExtent(env.MinX, env.MaxX, env.MinY, env.MaxY))
            If ext Is Nothing Then Throw New ArgumentException("The polygons do not overlap the raster.")
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message : Return Nothing
        End Try
        Return RunStep(sOut, Function() NewRasterWindow(sOut, oIn, ext), Function(o) Hydro.RasterConversions.ETR_ClipRasterPg(oLayer, oIn, o, Nothing), sMsg, oLayer, oIn)
    End Function

    Friend Function ETS_ClipRasterDatasetWithPolygons(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return ET_ClipRasterWithPolygons(pPolygons, pIn, sOut, sMsg)
    End Function

    ' The raster with the cells inside the polygons set to nodata (giRasterErase).
    Friend Function ET_EraseRasterWithPolygons(ByVal pPolygons As IFeatureClass, ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Dim oLayer As clsLayer = Nothing, oIn As clsRaster
        Try
            oLayer = New clsLayer(DatasetFile(pPolygons), String.Empty, String.Empty)
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            Release({oLayer})
            sMsg = ex.Message : Return Nothing
        End Try
        Return RunStep(sOut, Function() NewRasterCopyGrid(sOut, oIn), Function(o) Hydro.RasterConversions.ETR_EraseRasterPg(oLayer, oIn, o, Nothing), sMsg, oLayer, oIn)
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
            sMsg = ex.Message : Return Nothing
        End Try
        Dim ext As clsExtent = If(pExtent Is Nothing, oIn.getExtent(), New clsExtent(pExtent.XMin, pExtent.XMax, pExtent.YMin, pExtent.YMax))
        Return RunStep(sOut, Function() NewRasterOnExtent(sOut, ext, dCell, False, oIn.rasDataType, oIn.bandList(0).noDataValue, oIn.dataProj),
                       Function(o) Hydro.RasterResampler.ETR_ResampleRaster(oIn, o, String.Empty, Nothing), sMsg, oIn)
    End Function

    Friend Function ETG_ResampleRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal dCell As Double, ByVal pExtent As IEnvelope, ByRef sMsg As String) As IRasterDataset2
        Return ResampleRaster(pIn, sOut, dCell, pExtent, sMsg)
    End Function

    Friend Function ETG_ResampleDS(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pExtent As IEnvelope, ByVal sMethod As String, ByVal dCell As Double, ByRef sMsg As String) As IRasterDataset2
        Return ResampleRaster(pIn, sOut, dCell, pExtent, sMsg)
    End Function

    ' Runs an engine step from the raster to a new raster of the same grid, type and nodata.
    Private Function SameGridStep(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal work As Func(Of clsRaster, clsRaster, Boolean), ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster
        Try
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            sMsg = ex.Message : Return Nothing
        End Try
        Return RunStep(sOut, Function() NewRasterCopyGrid(sOut, oIn), Function(o) work(oIn, o), sMsg, oIn)
    End Function

    ' The DEM turned upside down (giRasterInvert).
    Friend Function InvertRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, Function(i, o) Hydro.RasterOperations.ETR_RasterInvert(i, o, Nothing), sMsg)
    End Function

    Friend Function ETG_CreateEmptyRasterDataset(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return InvertRaster(pIn, sOut, sMsg)
    End Function

    ' Smoothing with a 3 by 3 or 5 by 5 window (giRasterSmooth).
    Friend Function ET_SmoothRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, Function(i, o) Hydro.RasterOperations.ETR_RasterSmooth(i, o, iSize, Nothing), sMsg)
    End Function

    Friend Function ET_GetSeq(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return ET_SmoothRaster(pIn, sOut, iSize, sMsg)
    End Function

    Friend Function CreateOutputRaster(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return ET_SmoothRaster(pIn, sOut, iSize, sMsg)
    End Function

    ' Zone borders cleaned by the majority of the neighbours (giRasterCleanBoundaries).
    Friend Function CleanBoundaries(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByRef sMsg As String) As IRasterDataset2
        Return SameGridStep(pIn, sOut, Function(i, o) Hydro.RasterOperations.ETR_RasterCleanBoundaries(i, o, Nothing), sMsg)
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
            Case "1_bit", "4_bit", "8_bit_unsigned" : Return DataType.GDT_Byte
            Case "8_bit_signed" : Return DataType.GDT_Int16
            Case "16_bit_unsigned", "unsignedint" : Return DataType.GDT_UInt16
            Case "integer" : Return DataType.GDT_Int32
            Case "double" : Return DataType.GDT_Float64
        End Select
        Return DataType.GDT_Float32
    End Function

    ' The raster copied into cells of the type sType names (giChangeRasterType).
    Friend Function ChangeRasterType(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sType As String, ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster, eType As DataType = TypeByName(sType)
        Try
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            sMsg = ex.Message : Return Nothing
        End Try
        Return RunStep(sOut, Function() NewRasterLike(sOut, oIn, eType, NoDataOf(eType)), Function(o) Hydro.RasterOperations.ETR_RasterChangeDataType(oIn, o, Nothing), sMsg, oIn)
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
            sMsg = ex.Message : Return Nothing
        End Try
        Return RunStep(sOut, Function()
                                 Dim oIn As New clsRaster(DatasetFile(pIn))
                                 Dim oOut As clsRaster = NewRasterCopyGrid(sOut, oIn)
                                 Dim data(oIn.sizeX * oIn.sizeY - 1) As Double
                                 oIn.dataset.GetRasterBand(1).ReadRaster(0, 0, oIn.sizeX, oIn.sizeY, data, oIn.sizeX, oIn.sizeY, 0, 0)
                                 oOut.dataset.GetRasterBand(1).WriteRaster(0, 0, oIn.sizeX, oIn.sizeY, data, oIn.sizeX, oIn.sizeY, 0, 0)
                                 oIn.CloseDataset()
                                 Return oOut
                             End Function,
                       Function(o) Hydro.RasterCalculator.ETR_ReplaceNoData(o, oFiller, dValue, Nothing), sMsg, oFiller)
    End Function

    Friend Function ETR_ReplaceNoDataProcessing(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal pFiller As IRasterDataset2, ByVal dValue As Double, ByRef sMsg As String) As IRasterDataset2
        Return FM_ReplaceNoData(pIn, sOut, pFiller, dValue, sMsg)
    End Function

    ' A raster over pExtent with cells of dCell all holding sngValue, in the type sType names (giCreateConstantRaster).
    ' Like gi*, the output gets no coordinate system.
    Friend Function CreateConstantRaster(ByVal sOut As String, ByVal sType As String, ByVal dCell As Double, ByVal sngValue As Single, _
                                         ByVal pExtent As IEnvelope, ByVal pSpatialReference As ISpatialReference2, ByRef sMsg As String) As IRasterDataset2
        Dim eType As DataType = TypeByName(sType)
        Dim ext As New clsExtent(pExtent.XMin, pExtent.XMax, pExtent.YMin, pExtent.YMax)
        Return RunStep(sOut, Function() NewRasterOnExtent(sOut, ext, dCell, True, eType, If(eType = DataType.GDT_Float64, Double.MinValue, NoDataOf(eType)), String.Empty),
                       Function(o) o.FillAllCells(sngValue, Nothing), sMsg)
    End Function

    ' A raster over pExtent with random whole numbers from iMin to iMax, Int16 when they fit, else Int32 (giCreateRandomRaster).
    Friend Function CreateRandomRaster(ByVal sOut As String, ByVal dCell As Double, ByVal pExtent As IEnvelope, ByVal iMin As Integer, ByVal iMax As Integer, _
                                       ByVal pSpatialReference As ISpatialReference2, ByRef sMsg As String) As IRasterDataset2
        Dim eType As DataType = If(iMin > Int16.MinValue And iMax < Int16.MaxValue, DataType.GDT_Int16, DataType.GDT_Int32)
        Dim ext As New clsExtent(pExtent.XMin, pExtent.XMax, pExtent.YMin, pExtent.YMax)
        Return RunStep(sOut, Function() NewRasterOnExtent(sOut, ext, dCell, True, eType, NoDataOf(eType), String.Empty),
                       Function(o) o.FillRandomInRange(iMin, iMax, Nothing), sMsg)
    End Function

    ' Focal statistic sStats over a sNeighborhood window of iSize cells (giFocalStatistics).
    Friend Function FM_FocalStatistics(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sStats As String, ByVal sNeighborhood As String, _
                                       ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Dim oIn As clsRaster
        Try
            oIn = New clsRaster(DatasetFile(pIn))
        Catch ex As Exception
            sMsg = ex.Message : Return Nothing
        End Try
        Return RunStep(sOut, Function() NewRasterLike(sOut, oIn, DataType.GDT_Float32, Single.MinValue),
                       Function(o) Hydro.RasterOperations.ETR_FocalStatistics(oIn, o, sStats, sNeighborhood, iSize, Nothing), sMsg, oIn)
    End Function

    Friend Function ETG_FocalStatistic(ByVal pIn As IRasterDataset2, ByVal sOut As String, ByVal sNeighborhood As String, ByVal sStats As String, _
                                       ByVal iSize As Integer, ByRef sMsg As String) As IRasterDataset2
        Return FM_FocalStatistics(pIn, sOut, sStats, sNeighborhood, iSize, sMsg)
    End Function

    ' The expression over the rasters A to D (any may be Nothing) into sOut (giCalcRasters); the engine makes the output.
    Friend Function GP_RasterCalculator(ByVal sOut As String, ByVal pA As IRasterDataset2, ByVal pB As IRasterDataset2, ByVal pC As IRasterDataset2, _
                                        ByVal pD As IRasterDataset2, ByVal sExpression As String, ByVal bPerm As Boolean, ByVal bInt As Boolean, _
                                        ByVal bSilent As Boolean) As IRasterDataset2
        Dim r() As clsRaster = Nothing
        Try
            r = {pA, pB, pC, pD}.Select(Function(p) If(p Is Nothing, Nothing, New clsRaster(DatasetFile(p)))).ToArray()
            Dim bOK As Boolean = Hydro.RasterCalculator.ETR_CalcRasters(sOut, r(0), r(1), r(2), r(3), sExpression, Nothing, bPerm, bInt, bSilent)
            Release(r)
            r = Nothing
            Return If(bOK, OpenRasterFile(sOut), Nothing)
        Catch ex As Exception
            If r IsNot Nothing Then Release(r)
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
