Imports System.IO
Imports DormeRia
Imports OSGeo.GDAL
Imports OSGeo.OGR

Namespace HydrologyTests
''' <summary>Shared test data: temp folders, small GeoTIFFs and shapefiles, and the clsRaster/clsLayer objects gi* makes.</summary>
Friend Module TestData

    Public Function NewFolder(ByVal sPrefix As String) As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), sPrefix & "_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Gdal.AllRegister()
        Ogr.RegisterAll()
        Return sDir
    End Function

    Public Sub RemoveFolder(ByVal sDir As String)
        If Directory.Exists(sDir) Then Directory.Delete(sDir, True)
    End Sub

    ' A north-up geotransform: top left corner (xMin, yMax), square cells of dCell.
    Public Function Grid(ByVal xMin As Double, ByVal yMax As Double, ByVal dCell As Double) As Double()
        Return New Double() {xMin, dCell, 0, yMax, 0, -dCell}
    End Function

    ' A one-band GeoTIFF of nX by nY cells holding values (row by row from the top) when given.
    Public Function WriteTif(ByVal sPath As String, ByVal nX As Integer, ByVal nY As Integer, ByVal values As Array, _
                             ByVal eType As DataType, ByVal gt() As Double, ByVal dNoData As Double) As String
        Using ds As Dataset = Gdal.GetDriverByName("GTiff").Create(sPath, nX, nY, 1, eType, Nothing)
            ds.SetGeoTransform(gt)
            ds.GetRasterBand(1).SetNoDataValue(dNoData)
            If values IsNot Nothing Then ds.GetRasterBand(1).WriteRaster(0, 0, nX, nY, values, nX, nY, 0, 0)
        End Using
        Return sPath
    End Function

    ' A Float32 GeoTIFF with values, opened as gi* opens its input.
    Public Function FloatRaster(ByVal sPath As String, ByVal nX As Integer, ByVal nY As Integer, ByVal values() As Single, _
                                ByVal dCell As Double, Optional ByVal dNoData As Double = -9999) As clsRaster
        Return New clsRaster(WriteTif(sPath, nX, nY, values, DataType.GDT_Float32, Grid(1000, 2000, dCell), dNoData))
    End Function

    ' An existing raster opened for writing, as the create methods of clsRaster leave their output.
    Public Function OpenForUpdate(ByVal sPath As String) As clsRaster
        Dim oRaster As New clsRaster(sPath)
        oRaster.CloseDataset()
        oRaster.dataset = Gdal.Open(sPath, Access.GA_Update)
        oRaster.bandList = New List(Of clsBand)
        For i As Integer = 1 To oRaster.numBands
            oRaster.bandList.Add(New clsBand(oRaster.dataset.GetRasterBand(i)))
        Next
        Return oRaster
    End Function

    ' An empty output on the grid of oLike with the given type and nodata, as createFromRaster makes it.
    Public Function OutputLike(ByVal sPath As String, ByVal oLike As clsRaster, ByVal eType As DataType, ByVal dNoData As Double) As clsRaster
        Return OutputGrid(sPath, oLike.xMin, oLike.yMax, oLike.cellSize, oLike.sizeX, oLike.sizeY, eType, dNoData)
    End Function

    ' An empty output of nX by nY cells with top left (xMin, yMax), as createFromLayer / createRaster make it.
    Public Function OutputGrid(ByVal sPath As String, ByVal xMin As Double, ByVal yMax As Double, ByVal dCell As Double, _
                               ByVal nX As Integer, ByVal nY As Integer, ByVal eType As DataType, ByVal dNoData As Double) As clsRaster
        WriteTif(sPath, nX, nY, Nothing, eType, Grid(xMin, yMax, dCell), dNoData)
        Return OpenForUpdate(sPath)
    End Function

    ' Band 1 of a raster file as Singles, row by row from the top.
    Public Function ReadSingles(ByVal sPath As String) As Single()
        Using ds As Dataset = Gdal.Open(sPath, Access.GA_ReadOnly)
            Dim values(ds.RasterXSize * ds.RasterYSize - 1) As Single
            ds.GetRasterBand(1).ReadRaster(0, 0, ds.RasterXSize, ds.RasterYSize, values, ds.RasterXSize, ds.RasterYSize, 0, 0)
            Return values
        End Using
    End Function

    Public Function MakePoint(ByVal x As Double, ByVal y As Double) As Geometry
        Dim g As New Geometry(wkbGeometryType.wkbPoint)
        g.AddPoint_2D(x, y)
        Return g
    End Function

    ' A line through the points given as x1, y1, x2, y2, ...
    Public Function MakeLine(ParamArray xy() As Double) As Geometry
        Dim g As New Geometry(wkbGeometryType.wkbLineString)
        For i As Integer = 0 To xy.Length - 2 Step 2
            g.AddPoint_2D(xy(i), xy(i + 1))
        Next
        Return g
    End Function

    ' A polygon with one ring through the points given as x1, y1, x2, y2, ..., closed here.
    Public Function MakePolygon(ParamArray xy() As Double) As Geometry
        Dim ring As New Geometry(wkbGeometryType.wkbLinearRing)
        For i As Integer = 0 To xy.Length - 2 Step 2
            ring.AddPoint_2D(xy(i), xy(i + 1))
        Next
        ring.AddPoint_2D(xy(0), xy(1))
        Dim g As New Geometry(wkbGeometryType.wkbPolygon)
        g.AddGeometry(ring)
        Return g
    End Function

    ' A 25D polygon with one ring through the points given as x1, y1, z1, x2, y2, z2, ..., closed here.
    Public Function MakePolygonZ(ParamArray xyz() As Double) As Geometry
        Dim ring As New Geometry(wkbGeometryType.wkbLinearRing)
        For i As Integer = 0 To xyz.Length - 3 Step 3
            ring.AddPoint(xyz(i), xyz(i + 1), xyz(i + 2))
        Next
        ring.AddPoint(xyz(0), xyz(1), xyz(2))
        Dim g As New Geometry(wkbGeometryType.wkbPolygon25D)
        g.AddGeometry(ring)
        Return g
    End Function

    ' A shapefile of the given geometry type with one field sField (Real or Integer) holding values.
    Public Function WriteShape(ByVal sPath As String, ByVal eGeom As wkbGeometryType, ByVal geoms() As Geometry, _
                               ByVal sField As String, ByVal eField As FieldType, ByVal values() As Double) As String
        Using ds As DataSource = Ogr.GetDriverByName("ESRI Shapefile").CreateDataSource(sPath, Nothing)
            Dim lyr As Layer = ds.CreateLayer(Path.GetFileNameWithoutExtension(sPath), Nothing, eGeom, Nothing)
            lyr.CreateField(New FieldDefn(sField, eField), 0)
            For i As Integer = 0 To geoms.Length - 1
                Using f As New Feature(lyr.GetLayerDefn())
                    If eField = FieldType.OFTInteger Then f.SetField(sField, CInt(values(i))) Else f.SetField(sField, values(i))
                    f.SetGeometry(geoms(i))
                    lyr.CreateFeature(f)
                End Using
            Next
            lyr.SyncToDisk()
        End Using
        Return sPath
    End Function

    ' The layer as gi* opens it: New clsLayer(file, value field, priority field).
    Public Function OpenLayer(ByVal sPath As String, Optional ByVal sValueField As String = "", Optional ByVal sPriority As String = "") As clsLayer
        Return New clsLayer(sPath, sValueField, sPriority)
    End Function

    ' The features of a shapefile as (geometry, value of sField) pairs, in file order.
    Public Function ReadFeatures(ByVal sPath As String, ByVal sField As String) As List(Of Tuple(Of Geometry, Double))
        Dim lst As New List(Of Tuple(Of Geometry, Double))
        Using ds As DataSource = Ogr.Open(sPath, 0)
            Dim lyr As Layer = ds.GetLayerByIndex(0)
            Dim f As Feature = lyr.GetNextFeature()
            Do Until f Is Nothing
                lst.Add(Tuple.Create(f.GetGeometryRef(), If(sField = "", 0, f.GetFieldAsDouble(sField))))
                f = lyr.GetNextFeature()
            Loop
        End Using
        Return lst
    End Function

    ' The values of the named fields of each feature of a shapefile, in file order.
    Public Function ReadFields(ByVal sPath As String, ParamArray fields() As String) As List(Of Double())
        Dim lst As New List(Of Double())
        Using ds As DataSource = Ogr.Open(sPath, 0)
            Dim lyr As Layer = ds.GetLayerByIndex(0)
            Dim f As Feature = lyr.GetNextFeature()
            Do Until f Is Nothing
                lst.Add(fields.Select(Function(n) f.GetFieldAsDouble(n)).ToArray())
                f.Dispose()
                f = lyr.GetNextFeature()
            Loop
        End Using
        Return lst
    End Function

    ' Adds a field sField (Real or Integer) to an existing shapefile and gives feature i the value values(i).
    Public Sub AddField(ByVal sPath As String, ByVal sField As String, ByVal eField As FieldType, ByVal values() As Double)
        Using ds As DataSource = Ogr.Open(sPath, 1)
            Dim lyr As Layer = ds.GetLayerByIndex(0)
            lyr.CreateField(New FieldDefn(sField, eField), 0)
            For i As Integer = 0 To values.Length - 1
                Using f As Feature = lyr.GetFeature(i)
                    If eField = FieldType.OFTInteger Then f.SetField(sField, CInt(values(i))) Else f.SetField(sField, values(i))
                    lyr.SetFeature(f)
                End Using
            Next
            lyr.SyncToDisk()
        End Using
    End Sub
End Module
End Namespace
