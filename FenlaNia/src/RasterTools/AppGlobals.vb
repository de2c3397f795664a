' Holds the state that the profile and raster tools share across forms: the profile form, its name
' and caption, the start and end points, the profile line with its distances and offset, and busy
' and visibility flags. Each value is a module field, so every caller reads and writes the same
' single copy. RasterSelectForm writes its chosen text into ProfileCaption.
Namespace RasterTools
Module AppGlobals
    Public Const ColorNone As Integer = -8

    Public ProfileForm As FenlaNia.frmETS_Profile
    Public ProfileName As String
    Public StartPoint As ESRI.ArcGIS.Geometry.IPoint
    Public EndPoint As ESRI.ArcGIS.Geometry.IPoint
    Public ProfileCaption As String

    Public Const NullDistance As Double = -1000000000.0

    ' Profiler related variables
    Public ProfileLine As ESRI.ArcGIS.Geometry.IPolyline
    Public StartDistance As Double
    Public EndDistance As Double
    Public ProfileOffset As Double

    ''' <summary>
    ''' Colours are Win32 COLORREF values with red in the lowest byte, so &amp;HFF is red and
    ''' &amp;HFF0000 is blue.
    ''' </summary>
    Public Const ColorBlack As Integer = &H0
    Public Const ColorWhite As Integer = &HFFFFFF
    Public Const ColorBlue As Integer = &HFF0000
    Public Const ColorGreen As Integer = &HFF00
    Public Const ColorRed As Integer = &HFF
    Public ProfileIndex As Integer

    Dim m_strHelpFile As String
    Dim m_lngHelpFileID As Integer

    ''' <summary>
    ''' Command codes passed as the third argument of HtmlHelpA.
    ''' </summary>
    Private Const HH_DISPLAY_TOPIC As Integer = &H0
    Private Const HH_SET_WIN_TYPE As Integer = &H4
    Private Const HH_GET_WIN_TYPE As Integer = &H5
    Private Const HH_GET_WIN_HANDLE As Integer = &H6
    Private Const HH_DISPLAY_TEXT_POPUP As Integer = &HE
    Private Const HH_HELP_CONTEXT As Integer = &HF
    Private Const HH_TP_HELP_CONTEXTMENU As Integer = &H10
    Private Const HH_TP_HELP_WM_HELP As Integer = &H11

    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal wNewLong As Integer) As Long

    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer

    Public Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    Private Declare Function HtmlHelpA Lib "hhctrl.ocx" (ByVal p0 As Integer, ByVal p1 As String, ByVal p2 As Integer, ByVal p3 As String) As Integer

    ''' <summary>
    ''' Each form is made once, when the module's fields are initialized, and the same instance is
    ''' reused by every caller.
    ''' </summary>
    Public ProfileOptions As New LayerSelectForm()
    Public RasterPicker As New RasterSelectForm()
    Public IsProfileVisible As Boolean = False
    Public IsBusy As Boolean = False


    ''' <summary>
    ''' The fields keep the Win32 RECT order, so GetWindowRect can fill the structure in place.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
End Module
End Namespace
