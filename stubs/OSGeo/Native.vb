' Stands in for GDAL's .NET bindings: the calls into Debian's libgdal (GDAL's C API) behind OSGeo.GDAL, OGR and OSR.
Imports System.Runtime.InteropServices

Namespace OSGeo
Friend Module Native
    Declare Function CPLGetLastErrorMsg Lib "libgdal.so.32" () As IntPtr
    Declare Function CPLGetLastErrorType Lib "libgdal.so.32" () As Integer
    Declare Sub CPLErrorReset Lib "libgdal.so.32" ()
    Declare Sub VSIFree Lib "libgdal.so.32" (p As IntPtr)
    ' GDAL
    Declare Sub GDALAllRegister Lib "libgdal.so.32" ()
    Declare Function GDALOpen Lib "libgdal.so.32" (path As String, access As Integer) As IntPtr
    Declare Function GDALGetDriverByName Lib "libgdal.so.32" (name As String) As IntPtr
    Declare Function GDALCreate Lib "libgdal.so.32" (drv As IntPtr, path As String, x As Integer, y As Integer, bands As Integer, type As Integer, opts As String()) As IntPtr
    Declare Function GDALCreateCopy Lib "libgdal.so.32" (drv As IntPtr, path As String, src As IntPtr, strict As Integer, opts As String(), progress As GDAL.Gdal.GDALProgressFuncDelegate, data As IntPtr) As IntPtr
    Declare Function GDALDeleteDataset Lib "libgdal.so.32" (drv As IntPtr, path As String) As Integer
    Declare Sub GDALClose Lib "libgdal.so.32" (ds As IntPtr)
    Declare Function GDALFlushCache Lib "libgdal.so.32" (ds As IntPtr) As Integer
    Declare Function GDALGetRasterXSize Lib "libgdal.so.32" (ds As IntPtr) As Integer
    Declare Function GDALGetRasterYSize Lib "libgdal.so.32" (ds As IntPtr) As Integer
    Declare Function GDALGetRasterCount Lib "libgdal.so.32" (ds As IntPtr) As Integer
    Declare Function GDALBuildOverviews Lib "libgdal.so.32" (ds As IntPtr, resampling As String, n As Integer, levels As Integer(), nBands As Integer, bands As Integer(), progress As GDAL.Gdal.GDALProgressFuncDelegate, data As IntPtr) As Integer
    Declare Function GDALGetRasterBand Lib "libgdal.so.32" (ds As IntPtr, i As Integer) As IntPtr
    Declare Function GDALGetGeoTransform Lib "libgdal.so.32" (ds As IntPtr, <[In], Out> gt As Double()) As Integer
    Declare Function GDALSetGeoTransform Lib "libgdal.so.32" (ds As IntPtr, gt As Double()) As Integer
    Declare Function GDALGetProjectionRef Lib "libgdal.so.32" (ds As IntPtr) As IntPtr
    Declare Function GDALSetProjection Lib "libgdal.so.32" (ds As IntPtr, wkt As String) As Integer
    Declare Function GDALDatasetRasterIO Lib "libgdal.so.32" (ds As IntPtr, rw As Integer, x As Integer, y As Integer, w As Integer, h As Integer, buf As IntPtr, bw As Integer, bh As Integer, type As Integer, n As Integer, map As Integer(), ps As Integer, ls As Integer, bs As Integer) As Integer
    Declare Function GDALRasterIO Lib "libgdal.so.32" (b As IntPtr, rw As Integer, x As Integer, y As Integer, w As Integer, h As Integer, buf As IntPtr, bw As Integer, bh As Integer, type As Integer, ps As Integer, ls As Integer) As Integer
    Declare Function GDALGetRasterDataType Lib "libgdal.so.32" (b As IntPtr) As Integer
    Declare Function GDALGetRasterBandXSize Lib "libgdal.so.32" (b As IntPtr) As Integer
    Declare Function GDALGetRasterBandYSize Lib "libgdal.so.32" (b As IntPtr) As Integer
    Declare Function GDALGetRasterNoDataValue Lib "libgdal.so.32" (b As IntPtr, ByRef ok As Integer) As Double
    Declare Function GDALSetRasterNoDataValue Lib "libgdal.so.32" (b As IntPtr, v As Double) As Integer
    Declare Function GDALGetRasterMinimum Lib "libgdal.so.32" (b As IntPtr, ByRef ok As Integer) As Double
    Declare Function GDALGetRasterMaximum Lib "libgdal.so.32" (b As IntPtr, ByRef ok As Integer) As Double
    Declare Function GDALComputeRasterStatistics Lib "libgdal.so.32" (b As IntPtr, approx As Integer, ByRef min As Double, ByRef max As Double, ByRef mean As Double, ByRef std As Double, progress As GDAL.Gdal.GDALProgressFuncDelegate, data As IntPtr) As Integer
    Declare Function GDALSetRasterStatistics Lib "libgdal.so.32" (b As IntPtr, min As Double, max As Double, mean As Double, std As Double) As Integer
    Declare Function GDALSetDefaultRAT Lib "libgdal.so.32" (b As IntPtr, rat As IntPtr) As Integer
    Declare Function GDALCreateRasterAttributeTable Lib "libgdal.so.32" () As IntPtr
    Declare Sub GDALDestroyRasterAttributeTable Lib "libgdal.so.32" (rat As IntPtr)
    Declare Function GDALRATCreateColumn Lib "libgdal.so.32" (rat As IntPtr, name As String, type As Integer, usage As Integer) As Integer
    Declare Function GDALRATGetRowCount Lib "libgdal.so.32" (rat As IntPtr) As Integer
    Declare Sub GDALRATSetRowCount Lib "libgdal.so.32" (rat As IntPtr, n As Integer)
    Declare Sub GDALRATSetValueAsInt Lib "libgdal.so.32" (rat As IntPtr, row As Integer, col As Integer, v As Integer)
    Declare Sub GDALRATSetValueAsDouble Lib "libgdal.so.32" (rat As IntPtr, row As Integer, col As Integer, v As Double)
    Declare Sub GDALRATSetValueAsString Lib "libgdal.so.32" (rat As IntPtr, row As Integer, col As Integer, v As String)
    ' OGR
    Declare Function OGROpen Lib "libgdal.so.32" (path As String, update As Integer, drv As IntPtr) As IntPtr
    Declare Function OGRGetDriverByName Lib "libgdal.so.32" (name As String) As IntPtr
    Declare Function OGR_Dr_CreateDataSource Lib "libgdal.so.32" (drv As IntPtr, path As String, opts As String()) As IntPtr
    Declare Function OGR_Dr_DeleteDataSource Lib "libgdal.so.32" (drv As IntPtr, path As String) As Integer
    Declare Sub OGR_DS_Destroy Lib "libgdal.so.32" (ds As IntPtr)
    Declare Function OGR_DS_GetLayer Lib "libgdal.so.32" (ds As IntPtr, i As Integer) As IntPtr
    Declare Function OGR_DS_CreateLayer Lib "libgdal.so.32" (ds As IntPtr, name As String, srs As IntPtr, type As Integer, opts As String()) As IntPtr
    Declare Function OGR_DS_ExecuteSQL Lib "libgdal.so.32" (ds As IntPtr, sql As String, filter As IntPtr, dialect As String) As IntPtr
    Declare Function OGR_DS_GetLayerCount Lib "libgdal.so.32" (ds As IntPtr) As Integer
    Declare Function OGR_DS_GetLayerByName Lib "libgdal.so.32" (ds As IntPtr, name As String) As IntPtr
    Declare Function OGR_DS_DeleteLayer Lib "libgdal.so.32" (ds As IntPtr, i As Integer) As Integer
    Declare Sub OGR_DS_ReleaseResultSet Lib "libgdal.so.32" (ds As IntPtr, l As IntPtr)
    Declare Function OGR_DS_SyncToDisk Lib "libgdal.so.32" (ds As IntPtr) As Integer
    Declare Function OGR_L_GetName Lib "libgdal.so.32" (l As IntPtr) As IntPtr
    Declare Function OGR_L_GetGeomType Lib "libgdal.so.32" (l As IntPtr) As Integer
    Declare Function OGR_L_GetSpatialRef Lib "libgdal.so.32" (l As IntPtr) As IntPtr
    Declare Function OGR_L_GetLayerDefn Lib "libgdal.so.32" (l As IntPtr) As IntPtr
    Declare Function OGR_L_GetFeatureCount Lib "libgdal.so.32" (l As IntPtr, force As Integer) As Long
    Declare Function OGR_L_GetExtent Lib "libgdal.so.32" (l As IntPtr, <[In], Out> env As Double(), force As Integer) As Integer
    Declare Function OGR_L_CreateField Lib "libgdal.so.32" (l As IntPtr, fd As IntPtr, approx As Integer) As Integer
    Declare Function OGR_L_CreateFeature Lib "libgdal.so.32" (l As IntPtr, f As IntPtr) As Integer
    Declare Function OGR_L_SetFeature Lib "libgdal.so.32" (l As IntPtr, f As IntPtr) As Integer
    Declare Function OGR_L_GetFeature Lib "libgdal.so.32" (l As IntPtr, fid As Long) As IntPtr
    Declare Function OGR_L_GetNextFeature Lib "libgdal.so.32" (l As IntPtr) As IntPtr
    Declare Sub OGR_L_ResetReading Lib "libgdal.so.32" (l As IntPtr)
    Declare Function OGR_L_SyncToDisk Lib "libgdal.so.32" (l As IntPtr) As Integer
    Declare Function OGR_L_SetAttributeFilter Lib "libgdal.so.32" (l As IntPtr, filter As String) As Integer
    Declare Function OGR_L_DeleteField Lib "libgdal.so.32" (l As IntPtr, i As Integer) As Integer
    Declare Function OGR_L_GetFIDColumn Lib "libgdal.so.32" (l As IntPtr) As IntPtr
    Declare Function OGR_L_GetGeometryColumn Lib "libgdal.so.32" (l As IntPtr) As IntPtr
    Declare Sub OGR_L_SetSpatialFilter Lib "libgdal.so.32" (l As IntPtr, g As IntPtr)
    Declare Sub OGR_L_SetSpatialFilterRect Lib "libgdal.so.32" (l As IntPtr, x0 As Double, y0 As Double, x1 As Double, y1 As Double)
    Declare Function OGR_F_Create Lib "libgdal.so.32" (fd As IntPtr) As IntPtr
    Declare Sub OGR_F_Destroy Lib "libgdal.so.32" (f As IntPtr)
    Declare Function OGR_F_Clone Lib "libgdal.so.32" (f As IntPtr) As IntPtr
    Declare Function OGR_F_GetFID Lib "libgdal.so.32" (f As IntPtr) As Long
    Declare Function OGR_F_SetFID Lib "libgdal.so.32" (f As IntPtr, fid As Long) As Integer
    Declare Function OGR_F_GetGeometryRef Lib "libgdal.so.32" (f As IntPtr) As IntPtr
    Declare Function OGR_F_SetGeometry Lib "libgdal.so.32" (f As IntPtr, g As IntPtr) As Integer
    Declare Function OGR_F_GetFieldIndex Lib "libgdal.so.32" (f As IntPtr, name As String) As Integer
    Declare Sub OGR_F_SetFieldInteger Lib "libgdal.so.32" (f As IntPtr, i As Integer, v As Integer)
    Declare Sub OGR_F_SetFieldDouble Lib "libgdal.so.32" (f As IntPtr, i As Integer, v As Double)
    Declare Sub OGR_F_SetFieldString Lib "libgdal.so.32" (f As IntPtr, i As Integer, v As String)
    Declare Function OGR_F_IsFieldSetAndNotNull Lib "libgdal.so.32" (f As IntPtr, i As Integer) As Integer
    Declare Sub OGR_F_SetFieldNull Lib "libgdal.so.32" (f As IntPtr, i As Integer)
    Declare Function OGR_F_GetFieldAsInteger Lib "libgdal.so.32" (f As IntPtr, i As Integer) As Integer
    Declare Function OGR_F_GetFieldAsDouble Lib "libgdal.so.32" (f As IntPtr, i As Integer) As Double
    Declare Function OGR_F_GetFieldAsString Lib "libgdal.so.32" (f As IntPtr, i As Integer) As IntPtr
    Declare Function OGR_FD_GetFieldCount Lib "libgdal.so.32" (fd As IntPtr) As Integer
    Declare Function OGR_FD_GetFieldDefn Lib "libgdal.so.32" (fd As IntPtr, i As Integer) As IntPtr
    Declare Function OGR_FD_GetFieldIndex Lib "libgdal.so.32" (fd As IntPtr, name As String) As Integer
    Declare Function OGR_Fld_Create Lib "libgdal.so.32" (name As String, type As Integer) As IntPtr
    Declare Sub OGR_Fld_Destroy Lib "libgdal.so.32" (fld As IntPtr)
    Declare Function OGR_Fld_GetNameRef Lib "libgdal.so.32" (fld As IntPtr) As IntPtr
    Declare Function OGR_Fld_GetType Lib "libgdal.so.32" (fld As IntPtr) As Integer
    Declare Function OGR_Fld_GetWidth Lib "libgdal.so.32" (fld As IntPtr) As Integer
    Declare Function OGR_Fld_GetPrecision Lib "libgdal.so.32" (fld As IntPtr) As Integer
    Declare Sub OGR_Fld_SetWidth Lib "libgdal.so.32" (fld As IntPtr, n As Integer)
    Declare Sub OGR_Fld_SetPrecision Lib "libgdal.so.32" (fld As IntPtr, n As Integer)
    Declare Function OGR_G_CreateGeometry Lib "libgdal.so.32" (type As Integer) As IntPtr
    Declare Sub OGR_G_DestroyGeometry Lib "libgdal.so.32" (g As IntPtr)
    Declare Sub OGR_G_AddPoint Lib "libgdal.so.32" (g As IntPtr, x As Double, y As Double, z As Double)
    Declare Sub OGR_G_AddPoint_2D Lib "libgdal.so.32" (g As IntPtr, x As Double, y As Double)
    Declare Sub OGR_G_SetPoint Lib "libgdal.so.32" (g As IntPtr, i As Integer, x As Double, y As Double, z As Double)
    Declare Sub OGR_G_GetPoint Lib "libgdal.so.32" (g As IntPtr, i As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double)
    Declare Function OGR_G_GetPointCount Lib "libgdal.so.32" (g As IntPtr) As Integer
    Declare Function OGR_G_GetX Lib "libgdal.so.32" (g As IntPtr, i As Integer) As Double
    Declare Function OGR_G_GetY Lib "libgdal.so.32" (g As IntPtr, i As Integer) As Double
    Declare Function OGR_G_GetZ Lib "libgdal.so.32" (g As IntPtr, i As Integer) As Double
    Declare Function OGR_G_AddGeometry Lib "libgdal.so.32" (g As IntPtr, part As IntPtr) As Integer
    Declare Function OGR_G_AddGeometryDirectly Lib "libgdal.so.32" (g As IntPtr, part As IntPtr) As Integer
    Declare Function OGR_G_GetGeometryCount Lib "libgdal.so.32" (g As IntPtr) As Integer
    Declare Function OGR_G_GetGeometryRef Lib "libgdal.so.32" (g As IntPtr, i As Integer) As IntPtr
    Declare Function OGR_G_GetGeometryType Lib "libgdal.so.32" (g As IntPtr) As Integer
    Declare Function OGR_G_Length Lib "libgdal.so.32" (g As IntPtr) As Double
    Declare Sub OGR_G_GetEnvelope Lib "libgdal.so.32" (g As IntPtr, <[In], Out> env As Double())
    Declare Function OGR_G_IsEmpty Lib "libgdal.so.32" (g As IntPtr) As Integer
    Declare Sub OGR_G_Segmentize Lib "libgdal.so.32" (g As IntPtr, maxLength As Double)
    Declare Function OGR_G_GetCoordinateDimension Lib "libgdal.so.32" (g As IntPtr) As Integer
    ' OSR
    Declare Function OSRNewSpatialReference Lib "libgdal.so.32" (wkt As String) As IntPtr
    Declare Function OSRReference Lib "libgdal.so.32" (srs As IntPtr) As Integer
    Declare Sub OSRRelease Lib "libgdal.so.32" (srs As IntPtr)
    Declare Function OSRExportToWkt Lib "libgdal.so.32" (srs As IntPtr, ByRef wkt As IntPtr) As Integer
    Declare Function OSRIsSameEx Lib "libgdal.so.32" (a As IntPtr, b As IntPtr, opts As String()) As Integer
    Declare Sub OSRSetAxisMappingStrategy Lib "libgdal.so.32" (srs As IntPtr, strategy As Integer)
    Declare Function OCTNewCoordinateTransformation Lib "libgdal.so.32" (src As IntPtr, dst As IntPtr) As IntPtr
    Declare Sub OCTDestroyCoordinateTransformation Lib "libgdal.so.32" (ct As IntPtr)
    Declare Function OCTTransform Lib "libgdal.so.32" (ct As IntPtr, n As Integer, <[In], Out> x As Double(), <[In], Out> y As Double(), <[In], Out> z As Double()) As Integer

    Friend Function Str(p As IntPtr) As String
        Return If(p = IntPtr.Zero, Nothing, Marshal.PtrToStringAnsi(p))
    End Function

    ' A null handle from GDAL is raised as the bindings do, with GDAL's last error message.
    Friend Function Chk(p As IntPtr) As IntPtr
        If p = IntPtr.Zero Then Throw New ApplicationException(Str(CPLGetLastErrorMsg()))
        Return p
    End Function

    ' GDAL on Windows reads either separator in a file name; here a backslash is a plain character, so it becomes "/".
    Friend Function FilePath(p As String) As String
        Return If(p Is Nothing OrElse IO.Path.DirectorySeparatorChar = "\"c, p, p.Replace("\"c, "/"c))
    End Function

    ' String lists go to GDAL as NULL-terminated char**.
    Friend Function Opts(o As String()) As String()
        Return If(o Is Nothing, Nothing, o.Concat({CStr(Nothing)}).ToArray())
    End Function

    ' Pins an array of a numeric type (listed in GDAL's DataType order, 1 to 7) and hands its address and type to io.
    Friend Function Pinned(buf As Array, cells As Integer, io As Func(Of IntPtr, Integer, Integer)) As GDAL.CPLErr
        Dim t As Integer = Array.IndexOf({TypeCode.Byte, TypeCode.UInt16, TypeCode.Int16, TypeCode.UInt32, TypeCode.Int32, TypeCode.Single, TypeCode.Double}, Type.GetTypeCode(buf.GetType.GetElementType)) + 1
        If t = 0 Then Throw New ArgumentException("Unsupported buffer type " & buf.GetType.Name)
        If buf.Length < cells Then Throw New ArgumentException("Buffer too small")
        Dim g = GCHandle.Alloc(buf, GCHandleType.Pinned)
        Try
            Return CType(io(g.AddrOfPinnedObject, t), GDAL.CPLErr)
        Finally
            g.Free()
        End Try
    End Function
End Module
End Namespace
