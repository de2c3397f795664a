' Stands in for GDAL's .NET bindings, namespace OSGeo.OSR (spatial references), done by Debian's libgdal through its C API.
Namespace OSGeo.OSR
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
    Public Sub Dispose() Implements IDisposable.Dispose
        If h <> IntPtr.Zero Then OSRRelease(h) : h = IntPtr.Zero
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overrides Sub Finalize()
        Dispose()
    End Sub
End Class
End Namespace
