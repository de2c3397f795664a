' Stands in for GDAL's .NET bindings, namespace OSGeo.GDAL (rasters), done by Debian's libgdal through its C API.
Namespace OSGeo.GDAL
Public Enum DataType
    GDT_Unknown = 0 : GDT_Byte = 1 : GDT_UInt16 = 2 : GDT_Int16 = 3 : GDT_UInt32 = 4 : GDT_Int32 = 5 : GDT_Float32 = 6 : GDT_Float64 = 7
End Enum
Public Enum CPLErr
    CE_None = 0 : CE_Debug = 1 : CE_Warning = 2 : CE_Failure = 3 : CE_Fatal = 4
End Enum
Public Enum Access
    GA_ReadOnly = 0 : GA_Update = 1
End Enum
Public Enum RATFieldType
    GFT_Integer = 0 : GFT_Real = 1 : GFT_String = 2
End Enum
Public Enum RATFieldUsage
    GFU_Generic = 0 : GFU_PixelCount = 1 : GFU_MinMax = 5
End Enum

Public Class Gdal
    Public Delegate Function GDALProgressFuncDelegate(Complete As Double, Message As IntPtr, Data As IntPtr) As Integer
    Public Shared Sub AllRegister()
        GDALAllRegister()
    End Sub
    Public Shared Function Open(utf8_path As String, eAccess As Access) As Dataset
        Return New Dataset(Chk(GDALOpen(FilePath(utf8_path), eAccess)))
    End Function
    Public Shared Function GetDriverByName(name As String) As Driver
        Dim h = GDALGetDriverByName(name)
        Return If(h = IntPtr.Zero, Nothing, New Driver With {.h = h})
    End Function
End Class

Public Class Driver
    Friend h As IntPtr
    Public Function Create(utf8_path As String, xsize As Integer, ysize As Integer, bands As Integer, eType As DataType, options As String()) As Dataset
        Return New Dataset(Chk(GDALCreate(h, FilePath(utf8_path), xsize, ysize, bands, eType, Opts(options))))
    End Function
    Public Function CreateCopy(utf8_path As String, src As Dataset, strict As Integer, options As String(), callback As Gdal.GDALProgressFuncDelegate, callback_data As String) As Dataset
        Return New Dataset(Chk(GDALCreateCopy(h, FilePath(utf8_path), src.h, strict, Opts(options), callback, IntPtr.Zero)))
    End Function
    Public Function Delete(utf8_path As String) As Integer
        Return GDALDeleteDataset(h, FilePath(utf8_path))
    End Function
End Class

Public Class Dataset
    Implements IDisposable
    Friend h As IntPtr
    Friend Sub New(handle As IntPtr)
        h = handle
    End Sub
    Public ReadOnly Property RasterXSize As Integer
        Get
            Return GDALGetRasterXSize(h)
        End Get
    End Property
    Public ReadOnly Property RasterYSize As Integer
        Get
            Return GDALGetRasterYSize(h)
        End Get
    End Property
    Public ReadOnly Property RasterCount As Integer
        Get
            Return GDALGetRasterCount(h)
        End Get
    End Property
    Public Function GetRasterBand(nBand As Integer) As Band
        Dim b = GDALGetRasterBand(h, nBand)
        Return If(b = IntPtr.Zero, Nothing, New Band With {.h = b, .ds = Me})
    End Function
    Public Sub GetGeoTransform(argout As Double())
        GDALGetGeoTransform(h, argout)
    End Sub
    Public Function SetGeoTransform(argin As Double()) As CPLErr
        Return GDALSetGeoTransform(h, argin)
    End Function
    Public Function GetProjectionRef() As String
        Return Str(GDALGetProjectionRef(h))
    End Function
    Public Function SetProjection(prj As String) As CPLErr
        Return GDALSetProjection(h, prj)
    End Function
    Public Function WriteRaster(xOff As Integer, yOff As Integer, xSize As Integer, ySize As Integer, buffer As Array, buf_xSize As Integer, buf_ySize As Integer,
                                bandCount As Integer, bandMap As Integer(), pixelSpace As Integer, lineSpace As Integer, bandSpace As Integer) As CPLErr
        Return Pinned(buffer, buf_xSize * buf_ySize * bandCount, Function(p, t) GDALDatasetRasterIO(h, 1, xOff, yOff, xSize, ySize, p, buf_xSize, buf_ySize, t, bandCount, bandMap, pixelSpace, lineSpace, bandSpace))
    End Function
    Public Sub FlushCache()
        GDALFlushCache(h)
    End Sub
    ' Overviews of all bands at the given decimation factors.
    Public Function BuildOverviews(resampling As String, overviewlist As Integer(), callback As Gdal.GDALProgressFuncDelegate, callback_data As String) As Integer
        Return GDALBuildOverviews(h, resampling, overviewlist.Length, overviewlist, 0, Nothing, callback, IntPtr.Zero)
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        If h <> IntPtr.Zero Then GDALClose(h) : h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class

