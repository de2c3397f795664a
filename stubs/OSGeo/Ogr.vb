' Stands in for GDAL's .NET bindings, namespace OSGeo.OGR (vector data), done by Debian's libgdal through its C API.
Namespace OSGeo.OGR
Public Enum wkbGeometryType
    wkbUnknown = 0 : wkbPoint = 1 : wkbLineString = 2 : wkbPolygon = 3 : wkbMultiPoint = 4 : wkbMultiLineString = 5 : wkbMultiPolygon = 6
    wkbLinearRing = 101
    wkbPoint25D = &H80000001 : wkbLineString25D = &H80000002 : wkbPolygon25D = &H80000003 : wkbMultiPoint25D = &H80000004 : wkbMultiLineString25D = &H80000005 : wkbMultiPolygon25D = &H80000006
End Enum
Public Enum FieldType
    OFTInteger = 0 : OFTReal = 2 : OFTString = 4 : OFTDate = 9 : OFTDateTime = 11 : OFTInteger64 = 12
End Enum

Public Class Ogr
    Public Shared Sub RegisterAll()
        GDALAllRegister()
    End Sub
    ' Like the bindings, a file that OGR cannot open gives Nothing.
    Public Shared Function Open(utf8_path As String, update As Integer) As DataSource
        Dim h = OGROpen(FilePath(utf8_path), update, IntPtr.Zero)
        Return If(h = IntPtr.Zero, Nothing, New DataSource With {.h = h})
    End Function
    Public Shared Function GetDriverByName(name As String) As Driver
        Dim h = OGRGetDriverByName(name)
        Return If(h = IntPtr.Zero, Nothing, New Driver With {.h = h})
    End Function
End Class

Public Class Driver
    Friend h As IntPtr
    Public Function CreateDataSource(utf8_path As String, options As String()) As DataSource
        Return New DataSource With {.h = Chk(OGR_Dr_CreateDataSource(h, FilePath(utf8_path), Opts(options)))}
    End Function
    Public Function DeleteDataSource(utf8_path As String) As Integer
        Return OGR_Dr_DeleteDataSource(h, FilePath(utf8_path))
    End Function
End Class

Public Class DataSource
    Implements IDisposable
    Friend h As IntPtr
    Public Function GetLayerByIndex(index As Integer) As Layer
        Dim l = OGR_DS_GetLayer(h, index)
        Return If(l = IntPtr.Zero, Nothing, New Layer With {.h = l, .ds = Me})
    End Function
    Public Function GetLayerCount() As Integer
        Return OGR_DS_GetLayerCount(h)
    End Function
    Public Function GetLayerByName(layer_name As String) As Layer
        Dim l = OGR_DS_GetLayerByName(h, layer_name)
        Return If(l = IntPtr.Zero, Nothing, New Layer With {.h = l, .ds = Me})
    End Function
    Public Function DeleteLayer(index As Integer) As Integer
        Return OGR_DS_DeleteLayer(h, index)
    End Function
    Public Function CreateLayer(name As String, srs As OSR.SpatialReference, geom_type As wkbGeometryType, options As String()) As Layer
        Return New Layer With {.h = Chk(OGR_DS_CreateLayer(h, name, If(srs Is Nothing, IntPtr.Zero, srs.h), geom_type, Opts(options))), .ds = Me}
    End Function
    ' The result layer is given back to the data source when it is disposed.
    Public Function ExecuteSQL(statement As String, spatialFilter As Geometry, dialect As String) As Layer
        CPLErrorReset()
        Dim l = OGR_DS_ExecuteSQL(h, statement, If(spatialFilter Is Nothing, IntPtr.Zero, spatialFilter.h), dialect)
        If l = IntPtr.Zero AndAlso CPLGetLastErrorType() >= GDAL.CPLErr.CE_Failure Then Chk(l)
        Return If(l = IntPtr.Zero, Nothing, New Layer With {.h = l, .ds = Me, .result = True})
    End Function
    Public Sub ReleaseResultSet(layer As Layer)
        layer.Dispose()
    End Sub
    Public Function SyncToDisk() As Integer
        Return OGR_DS_SyncToDisk(h)
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        If h <> IntPtr.Zero Then OGR_DS_Destroy(h) : h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class

