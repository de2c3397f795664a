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
        Return If(Path.GetExtension(sOut) = String.Empty, sOut & ".shp", sOut)
    End Function

    ' A new empty shapefile (".shp" added to a bare name) of eGeom in the projection sWkt with the one field sField,
    ' opened as gi* opens its vector outputs.
    Friend Function NewShapeLayer(ByRef sFile As String, ByVal eGeom As wkbGeometryType, ByVal sWkt As String, ByVal sField As String, ByVal eField As OSGeo.OGR.FieldType) As clsLayer
        sFile = ShapeFile(sFile)
        Ogr.RegisterAll()
        Using ds As DataSource = Ogr.GetDriverByName("ESRI Shapefile").CreateDataSource(sFile, Nothing)
            Dim oSRS As OSGeo.OSR.SpatialReference = If(String.IsNullOrEmpty(sWkt), Nothing, New OSGeo.OSR.SpatialReference(sWkt))
            ds.CreateLayer(Path.GetFileNameWithoutExtension(sFile), oSRS, eGeom, Nothing).CreateField(New FieldDefn(sField, eField), 1)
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

    ' A new one-band raster made through GDAL (HFA for .img names, GeoTIFF otherwise) with top left (xMin, yMax),
    ' opened for writing as the create methods of clsRaster leave their output (their driver name is hidden).
    Friend Function NewRasterFile(ByVal sFile As String, ByVal xMin As Double, ByVal yMax As Double, ByVal dCell As Double, _
                                  ByVal nX As Integer, ByVal nY As Integer, ByVal eType As DataType, ByVal dNoData As Double, _
                                  ByVal sWkt As String) As clsRaster
        Gdal.AllRegister()
        Using ds As Dataset = Gdal.GetDriverByName(If(Path.GetExtension(sFile).ToLowerInvariant() = ".img", "HFA", "GTiff")).Create(sFile, nX, nY, 1, eType, Nothing)
            ds.SetGeoTransform(New Double() {xMin, dCell, 0, yMax, 0, -dCell})
            If Not String.IsNullOrEmpty(sWkt) Then ds.SetProjection(sWkt)
            ds.GetRasterBand(1).SetNoDataValue(dNoData)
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

    ' The window of oFrom's cells that covers ext, with its type and nodata (createFromRaster with an extent).
    Private Function NewRasterWindow(ByVal sFile As String, ByVal oFrom As clsRaster, ByVal ext As clsExtent) As clsRaster
        Dim d As Double = oFrom.cellSize
        Dim iMinX As Integer = CInt(Math.Floor((ext.xMin - oFrom.xMin) / d)), iMinY As Integer = CInt(Math.Floor((oFrom.yMax - ext.yMax) / d))
        Dim iMaxX As Integer = Math.Min(oFrom.sizeX, CInt(Math.Ceiling((ext.xMax - oFrom.xMin) / d)))
        Dim iMaxY As Integer = Math.Min(oFrom.sizeY, CInt(Math.Ceiling((oFrom.yMax - ext.yMin) / d)))
        Return NewRasterFile(sFile, oFrom.xMin + d * iMinX, oFrom.yMax - d * iMinY, d, iMaxX - iMinX, iMaxY - iMinY, _
                             oFrom.rasDataType, oFrom.bandList(0).noDataValue, oFrom.dataProj)
    End Function

    ' Whole cells of dCell from the lower left corner of ext; a last column or row whose centre lies past ext is
    ' dropped when bCentre (createRaster with an extent), kept otherwise (createFromRaster with a cell size).
    Private Function NewRasterOnExtent(ByVal sFile As String, ByVal ext As clsExtent, ByVal dCell As Double, ByVal bCentre As Boolean, _
                                       ByVal eType As DataType, ByVal dNoData As Double, ByVal sWkt As String) As clsRaster
        Dim nX As Integer = CInt(Math.Ceiling((ext.xMax - ext.xMin) / dCell)), nY As Integer = CInt(Math.Ceiling((ext.yMax - ext.yMin) / dCell))
        If bCentre AndAlso ext.xMin + nX * dCell - dCell / 2 > ext.xMax Then nX -= 1
        If bCentre AndAlso ext.yMin + nY * dCell - dCell / 2 > ext.yMax Then nY -= 1
        Return NewRasterFile(sFile, ext.xMin, ext.yMin + nY * dCell, dCell, nX, nY, eType, dNoData, sWkt)
    End Function

    ' Over the features of oLayer, or over ext when given (createFromLayer); the layer's low edges move out by
    ' half a cell, as LogWriter.bProjCS() asks of gi*.
    Private Function NewRasterFromLayer(ByVal sFile As String, ByVal oLayer As clsLayer, ByVal ext As clsExtent, ByVal dCell As Double, _
                                        ByVal eType As DataType, ByVal dNoData As Double) As clsRaster
        If ext Is Nothing Then
            Dim env As New Envelope
            oLayer.hLayer.GetExtent(env, 1)
            ext = New clsExtent(env.MinX - dCell / 2, env.MaxX, env.MinY - dCell / 2, env.MaxY)
        End If
        Dim sWkt As String = String.Empty
        If oLayer.hLayer.GetSpatialRef() IsNot Nothing Then oLayer.hLayer.GetSpatialRef().ExportToWkt(sWkt)
        Return NewRasterOnExtent(sFile, ext, dCell, False, eType, dNoData, sWkt)
    End Function

    ' The nodata clsRaster.createFromRaster gives a type: the largest Byte, the smallest Int16 or Int32, else Single.MinValue.
    Private Function NoDataOf(ByVal eType As DataType) As Double
        Select Case eType
            Case DataType.GDT_Byte : Return Byte.MaxValue
            Case DataType.GDT_Int16 : Return Int16.MinValue
            Case DataType.GDT_Int32 : Return Int32.MinValue
        End Select
        Return Single.MinValue
    End Function

    ' The cell type a value field gives its raster (Unknown when the field is missing or not numeric).
    Private Function FieldRasterType(ByVal oLayer As clsLayer, ByVal sField As String, ByRef dNoData As Double) As DataType
        Dim eType As DataType = oLayer.getDataType(sField)
        dNoData = If(eType = DataType.GDT_Float32 OrElse eType = DataType.GDT_Int16 OrElse eType = DataType.GDT_Int32, NoDataOf(eType), 0)
        Return eType
    End Function

    ' Int16 when the largest value of sField stays below Int16.MaxValue, Int32 otherwise (allocation outputs).
    Private Function AllocationType(ByVal oLayer As clsLayer, ByVal sField As String) As DataType
        Return If(oLayer.getMaxFieldValue(sField) < Int16.MaxValue, DataType.GDT_Int16, DataType.GDT_Int32)
    End Function

    ' Runs one engine step into the output made by makeOut and hands back the stand-in's dataset of sOut, or Nothing
    ' with the reason in sMsg. The step's inputs are released afterwards.
    Friend Function RunStep(ByVal sOut As String, ByVal makeOut As Func(Of clsRaster), ByVal work As Func(Of clsRaster, Boolean), _
                             ByRef sMsg As String, ByVal ParamArray inputs() As Object) As IRasterDataset2
        Dim oOut As clsRaster = Nothing
        Try
            oOut = makeOut()
            If work(oOut) Then
                oOut.ComputeStatsAndClose()
                oOut = Nothing
                Return OpenRasterFile(sOut)
            End If
            sMsg = "The computation of " & Path.GetFileName(sOut) & " did not complete."
        Catch ex As Exception
            sMsg = ex.Message
        Finally
            Release(inputs)
            If oOut IsNot Nothing Then
                oOut.CloseDataset()
                If File.Exists(sOut) Then File.Delete(sOut)
            End If
        End Try
        Return Nothing
    End Function

    ' Closes the engine's rasters and layers.
    Friend Sub Release(ByVal ParamArray items() As Object)
        For Each o As Object In items
            If TypeOf o Is clsRaster Then CType(o, clsRaster).CloseDataset()
            If TypeOf o Is clsLayer Then CType(o, clsLayer).finalise()
        Next
    End Sub

End Module
End Namespace
