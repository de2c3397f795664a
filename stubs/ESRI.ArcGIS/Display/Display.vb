' Part of the ArcObjects stand-in: ESRI.ArcGIS.Display (screen display, symbols, colors, feedbacks).
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Display
    Public Interface IDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
    End Interface
    Public Interface IScreenDisplay : Inherits IDisplay : End Interface
    Public Interface IDisplayTransformation
        Function ToMapPoint(X As Integer, Y As Integer) As IPoint
    End Interface
    Public Interface ISymbol : End Interface
    Public Interface ILineSymbol
        Property Color As IColor
        Property Width As Double
    End Interface
    Public Interface IFillSymbol
        Property Color As IColor
        Property Outline As ILineSymbol
    End Interface
    Public Interface IMarkerSymbol
        Property Color As IColor
        Property Size As Double
        Property Angle As Double
        Property XOffset As Double
        Property YOffset As Double
    End Interface
    Public Interface ISimpleLineSymbol : Inherits ILineSymbol
        Property Style As esriSimpleLineStyle
    End Interface
    Public Interface ISimpleFillSymbol : Inherits IFillSymbol
        Property Style As esriSimpleFillStyle
    End Interface
    Public Interface ISimpleMarkerSymbol : Inherits IMarkerSymbol
        Property Style As esriSimpleMarkerStyle
        Property Outline As Boolean
        Property OutlineColor As IColor
        Property OutlineSize As Double
    End Interface
    Public Interface ICharacterMarkerSymbol : Inherits IMarkerSymbol
        Property CharacterIndex As Integer
        Property Font As stdole.IFontDisp
    End Interface
    Public Interface ITextSymbol
        Property Color As IColor
        Property Font As stdole.IFontDisp
        Property Size As Double
        Property HorizontalAlignment As esriTextHorizontalAlignment
        Property VerticalAlignment As esriTextVerticalAlignment
    End Interface
    Public Interface IColor
        Property RGB As Integer
    End Interface
    Public Interface IRgbColor : Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface
    Public Interface IColorRamp
        Property Size As Integer
        ReadOnly Property Color(Index As Integer) As IColor
        Sub CreateRamp(ByRef ok As Boolean)
    End Interface
    Public Interface IAlgorithmicColorRamp : Inherits IColorRamp
        Property FromColor As IColor
        Property ToColor As IColor
    End Interface
    Public Interface IDisplayFeedback
        Property Display As IScreenDisplay
        Sub MoveTo(point As IPoint)
        Sub Refresh(hDC As Integer)
    End Interface
    Public Interface INewLineFeedback : Inherits IDisplayFeedback
        Sub Start(point As IPoint)
        Sub AddPoint(point As IPoint)
        Function [Stop]() As IPolyline
    End Interface
    Public Interface INewPolygonFeedback : Inherits IDisplayFeedback
        Sub Start(point As IPoint)
        Sub AddPoint(point As IPoint)
        Function [Stop]() As IPolygon
    End Interface
    Public Interface IRubberBand
        Function TrackNew(ScreenDisplay As IScreenDisplay, symbol As ISymbol) As IGeometry
    End Interface

    ' The host's map window: the visible map bounds drawn on a device of DeviceWidth x DeviceHeight pixels, and the
    ' user's mouse over it. The host posts the events of a gesture to Mouse and hands them on from there one by one,
    ' MouseAt being the one it hands on; a call that tracks the mouse (IRubberBand.TrackNew) takes the events that
    ' follow from the queue, as ArcMap's window does, so the tool's own handlers do not get them.
    Public Class ScreenDisplayClass : Implements IScreenDisplay
        Public ReadOnly Property DisplayTransformation As IDisplayTransformation = New DisplayTransformationClass Implements IDisplay.DisplayTransformation
        Public ReadOnly Property Mouse As New Queue(Of MouseEvent)
        Public Property MouseAt As MouseEvent
    End Class
    Public Enum MouseAction
        Press = 0
        Move = 1
        Release = 2
    End Enum
    ' One event of the user's mouse at a screen pixel of the map window.
    Public Class MouseEvent
        Public ReadOnly Action As MouseAction, X As Integer, Y As Integer
        Public Sub New(action As MouseAction, x As Integer, y As Integer)
            Me.Action = action : Me.X = x : Me.Y = y
        End Sub
    End Class
    Public Class DisplayTransformationClass : Implements IDisplayTransformation
        Public Property VisibleBounds As IEnvelope = New EnvelopeClass
        Public Property DeviceWidth As Integer = 1
        Public Property DeviceHeight As Integer = 1
        Public Function ToMapPoint(X As Integer, Y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim b = VisibleBounds
            Return New PointClass With {.X = b.XMin + X * b.Width / DeviceWidth, .Y = b.YMax - Y * b.Height / DeviceHeight, .SpatialReference = b.SpatialReference}
        End Function
    End Class

    Public Class SimpleLineSymbolClass : Implements ISimpleLineSymbol, ISymbol, SimpleLineSymbol
        Public Property Color As IColor Implements ILineSymbol.Color
        Public Property Width As Double = 1 Implements ILineSymbol.Width
        Public Property Style As esriSimpleLineStyle Implements ISimpleLineSymbol.Style
    End Class
    <Runtime.InteropServices.CoClass(GetType(SimpleLineSymbolClass))> Public Interface SimpleLineSymbol : Inherits ISimpleLineSymbol, ISymbol : End Interface
    Public Class SimpleFillSymbolClass : Implements ISimpleFillSymbol, ISymbol, SimpleFillSymbol
        Public Property Color As IColor Implements IFillSymbol.Color
        Public Property Outline As ILineSymbol = New SimpleLineSymbolClass Implements IFillSymbol.Outline
        Public Property Style As esriSimpleFillStyle Implements ISimpleFillSymbol.Style
    End Class
    <Runtime.InteropServices.CoClass(GetType(SimpleFillSymbolClass))> Public Interface SimpleFillSymbol : Inherits ISimpleFillSymbol, ISymbol : End Interface
    Public MustInherit Class MarkerSymbolBase : Implements IMarkerSymbol, ISymbol
        Public Property Color As IColor Implements IMarkerSymbol.Color
        Public Property Size As Double = 8 Implements IMarkerSymbol.Size
        Public Property Angle As Double Implements IMarkerSymbol.Angle
        Public Property XOffset As Double Implements IMarkerSymbol.XOffset
        Public Property YOffset As Double Implements IMarkerSymbol.YOffset
    End Class
    Public Class SimpleMarkerSymbolClass : Inherits MarkerSymbolBase : Implements ISimpleMarkerSymbol, SimpleMarkerSymbol
        Public Property Style As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
        Public Property Outline As Boolean Implements ISimpleMarkerSymbol.Outline
        Public Property OutlineColor As IColor Implements ISimpleMarkerSymbol.OutlineColor
        Public Property OutlineSize As Double Implements ISimpleMarkerSymbol.OutlineSize
    End Class
    <Runtime.InteropServices.CoClass(GetType(SimpleMarkerSymbolClass))> Public Interface SimpleMarkerSymbol : Inherits ISimpleMarkerSymbol, IMarkerSymbol, ISymbol : End Interface
    Public Class CharacterMarkerSymbolClass : Inherits MarkerSymbolBase : Implements ICharacterMarkerSymbol, CharacterMarkerSymbol
        Public Property CharacterIndex As Integer Implements ICharacterMarkerSymbol.CharacterIndex
        Public Property Font As stdole.IFontDisp Implements ICharacterMarkerSymbol.Font
    End Class
    <Runtime.InteropServices.CoClass(GetType(CharacterMarkerSymbolClass))> Public Interface CharacterMarkerSymbol : Inherits ICharacterMarkerSymbol, IMarkerSymbol, ISymbol : End Interface
    Public Class TextSymbolClass : Implements ITextSymbol, ISymbol, TextSymbol
        Public Property Color As IColor Implements ITextSymbol.Color
        Public Property Font As stdole.IFontDisp Implements ITextSymbol.Font
        Public Property Size As Double = 10 Implements ITextSymbol.Size
        Public Property HorizontalAlignment As esriTextHorizontalAlignment Implements ITextSymbol.HorizontalAlignment
        Public Property VerticalAlignment As esriTextVerticalAlignment Implements ITextSymbol.VerticalAlignment
    End Class
    <Runtime.InteropServices.CoClass(GetType(TextSymbolClass))> Public Interface TextSymbol : Inherits ITextSymbol, ISymbol : End Interface

    ' RGB packs red in the low byte, as Windows colours do.
    Public Class RgbColorClass : Implements IRgbColor, RgbColor
        Public Property Red As Integer Implements IRgbColor.Red
        Public Property Green As Integer Implements IRgbColor.Green
        Public Property Blue As Integer Implements IRgbColor.Blue
        Public Property RGB As Integer Implements IColor.RGB
            Get
                Return Red Or (Green << 8) Or (Blue << 16)
            End Get
            Set(value As Integer)
                Red = value And &HFF : Green = (value >> 8) And &HFF : Blue = (value >> 16) And &HFF
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(RgbColorClass))> Public Interface RgbColor : Inherits IRgbColor : End Interface
    ' Colours interpolated in RGB from FromColor to ToColor.
    Public Class AlgorithmicColorRampClass : Implements IAlgorithmicColorRamp, AlgorithmicColorRamp
        Private m_colors As New List(Of IColor)
        Public Property Size As Integer Implements IColorRamp.Size
        Public Property FromColor As IColor Implements IAlgorithmicColorRamp.FromColor
        Public Property ToColor As IColor Implements IAlgorithmicColorRamp.ToColor
        Public ReadOnly Property Color(Index As Integer) As IColor Implements IColorRamp.Color
            Get
                Return m_colors(Index)
            End Get
        End Property
        Public Sub CreateRamp(ByRef ok As Boolean) Implements IColorRamp.CreateRamp
            m_colors.Clear()
            Dim a As New RgbColorClass With {.RGB = FromColor.RGB}, b As New RgbColorClass With {.RGB = ToColor.RGB}
            For i = 0 To Size - 1
                Dim t = If(Size > 1, i / (Size - 1), 0)
                m_colors.Add(New RgbColorClass With {.Red = CInt(a.Red + t * (b.Red - a.Red)), .Green = CInt(a.Green + t * (b.Green - a.Green)), .Blue = CInt(a.Blue + t * (b.Blue - a.Blue))})
            Next
            ok = Size > 0
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(AlgorithmicColorRampClass))> Public Interface AlgorithmicColorRamp : Inherits IAlgorithmicColorRamp : End Interface

    ' Digitizing feedbacks: the vertices given so far; Stop hands back their shape (the stretch to the mouse
    ' position of MoveTo is only drawn).
    Public MustInherit Class NewShapeFeedbackBase : Implements IDisplayFeedback
        Protected ReadOnly Points As New List(Of IPoint)
        Protected Current As IPoint
        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display
        Public Sub MoveTo(point As IPoint) Implements IDisplayFeedback.MoveTo
            Current = point
        End Sub
        Public Sub Refresh(hDC As Integer) Implements IDisplayFeedback.Refresh
        End Sub
        Protected Sub Begin(point As IPoint)
            Points.Clear() : Points.Add(point) : Current = Nothing
        End Sub
        Protected Function Collect(g As PointListBase) As PointListBase
            For Each p In Points
                g.AddPoint(p)
            Next
            If Points.Count > 0 Then g.SpatialReference = Points(0).SpatialReference
            Points.Clear() : Current = Nothing
            Return g
        End Function
    End Class
    Public Class NewLineFeedbackClass : Inherits NewShapeFeedbackBase : Implements INewLineFeedback, NewLineFeedback
        Public Sub Start(point As IPoint) Implements INewLineFeedback.Start
            Begin(point)
        End Sub
        Public Sub AddPoint(point As IPoint) Implements INewLineFeedback.AddPoint
            Points.Add(point)
        End Sub
        Public Function [Stop]() As IPolyline Implements INewLineFeedback.Stop
            Return CType(Collect(New PolylineClass), IPolyline)
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(NewLineFeedbackClass))> Public Interface NewLineFeedback : Inherits INewLineFeedback, IDisplayFeedback : End Interface
    Public Class NewPolygonFeedbackClass : Inherits NewShapeFeedbackBase : Implements INewPolygonFeedback, NewPolygonFeedback
        Public Sub Start(point As IPoint) Implements INewPolygonFeedback.Start
            Begin(point)
        End Sub
        Public Sub AddPoint(point As IPoint) Implements INewPolygonFeedback.AddPoint
            Points.Add(point)
        End Sub
        Public Function [Stop]() As IPolygon Implements INewPolygonFeedback.Stop
            Dim pg = CType(Collect(New PolygonClass), PolygonClass)
            pg.SimplifyEx(False, False, False)
            Return pg
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(NewPolygonFeedbackClass))> Public Interface NewPolygonFeedback : Inherits INewPolygonFeedback, IDisplayFeedback : End Interface
    ' The line the user drags: from the pointer where tracking starts (the press being handled) to where the button is
    ' released, the moves and the release taken from the window's mouse queue (the last event when no release is
    ' posted). Without a mouse from the host there is nothing to track.
    Public Class RubberLineClass : Implements IRubberBand, RubberLine
        Public Function TrackNew(ScreenDisplay As IScreenDisplay, symbol As ISymbol) As IGeometry Implements IRubberBand.TrackNew
            Dim sd = TryCast(ScreenDisplay, ScreenDisplayClass)
            If sd Is Nothing OrElse sd.MouseAt Is Nothing Then Throw New NotSupportedException("IRubberBand.TrackNew without the host's mouse")
            Dim start = sd.MouseAt
            Do While sd.Mouse.Count > 0 AndAlso sd.MouseAt.Action <> MouseAction.Release
                sd.MouseAt = sd.Mouse.Dequeue()
            Loop
            Dim line As New PolylineClass
            line.AddPoint(sd.DisplayTransformation.ToMapPoint(start.X, start.Y))
            line.AddPoint(sd.DisplayTransformation.ToMapPoint(sd.MouseAt.X, sd.MouseAt.Y))
            line.SpatialReference = line.Point(0).SpatialReference
            Return line
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(RubberLineClass))> Public Interface RubberLine : Inherits IRubberBand : End Interface

    Public Enum esriSimpleLineStyle
        esriSLSSolid = 0
        esriSLSDash = 1
        esriSLSDot = 2
        esriSLSDashDot = 3
        esriSLSDashDotDot = 4
        esriSLSNull = 5
        esriSLSInsideFrame = 6
    End Enum
    Public Enum esriSimpleFillStyle
        esriSFSSolid = 0
        esriSFSNull = 1
        esriSFSHollow = 1
        esriSFSHorizontal = 2
        esriSFSVertical = 3
        esriSFSForwardDiagonal = 4
        esriSFSBackwardDiagonal = 5
        esriSFSCross = 6
        esriSFSDiagonalCross = 7
    End Enum
    Public Enum esriSimpleMarkerStyle
        esriSMSCircle = 0
        esriSMSSquare = 1
        esriSMSCross = 2
        esriSMSX = 3
        esriSMSDiamond = 4
    End Enum
    Public Enum esriTextHorizontalAlignment
        esriTHALeft = 0
        esriTHACenter = 1
        esriTHARight = 2
        esriTHAFull = 3
    End Enum
    Public Enum esriTextVerticalAlignment
        esriTVATop = 0
        esriTVACenter = 1
        esriTVABaseline = 2
        esriTVABottom = 3
    End Enum
End Namespace