Public Class Layer
    Implements IDisposable
    Friend h As IntPtr
    Friend ds As DataSource
    Friend result As Boolean
    Public Function GetName() As String
        Return Str(OGR_L_GetName(h))
    End Function
    Public Function GetGeomType() As wkbGeometryType
        Return OGR_L_GetGeomType(h)
    End Function
    Public Function GetSpatialRef() As OSR.SpatialReference
        Dim s = OGR_L_GetSpatialRef(h)
        If s = IntPtr.Zero Then Return Nothing
        OSRReference(s)
        Return New OSR.SpatialReference(s)
    End Function
    Public Function GetLayerDefn() As FeatureDefn
        Return New FeatureDefn With {.h = OGR_L_GetLayerDefn(h), .owner = Me}
    End Function
    Public Function GetFeatureCount(force As Integer) As Long
        Return OGR_L_GetFeatureCount(h, force)
    End Function
    Public Function GetExtent(extent As Envelope, force As Integer) As Integer
        Dim e(3) As Double
        Dim r = OGR_L_GetExtent(h, e, force)
        extent.MinX = e(0) : extent.MaxX = e(1) : extent.MinY = e(2) : extent.MaxY = e(3)
        Return r
    End Function
    Public Function GetFIDColumn() As String
        Return Str(OGR_L_GetFIDColumn(h))
    End Function
    Public Function GetGeometryColumn() As String
        Return Str(OGR_L_GetGeometryColumn(h))
    End Function
    Public Function SetAttributeFilter(filter As String) As Integer
        Return OGR_L_SetAttributeFilter(h, filter)
    End Function
    Public Function DeleteField(iField As Integer) As Integer
        Return OGR_L_DeleteField(h, iField)
    End Function
    Public Sub SetSpatialFilter(filter As Geometry)
        OGR_L_SetSpatialFilter(h, If(filter Is Nothing, IntPtr.Zero, filter.h))
    End Sub
    Public Sub SetSpatialFilterRect(minx As Double, miny As Double, maxx As Double, maxy As Double)
        OGR_L_SetSpatialFilterRect(h, minx, miny, maxx, maxy)
    End Sub
    Public Function CreateField(field_def As FieldDefn, approx_ok As Integer) As Integer
        Return OGR_L_CreateField(h, field_def.h, approx_ok)
    End Function
    Public Function CreateFeature(feature As Feature) As Integer
        Return OGR_L_CreateFeature(h, feature.h)
    End Function
    Public Function SetFeature(feature As Feature) As Integer
        Return OGR_L_SetFeature(h, feature.h)
    End Function
    Public Function GetFeature(fid As Long) As Feature
        Return Feature.Wrap(OGR_L_GetFeature(h, fid))
    End Function
    Public Function GetNextFeature() As Feature
        Return Feature.Wrap(OGR_L_GetNextFeature(h))
    End Function
    Public Sub ResetReading()
        OGR_L_ResetReading(h)
    End Sub
    Public Function SyncToDisk() As Integer
        Return OGR_L_SyncToDisk(h)
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        If result AndAlso h <> IntPtr.Zero AndAlso ds.h <> IntPtr.Zero Then OGR_DS_ReleaseResultSet(ds.h, h)
        h = IntPtr.Zero
    End Sub
End Class

Public Class FeatureDefn
    Friend h As IntPtr
    Friend owner As Object
    Public Function GetFieldCount() As Integer
        Return OGR_FD_GetFieldCount(h)
    End Function
    Public Function GetFieldDefn(i As Integer) As FieldDefn
        Dim f = OGR_FD_GetFieldDefn(h, i)
        Return If(f = IntPtr.Zero, Nothing, New FieldDefn(f, Me))
    End Function
    Public Function GetFieldIndex(field_name As String) As Integer
        Return OGR_FD_GetFieldIndex(h, field_name)
    End Function