Public Class Band
    Friend h As IntPtr
    Friend ds As Dataset
    Public ReadOnly Property DataType As DataType
        Get
            Return GDALGetRasterDataType(h)
        End Get
    End Property
    Public ReadOnly Property XSize As Integer
        Get
            Return GDALGetRasterBandXSize(h)
        End Get
    End Property
    Public ReadOnly Property YSize As Integer
        Get
            Return GDALGetRasterBandYSize(h)
        End Get
    End Property
    Public Function ReadRaster(xOff As Integer, yOff As Integer, xSize As Integer, ySize As Integer, buffer As Array, buf_xSize As Integer, buf_ySize As Integer, pixelSpace As Integer, lineSpace As Integer) As CPLErr
        Return Pinned(buffer, buf_xSize * buf_ySize, Function(p, t) GDALRasterIO(h, 0, xOff, yOff, xSize, ySize, p, buf_xSize, buf_ySize, t, pixelSpace, lineSpace))
    End Function
    Public Function WriteRaster(xOff As Integer, yOff As Integer, xSize As Integer, ySize As Integer, buffer As Array, buf_xSize As Integer, buf_ySize As Integer, pixelSpace As Integer, lineSpace As Integer) As CPLErr
        Return Pinned(buffer, buf_xSize * buf_ySize, Function(p, t) GDALRasterIO(h, 1, xOff, yOff, xSize, ySize, p, buf_xSize, buf_ySize, t, pixelSpace, lineSpace))
    End Function
    Public Sub GetNoDataValue(ByRef val As Double, ByRef hasval As Integer)
        val = GDALGetRasterNoDataValue(h, hasval)
    End Sub
    Public Function SetNoDataValue(d As Double) As CPLErr
        Return GDALSetRasterNoDataValue(h, d)
    End Function
    Public Sub GetMinimum(ByRef val As Double, ByRef hasval As Integer)
        val = GDALGetRasterMinimum(h, hasval)
    End Sub
    Public Sub GetMaximum(ByRef val As Double, ByRef hasval As Integer)
        val = GDALGetRasterMaximum(h, hasval)
    End Sub
    Public Function ComputeStatistics(approx_ok As Boolean, ByRef min As Double, ByRef max As Double, ByRef mean As Double, ByRef stddev As Double,
                                      callback As Gdal.GDALProgressFuncDelegate, callback_data As String) As CPLErr
        Return GDALComputeRasterStatistics(h, If(approx_ok, 1, 0), min, max, mean, stddev, callback, IntPtr.Zero)
    End Function
    Public Function SetStatistics(min As Double, max As Double, mean As Double, stddev As Double) As CPLErr
        Return GDALSetRasterStatistics(h, min, max, mean, stddev)
    End Function
    Public Function SetDefaultRAT(table As RasterAttributeTable) As Integer
        Return GDALSetDefaultRAT(h, table.h)
    End Function
End Class

Public Class RasterAttributeTable
    Implements IDisposable
    Friend h As IntPtr = GDALCreateRasterAttributeTable()
    Public Function CreateColumn(pszName As String, eType As RATFieldType, eUsage As RATFieldUsage) As Integer
        Return GDALRATCreateColumn(h, pszName, eType, eUsage)
    End Function
    Public Function GetRowCount() As Integer
        Return GDALRATGetRowCount(h)
    End Function
    Public Sub SetRowCount(count As Integer)
        GDALRATSetRowCount(h, count)
    End Sub
    Public Sub SetValueAsInt(iRow As Integer, iField As Integer, nValue As Integer)
        GDALRATSetValueAsInt(h, iRow, iField, nValue)
    End Sub
    Public Sub SetValueAsDouble(iRow As Integer, iField As Integer, dfValue As Double)
        GDALRATSetValueAsDouble(h, iRow, iField, dfValue)
    End Sub
    Public Sub SetValueAsString(iRow As Integer, iField As Integer, pszValue As String)
        GDALRATSetValueAsString(h, iRow, iField, pszValue)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        If h <> IntPtr.Zero Then GDALDestroyRasterAttributeTable(h) : h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class
End Namespace
