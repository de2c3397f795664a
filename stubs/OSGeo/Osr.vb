' Stands in for GDAL's .NET bindings, namespace OSGeo.OSR (spatial references), done by Debian's libgdal through its C API.
Namespace OSGeo.OSR
Public Enum AxisMappingStrategy
    OAMS_TRADITIONAL_GIS_ORDER = 0 : OAMS_AUTHORITY_COMPLIANT = 1 : OAMS_CUSTOM = 2
End Enum
Public Class SpatialReference
    Implements IDisposable
    Friend h As IntPtr
    Public Sub New(wkt As String)
        h = OSRNewSpatialReference(wkt)
    End Sub
    Friend Sub New(handle As IntPtr)
        h = handle
    End Sub
    Public Function ExportToWkt(ByRef argout As String) As Integer
        Dim p As IntPtr
        Dim r = OSRExportToWkt(h, p)
        argout = Str(p)
        VSIFree(p)
        Return r
    End Function
    Public Function IsSame(rhs As SpatialReference, options As String()) As Integer
        Return OSRIsSameEx(h, rhs.h, Opts(options))
    End Function
    Public Sub SetAxisMappingStrategy(strategy As AxisMappingStrategy)
        OSRSetAxisMappingStrategy(h, strategy)
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        If h <> IntPtr.Zero Then OSRRelease(h) : h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class

Public Class CoordinateTransformation
    Implements IDisposable
    Friend h As IntPtr
    Public Sub New(src As SpatialReference, dst As SpatialReference)
        h = Chk(OCTNewCoordinateTransformation(src.h, dst.h))
    End Sub
    ' Transforms the points in place; z may be Nothing.
    Public Sub TransformPoints(count As Integer, x As Double(), y As Double(), z As Double())
        If OCTTransform(h, count, x, y, z) = 0 Then Throw New ApplicationException(If(Str(CPLGetLastErrorMsg()), "OCTTransform failed"))
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        If h <> IntPtr.Zero Then OCTDestroyCoordinateTransformation(h) : h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class
End Namespace