End Class

Public Class FieldDefn
    Implements IDisposable
    Friend h As IntPtr
    Private owner As Object
    Public Sub New(name As String, field_type As FieldType)
        h = OGR_Fld_Create(name, field_type)
    End Sub
    Friend Sub New(handle As IntPtr, parent As Object)
        h = handle : owner = parent
    End Sub
    Public Function GetName() As String
        Return Str(OGR_Fld_GetNameRef(h))
    End Function
    Public Function GetFieldType() As FieldType
        Return OGR_Fld_GetType(h)
    End Function
    Public Function GetWidth() As Integer
        Return OGR_Fld_GetWidth(h)
    End Function
    Public Function GetPrecision() As Integer
        Return OGR_Fld_GetPrecision(h)
    End Function
    Public Sub SetWidth(width As Integer)
        OGR_Fld_SetWidth(h, width)
    End Sub
    Public Sub SetPrecision(precision As Integer)
        OGR_Fld_SetPrecision(h, precision)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        If owner Is Nothing AndAlso h <> IntPtr.Zero Then OGR_Fld_Destroy(h)
        h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class

Public Class Feature
    Implements IDisposable
    Friend h As IntPtr
    Public Sub New(feature_def As FeatureDefn)
        h = OGR_F_Create(feature_def.h)
    End Sub
    Private Sub New(handle As IntPtr)
        h = handle
    End Sub
    Friend Shared Function Wrap(handle As IntPtr) As Feature
        Return If(handle = IntPtr.Zero, Nothing, New Feature(handle))
    End Function
    Public Function Clone() As Feature
        Return New Feature(OGR_F_Clone(h))
    End Function
    Public Function GetFID() As Long
        Return OGR_F_GetFID(h)
    End Function
    Public Function SetFID(fid As Long) As Integer
        Return OGR_F_SetFID(h, fid)
    End Function
    Public Function GetGeometryRef() As Geometry
        Dim g = OGR_F_GetGeometryRef(h)
        Return If(g = IntPtr.Zero, Nothing, New Geometry(g, Me))
    End Function
    ' The feature keeps a copy of geom.
    Public Function SetGeometry(geom As Geometry) As Integer
        Return OGR_F_SetGeometry(h, If(geom Is Nothing, IntPtr.Zero, geom.h))
    End Function
    ' Like the bindings, a field name that the feature lacks raises an error.
    Private Function Index(name As String) As Integer
        Dim i = OGR_F_GetFieldIndex(h, name)
        If i < 0 Then Throw New ApplicationException("No such field: '" & name & "'")
        Return i
    End Function
    Public Sub SetField(id As Integer, value As Integer)
        OGR_F_SetFieldInteger(h, id, value)
    End Sub
    Public Sub SetField(id As Integer, value As Double)
        OGR_F_SetFieldDouble(h, id, value)
    End Sub
    Public Sub SetField(id As Integer, value As String)
        OGR_F_SetFieldString(h, id, value)
    End Sub
    Public Sub SetField(name As String, value As Integer)
        OGR_F_SetFieldInteger(h, Index(name), value)
    End Sub
    Public Sub SetField(name As String, value As Double)
        OGR_F_SetFieldDouble(h, Index(name), value)
    End Sub
    Public Sub SetField(name As String, value As String)
        OGR_F_SetFieldString(h, Index(name), value)
    End Sub
    Public Function IsFieldSetAndNotNull(id As Integer) As Boolean
        Return OGR_F_IsFieldSetAndNotNull(h, id) <> 0
    End Function
    Public Sub SetFieldNull(id As Integer)
        OGR_F_SetFieldNull(h, id)
    End Sub
    Public Function GetFieldAsInteger(id As Integer) As Integer
        Return OGR_F_GetFieldAsInteger(h, id)
    End Function
    Public Function GetFieldAsInteger(name As String) As Integer
        Return OGR_F_GetFieldAsInteger(h, Index(name))
    End Function
    Public Function GetFieldAsDouble(id As Integer) As Double
        Return OGR_F_GetFieldAsDouble(h, id)
    End Function
    Public Function GetFieldAsDouble(name As String) As Double
        Return OGR_F_GetFieldAsDouble(h, Index(name))
    End Function
    Public Function GetFieldAsString(id As Integer) As String
        Return Str(OGR_F_GetFieldAsString(h, id))
    End Function
    Public Function GetFieldAsString(name As String) As String
        Return Str(OGR_F_GetFieldAsString(h, Index(name)))
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
        If h <> IntPtr.Zero Then OGR_F_Destroy(h) : h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class

