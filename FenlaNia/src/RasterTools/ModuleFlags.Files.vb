' ModuleFlags: the files behind the stand-in's datasets, new output rasters for the Hydrology engine, and the run of one engine step.
Imports System.IO
Imports DormeRia
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace RasterTools
Partial Friend Module ModuleFlags

    ' The file of a raster dataset, the shapefile of a feature class or the folder of a TIN.
    Friend Function DatasetFile(ByVal pDataset As Object) As String
        Dim pDS As IDataset = CType(pDataset, IDataset)
        Dim sFile As String = Path.Combine(pDS.Workspace.PathName, pDS.Name)
        If TypeOf pDataset Is IFeatureClass AndAlso Path.GetExtension(sFile) = String.Empty Then sFile &= ".shp"
        Return sFile
    End Function

    ' A feature class output is a shapefile; a name without extension gets ".shp".
    Private Function ShapeFile(ByVal sOut As String) As String
        If Path.GetExtension(sOut) = String.Empty Then Return sOut & ".shp"
        Return sOut
    End Function

    ' A new empty shapefile (".shp" added to a bare name) of eGeom in the projection sWkt with the one field sField,
    ' opened as gi* opens its vector outputs.
    Friend Function NewShapeLayer(ByRef sFile As String, ByVal eGeom As wkbGeometryType, ByVal sWkt As String, ByVal sField As String, ByVal eField As OSGeo.OGR.FieldType) As clsLayer
        sFile = ShapeFile(sFile)
        Ogr.RegisterAll()
        Using pDS As DataSource = Ogr.GetDriverByName("ESRI Shapefile").CreateDataSource(sFile, Nothing)
            Dim oSRS As OSGeo.OSR.SpatialReference = Nothing
            If Not String.IsNullOrEmpty(sWkt) Then oSRS = New OSGeo.OSR.SpatialReference(sWkt)
            pDS.CreateLayer(Path.GetFileNameWithoutExtension(sFile), oSRS, eGeom, Nothing).CreateField(New FieldDefn(sField, eField), 1)
        End Using
        Return New clsLayer(sFile, String.Empty, String.Empty)
    End Function

    ' A raster file as the stand-in's raster dataset.
    Friend Function OpenRasterFile(ByVal sFile As String) As IRasterDataset2
        Dim pWorkspace As IRasterWorkspace = CType(New RasterWorkspaceFactory().OpenFromFile(Path.GetDirectoryName(sFile), 0), IRasterWorkspace)
        Return CType(pWorkspace.OpenRasterDataset(Path.GetFileName(sFile)), IRasterDataset2)
    End Function

    ' A shapefile as the stand-in's feature class.
    Friend Function OpenShapeFile(ByVal sFile As String) As IFeatureClass
        Dim pWorkspace As IFeatureWorkspace = CType(New ShapefileWorkspaceFactory().OpenFromFile(Path.GetDirectoryName(sFile), 0), IFeatureWorkspace)
        Return pWorkspace.OpenFeatureClass(Path.GetFileNameWithoutExtension(sFile))
    End Function

    ' A new one-band raster made through GDAL (HFA for .img names, GeoTIFF otherwise) with top left (dXMin, dYMax),
    ' opened for writing as the create methods of clsRaster leave their output (their driver name is hidden).
    Friend Function NewRasterFile(ByVal sFile As String, ByVal dXMin As Double, ByVal dYMax As Double, ByVal dCell As Double, _
                                  ByVal nX As Integer, ByVal nY As Integer, ByVal eType As DataType, ByVal dNoData As Double, _
                                  ByVal sWkt As String) As clsRaster
        Gdal.AllRegister()
        Dim sDriver As String = "GTiff"
        If Path.GetExtension(sFile).ToLowerInvariant() = ".img" Then sDriver = "HFA"
        Using pDS As Dataset = Gdal.GetDriverByName(sDriver).Create(sFile, nX, nY, 1, eType, Nothing)
            pDS.SetGeoTransform(New Double() {dXMin, dCell, 0, dYMax, 0, -dCell})
            If Not String.IsNullOrEmpty(sWkt) Then pDS.SetProjection(sWkt)
            pDS.GetRasterBand(1).SetNoDataValue(dNoData)
        End Using
        Dim oRaster As New clsRaster(sFile)
        oRaster.CloseDataset()
        oRaster.dataset = Gdal.Open(sFile, Access.GA_Update)
        oRaster.bandList = New List(Of clsBand) From {New clsBand(oRaster.dataset.GetRasterBand(1))}
        Return oRaster
    End Function

    ' On the grid of oLike (createFromRaster with a type and nodata, createFromRasterEmpty).
    Friend Function NewRasterLike(ByVal sFile As String, ByVal oLike As clsRaster, ByVal eType As DataType, ByVal dNoData As Double) As clsRaster
        Return NewRasterFile(sFile, oLike.xMin, oLike.yMax, oLike.cellSize, oLike.sizeX, oLike.sizeY, eType, dNoData, oLike.dataProj)
    End Function

    ' The same grid, type and nodata as oLike.
    Private Function NewRasterCopyGrid(ByVal sFile As String, ByVal oLike As clsRaster) As clsRaster
        Return NewRasterLike(sFile, oLike, oLike.rasDataType, oLike.bandList(0).noDataValue)
    End Function

    ' The window of oFrom's cells that covers oExtent, with its type and nodata (createFromRaster with an extent).
    Private Function NewRasterWindow(ByVal sFile As String, ByVal oFrom As clsRaster, ByVal oExtent As clsExtent) As clsRaster
        Dim dCell As Double = oFrom.cellSize
        Dim iMinX As Integer = CInt(Math.Floor((oExtent.xMin - oFrom.xMin) / dCell)), iMinY As Integer = CInt(Math.Floor((oFrom.yMax - oExtent.yMax) / dCell))
        Dim iMaxX As Integer = Math.Min(oFrom.sizeX, CInt(Math.Ceiling((oExtent.xMax - oFrom.xMin) / dCell)))
        Dim iMaxY As Integer = Math.Min(oFrom.sizeY, CInt(Math.Ceiling((oFrom.yMax - oExtent.yMin) / dCell)))
        Return NewRasterFile(sFile, oFrom.xMin + dCell * iMinX, oFrom.yMax - dCell * iMinY, dCell, iMaxX - iMinX, iMaxY - iMinY, _
                             oFrom.rasDataType, oFrom.bandList(0).noDataValue, oFrom.dataProj)
    End Function

    ' Whole cells of dCell from the lower left corner of oExtent; a last column or row whose centre lies past oExtent is
    ' dropped when bCentre (createRaster with an extent), kept otherwise (createFromRaster with a cell size).
    Private Function NewRasterOnExtent(ByVal sFile As String, ByVal oExtent As clsExtent, ByVal dCell As Double, ByVal bCentre As Boolean, _
                                       ByVal eType As DataType, ByVal dNoData As Double, ByVal sWkt As String) As clsRaster
        Dim nX As Integer = CInt(Math.Ceiling((oExtent.xMax - oExtent.xMin) / dCell)), nY As Integer = CInt(Math.Ceiling((oExtent.yMax - oExtent.yMin) / dCell))
        If bCentre AndAlso oExtent.xMin + nX * dCell - dCell / 2 > oExtent.xMax Then nX -= 1
        If bCentre AndAlso oExtent.yMin + nY * dCell - dCell / 2 > oExtent.yMax Then nY -= 1
        Return NewRasterFile(sFile, oExtent.xMin, oExtent.yMin + nY * dCell, dCell, nX, nY, eType, dNoData, sWkt)
    End Function

    ' Over the features of oLayer, or over oExtent when given (createFromLayer); the layer's low edges move out by
    ' half a cell, as LogWriter.AddHalfCellAtLowEdges() asks of gi*.
    Private Function NewRasterFromLayer(ByVal sFile As String, ByVal oLayer As clsLayer, ByVal oExtent As clsExtent, ByVal dCell As Double, _
                                        ByVal eType As DataType, ByVal dNoData As Double) As clsRaster
        If oExtent Is Nothing Then
            Dim pEnv As New Envelope
            oLayer.hLayer.GetExtent(pEnv, 1)
            oExtent = New clsExtent(pEnv.MinX - dCell / 2, pEnv.MaxX, pEnv.MinY - dCell / 2, pEnv.MaxY)
        End If
        Dim sWkt As String = String.Empty
        If oLayer.hLayer.GetSpatialRef() IsNot Nothing Then oLayer.hLayer.GetSpatialRef().ExportToWkt(sWkt)
        Return NewRasterOnExtent(sFile, oExtent, dCell, False, eType, dNoData, sWkt)
    End Function

    ' The nodata clsRaster.createFromRaster gives a type: the largest Byte, the smallest Int16 or Int32, else Single.MinValue.
    Private Function NoDataOf(ByVal eType As DataType) As Double
        Select Case eType
            Case DataType.GDT_Byte
                Return Byte.MaxValue
            Case DataType.GDT_Int16
                Return Int16.MinValue
            Case DataType.GDT_Int32
                Return Int32.MinValue
        End Select
        Return Single.MinValue
    End Function

    ' The cell type a value field gives its raster (Unknown when the field is missing or not numeric).
    Private Function FieldRasterType(ByVal oLayer As clsLayer, ByVal sField As String, ByRef dNoData As Double) As DataType
        Dim eType As DataType = oLayer.getDataType(sField)
        If eType = DataType.GDT_Float32 OrElse eType = DataType.GDT_Int16 OrElse eType = DataType.GDT_Int32 Then
            dNoData = NoDataOf(eType)
        Else
            dNoData = 0
        End If
        Return eType
    End Function

    ' Int16 when the largest value of sField stays below Int16.MaxValue, Int32 otherwise (allocation outputs).
    Private Function AllocationType(ByVal oLayer As clsLayer, ByVal sField As String) As DataType
        If oLayer.getMaxFieldValue(sField) < Int16.MaxValue Then Return DataType.GDT_Int16
        Return DataType.GDT_Int32
    End Function

    ' After an engine step that completed: closes its output oOut with its statistics and hands back the stand-in's
    ' dataset of sOut. oOut becomes Nothing, so EngineStepCleanUp keeps the file.
    Friend Function EngineStepResult(ByVal sOut As String, ByRef oOut As clsRaster) As IRasterDataset2
        oOut.ComputeStatsAndClose()
        oOut = Nothing
        Return OpenRasterFile(sOut)
    End Function

    ' The reason given when an engine step into sOut did not complete.
    Friend Function EngineStepFailure(ByVal sOut As String) As String
        Return "The computation of " & Path.GetFileName(sOut) & " did not complete."
    End Function

    ' After an engine step: releases its inputs; an output still open (the step failed) is closed and its file sOut deleted.
    Friend Sub EngineStepCleanUp(ByVal sOut As String, ByVal oOut As clsRaster, ByVal ParamArray oInputs() As Object)
        Release(oInputs)
        If oOut IsNot Nothing Then
            oOut.CloseDataset()
            If File.Exists(sOut) Then File.Delete(sOut)
        End If
    End Sub

    ' Closes the engine's rasters and layers.
    Friend Sub Release(ByVal ParamArray oItems() As Object)
        For Each oItem As Object In oItems
            If TypeOf oItem Is clsRaster Then CType(oItem, clsRaster).CloseDataset()
            If TypeOf oItem Is clsLayer Then CType(oItem, clsLayer).finalise()
        Next
    End Sub

End Module
End Namespace
