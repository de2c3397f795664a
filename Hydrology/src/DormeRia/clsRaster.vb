' Wraps one GDAL raster dataset together with its grid geometry: size, band count, projection, the
' six-element geotransform, cell size and the xMin/xMax/yMin/yMax box, plus one clsBand per band.
' An instance is filled either by the constructor that opens a file read-only, or by one of the
' create, createFrom and copy methods. Those methods pick a driver from the file extension through
' getFormat, derive a north-up grid, create the file and attach bands with their nodata values.
' The fill, mask and rasterize routines then move cell data through readBlock and writeBlock,
' either as one whole-grid array or in row blocks when a whole-grid array cannot be sized.
' ComputeStats, ComputeStatsAndClose or CloseDataset flush the work to the file, and the last two
' also dispose the dataset. Most methods catch exceptions, log them and return False, zero or
' Nothing; the file-opening constructor has no such guard.
Option Explicit On

Imports OSGeo.GDAL
Imports Hydrology

Namespace DormeRia
Public Class clsRaster

    ''' <summary>
    ''' Path of the file this instance created. It is set by the create, createFrom and copy methods
    ''' and read back by deleteRaster to pick the driver and the file to delete; the opening
    ''' constructor leaves it unset.
    ''' </summary>
    Protected _fileName As String

    ''' <summary>
    ''' Open GDAL dataset that all reads, writes and statistics go through, directly or through
    ''' bands taken from it. After CloseDataset or ComputeStatsAndClose it has been disposed and
    ''' must not be used again.
    ''' </summary>
    Protected _dataset As OSGeo.GDAL.Dataset
    ''' <summary>
    ''' Cell type the dataset is created with. The fill and rasterize methods branch on it and
    ''' handle only GDT_Int16, GDT_Int32 and, in most of them, GDT_Float32.
    ''' </summary>
    Protected _rasDataType As OSGeo.GDAL.DataType

    Protected _sizeX As Integer
    Protected _sizeY As Integer
    Protected _numBands As Integer
    Protected _dataProj As String
    ''' <summary>
    ''' GDAL order: top-left x, west-east pixel width, row rotation, top-left y, column rotation,
    ''' north-south pixel height (negative for north-up). The upper bound of 5 gives six elements.
    ''' </summary>
    Protected _geoTransform(5) As Double
    ''' <summary>
    ''' Taken from the west-east pixel width; the same value is used for the y direction everywhere,
    ''' so the grid is treated as having square cells.
    ''' </summary>
    Protected _cellSize As Double
    ''' <summary>
    ''' After every creating method the bounds satisfy xMax = xMin + sizeX * cellSize and yMin =
    ''' yMax - sizeY * cellSize. For example, xMin 100 with 20 columns of 5 gives xMax 200.
    ''' </summary>
    Protected _xMin As Double
    Protected _xMax As Double
    Protected _yMin As Double
    Protected _yMax As Double

    ''' <summary>
    ''' Index i holds the wrapper for GDAL band i + 1, because GDAL band numbers start at 1 while
    ''' the list starts at 0.
    ''' </summary>
    Protected _bandList As List(Of clsBand)

    ''' <summary>
    ''' Leaves an instance with no dataset and an empty band list, which the create, createFrom and
    ''' copy methods then fill; some of them append their bands to this list rather than replacing
    ''' it.
    ''' </summary>
    Public Sub New()

        _dataset = Nothing
        _numBands = 0
        _bandList = New List(Of clsBand)

    End Sub

    ''' <summary>
    ''' Opens sRasterIn read-only and copies its size, band count, projection and geotransform into
    ''' the fields, then wraps every band. Nothing is caught here, so a path GDAL cannot open, or a
    ''' file with no bands, ends in an exception that reaches the caller.
    ''' </summary>
    Public Sub New(ByVal sRasterIn As String)

        ' Drivers must be registered before Open can recognise the file's format.
        Gdal.AllRegister()
        _dataset = Gdal.Open(sRasterIn, Access.GA_ReadOnly)
        _sizeX = _dataset.RasterXSize
        _sizeY = _dataset.RasterYSize
        _numBands = _dataset.RasterCount
        _dataProj = _dataset.GetProjectionRef
        _dataset.GetGeoTransform(_geoTransform)
        ' Only the pixel width is read. The y bound below reuses it, so the derived box matches
        ' the file only for north-up, square cells.
        _cellSize = _geoTransform(1)
        _xMin = _geoTransform(0)
        _yMax = _geoTransform(3)
        ' Example: xMin 500 with 200 columns of 25 gives xMax 5500; yMax 9000 with 100 rows gives
        ' yMin 6500.
        _xMax = _xMin + (_sizeX * _cellSize)
        _yMin = _yMax - (_sizeY * _cellSize)

        _bandList = New List(Of clsBand)

        For i As Integer = 0 To _numBands - 1
            ' GetRasterBand counts from 1, hence i + 1 for list position i.
            _bandList.Add(New clsBand(_dataset.GetRasterBand(i + 1)))
        Next

        ' The first band's type stands for the whole raster, which needs at least one band to
        ' exist.
        _rasDataType = _bandList(0).dataType

    End Sub

    ''' <summary>
    ''' Like every property here, the setter only stores the value. It does not recompute the
    ''' derived bounds or the geotransform, and does not touch the file; a replaced dataset handle
    ''' is neither flushed nor disposed.
    ''' </summary>
    Public Property dataset() As Dataset

        Get
            Return _dataset
        End Get

        Set(ByVal vNewValue As Dataset)
            _dataset = vNewValue
        End Set
    End Property

    Public Property rasDataType() As DataType

        Get
            Return _rasDataType
        End Get

        Set(ByVal vNewValue As DataType)
            _rasDataType = vNewValue
        End Set
    End Property

    Public Property sizeX() As Integer

        Get
            Return _sizeX
        End Get

        Set(ByVal vNewValue As Integer)
            _sizeX = vNewValue
        End Set
    End Property

    Public Property sizeY() As Integer
        Get
            Return _sizeY
        End Get

        Set(ByVal vNewValue As Integer)
            _sizeY = vNewValue
        End Set
    End Property

    Public Property numBands() As Integer
        Get
            Return _numBands
        End Get

        Set(ByVal vNewValue As Integer)
            _numBands = vNewValue
        End Set
    End Property

    Public Property dataProj() As String
        Get
            Return _dataProj
        End Get

        Set(ByVal vNewValue As String)
            _dataProj = vNewValue
        End Set
    End Property

    Public Property cellSize() As Double
        Get
            Return _cellSize
        End Get

        Set(ByVal vNewValue As Double)
            _cellSize = vNewValue
        End Set
    End Property

    Public Property xMin() As Double
        Get
            Return _xMin
        End Get

        Set(ByVal vNewValue As Double)
            _xMin = vNewValue
        End Set
    End Property

    Public Property xMax() As Double
        Get
            Return _xMax
        End Get

        Set(ByVal vNewValue As Double)
            _xMax = vNewValue
        End Set
    End Property

    Public Property yMin() As Double
        Get
            Return _yMin
        End Get

        Set(ByVal vNewValue As Double)
            _yMin = vNewValue
        End Set
    End Property

    Public Property yMax() As Double
        Get
            Return _yMax
        End Get

        Set(ByVal vNewValue As Double)
            _yMax = vNewValue
        End Set
    End Property

    Public Property bandList() As List(Of clsBand)
        Get
            Return _bandList
        End Get
        Set(ByVal value As List(Of clsBand))
            _bandList = value
        End Set
    End Property

    ''' <summary>
    ''' Creates a new file whose grid comes straight from a caller-supplied geotransform and size,
    ''' sets its projection, and wraps each band with dNoData. It returns False when the extension
    ''' maps to no driver, or when GDAL or the wrapper throws; the exception is logged.
    ''' </summary>
    Public Function createRaster(ByVal sRaster As String, ByVal numBands As Integer, ByVal xSize As Integer, ByVal ySize As Integer, _
            ByVal dType As DataType, ByRef geoTransform() As Double, ByVal dataProj As String, ByVal dNoData As Double) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver

        Try
            ' GetDriverByName finds nothing until drivers are registered, so registration is done
            ' here rather than relying on an earlier open.
            Gdal.AllRegister()
            sFormat = getFormat(sRaster)

            ' An unrecognised extension ends the method before any field has been changed.
            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster

            _rasDataType = dType
            _numBands = numBands

            _sizeX = xSize
            _sizeY = ySize

            ' Arrays are reference types, so the field now refers to the caller's array rather
            ' than a copy. Any later element writes to _geoTransform by this instance also change
            ' that array.
            _geoTransform = geoTransform
            _dataProj = dataProj

            ' Bounds follow the same rule as the opening constructor. x and y are both derived
            ' from the pixel width, so yMin is right only when element 5 equals minus element 1.
            _cellSize = geoTransform(1)
            _xMin = _geoTransform(0)
            _yMax = _geoTransform(3)
            _xMax = _xMin + (_sizeX * _cellSize)
            _yMin = _yMax - (_sizeY * _cellSize)

            'create dataset
            _dataset = oDriver.Create(_fileName, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            _dataset.SetGeoTransform(geoTransform)
            eErr = _dataset.SetProjection(dataProj)

            _bandList = New List(Of clsBand)
            For i As Integer = 0 To (_numBands - 1)
                _bandList.Add(New clsBand(_dataset.GetRasterBand(i + 1), dNoData))
            Next

            Return True
        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8178), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds a north-up grid of dCellSize cells, anchored at the extent's lower-left corner, then
    ''' creates the file and wraps each band with dNoData. Columns and rows are counted so that the
    ''' centres of the last column and of the top row still lie inside the extent.
    ''' </summary>
    Public Function createRaster(ByVal sRaster As String, ByVal numBands As Integer, ByRef extent As clsExtent, _
            ByVal dCellSize As Double, ByVal dType As DataType, ByVal dataProj As String, ByVal dNoData As Double) As Boolean

        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim xMaxTmp As Double
        Dim yMinTmp As Double

        Try
            Gdal.AllRegister()
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster

            _numBands = numBands

            _sizeX = CInt(System.Math.Ceiling((extent.xMax - extent.xMin) / dCellSize))   'add at least 1 cell to total area, in case of ragged cells
            'check whether last column centre is less or greater than xMax
            xMaxTmp = extent.xMin + (_sizeX * dCellSize) - (dCellSize / 2)
            ' Worked example: xMin 0, xMax 10.2 and cell 1 give Ceiling 11. The 11th column's
            ' centre is at 10.5, past 10.2, so 10 columns are kept. With xMax 10.7 that centre
            ' lies inside and all 11 stay.
            If xMaxTmp > extent.xMax Then
                _sizeX = _sizeX - 1
            End If

            _sizeY = CInt(System.Math.Ceiling((extent.yMax - extent.yMin) / dCellSize))  'add at least 1 cell to total area, in case of ragged cells
            'check whether last row centre is less or greater than yMax
            yMinTmp = extent.yMin + (_sizeY * dCellSize) - (dCellSize / 2)
            ' The same test is applied to rows. Because the grid grows upward from yMin, a kept
            ' top row has its upper edge at most half a cell above extent.yMax.
            If yMinTmp > extent.yMax Then
                _sizeY = _sizeY - 1
            End If

            'geoTransform parameters
            _geoTransform(0) = extent.xMin   'top left x
            ' _geoTransform is filled element by element. If an earlier createRaster call on this
            ' instance made it share the caller's array, that array's values change here as well.
            _geoTransform(1) = dCellSize     'w-e pixel resolution
            _geoTransform(2) = 0             '0 (for north up images)
            ' Top-left y is computed upward from yMin rather than taken from extent.yMax, so the
            ' grid's bottom edge is exactly extent.yMin.
            _geoTransform(3) = extent.yMin + (_sizeY * dCellSize)    'top left y
            _geoTransform(4) = 0             '0 (for north up images)
            _geoTransform(5) = -dCellSize   'n-s pixel resolution (negative value)

            _rasDataType = dType

            _dataProj = dataProj
            _cellSize = dCellSize
            _xMin = _geoTransform(0)
            _yMax = _geoTransform(3)
            ' _xMax and _yMax are the snapped grid edges. After the centre tests above, each lies
            ' within half a cell of extent.xMax and extent.yMax.
            _xMax = _xMin + (_sizeX * _cellSize)
            _yMin = _yMax - (_sizeY * _cellSize)

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, numBands, dType, Nothing)
            _dataset.SetGeoTransform(_geoTransform)

            _bandList = New List(Of clsBand)
            For i As Integer = 0 To (_numBands - 1)
                _bandList.Add(New clsBand(_dataset.GetRasterBand(i + 1), dNoData))
            Next

            Return True

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8178), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates an empty raster covering an OGR layer, or a given extent, at dCellSize, in the
    ''' layer's spatial reference, with dNodata set on every band. The grid is anchored at its
    ''' lower-left corner and its counts are rounded up, so the right and top edges can overshoot
    ''' the source bounds by less than one cell.
    ''' </summary>
    Public Function createFromLayer(ByVal sRaster As String, ByRef hLayer As OSGeo.OGR.Layer, ByVal numBands As Integer, ByVal dCellSize As Double, _
        ByVal dNodata As Double, ByVal dType As DataType, ByRef extent As clsExtent, ByVal bAdd As Boolean) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim oBand As OSGeo.GDAL.Band
        Dim sDataProj As String
        Dim xMin As Double
        Dim xMax As Double
        Dim yMin As Double
        Dim yMax As Double
        Dim hSpatRef As OSGeo.OSR.SpatialReference
        Dim bForce As Boolean
        Dim oEnvelope As OSGeo.OGR.Envelope
        Dim iErr As Integer

        Try
            Gdal.AllRegister()
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            _numBands = numBands
            _cellSize = dCellSize
            _rasDataType = dType
            ' A Nothing extent means the layer's own bounding box is used. A given extent is taken
            ' as it is, and bAdd does not apply to it.
            If extent Is Nothing Then
                'use layer extent
                oEnvelope = New OSGeo.OGR.Envelope
                bForce = True
                ' CInt(True) is -1 in Visual Basic. OGR reads any non-zero force flag as a request
                ' to compute the extent even when that is costly.
                iErr = hLayer.GetExtent(oEnvelope, CInt(bForce))
                xMin = oEnvelope.MinX
                xMax = oEnvelope.MaxX
                yMin = oEnvelope.MinY
                yMax = oEnvelope.MaxY
                'add half cellsize for points
                If bAdd = True Then
                    ' Worked example for points spanning x 0 to 100 with 10-unit cells: xMin
                    ' becomes -5, Ceiling(105 / 10) gives 11 columns and xMax 105. The first and
                    ' last points then sit at the cell centres 0 and 100 rather than on cell
                    ' edges.
                    xMin = xMin - (dCellSize / 2)
                    yMin = yMin - (dCellSize / 2)
                End If
            Else
                'extent
                xMin = extent.xMin
                xMax = extent.xMax
                yMin = extent.yMin
                yMax = extent.yMax
            End If

            ' A layer without a spatial reference leaves the projection as an empty string, and
            ' that empty string is what gets written to the file.
            hSpatRef = hLayer.GetSpatialRef
            sDataProj = String.Empty

            If hSpatRef IsNot Nothing Then
                iErr = hSpatRef.ExportToWkt(sDataProj)
            End If

            ' Example: xMin 0, xMax 95 and cell 10 give Ceiling(9.5) = 10 columns and an _xMax of
            ' 100.
            _sizeX = CInt(System.Math.Ceiling((xMax - xMin) / dCellSize))           'add at least 1 cell to total area, in case of ragged cells
            _sizeY = CInt(System.Math.Ceiling((yMax - yMin) / dCellSize))          'add at least 1 cell to total area, in case of ragged cells
            _xMin = xMin
            _xMax = _xMin + (_sizeX * _cellSize)
            _yMin = yMin
            ' Top-left y is built upward from yMin, so any rounding surplus is added at the top of
            ' the grid.
            _yMax = yMin + (_sizeY * dCellSize)
            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = sDataProj

            'create dataset
            _dataset = oDriver.Create(_fileName, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            ' Bands are appended to whatever _bandList already holds. For an instance made with
            ' the parameterless constructor, that list starts empty.
            For i As Integer = 0 To _numBands - 1
                oBand = _dataset.GetRasterBand(i + 1)
                eErr = oBand.SetNoDataValue(dNodata)
                _bandList.Add(New clsBand(oBand))
            Next

            Return True
        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8203), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates an empty raster on exactly the source's grid and projection, but with the caller's
    ''' band count, cell type and nodata value; no cell values are copied. This and the other
    ''' createFrom and copy methods do not register GDAL drivers themselves. Registration must
    ''' already have happened, for example through the opening constructor or a createRaster call.
    ''' </summary>
    Public Function createFromRaster(ByVal sRaster As String, ByRef fromRaster As clsRaster, _
            ByVal numBands As Integer, ByVal dNodata As Double, ByVal dType As DataType) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim oBand As OSGeo.GDAL.Band

        Try
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            _numBands = numBands
            ' Grid geometry is copied from the source's fields, not re-read from its dataset, so
            ' it reflects any values set on the source through its properties.
            _cellSize = fromRaster.cellSize
            _rasDataType = dType
            _sizeX = fromRaster.sizeX
            _sizeY = fromRaster.sizeY

            _xMin = fromRaster.xMin
            _xMax = fromRaster.xMax
            _yMin = fromRaster.yMin
            _yMax = fromRaster.yMax
            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = fromRaster.dataProj

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            eErr = _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            For i As Integer = 0 To _numBands - 1
                oBand = _dataset.GetRasterBand(i + 1)
                eErr = oBand.SetNoDataValue(dNodata)
                _bandList.Add(New clsBand(oBand))
            Next

            Return True

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8234), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uses the same grid, projection and band count as the source, with a new cell type. The
    ''' nodata value is chosen from that type rather than passed in.
    ''' </summary>
    Public Function createFromRaster(ByVal sRaster As String, ByRef fromRaster As clsRaster, ByVal dType As DataType) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim oBand As OSGeo.GDAL.Band
        Dim dNoData As Double

        Try
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            _numBands = fromRaster.numBands
            _cellSize = fromRaster.cellSize
            _rasDataType = dType
            _sizeX = fromRaster.sizeX
            _sizeY = fromRaster.sizeY

            _xMin = fromRaster.xMin
            _xMax = fromRaster.xMax
            _yMin = fromRaster.yMin
            _yMax = fromRaster.yMax
            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = fromRaster.dataProj

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            eErr = _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            ' Byte, UInt16 and UInt32 get their largest value, while Int16 and Int32 get their
            ' smallest. Every other type gets Single.MinValue.
            Select Case dType
                Case DataType.GDT_Byte
                    dNoData = Byte.MaxValue
                Case DataType.GDT_Int16
                    dNoData = Int16.MinValue
                Case DataType.GDT_Int32
                    dNoData = Int32.MinValue
                Case DataType.GDT_Float32
                    dNoData = Single.MinValue
                Case DataType.GDT_Float64
                    dNoData = Single.MinValue
                Case DataType.GDT_UInt16
                    dNoData = UInt16.MaxValue
                Case DataType.GDT_UInt32
                    dNoData = UInt32.MaxValue
                Case Else
                    dNoData = Single.MinValue
            End Select

            ' Every band gets the same type-derived nodata value. For GDT_Byte that value is 255,
            ' so a cell that really holds 255 reads back as nodata.
            For i As Integer = 0 To _numBands - 1
                oBand = _dataset.GetRasterBand(i + 1)
                eErr = oBand.SetNoDataValue(dNoData)
                _bandList.Add(New clsBand(oBand))
            Next

            Return True

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8234), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates an empty raster over a window of the source grid. rExtent is widened outward to
    ''' whole source cells, so the new cells line up exactly with the source's. Cell size, type,
    ''' band count, projection and each band's nodata value come from the source.
    ''' </summary>
    Public Function createFromRaster11(ByVal sRaster As String, ByRef fromRaster As clsRaster, ByVal rExtent As clsExtent) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim dNoData As Double
        Dim oBand As OSGeo.GDAL.Band
        Dim iMaxX As Integer
        Dim iMaxY As Integer
        Dim iMinX As Integer
        Dim iMinY As Integer
        Dim oBandNew As OSGeo.GDAL.Band

        Try
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            _numBands = fromRaster.numBands
            _cellSize = fromRaster.cellSize
            _rasDataType = fromRaster.rasDataType
            'calculate raster extents
            iMinX = CInt(Math.Floor((rExtent.xMin - fromRaster.xMin) / _cellSize))
            iMinY = CInt(Math.Floor((fromRaster.yMax - rExtent.yMax) / _cellSize))
            iMaxX = CInt(Math.Ceiling((rExtent.xMax - fromRaster.xMin) / _cellSize))
            iMaxY = CInt(Math.Ceiling((fromRaster.yMax - rExtent.yMin) / _cellSize))
            _xMin = fromRaster.xMin + (_cellSize * iMinX)
            _xMax = fromRaster.xMin + (_cellSize * iMaxX)
            _yMin = fromRaster.yMax - (_cellSize * iMaxY)
            _yMax = fromRaster.yMax - (_cellSize * iMinY)
            ' The indices are not limited to the source size here, so an extent reaching beyond
            ' the source yields a grid reaching beyond it too. The overload taking bNoDataRequired
            ' caps the upper indices.
            _sizeX = iMaxX - iMinX
            _sizeY = iMaxY - iMinY

            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = fromRaster.dataProj

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            For i As Integer = 0 To _numBands - 1
                oBand = fromRaster.dataset.GetRasterBand(i + 1)
                ' The value GDAL reports for the source band is copied as it is; the has-value
                ' flag is not examined.
                oBand.GetNoDataValue(dNoData, 0)
                oBandNew = _dataset.GetRasterBand(i + 1)
                eErr = oBandNew.SetNoDataValue(dNoData)
                _bandList.Add(New clsBand(oBandNew))
            Next

            Return True

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8234), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates an empty raster over rExtent at a new cell size, keeping the source's band count,
    ''' cell type, projection and per-band nodata. The grid is anchored at the extent's lower-left
    ''' corner and rounded up to whole cells, so it is not aligned with the source cells.
    ''' </summary>
    Public Function createFromRaster(ByVal sRaster As String, ByRef fromRaster As clsRaster, ByVal rExtent As clsExtent, ByVal dCellsize As Double) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim dNoData As Double
        Dim oBand As OSGeo.GDAL.Band
        Dim oBandNew As OSGeo.GDAL.Band

        Try
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            _numBands = fromRaster.numBands
            _cellSize = dCellsize
            _rasDataType = fromRaster.rasDataType
            ' Example: extent x 0 to 95 and y 0 to 42 at cell 10 give 10 columns and 5 rows, so
            ' _xMax becomes 100 and _yMax 50. The surplus always lands on the right and at the
            ' top.
            _sizeX = CInt(Math.Ceiling((rExtent.xMax - rExtent.xMin) / dCellsize))
            _sizeY = CInt(Math.Ceiling((rExtent.yMax - rExtent.yMin) / dCellsize))

            _xMin = rExtent.xMin
            _xMax = _xMin + (_cellSize * _sizeX)
            _yMin = rExtent.yMin
            _yMax = _yMin + (_cellSize * _sizeY)

            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = fromRaster.dataProj

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            For i As Integer = 0 To _numBands - 1
                oBand = fromRaster.dataset.GetRasterBand(i + 1)
                oBand.GetNoDataValue(dNoData, 0)
                oBandNew = _dataset.GetRasterBand(i + 1)
                eErr = oBandNew.SetNoDataValue(dNoData)
                _bandList.Add(New clsBand(oBandNew))
            Next

            Return True

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8234), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Uses the same outward snapping to source cells as createFromRaster11. In addition, the upper
    ''' indices are capped at the source size, and the nodata value is checked against the GDT_Byte
    ''' range.
    ''' </summary>
    Public Function createFromRaster(ByVal sRaster As String, ByRef fromRaster As clsRaster, _
            ByVal rExtent As clsExtent, ByVal bNoDataRequired As Boolean) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim dNoData As Double
        Dim oBand As OSGeo.GDAL.Band
        Dim iMinX As Integer
        Dim iMinY As Integer
        Dim iMaxX As Integer
        Dim iMaxY As Integer
        Dim oBandNew As OSGeo.GDAL.Band

        Try
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            _numBands = fromRaster.numBands
            _cellSize = fromRaster.cellSize
            _rasDataType = fromRaster.rasDataType
            'calculate raster extents
            iMinX = CInt(Math.Floor((rExtent.xMin - fromRaster.xMin) / _cellSize))
            iMinY = CInt(Math.Floor((fromRaster.yMax - rExtent.yMax) / _cellSize))
            iMaxX = CInt(Math.Ceiling((rExtent.xMax - fromRaster.xMin) / _cellSize))
            iMaxY = CInt(Math.Ceiling((fromRaster.yMax - rExtent.yMin) / _cellSize))
            ' Capping the upper indices keeps the window from reaching past the source's right and
            ' bottom edges; for a 50-column source, a Ceiling of 53 becomes 50. The lower indices
            ' are not capped, so an extent starting left of or above the source still gives a
            ' negative iMinX or iMinY.
            If iMaxX > fromRaster.sizeX Then
                iMaxX = fromRaster.sizeX
            End If
            If iMaxY > fromRaster.sizeY Then
                iMaxY = fromRaster.sizeY
            End If
            _xMin = fromRaster.xMin + (_cellSize * iMinX)
            _xMax = fromRaster.xMin + (_cellSize * iMaxX)
            _yMin = fromRaster.yMax - (_cellSize * iMaxY)
            _yMax = fromRaster.yMax - (_cellSize * iMinY)
            _sizeX = iMaxX - iMinX
            _sizeY = iMaxY - iMinY

            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = fromRaster.dataProj

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            For i As Integer = 0 To _numBands - 1
                oBand = fromRaster.dataset.GetRasterBand(i + 1)
                oBand.GetNoDataValue(dNoData, 0)
                oBandNew = _dataset.GetRasterBand(i + 1)
                ' A Byte band cannot hold a nodata value outside 0 to 255. Example: a source
                ' nodata of -9999 with a Byte target sets 255 when bNoDataRequired is True, and
                ' sets no nodata at all when it is False. A source nodata of 0 is kept as it is.
                If _rasDataType = DataType.GDT_Byte Then
                    If dNoData >= 0 And dNoData <= 255 Then
                        eErr = oBandNew.SetNoDataValue(dNoData)
                    Else
                        If bNoDataRequired = True Then
                            eErr = oBandNew.SetNoDataValue(255)
                        End If
                    End If
                Else
                    eErr = oBandNew.SetNoDataValue(dNoData)
                End If
                _bandList.Add(New clsBand(oBandNew))
            Next

            Return True

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8234), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates an empty raster matching the source in grid, band count, cell type, projection and
    ''' per-band nodata, without copying any cell values.
    ''' </summary>
    Public Function createFromRasterEmpty(ByVal sRaster As String, ByRef fromRaster As clsRaster) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim dNoData As Double
        Dim oBand As OSGeo.GDAL.Band
        Dim oBandNew As OSGeo.GDAL.Band

        Try
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            _numBands = fromRaster.numBands
            _cellSize = fromRaster.cellSize
            _rasDataType = fromRaster.rasDataType
            _xMin = fromRaster.xMin
            _xMax = fromRaster.xMax
            _yMin = fromRaster.yMin
            _yMax = fromRaster.yMax
            _sizeX = fromRaster.sizeX
            _sizeY = fromRaster.sizeY

            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = fromRaster.dataProj

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            eErr = _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            For i As Integer = 0 To _numBands - 1
                oBand = fromRaster.dataset.GetRasterBand(i + 1)
                oBand.GetNoDataValue(dNoData, 0)
                oBandNew = _dataset.GetRasterBand(i + 1)
                eErr = oBandNew.SetNoDataValue(dNoData)
                _bandList.Add(New clsBand(oBandNew))
            Next

            Return True

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8267), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates a single-band GDT_Byte raster on the source's grid and projection, whatever the
    ''' source's band count or type.
    ''' </summary>
    Public Function createFromRasterMask(ByVal sRaster As String, ByRef fromRaster As clsRaster) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim oBand As OSGeo.GDAL.Band

        Try
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            _numBands = 1
            _cellSize = fromRaster.cellSize
            _rasDataType = DataType.GDT_Byte
            _xMin = fromRaster.xMin
            _xMax = fromRaster.xMax
            _yMin = fromRaster.yMin
            _yMax = fromRaster.yMax
            _sizeX = fromRaster.sizeX
            _sizeY = fromRaster.sizeY

            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = fromRaster.dataProj

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            For i As Integer = 0 To _numBands - 1
                oBand = _dataset.GetRasterBand(i + 1)
                ' The value 255 goes only to the two-argument clsBand constructor; this method
                ' makes no SetNoDataValue call on the GDAL band.
                _bandList.Add(New clsBand(oBand, 255))
            Next

            Return True

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8267), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates a new file with the source's grid, cell type, projection and per-band nodata, then
    ''' copies every band's cells through copyBandRows. The copy uses one whole-grid Double buffer
    ''' when the size check succeeds. Otherwise it reuses a one-row buffer for each row in turn.
    ''' </summary>
    Public Function copyFromRaster(ByVal sRaster As String, ByRef fromRaster As clsRaster) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim sFormat As String = String.Empty
        Dim oDriver As OSGeo.GDAL.Driver
        Dim oBand As OSGeo.GDAL.Band
        Dim dNodata As Double
        Dim bOK As Boolean
        Dim fArray() As Single
        Dim dArray() As Double

        Try
            sFormat = getFormat(sRaster)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)
            _fileName = sRaster
            ' The band count is read straight from the source's protected field, which Visual
            ' Basic allows between instances of the same class.
            _numBands = fromRaster._numBands
            _cellSize = fromRaster.cellSize
            _rasDataType = fromRaster.rasDataType
            _sizeX = fromRaster.sizeX
            _sizeY = fromRaster.sizeY
            _xMin = fromRaster.xMin
            _xMax = fromRaster.xMax
            _yMin = fromRaster.yMin
            _yMax = fromRaster.yMax

            'geoTransform parameters
            _geoTransform(0) = _xMin   'top left x
            _geoTransform(1) = _cellSize       'w-e pixel resolution
            _geoTransform(2) = 0               '0 (for north up images)
            _geoTransform(3) = _yMax           'top left y
            _geoTransform(4) = 0               '0 (for north up images)
            _geoTransform(5) = -_cellSize      'n-s pixel resolution (negative value)
            _dataProj = fromRaster.dataProj

            'create dataset
            _dataset = oDriver.Create(sRaster, _sizeX, _sizeY, _numBands, _rasDataType, Nothing)
            _dataset.SetGeoTransform(_geoTransform)
            eErr = _dataset.SetProjection(_dataProj)

            For j As Integer = 0 To _numBands - 1
                oBand = _dataset.GetRasterBand(j + 1)
                ' The nodata value comes from the source's clsBand wrapper rather than from its
                ' GDAL band.
                dNodata = fromRaster.bandList(j).noDataValue
                eErr = oBand.SetNoDataValue(dNodata)
                _bandList.Add(New clsBand(oBand))
            Next

            'read raster into single array 
            ReDim fArray(0)
            ' Tries to size room for the whole grid at Double width and falls back to one row at
            ' a time if that fails. Cells pass through Double whatever the raster type.
            bOK = RasterFileTools.ETR_RedimSingle(fArray, _sizeX * 2, _sizeY)

            If bOK = True Then
                ' Every band is read and written in turn.
                ReDim fArray(0)
                ' CLng keeps the cell count from overflowing Integer before it becomes the upper
                ' bound. For example, 50000 by 50000 cells is 2,500,000,000, which exceeds
                ' Integer.MaxValue.
                ReDim dArray(CLng(_sizeX) * _sizeY - 1)
                ' With yOffset 0 and ySize _sizeY, each band's whole grid is moved in a single
                ' read and a single write.
                bOK = copyBandRows(fromRaster, 0, _sizeY, dArray)
            Else
                'one row at a time
                bOK = RasterFileTools.ETR_RedimSingle(fArray, _sizeX, 1)

                If bOK = True Then
                    ' The buffer holds exactly one row, matching the ySize of 1 passed in each
                    ' call below.
                    ReDim dArray(_sizeX - 1)
                    For j As Integer = 0 To _sizeY - 1
                        ' A failed read or write in any band ends the copy at once.
                        bOK = copyBandRows(fromRaster, j, 1, dArray)

                        If bOK = False Then
                            Return bOK
                        End If

                    Next
                Else
                    Return bOK
                End If
            End If

            ' True here means every band's cells were read and written without a GDAL error code.
            Return bOK

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8310), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Copies ySize rows from yOffset of every band of fromRaster into the same band here,
    ''' through dArray.
    ''' </summary>
    Private Function copyBandRows(ByRef fromRaster As clsRaster, ByVal yOffset As Integer, ByVal ySize As Integer, ByRef dArray() As Double) As Boolean

        ' The same buffer is reused for every band, so it must hold at least _sizeX * ySize
        ' values. The source needs at least _numBands bands and the same width, since the window
        ' uses this raster's _sizeX. The first failed read or write returns False at once, leaving
        ' the bands before it already written.
        For b As Integer = 0 To _numBands - 1
            If fromRaster.bandList(b).band.ReadRaster(0, yOffset, _sizeX, ySize, dArray, _sizeX, ySize, 0, 0) <> CPLErr.CE_None Then
                Return False
            End If
            If _bandList(b).band.WriteRaster(0, yOffset, _sizeX, ySize, dArray, _sizeX, ySize, 0, 0) <> CPLErr.CE_None Then
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Writes the whole grid, from the top-left cell, into band 1 only, through the dataset-level
    ''' WriteRaster with a one-entry band map. writeArray must hold _sizeX * _sizeY values in row
    ''' order; GDAL converts them from Single to the band's cell type.
    ''' </summary>
    Friend Function WriteFloatBlock(ByRef writeArray() As Single) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim bandMap() As Integer = {1}

        Try
            eErr = _dataset.WriteRaster(0, 0, _sizeX, _sizeY, writeArray, _sizeX, _sizeY, 1, bandMap, 0, 0, 0)

            ' Zero is CPLErr.CE_None. Any other code is reported as False without a log entry.
            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8339), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same whole-grid, band-1 write as WriteFloatBlock, for Integer data.
    ''' </summary>
    Friend Function WriteIntBlock(ByRef writeArray() As Integer) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim bandMap() As Integer = {1}

        Try
            eErr = _dataset.WriteRaster(0, 0, _sizeX, _sizeY, writeArray, _sizeX, _sizeY, 1, bandMap, 0, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8339), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same whole-grid, band-1 write as WriteFloatBlock, for Int16 data.
    ''' </summary>
    Friend Function WriteShortBlock(ByRef writeArray() As Int16) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim bandMap() As Integer = {1}

        Try
            eErr = _dataset.WriteRaster(0, 0, _sizeX, _sizeY, writeArray, _sizeX, _sizeY, 1, bandMap, 0, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8339), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Computes exact statistics for band 1, stores them on the band, then flushes and disposes the
    ''' dataset. The dataset is disposed on both the success path and the statistics-failure path,
    ''' so no further reads or writes through this instance are possible afterwards.
    ''' </summary>
    Friend Function ComputeStatsAndClose() As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim dMin As Double
        Dim dMax As Double
        Dim dMean As Double
        Dim dStddev As Double

        Try
            Dim Band1 As Band = _dataset.GetRasterBand(1)

            Try
                ' Passing False for approximation makes GDAL scan every cell, which can take a
                ' while on a large grid.
                eErr = Band1.ComputeStatistics(False, dMin, dMax, dMean, dStddev, Nothing, String.Empty)
            Catch ex As System.Exception
                LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8362), False)
                ' On a statistics failure the dataset is still flushed and disposed before False
                ' is returned.
                _dataset.FlushCache()
                _dataset.Dispose()
                Return False
            End Try

            ' Band1 belongs to the dataset disposed just below, so the statistics must be stored
            ' before FlushCache and Dispose.
            eErr = Band1.SetStatistics(dMin, dMax, dMean, dStddev)
            _dataset.FlushCache()
            _dataset.Dispose()
            Return True

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8431), False)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Runs the same statistics step as ComputeStatsAndClose, but the dataset is only flushed and
    ''' stays open. The CPLErr results are not checked, so True only means that no exception was
    ''' raised.
    ''' </summary>
    Friend Function ComputeStats() As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr

        Try
            Dim dMin As Double
            Dim dMax As Double
            Dim dMean As Double
            Dim dStddev As Double
            Dim Band1 As Band

            Band1 = _dataset.GetRasterBand(1)

            eErr = Band1.ComputeStatistics(False, dMin, dMax, dMean, dStddev, Nothing, String.Empty)

            eErr = Band1.SetStatistics(dMin, dMax, dMean, dStddev)
            ' The flush pushes pending cell writes and the stored statistics toward the file while
            ' keeping the dataset open.
            _dataset.FlushCache()
            Return True

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8460), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Flushes pending writes and disposes the dataset. Any exception is swallowed and returned as
    ''' False, with nothing logged.
    ''' </summary>
    Friend Function CloseDataset() As Boolean

        Try
            _dataset.FlushCache()
            _dataset.Dispose()
            Return True
        Catch ex As System.Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes into this raster's first band the inverse of data's valid area. A cell where data
    ''' holds a value gets this raster's own nodata, and a cell where data holds nodata gets
    ''' dNewNodata. Both rasters are read from their first band over this raster's _sizeX by _sizeY
    ''' window, so data must be at least that large.
    ''' </summary>
    Friend Function ApplyMaskFrom(ByRef data As clsRaster, ByVal dNewNodata As Single) As Boolean

        Dim iOld As Boolean
        Dim iNew As Boolean
        Dim readArrayOld() As Single
        Dim readArrayNew() As Single
        Dim dNodataOld As Double
        Dim dNodataNew As Double

        Try
            dNodataOld = data.bandList(0).noDataValue
            dNodataNew = Me._bandList(0).noDataValue
            ReDim readArrayOld(_sizeX - 1)
            ReDim readArrayNew(_sizeX - 1)

            ' Rows are handled one at a time, so memory use stays at two row buffers whatever the
            ' grid size.
            For j As Integer = 0 To _sizeY - 1
                iNew = data.readBlock(0, j, _sizeX, 1, readArrayOld)
                iNew = Me.readBlock(0, j, _sizeX, 1, readArrayNew)

                For i As Integer = 0 To _sizeX - 1
                    ' The Single cell is widened to Double for the comparison. It can match only
                    ' when the nodata value is exactly representable as a Single.
                    If readArrayOld(i) <> dNodataOld Then
                        'source has data: allocate nodata
                        readArrayNew(i) = CSng(dNodataNew)
                    Else
                        'source has nodata: allocate new data value
                        readArrayNew(i) = dNewNodata
                    End If
                Next

                iNew = Me.writeBlock(0, j, _sizeX, 1, readArrayNew)
            Next

            ' The value returned is the outcome of the final row's write; the read results are not
            ' checked.
            Return iNew

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8495), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Row by row, sets each cell of this raster's first band to dValue where rMask holds data, and
    ''' to this raster's own nodata where rMask holds nodata. Nothing is read from this raster, so
    ''' its previous contents are replaced entirely. The mask must cover at least this grid.
    ''' </summary>
    Friend Function AssignValueWhereSourceValid(ByVal dValue As Single, _
                                    ByRef rMask As clsRaster, _
                                    ByRef frmR As frmRun) As Boolean

        Dim iOK As Boolean
        Dim readArray() As Single
        Dim writeArray() As Single
        Dim dNoDataVal As Double
        Dim dNoDataValNew As Double

        Try
            dNoDataVal = rMask.bandList(0).noDataValue
            dNoDataValNew = _bandList(0).noDataValue
            ReDim readArray(_sizeX - 1)
            ReDim writeArray(_sizeX - 1)

            For i As Integer = 0 To _sizeY - 1
                iOK = rMask.readBlock(0, i, _sizeX, 1, readArray)

                For j As Integer = 0 To _sizeX - 1
                    If readArray(j) = dNoDataVal Then
                        writeArray(j) = CSng(dNoDataValNew)
                    Else
                        writeArray(j) = dValue
                    End If
                Next

                iOK = Me.writeBlock(0, i, _sizeX, 1, writeArray)
            Next

            ' Only the last row's write decides the result.
            Return iOK

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8516), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets every cell of band 1 to dValue, converted to the raster's cell type. A whole-grid
    ''' buffer is tried first, with a fallback to one row at a time when that allocation check
    ''' fails. Cell types other than GDT_Int16, GDT_Int32 and GDT_Float32 take neither path and
    ''' return False.
    ''' </summary>
    Friend Function FillAllCells(ByVal dValue As Single, _
                                ByRef frmR As frmRun) As Boolean

        Dim iOK As Boolean
        Dim byteArray() As Int16
        Dim intArray() As Integer
        Dim singleArray() As Single
        Dim iPercent As Integer
        Dim iProgressPos As Integer
        Dim iProgressStep As Integer
        Dim iProgressMax As Integer

        Dim i As Integer

        Dim dValueNum As Long = 0

        ReDim intArray(1)
        ReDim singleArray(1)
        ReDim byteArray(1)

        iProgressPos = 0
        iProgressStep = 1

        Try
            ' Progress is shown only when a form is passed; with Nothing the fill runs without any
            ' display.
            If Not frmR Is Nothing Then
                LogWriter.setProgressStep(100, iProgressMax, iProgressStep)
                frmR.initStep(EmbeddedResources.GetText(7423), EmbeddedResources.GetText(7188), 0, iProgressMax, iProgressStep)
                frmR.Show()
                Application.DoEvents()
            End If

            'find out what the datatype is
            If _rasDataType = DataType.GDT_Int16 Then
                iOK = RasterFileTools.ETR_RedimShort(byteArray, _sizeX, _sizeY)
            ElseIf _rasDataType = DataType.GDT_Int32 Then
                iOK = RasterFileTools.ETR_RedimInteger(intArray, _sizeX, _sizeY)
            ElseIf _rasDataType = DataType.GDT_Float32 Then
                iOK = RasterFileTools.ETR_RedimSingle(singleArray, _sizeX, _sizeY)
            End If

            ' Success of the whole-grid sizing decides between the single read, fill and write
            ' below and the row-by-row loop in the Else branch.
            If iOK Then
                dValueNum = 0

                If _rasDataType = DataType.GDT_Int16 Then
                    ' The whole grid is read, overwritten cell by cell, and then written back in
                    ' one call.
                    iOK = Me.readBlock(0, 0, _sizeX, _sizeY, byteArray)

                    For i = 0 To byteArray.Length - 1
                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ byteArray.Length)

                            ' The bar moves only in whole steps. Example: with a step of 5 and 37
                            ' percent done, iProgressPos becomes 35 and stays there until 40 is
                            ' reached.
                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        ' CShort rounds dValue to the nearest whole number, with halves going to
                        ' the even neighbour. Outside -32768 to 32767 it throws OverflowException,
                        ' which the Catch turns into False.
                        byteArray(i) = CShort(dValue)
                        dValueNum += 1
                    Next

                    iOK = WriteShortBlock(byteArray)
                ElseIf _rasDataType = DataType.GDT_Int32 Then
                    iOK = Me.readBlock(0, 0, _sizeX, _sizeY, intArray)

                    For i = 0 To intArray.Length - 1
                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ intArray.Length)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        intArray(i) = CInt(dValue)
                        dValueNum += 1
                    Next

                    iOK = WriteIntBlock(intArray)
                ElseIf _rasDataType = DataType.GDT_Float32 Then
                    iOK = Me.readBlock(0, 0, _sizeX, _sizeY, singleArray)

                    For i = 0 To singleArray.Length - 1
                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ singleArray.Length)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        singleArray(i) = dValue
                        dValueNum += 1
                    Next

                    iOK = WriteFloatBlock(singleArray)
                End If
            Else

                ' Row mode: each row is sized, read, filled and written on its own, so memory
                ' stays at one row.
                Dim j As Integer
                dValueNum = 0

                If _rasDataType = DataType.GDT_Int16 Then
                    iOK = RasterFileTools.ETR_RedimShort(byteArray, _sizeX, 1)

                    ' In row mode the percentage counts rows done out of _sizeY rather than cells.
                    For j = 0 To _sizeY - 1
                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ _sizeY)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        iOK = Me.readBlock(0, j, _sizeX, 1, byteArray)

                        For i = 0 To _sizeX - 1

                            byteArray(i) = CShort(dValue)

                        Next

                        iOK = Me.writeBlock(0, j, _sizeX, 1, byteArray)
                        dValueNum += 1
                    Next

                ElseIf _rasDataType = DataType.GDT_Int32 Then

                    iOK = RasterFileTools.ETR_RedimInteger(intArray, _sizeX, 1)

                    For j = 0 To _sizeY - 1

                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ _sizeY)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        iOK = Me.readBlock(0, j, _sizeX, 1, intArray)

                        For i = 0 To _sizeX - 1

                            intArray(i) = CInt(dValue)

                        Next

                        iOK = Me.writeBlock(0, j, _sizeX, 1, intArray)
                        dValueNum += 1
                    Next

                ElseIf _rasDataType = DataType.GDT_Float32 Then

                    iOK = RasterFileTools.ETR_RedimSingle(singleArray, _sizeX, 1)

                    For j = 0 To _sizeY - 1

                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ _sizeY)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        iOK = Me.readBlock(0, j, _sizeX, 1, singleArray)

                        For i = 0 To _sizeX - 1

                            singleArray(i) = dValue

                        Next

                        iOK = Me.writeBlock(0, j, _sizeX, 1, singleArray)
                        dValueNum += 1
                    Next

                End If
            End If

            Return iOK

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8516), False)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Fills band 1 with whole random numbers from dMin to dMax inclusive, for GDT_Int16 and
    ''' GDT_Int32 rasters only. Any other cell type returns False without writing. The whole-grid
    ''' and row-by-row paths and the progress display work as in FillAllCells.
    ''' </summary>
    Friend Function FillRandomInRange(ByVal dMin As Integer, ByVal dMax As Integer, ByRef frmR As frmRun) As Boolean

        Dim iOK As Boolean
        Dim byteArray() As Int16
        Dim intArray() As Integer
        Dim singleArray() As Single
        Dim iPercent As Integer
        Dim iProgressPos As Integer
        Dim iProgressStep As Integer
        Dim iProgressMax As Integer
        Dim rand As New Random()
        Dim i As Integer


        Dim dValueNum As Long = 0

        ReDim singleArray(1)
        ReDim intArray(1)
        ReDim byteArray(1)

        iProgressStep = 1
        iProgressPos = 0

        Try
            If Not frmR Is Nothing Then
                LogWriter.setProgressStep(100, iProgressMax, iProgressStep)
                frmR.initStep(EmbeddedResources.GetText(7423), EmbeddedResources.GetText(7188), 0, iProgressMax, iProgressStep)
                frmR.Show()
                Application.DoEvents()
            End If

            ' Random.Next excludes its upper bound, so adding one makes dMax reachable; dMin 1 and
            ' dMax 5 become Next(1, 6), giving 1 to 5. If dMin is more than one above the original
            ' dMax, or dMax is Integer.MaxValue, an exception is raised and the Catch returns
            ' False.
            dMax = dMax + 1

            'find out what the datatype is
            If _rasDataType = DataType.GDT_Int16 Then
                iOK = RasterFileTools.ETR_RedimShort(byteArray, _sizeX, _sizeY)
            ElseIf _rasDataType = DataType.GDT_Int32 Then
                iOK = RasterFileTools.ETR_RedimInteger(intArray, _sizeX, _sizeY)
            End If

            ' For GDT_Int16 and GDT_Int32 the flow is the same as in FillAllCells: a single
            ' whole-grid pass when sizing succeeded, and otherwise one row at a time.
            If iOK Then
                dValueNum = 0

                If _rasDataType = DataType.GDT_Int16 Then
                    iOK = Me.readBlock(0, 0, _sizeX, _sizeY, byteArray)

                    For i = 0 To byteArray.Length - 1
                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ byteArray.Length)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        ' The drawn value must lie within -32768 to 32767, or CShort throws and
                        ' the method returns False.
                        byteArray(i) = CShort(rand.Next(dMin, dMax))

                        dValueNum += 1
                    Next

                    iOK = WriteShortBlock(byteArray)

                ElseIf _rasDataType = DataType.GDT_Int32 Then
                    iOK = Me.readBlock(0, 0, _sizeX, _sizeY, intArray)

                    For i = 0 To intArray.Length - 1
                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ intArray.Length)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        intArray(i) = rand.Next(dMin, dMax)
                        dValueNum += 1
                    Next

                    iOK = WriteIntBlock(intArray)

                End If

            Else

                Dim j As Integer
                dValueNum = 0

                If _rasDataType = DataType.GDT_Int16 Then
                    iOK = RasterFileTools.ETR_RedimShort(byteArray, _sizeX, 1)

                    For j = 0 To _sizeY - 1
                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ _sizeY)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        iOK = Me.readBlock(0, j, _sizeX, 1, byteArray)

                        For i = 0 To _sizeX - 1

                            byteArray(i) = CShort(rand.Next(dMin, dMax))

                        Next

                        iOK = Me.writeBlock(0, j, _sizeX, 1, byteArray)
                        dValueNum += 1
                    Next


                ElseIf _rasDataType = DataType.GDT_Int32 Then

                    iOK = RasterFileTools.ETR_RedimInteger(intArray, _sizeX, 1)

                    For j = 0 To _sizeY - 1


                        If Not frmR Is Nothing Then
                            iPercent = CInt(dValueNum * 100 \ _sizeY)

                            If iPercent - iProgressPos >= iProgressStep Then
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        iOK = Me.readBlock(0, j, _sizeX, 1, intArray)

                        For i = 0 To _sizeX - 1

                            intArray(i) = rand.Next(dMin, dMax)

                        Next

                        iOK = Me.writeBlock(0, j, _sizeX, 1, intArray)
                        dValueNum += 1
                    Next

                End If
            End If

            Return iOK

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8539), False)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' sets the cell at each x,y in deltas to its z value, to nodata or to zero
    ''' </summary>
    Friend Function RasterizePoints(ByRef deltas() As SamplePoint, ByVal bNoData As Boolean, ByVal bNull As Boolean, ByRef frmR As frmRun) As Boolean

        Dim iOK As Boolean
        Dim iPos As Integer
        Dim iPercent As Integer
        Dim iProgressPos As Integer
        Dim iProgressStep As Integer
        Dim iProgressMax As Integer
        Dim iRow As Integer
        Dim iCol As Integer
        Dim byteArray(0) As Int16
        Dim intArray(0) As Integer
        Dim singleArray(0) As Single
        Dim oBand As OSGeo.GDAL.Band
        Dim iCount As Long
        Dim iBlock As Integer
        Dim iNumBlocks As Integer
        Dim iTotalCount As Long
        Dim iYCount As Integer
        Dim iPrevblock As Integer
        Dim iYmax As Integer

        iProgressPos = 0
        iProgressStep = 1

        Try
            If Not frmR Is Nothing Then
                LogWriter.setProgressStep(100, iProgressMax, iProgressStep)
                frmR.initBar(EmbeddedResources.GetText(7188), 0, iProgressMax, iProgressStep)
            End If

            ' A whole-grid buffer of the raster's type is tried first; if the size check fails,
            ' the Else branch works through blocks of rows. Cell types other than the three
            ' handled leave iOK False and go to the block branch, where no type matches and
            ' nothing is written.
            If _rasDataType = DataType.GDT_Int16 Then
                iOK = RasterFileTools.ETR_RedimShort(byteArray, _sizeX, _sizeY)
            ElseIf _rasDataType = DataType.GDT_Int32 Then
                iOK = RasterFileTools.ETR_RedimInteger(intArray, _sizeX, _sizeY)
            ElseIf _rasDataType = DataType.GDT_Float32 Then
                iOK = RasterFileTools.ETR_RedimSingle(singleArray, _sizeX, _sizeY)
            End If

            If iOK = True Then
                '...read dataset into array
                oBand = _bandList(0).band

                If _rasDataType = DataType.GDT_Int16 Then
                    iOK = Me.readBlock(0, 0, _sizeX, _sizeY, byteArray)
                ElseIf _rasDataType = DataType.GDT_Int32 Then
                    iOK = Me.readBlock(0, 0, _sizeX, _sizeY, intArray)
                ElseIf _rasDataType = DataType.GDT_Float32 Then
                    iOK = Me.readBlock(0, 0, _sizeX, _sizeY, singleArray)
                End If

                'loop through deltas
                iCount = 0
                If iOK = True Then
                    For i As Integer = 0 To deltas.Length - 1
                        '...update progress
                        If Not frmR Is Nothing Then
                            iPercent = CInt((iCount * 100) \ deltas.Length)
                            If iPercent - iProgressPos >= iProgressStep Then
                                ' The cancel button is polled only when the percentage has
                                ' advanced a whole step. A cancel returns True without writing the
                                ' array back, so none of the points reach the file.
                                If frmR.cancelPressed = True Then
                                    LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetText(8558), EmbeddedResources.GetText(8587), False)
                                    Return True
                                End If
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If

                        ' x and y are used directly as column and row indices, of the kind
                        ' getColumn and getRow return, not as map coordinates.
                        iCol = deltas(i).x
                        iRow = deltas(i).y

                        ' Points outside the grid are skipped.
                        If iCol >= 0 And iCol < _sizeX And iRow >= 0 And iRow < _sizeY Then
                            '...compute index
                            iPos = iCol + ((iRow) * _sizeX)
                            ' bNoData takes precedence over bNull, and with neither set z is
                            ' converted to the cell type, so the integer types round it. The flat
                            ' index counts whole rows first: column 3, row 2 in a 100-column grid
                            ' is cell 203.
                            If _rasDataType = DataType.GDT_Int16 Then
                                If bNoData = True Then
                                    byteArray(iPos) = CShort(_bandList(0).noDataValue)
                                ElseIf bNull = True Then
                                    byteArray(iPos) = 0
                                Else
                                    byteArray(iPos) = CShort(deltas(i).z)
                                End If
                            ElseIf _rasDataType = DataType.GDT_Int32 Then
                                If bNoData = True Then
                                    intArray(iPos) = CInt(_bandList(0).noDataValue)
                                ElseIf bNull = True Then
                                    intArray(iPos) = 0
                                Else
                                    intArray(iPos) = CInt(deltas(i).z)
                                End If
                            ElseIf _rasDataType = DataType.GDT_Float32 Then
                                If bNoData = True Then
                                    singleArray(iPos) = CSng(_bandList(0).noDataValue)
                                ElseIf bNull = True Then
                                    singleArray(iPos) = 0
                                Else
                                    singleArray(iPos) = deltas(i).z
                                End If
                            End If
                        End If

                        iCount += 1
                    Next i
                Else
                    ' A failed whole-grid read returns False before any point is applied.
                    Return False
                End If

                '...write array back to dataset
                If _rasDataType = DataType.GDT_Int16 Then
                    iOK = Me.WriteShortBlock(byteArray)
                ElseIf _rasDataType = DataType.GDT_Int32 Then
                    iOK = Me.WriteIntBlock(intArray)
                ElseIf _rasDataType = DataType.GDT_Float32 Then
                    iOK = Me.WriteFloatBlock(singleArray)
                End If
            Else
                'loop through blocks and compute offset for all values in deltas
                iNumBlocks = 4194304 \ _sizeX
                ' Each block holds as many whole rows as fit in 4194304 cells. Example: 1000
                ' columns give 4194 rows per block, and with 10000 rows iYmax is 2, so blocks
                ' start at rows 0, 4194 and 8388, the last being 1612 rows high. A row wider than
                ' 4194304 cells gives zero rows per block, and the division then throws into the
                ' Catch.
                iYmax = _sizeY \ iNumBlocks
                iTotalCount = 0
                For iBlock = 0 To iYmax
                    '...update progress
                    If Not frmR Is Nothing Then
                        ' Cancelling returns True after the blocks already processed have been
                        ' written, so the file keeps a partial result.
                        iPercent = CInt((iTotalCount * 100) \ iYmax)
                        If iPercent - iProgressPos >= iProgressStep Then
                            If frmR.cancelPressed = True Then
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetText(8558), EmbeddedResources.GetText(8587), False)
                                Return True
                            End If
                            iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                            frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                        End If
                    End If

                    iPrevblock = iBlock * iNumBlocks
                    iYCount = iNumBlocks
                    ' The last block is trimmed to the rows that remain. When _sizeY is an exact
                    ' multiple of the block height, that final pass has zero rows.
                    If iPrevblock + iYCount > _sizeY Then iYCount = _sizeY - iPrevblock

                    If _rasDataType = DataType.GDT_Int16 Then
                        iOK = RasterFileTools.ETR_RedimShort(byteArray, _sizeX, iYCount)
                        iOK = readBlock(0, iPrevblock, _sizeX, iYCount, byteArray)
                        ' All points are scanned again for every block, so the work grows with the
                        ' number of points times the number of blocks.
                        For i As Integer = 0 To deltas.Length - 1
                            iRow = deltas(i).y
                            ' The row is tested against the block and x against the row width, so
                            ' points outside the grid columns are skipped.
                            If iRow >= iPrevblock And iRow <= iPrevblock + iNumBlocks - 1 And deltas(i).x >= 0 And deltas(i).x < _sizeX Then
                                iCol = deltas(i).x
                                ' The row is made relative to the block's first row; for example,
                                ' row 4200 in the block starting at 4194 is local row 6.
                                iPos = iCol + ((iRow - iPrevblock) * _sizeX)
                                If bNoData = True Then
                                    byteArray(iPos) = CShort(_bandList(0).noDataValue)
                                ElseIf bNull = True Then
                                    byteArray(iPos) = 0
                                Else
                                    byteArray(iPos) = CShort(deltas(i).z)
                                End If
                            End If
                        Next
                        iOK = Me.writeBlock(0, iPrevblock, _sizeX, iYCount, byteArray)
                    ElseIf _rasDataType = DataType.GDT_Int32 Then
                        iOK = RasterFileTools.ETR_RedimInteger(intArray, _sizeX, iYCount)
                        iOK = readBlock(0, iPrevblock, _sizeX, iYCount, intArray)
                        For i As Integer = 0 To deltas.Length - 1
                            iRow = deltas(i).y
                            If iRow >= iPrevblock And iRow <= iPrevblock + iNumBlocks - 1 And deltas(i).x >= 0 And deltas(i).x < _sizeX Then
                                iCol = deltas(i).x
                                iPos = iCol + ((iRow - iPrevblock) * _sizeX)
                                If bNoData = True Then
                                    intArray(iPos) = CInt(_bandList(0).noDataValue)
                                ElseIf bNull = True Then
                                    intArray(iPos) = 0
                                Else
                                    intArray(iPos) = CInt(deltas(i).z)
                                End If
                            End If
                        Next
                        iOK = Me.writeBlock(0, iPrevblock, _sizeX, iYCount, intArray)
                    ElseIf _rasDataType = DataType.GDT_Float32 Then
                        iOK = RasterFileTools.ETR_RedimSingle(singleArray, _sizeX, iYCount)
                        iOK = readBlock(0, iPrevblock, _sizeX, iYCount, singleArray)
                        For i As Integer = 0 To deltas.Length - 1
                            iRow = deltas(i).y
                            If iRow >= iPrevblock And iRow <= iPrevblock + iNumBlocks - 1 And deltas(i).x >= 0 And deltas(i).x < _sizeX Then
                                iCol = deltas(i).x
                                iPos = iCol + ((iRow - iPrevblock) * _sizeX)
                                If bNoData = True Then
                                    singleArray(iPos) = CSng(_bandList(0).noDataValue)
                                ElseIf bNull = True Then
                                    singleArray(iPos) = 0
                                Else
                                    singleArray(iPos) = deltas(i).z
                                End If
                            End If
                        Next
                        iOK = Me.writeBlock(0, iPrevblock, _sizeX, iYCount, singleArray)
                    End If
                    iTotalCount += 1
                Next
            End If

            Return iOK

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8587), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' sets the cells covered by each polygon's line ranges to the polygon's range value
    ''' </summary>
    Friend Function RasterizePolyRangesValue(ByRef polyList As List(Of clsPolyRange), ByVal bNoData As Boolean, ByRef frmR As frmRun) As Boolean

        Dim iOK As Boolean
        Dim iPos As Integer
        Dim iProgressPos As Integer
        Dim iProgressStep As Integer
        Dim iProgressMax As Integer
        Dim iRow As Integer
        Dim singleArray(1) As Single
        Dim lineRanges As List(Of clsRange)
        Dim rangeValue As Single
        Dim iPolyCount As Long
        Dim iPercentComputed As Long
        Dim iPolyRange As clsPolyRange
        Dim lineRange As clsRange
        Dim x1 As Integer
        Dim x2 As Integer
        Dim iNumBlocks As Integer
        Dim iYmax As Integer
        Dim iBlock As Integer
        Dim iPrevblock As Integer
        Dim iYCount As Integer
        Dim iX As Integer

        iProgressPos = 0
        iProgressStep = 1

        Try

            If Not frmR Is Nothing Then
                LogWriter.setProgressStep(100, iProgressMax, iProgressStep)
                frmR.initBar(EmbeddedResources.GetText(7188), 0, iProgressMax, iProgressStep)
            End If

            ' With bNoData True this 0.0 is never replaced, so every polygon writes zero.
            rangeValue = 0.0

            iOK = False

            If iOK Then
                '...read dataset into array
                iOK = readBlock(0, 0, _sizeX, _sizeY, singleArray)

                'loop through deltas
                iPolyCount = 0
                For Each iPolyRange In polyList
                    If frmR Is Nothing Then
                    Else
                        iPercentComputed = CInt((iPolyCount * 100) \ polyList.Count)
                        If iPercentComputed - iProgressPos >= iProgressStep Then
                            If frmR.cancelPressed Then
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetText(8558), EmbeddedResources.GetText(8608), False)
                                Return True
                            End If
                            iProgressPos = CInt(iPercentComputed \ iProgressStep) * iProgressStep
                            frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                        End If
                    End If

                    lineRanges = iPolyRange.lineRanges
                    If bNoData = False Then
                        rangeValue = iPolyRange.rangeValue
                    End If

                    For Each lineRange In lineRanges
                        iRow = lineRange.Row
                        x1 = lineRange.StartX
                        x2 = lineRange.EndX

                        For iX = x1 To x2
                            iPos = iX + (iRow * _sizeX)
                            singleArray(iPos) = rangeValue
                        Next
                    Next
                    iPolyCount += 1
                Next iPolyRange

                '...write array back to dataset
                iOK = writeBlock(0, 0, _sizeX, _sizeY, singleArray)
            Else
                'loop through blocks and write values to raster
                iPolyCount = 0
                ' Blocks are cut as in RasterizePoints: as many whole rows as fit in 4194304
                ' cells, with the last block trimmed.
                iNumBlocks = 4194304 \ _sizeX
                iYmax = _sizeY \ iNumBlocks
                iPolyCount = 0
                For iBlock = 0 To iYmax
                    '...update progress
                    If Not frmR Is Nothing Then
                        ' A grid that fits in one block has iYmax zero, so a fixed 50 percent is
                        ' shown instead of dividing by zero. Here iPolyCount counts blocks rather
                        ' than polygons.
                        If iYmax = 0 Then
                            iPercentComputed = 50
                        Else
                            iPercentComputed = CInt((iPolyCount * 100) \ iYmax)
                        End If
                        If iPercentComputed - iProgressPos >= iProgressStep Then
                            iProgressPos = CInt(iPercentComputed \ iProgressStep) * iProgressStep
                            frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                        End If
                    End If

                    iPrevblock = iBlock * iNumBlocks
                    iYCount = iNumBlocks
                    If iPrevblock + iYCount > _sizeY Then iYCount = _sizeY - iPrevblock
                    iOK = RasterFileTools.ETR_RedimSingle(singleArray, _sizeX, iYCount)
                    iOK = readBlock(0, iPrevblock, _sizeX, iYCount, singleArray)

                    ' Every polygon's ranges are checked against every block. Only ranges whose
                    ' row falls inside the block's rows, iPrevblock to iPrevblock + iYCount - 1,
                    ' are written.
                    For Each iPolyRange In polyList
                        lineRanges = iPolyRange.lineRanges
                        If bNoData = False Then rangeValue = iPolyRange.rangeValue
                        For Each lineRange In lineRanges
                            iRow = lineRange.Row
                            If iRow >= iPrevblock And iRow <= iPrevblock + iYCount - 1 Then
                                x1 = lineRange.StartX
                                x2 = lineRange.EndX
                                ' StartX to EndX is inclusive, and the columns are not checked
                                ' against the grid width.
                                For iX = x1 To x2
                                    iPos = iX + ((iRow - iPrevblock) * _sizeX)
                                    singleArray(iPos) = rangeValue
                                Next
                            End If
                        Next
                    Next
                    ' Cells outside every range keep the values just read, so only the covered
                    ' cells change in band 1.
                    iOK = writeBlock(0, iPrevblock, _sizeX, iYCount, singleArray)
                    iPolyCount += 1
                Next
            End If

            Return iOK

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8608), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' sets the cells covered by each polygon's line ranges to the polygon's range value, in all bands
    ''' </summary>
    Friend Function RasterizePolyRangesRows(ByRef polyList As List(Of clsPolyRange), ByVal bNoData As Boolean, _
        ByRef frmR As frmRun) As Boolean
        Dim iOK As Boolean
        Dim bProgress As Boolean
        Dim iPos As Integer
        Dim iPercent As Integer
        Dim iProgressPos As Integer
        Dim iProgressStep As Integer
        Dim iProgressMax As Integer
        Dim iRow As Integer
        Dim singleArray(1) As Single
        Dim lineRanges As List(Of clsRange)
        Dim preValue As Single
        Dim iPolyCount As Long
        Dim iPolyRange As clsPolyRange
        Dim lineRange As clsRange
        Dim x1 As Integer
        Dim x2 As Integer
        Dim rasX As Integer
        Dim iNumBlocks As Integer
        Dim iYmax As Integer
        Dim iBlock As Integer
        Dim iPrevblock As Integer
        Dim iYCount As Integer
        Dim iX As Integer

        bProgress = False
        iProgressStep = 1

        Try
            If Not frmR Is Nothing Then
                bProgress = True
            End If

            If bProgress Then
                LogWriter.setProgressStep(100, iProgressMax, iProgressStep)
                frmR.initStep(EmbeddedResources.GetText(7423), EmbeddedResources.GetText(7188), 0, iProgressMax, iProgressStep)
                frmR.Show()
                Application.DoEvents()
            End If

            preValue = 0.0

            '...read dataset into array
            iOK = RasterFileTools.ETR_RedimSingle(singleArray, _sizeX, _sizeY)

            ' When the whole grid fits, band 1 is read and every polygon is applied, and the array
            ' then serves band 1; otherwise the same work is repeated block by block. With bNoData
            ' True preValue stays 0.0, and every covered cell in every band becomes zero.
            If iOK Then
                iOK = readBlock(0, 0, _sizeX, _sizeY, singleArray)
                'loop through deltas
                iPolyCount = 0
                ' After this loop preValue holds the last polygon's value. applyPolyRanges starts
                ' from it, which matters only when bNoData is True, where it is still 0.0.
                For Each iPolyRange In polyList
                    If bProgress Then
                        iPercent = CInt((iPolyCount * 100) \ polyList.Count)
                        If iPercent - iProgressPos >= iProgressStep Then
                            If frmR.cancelPressed = True Then
                                LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetText(8558), EmbeddedResources.GetText(8639), False)
                                Return True
                            End If
                            iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                            frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                        End If
                    End If
                    lineRanges = iPolyRange.lineRanges
                    If bNoData = False Then preValue = iPolyRange.rangeValue
                    For Each lineRange In lineRanges
                        iRow = lineRange.Row
                        x1 = lineRange.StartX
                        x2 = lineRange.EndX
                        For iX = x1 To x2
                            '...compute index
                            iPos = iX + (iRow * _sizeX)
                            singleArray(iPos) = preValue
                        Next
                    Next
                    iPolyCount += 1
                Next iPolyRange
                '...write array back to dataset
                For rasX = 0 To _numBands - 1
                    ' Each further band is read in turn and gets the same polygon ranges written
                    ' over its own cells.
                    If rasX > 0 Then
                        iOK = readBlock(0, 0, _sizeX, _sizeY, rasX, singleArray)
                        applyPolyRanges(polyList, bNoData, preValue, 0, _sizeY, singleArray)
                    End If
                    ' rasX is a zero-based index into _bandList. Band 0 is written from the array
                    ' built above, without a fresh read.
                    iOK = writeBlock(0, 0, _sizeX, _sizeY, rasX, singleArray)
                Next
            Else
                'loop through blocks and write values to raster
                iPolyCount = 0
                ' Blocks are sized as in RasterizePoints. Within each block, band 1 is patched
                ' first, then each further band is read, patched and written for the same rows
                ' before the next block starts.
                iNumBlocks = 4194304 \ _sizeX
                iYmax = _sizeY \ iNumBlocks
                For iBlock = 0 To iYmax
                    iPrevblock = iBlock * iNumBlocks
                    iYCount = iNumBlocks
                    If iPrevblock + iYCount > _sizeY Then iYCount = _sizeY - iPrevblock
                    iOK = RasterFileTools.ETR_RedimSingle(singleArray, _sizeX, iYCount)
                    iOK = readBlock(0, iPrevblock, _sizeX, iYCount, singleArray)
                    For Each iPolyRange In polyList
                        '...update progress
                        If bProgress Then
                            iPercent = CInt((iPolyCount * 100) \ polyList.Count)
                            If iPercent - iProgressPos >= iProgressStep Then
                                ' Cancelling returns True. Blocks finished earlier stay written,
                                ' and the current block is dropped.
                                If frmR.cancelPressed Then
                                    LogWriter.ETR_WriteLogEntry(EmbeddedResources.GetText(8558), EmbeddedResources.GetText(8639), False)
                                    Return True
                                End If
                                iProgressPos = (iPercent \ iProgressStep) * iProgressStep
                                frmR.updateProgress("", iProgressPos.ToString + EmbeddedResources.GetText(7400), iProgressPos)
                            End If
                        End If
                        lineRanges = iPolyRange.lineRanges
                        If bNoData = False Then preValue = iPolyRange.rangeValue
                        For Each lineRange In lineRanges
                            iRow = lineRange.Row
                            If iRow >= iPrevblock And iRow <= iPrevblock + iYCount - 1 Then
                                x1 = lineRange.StartX
                                x2 = lineRange.EndX
                                For iX = x1 To x2
                                    iPos = iX + ((iRow - iPrevblock) * _sizeX)
                                    singleArray(iPos) = preValue
                                Next
                            End If
                        Next
                        iPolyCount += 1
                    Next
                    For rasX = 0 To _numBands - 1
                        ' Each further band's block is read in turn and gets the same polygon
                        ' ranges written over its own cells.
                        If rasX > 0 Then
                            iOK = readBlock(0, iPrevblock, _sizeX, iYCount, rasX, singleArray)
                            applyPolyRanges(polyList, bNoData, preValue, iPrevblock, iYCount, singleArray)
                        End If
                        iOK = writeBlock(0, iPrevblock, _sizeX, iYCount, rasX, singleArray)
                    Next
                Next
            End If

            Return iOK
        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8639), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes each polygon's ranges that fall in rows iFirstRow to iFirstRow + iYCount - 1 into
    ''' singleArray.
    ''' </summary>
    Private Sub applyPolyRanges(ByRef polyList As List(Of clsPolyRange), ByVal bNoData As Boolean, ByVal preValue As Single, _
        ByVal iFirstRow As Integer, ByVal iYCount As Integer, ByRef singleArray() As Single)

        ' fValue starts at preValue and is replaced by each polygon's rangeValue only when bNoData
        ' is False.
        Dim fValue As Single = preValue

        For Each iPolyRange As clsPolyRange In polyList
            If bNoData = False Then fValue = iPolyRange.rangeValue
            For Each lineRange As clsRange In iPolyRange.lineRanges
                ' Rows outside the window are skipped, but StartX and EndX are not checked. A
                ' column below 0, or at or above _sizeX, lands in a neighbouring row of the flat
                ' array; for example, column -1 on local row 2 writes the last cell of local row
                ' 1. At either end of the array it throws IndexOutOfRangeException.
                If lineRange.Row >= iFirstRow And lineRange.Row <= iFirstRow + iYCount - 1 Then
                    For iX As Integer = lineRange.StartX To lineRange.EndX
                        ' Example: row 10 in a window starting at row 8, with 100 columns and
                        ' column 5, is index 205.
                        singleArray(iX + ((lineRange.Row - iFirstRow) * _sizeX)) = fValue
                    Next
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Reads a window of the band at zero-based bandIndex into readArray, which must hold xSize *
    ''' ySize values in row order. GDAL converts from the band's cell type to Single. An index past
    ''' the band list throws, which is logged and returned as False.
    ''' </summary>
    Public Function readBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
        ByVal xSize As Integer, ByVal ySize As Integer, _
        ByVal bandIndex As Integer, ByRef readArray() As Single) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim oBand As OSGeo.GDAL.Band

        Try
            oBand = _bandList(bandIndex).band

            eErr = oBand.ReadRaster(xOffset, yOffset, xSize, ySize, readArray, xSize, ySize, 0, 0)

            ' Zero is CE_None; other GDAL codes become False without a log entry.
            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8676), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same read as the bandIndex overload, always from the first band.
    ''' </summary>
    Public Function readBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
    ByVal xSize As Integer, ByVal ySize As Integer, _
    ByRef readArray() As Single) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim oBand As OSGeo.GDAL.Band

        Try
            oBand = _bandList(0).band

            eErr = oBand.ReadRaster(xOffset, yOffset, xSize, ySize, readArray, xSize, ySize, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8676), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' First-band read into Integer; GDAL converts the band's values to the array's type.
    ''' </summary>
    Public Function readBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
                           ByVal xSize As Integer, ByVal ySize As Integer, _
                           ByRef readArray() As Integer) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim oBand As OSGeo.GDAL.Band

        Try
            oBand = _bandList(0).band
            eErr = oBand.ReadRaster(xOffset, yOffset, xSize, ySize, readArray, xSize, ySize, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8676), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' First-band read into Int16, with GDAL converting from the band's cell type.
    ''' </summary>
    Public Function readBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
                          ByVal xSize As Integer, ByVal ySize As Integer, _
                          ByRef readArray() As Int16) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim oBand As OSGeo.GDAL.Band

        Try
            oBand = _bandList(0).band
            eErr = oBand.ReadRaster(xOffset, yOffset, xSize, ySize, readArray, xSize, ySize, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8676), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' First-band read into Byte, with GDAL converting from the band's cell type.
    ''' </summary>
    Public Function readBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
            ByVal xSize As Integer, ByVal ySize As Integer, _
            ByRef readArray() As Byte) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim oBand As OSGeo.GDAL.Band

        Try
            oBand = _bandList(0).band
            eErr = oBand.ReadRaster(xOffset, yOffset, xSize, ySize, readArray, xSize, ySize, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8676), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes a window into band 1 through the dataset-level WriteRaster, with a band map naming
    ''' only band 1. writeArray must hold xSize * ySize values in row order. Other bands need the
    ''' bandIndex overload.
    ''' </summary>
    Public Function writeBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
                                ByVal xSize As Integer, ByVal ySize As Integer, _
                                ByRef writeArray() As Single) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim iNumBands As Integer = 1
        Dim bandMap() As Integer = {1}

        Try
            eErr = _dataset.WriteRaster(xOffset, yOffset, xSize, ySize, writeArray, xSize, ySize, iNumBands, bandMap, 0, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8695), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the window into the band at zero-based bandIndex through its clsBand's GDAL band. It
    ''' is the counterpart of the bandIndex readBlock, and RasterizePolyRangesRows uses it to update
    ''' every band.
    ''' </summary>
    Public Function writeBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
           ByVal xSize As Integer, ByVal ySize As Integer, _
           ByVal bandIndex As Integer, ByRef writeArray() As Single) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim oBand As OSGeo.GDAL.Band

        Try
            oBand = _bandList(bandIndex).band
            eErr = oBand.WriteRaster(xOffset, yOffset, xSize, ySize, writeArray, xSize, ySize, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8695), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Integer version of the band-1 window write.
    ''' </summary>
    Public Function writeBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
                                ByVal xSize As Integer, ByVal ySize As Integer, _
                                ByRef writeArray() As Integer) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim iNumBands As Integer = 1
        Dim bandMap() As Integer = {1}

        Try
            eErr = _dataset.WriteRaster(xOffset, yOffset, xSize, ySize, writeArray, xSize, ySize, iNumBands, bandMap, 0, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8695), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Int16 version of the band-1 window write.
    ''' </summary>
    Public Function writeBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
                               ByVal xSize As Integer, ByVal ySize As Integer, _
                               ByRef writeArray() As Int16) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim iNumBands As Integer = 1
        Dim bandMap() As Integer = {1}

        Try
            eErr = _dataset.WriteRaster(xOffset, yOffset, xSize, ySize, writeArray, xSize, ySize, iNumBands, bandMap, 0, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8695), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Byte version of the band-1 window write.
    ''' </summary>
    Public Function writeBlock(ByVal xOffset As Integer, ByVal yOffset As Integer, _
                               ByVal xSize As Integer, ByVal ySize As Integer, _
                               ByRef writeArray() As Byte) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr
        Dim iNumBands As Integer = 1
        Dim bandMap() As Integer = {1}

        Try
            eErr = _dataset.WriteRaster(xOffset, yOffset, xSize, ySize, writeArray, xSize, ySize, iNumBands, bandMap, 0, 0, 0)

            If eErr = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8695), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Converts a map x to a zero-based column by flooring its distance from xMin in whole cells;
    ''' xMin 100, cell 10 and x 125 give Floor(2.5) = 2. A value on or outside either edge returns
    ''' 0, the same as a genuine first column, so a caller cannot tell the two apart.
    ''' </summary>
    Public Function getColumn(ByRef xCoor As Double) As Integer

        Try
            If xCoor > _xMin And xCoor < _xMax Then
                Return CInt(Math.Floor((xCoor - _xMin) / _cellSize))
            Else
                Return 0
            End If
        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8716), False)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Converts a map y to a zero-based row counted down from the top, because rows run north to
    ''' south. Example: yMin 0, yMax 50, 5 rows of 10 and y 12 give Floor(1.2) = 1, so the row is 5
    ''' - 1 - 1 = 3, the band from 10 to 20. Edge and outside values return 0, which is also the top
    ''' row.
    ''' </summary>
    Public Function getRow(ByRef yCoor As Double) As Integer

        Try
            If yCoor > _yMin And yCoor < _yMax Then
                Return CInt(_sizeY - Math.Floor((yCoor - _yMin) / _cellSize)) - 1
            Else
                Return 0
            End If
        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8735), False)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Recomputes exact band-1 statistics on every call and returns only the maximum, without
    ''' storing the statistics on the band. A failure returns 0, which cannot be told apart from a
    ''' real maximum of 0.
    ''' </summary>
    Public Function getMaxValue() As Double

        Dim eErr As OSGeo.GDAL.CPLErr

        Try
            Dim dMin As Double
            Dim dMax As Double
            Dim dMean As Double
            Dim dStddev As Double
            Dim Band1 As Band = _dataset.GetRasterBand(1)
            eErr = Band1.ComputeStatistics(False, dMin, dMax, dMean, dStddev, Nothing, String.Empty)

            Return dMax

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8748), False)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same full statistics pass as getMaxValue, returning the minimum, with 0 on failure.
    ''' </summary>
    Public Function getMinValue() As Double

        Dim eErr As OSGeo.GDAL.CPLErr

        Try
            Dim dMin As Double
            Dim dMax As Double
            Dim dMean As Double
            Dim dStddev As Double
            Dim Band1 As Band = _dataset.GetRasterBand(1)
            eErr = Band1.ComputeStatistics(False, dMin, dMax, dMean, dStddev, Nothing, String.Empty)
            Return dMin

        Catch ex As Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8771), False)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Fills the four ByRef values with exact statistics for the zero-based bandNo, which is GDAL
    ''' band bandNo + 1. True means no exception was raised; the CPLErr returned is not examined.
    ''' </summary>
    Public Function getStatValues(ByRef minVal As Double, ByRef maxVal As Double, ByRef meanVal As Double, ByRef stdevVal As Double, ByVal bandNo As Integer) As Boolean

        Dim eErr As OSGeo.GDAL.CPLErr

        Try
            Dim Band1 As Band = _dataset.GetRasterBand(bandNo + 1)
            eErr = Band1.ComputeStatistics(False, minVal, maxVal, meanVal, stdevVal, Nothing, String.Empty)
            Return True

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8794), False)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns a new clsExtent built from the four bound values, which are Doubles, so changing the
    ''' result does not affect this raster.
    ''' </summary>
    Public Function getExtent() As clsExtent

        Dim oExtent As clsExtent = Nothing

        Try
            oExtent = New clsExtent(_xMin, _xMax, _yMin, _yMax)
            Return oExtent

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8821), False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Maps a file's extension to a GDAL driver name. The extension, with its leading dot, is
    ''' upper-cased and compared against five resource strings, each paired with a driver-name
    ''' resource. An unmatched extension, or a Nothing path that makes ToUpper throw, gives an empty
    ''' string, which every caller treats as failure.
    ''' </summary>
    Private Function getFormat(ByVal sRaster As String) As String

        Dim sExt As String

        Try
            sExt = System.IO.Path.GetExtension(sRaster).ToUpper()

            If sExt = EmbeddedResources.GetText(8840) Then
                Return EmbeddedResources.GetText(8849)
            ElseIf sExt = EmbeddedResources.GetText(8858) Then
                Return EmbeddedResources.GetText(8867)
            ElseIf sExt = EmbeddedResources.GetText(8874) Then
                Return EmbeddedResources.GetText(8883)
            ElseIf sExt = EmbeddedResources.GetText(8890) Then
                Return EmbeddedResources.GetText(8899)
            ElseIf sExt = EmbeddedResources.GetText(8910) Then
                Return EmbeddedResources.GetText(8919)
            Else
                Return String.Empty
            End If
        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8926), False)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Deletes the file at _fileName through the driver matching its extension. An instance opened
    ''' through the file constructor never sets _fileName, so getFormat yields an empty string and
    ''' False is returned.
    ''' </summary>
    Public Function deleteRaster() As Boolean

        Dim oDriver As OSGeo.GDAL.Driver
        Dim sFormat As String = String.Empty
        Dim iError As Integer
        Dim sFile As String

        Try
            sFile = _fileName
            sFormat = getFormat(sFile)

            If sFormat = String.Empty Then
                Return False
            End If

            oDriver = Gdal.GetDriverByName(sFormat)

            If oDriver Is Nothing Then
                Return False
            End If

            iError = oDriver.Delete(sFile)
            ' Zero is CE_None, the driver's success code.
            Return iError = 0

        Catch ex As System.Exception
            LogWriter.ETR_WriteLogEntry(ex.Message + LogWriter.NewLineText(), EmbeddedResources.GetText(8953), False)
            Return False
        End Try

    End Function

End Class
End Namespace