' A geometry made with New is owned here; one got from a feature or a parent geometry, or handed to
' AddGeometryDirectly, belongs to that owner, which it keeps alive.
Public Class Geometry
    Implements IDisposable
    Friend h As IntPtr
    Private owner As Object
    Public Sub New(type As wkbGeometryType)
        h = OGR_G_CreateGeometry(type)
    End Sub
    Friend Sub New(handle As IntPtr, parent As Object)
        h = handle : owner = parent
    End Sub
    Public Function GetGeometryType() As wkbGeometryType
        Return OGR_G_GetGeometryType(h)
    End Function
    Public Sub AddPoint(x As Double, y As Double, z As Double)
        OGR_G_AddPoint(h, x, y, z)
    End Sub
    Public Sub AddPoint_2D(x As Double, y As Double)
        OGR_G_AddPoint_2D(h, x, y)
    End Sub
    Public Sub SetPoint(point As Integer, x As Double, y As Double, z As Double)
        OGR_G_SetPoint(h, point, x, y, z)
    End Sub
    Public Sub GetPoint(iPoint As Integer, argout As Double())
        OGR_G_GetPoint(h, iPoint, argout(0), argout(1), argout(2))
    End Sub
    Public Function GetPointCount() As Integer
        Return OGR_G_GetPointCount(h)
    End Function
    Public Function GetX(point As Integer) As Double
        Return OGR_G_GetX(h, point)
    End Function
    Public Function GetY(point As Integer) As Double
        Return OGR_G_GetY(h, point)
    End Function
    Public Function GetZ(point As Integer) As Double
        Return OGR_G_GetZ(h, point)
    End Function
    ' The part is copied.
    Public Function AddGeometry(other As Geometry) As Integer
        Return OGR_G_AddGeometry(h, other.h)
    End Function
    ' The part now belongs to this geometry.
    Public Function AddGeometryDirectly(other_disown As Geometry) As Integer
        Dim r = OGR_G_AddGeometryDirectly(h, other_disown.h)
        If r = 0 Then other_disown.owner = Me
        Return r
    End Function
    Public Function GetGeometryCount() As Integer
        Return OGR_G_GetGeometryCount(h)
    End Function
    Public Function GetGeometryRef(geom As Integer) As Geometry
        Dim g = OGR_G_GetGeometryRef(h, geom)
        Return If(g = IntPtr.Zero, Nothing, New Geometry(g, Me))
    End Function
    Public Function Length() As Double
        Return OGR_G_Length(h)
    End Function
    Public Sub GetEnvelope(env As Envelope)
        Dim e(3) As Double
        OGR_G_GetEnvelope(h, e)
        env.MinX = e(0) : env.MaxX = e(1) : env.MinY = e(2) : env.MaxY = e(3)
    End Sub
    Public Function IsEmpty() As Boolean
        Return OGR_G_IsEmpty(h) <> 0
    End Function
    Public Function GetCoordinateDimension() As Integer
        Return OGR_G_GetCoordinateDimension(h)
    End Function
    Public Sub Segmentize(dfMaxLength As Double)
        OGR_G_Segmentize(h, dfMaxLength)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        If owner Is Nothing AndAlso h <> IntPtr.Zero Then OGR_G_DestroyGeometry(h)
        h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class

Public Class Envelope
    Public Property MinX As Double
    Public Property MaxX As Double
    Public Property MinY As Double
    Public Property MaxY As Double
End Class
End Namespace
