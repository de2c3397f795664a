' Holds shared module-level values and declares user32 window functions, along with a RECT
' structure whose four Integer edges receive the rectangle that GetWindowRect fills by reference.
Option Strict On
Option Explicit On

Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports OSGeo.OSR

Namespace Hydrology
Partial Module LogWriter

    Public Const MaxBufferBytes As Integer = 4194304
    Public LastStatus As Integer
    Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    Private Declare Function GetDesktopWindow Lib "user32.dll" () As Integer
    Public DefaultDelay As Integer = 2000
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
End Module
End Namespace
