Namespace RasterTools
Partial Friend Module ModuleFlags
    ''' <summary>
    ''' Module-level, so one value is shared by all callers; it starts False.
    ''' </summary>
    Private flagValue As Boolean = False
End Module
End Namespace
