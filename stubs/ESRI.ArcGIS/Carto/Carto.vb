' Part of the ArcObjects stand-in: ESRI.ArcGIS.Carto (maps, views, layers, graphic elements, renderers).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Namespace ESRI.ArcGIS.Carto
    Public Interface IActiveView
        Property Extent As IEnvelope
        ReadOnly Property ScreenDisplay As IScreenDisplay
        Sub Refresh()
        Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope)
    End Interface
    Public Interface IActiveViewEvents_Event
        Event ItemAdded(Item As Object)
        Event ItemDeleted(Item As Object)
        Event ContentsChanged()
        Event FocusMapChanged()
    End Interface
    Public Interface IMap
        Property Name As String
        Property SpatialReference As ISpatialReference
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(Index As Integer) As ILayer
        ReadOnly Property Layers(uid As UID, recursive As Boolean) As IEnumLayer
        ReadOnly Property BasicGraphicsLayer As IGraphicsLayer
        Sub AddLayer(Layer As ILayer)
    End Interface
    Public Interface IMapEvents_Event : End Interface
    Public Interface IPageLayout : End Interface
    Public Interface IGraphicsLayer : End Interface
    Public Interface IGraphicsContainer
        Sub AddElement(Element As IElement, zorder As Integer)
        Sub DeleteElement(Element As IElement)
        Sub Reset()
        Function [Next]() As IElement
        Function LocateElements(point As IPoint, tolerance As Double) As IEnumElement
    End Interface
    Public Interface IGraphicsContainerSelect
        ReadOnly Property ElementSelectionCount As Integer
        ReadOnly Property SelectedElement(Index As Integer) As IElement
        ReadOnly Property SelectionBounds(Display As IDisplay) As IEnvelope
        Sub SelectElement(Element As IElement)
        Sub UnselectAllElements()
    End Interface
    Public Interface IGraphicsContainerEvents_Event
        Event ElementAdded(Element As IElement)
        Event ElementDeleted(Element As IElement)
    End Interface
    Public Interface ILayer
        Property Name As String
        ReadOnly Property Valid As Boolean
        Property Visible As Boolean
    End Interface
    Public Interface IFeatureLayer : Inherits ILayer
        Property FeatureClass As IFeatureClass
        ReadOnly Property DataSourceType As String
    End Interface
    Public Interface IRasterLayer : Inherits ILayer
        ReadOnly Property Raster As IRaster
        ReadOnly Property FilePath As String
        ReadOnly Property AreaOfInterest As IEnvelope
        Property Renderer As IRasterRenderer
        Sub CreateFromDataset(rasterDataset As IRasterDataset)
    End Interface
    Public Interface ITinLayer : Inherits ILayer
        Property Dataset As ITin
    End Interface
    Public Interface ITinLayer2 : Inherits ITinLayer : End Interface
    Public Interface IEnumLayer
        Sub Reset()
        Function [Next]() As ILayer
    End Interface
    Public Interface IFeatureSelection
        ReadOnly Property SelectionSet As ISelectionSet
    End Interface
    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
    End Interface
    Public Interface IStandaloneTable : End Interface
    Public Interface IStandaloneTableCollection
        ReadOnly Property StandaloneTableCount As Integer
        ReadOnly Property StandaloneTable(Index As Integer) As IStandaloneTable
    End Interface
    Public Interface IElement
        Property Geometry As IGeometry
        Sub QueryBounds(Display As IDisplay, Bounds As IEnvelope)
    End Interface
    Public Interface IElementProperties
        Property Name As String
    End Interface
    Public Interface IElementProperties2 : Inherits IElementProperties
        Property CustomProperty As Object
    End Interface
    Public Interface IEnumElement
        Sub Reset()
        Function [Next]() As IElement
    End Interface
    Public Interface IGroupElement
        Sub AddElement(Element As IElement)
    End Interface
    Public Interface ILineElement
        Property Symbol As ILineSymbol
    End Interface
    Public Interface IMarkerElement
        Property Symbol As IMarkerSymbol
    End Interface
    Public Interface ITextElement
        Property Symbol As ITextSymbol
        Property Text As String
    End Interface
    Public Interface IFillShapeElement
        Property Symbol As IFillSymbol
    End Interface
    Public Interface IRasterRenderer
        Property Raster As IRaster
        Sub Update()
    End Interface
    Public Interface IRasterClassifyColorRampRenderer
        Property ClassCount As Integer
        Property Break(Index As Integer) As Double
        Property Label(Index As Integer) As String
        Property Symbol(Index As Integer) As ISymbol
    End Interface
    Public Interface IInvalidArea
        Property Display As IScreenDisplay
        Sub Add(unk As Object)
        Sub Invalidate(screenCache As Short)
    End Interface
    Public Interface IBasicDocumentDefaultSymbols
        ReadOnly Property MarkerSymbol As IMarkerSymbol
        ReadOnly Property LineSymbol As ILineSymbol
        ReadOnly Property FillSymbol As IFillSymbol
    End Interface

    ' A map: its layers, its graphics (the map is its own basic graphics layer) and its view.
    Public Class MapClass : Implements Map
        Implements IMap, IActiveView, IGraphicsContainer, IGraphicsContainerSelect, IGraphicsLayer, IStandaloneTableCollection,
            IActiveViewEvents_Event, IMapEvents_Event, IGraphicsContainerEvents_Event
        Private ReadOnly m_layers As New List(Of ILayer)
        Private ReadOnly m_elements As New List(Of IElement)
        Private ReadOnly m_selected As New List(Of IElement)
        Private ReadOnly m_tables As New List(Of IStandaloneTable)
        Private m_cursor As Integer
        Public Event ItemAdded(Item As Object) Implements IActiveViewEvents_Event.ItemAdded
        Public Event ItemDeleted(Item As Object) Implements IActiveViewEvents_Event.ItemDeleted
        Public Event ContentsChanged() Implements IActiveViewEvents_Event.ContentsChanged
        Public Event FocusMapChanged() Implements IActiveViewEvents_Event.FocusMapChanged
        Public Event ElementAdded(Element As IElement) Implements IGraphicsContainerEvents_Event.ElementAdded
        Public Event ElementDeleted(Element As IElement) Implements IGraphicsContainerEvents_Event.ElementDeleted
        Public Property Name As String = "Layers" Implements IMap.Name
        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference
        Public ReadOnly Property ScreenDisplay As IScreenDisplay = New ScreenDisplayClass Implements IActiveView.ScreenDisplay
        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                Return CType(ScreenDisplay.DisplayTransformation, DisplayTransformationClass).VisibleBounds
            End Get
            Set(value As IEnvelope)
                CType(ScreenDisplay.DisplayTransformation, DisplayTransformationClass).VisibleBounds = value
            End Set
        End Property
        ' The stand-in host draws nothing, so there is nothing to redraw.
        Public Sub Refresh() Implements IActiveView.Refresh
        End Sub
        Public Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope) Implements IActiveView.PartialRefresh
        End Sub
        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property
        Public ReadOnly Property Layer(Index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_layers(Index)
            End Get
        End Property
        ' The uid names a layer interface (IFeatureLayer, IRasterLayer); Nothing or another uid lists all layers.
        Public ReadOnly Property Layers(uid As UID, recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                Return New EnumLayerClass(m_layers.Where(Function(l) LayerFilter.Matches(uid, l)))
            End Get
        End Property
        Public ReadOnly Property BasicGraphicsLayer As IGraphicsLayer Implements IMap.BasicGraphicsLayer
            Get
                Return Me
            End Get
        End Property
        Public Sub AddLayer(Layer As ILayer) Implements IMap.AddLayer
            m_layers.Insert(0, Layer)
            If SpatialReference Is Nothing AndAlso TypeOf Layer Is IGeoDataset Then SpatialReference = CType(Layer, IGeoDataset).SpatialReference
            RaiseEvent ItemAdded(Layer)
        End Sub
        Public Sub AddElement(Element As IElement, zorder As Integer) Implements IGraphicsContainer.AddElement
            m_elements.Add(Element)
            RaiseEvent ElementAdded(Element)
        End Sub
        Public Sub DeleteElement(Element As IElement) Implements IGraphicsContainer.DeleteElement
            m_elements.Remove(Element) : m_selected.Remove(Element)
            RaiseEvent ElementDeleted(Element)
        End Sub
        Public Sub Reset() Implements IGraphicsContainer.Reset
            m_cursor = 0
        End Sub
        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            m_cursor += 1
            Return If(m_cursor <= m_elements.Count, m_elements(m_cursor - 1), Nothing)
        End Function
        Public Function LocateElements(point As IPoint, tolerance As Double) As IEnumElement Implements IGraphicsContainer.LocateElements
            Dim hits = m_elements.Where(Function(e) e.Geometry IsNot Nothing AndAlso CType(e.Geometry, IProximityOperator).ReturnDistance(point) <= tolerance).ToList()
            Return If(hits.Count = 0, Nothing, New EnumElementClass(hits))
        End Function
        Public ReadOnly Property ElementSelectionCount As Integer Implements IGraphicsContainerSelect.ElementSelectionCount
            Get
                Return m_selected.Count
            End Get
        End Property
        Public ReadOnly Property SelectedElement(Index As Integer) As IElement Implements IGraphicsContainerSelect.SelectedElement
            Get
                Return m_selected(Index)
            End Get
        End Property
        Public ReadOnly Property SelectionBounds(Display As IDisplay) As IEnvelope Implements IGraphicsContainerSelect.SelectionBounds
            Get
                Dim env As New EnvelopeClass
                For Each e In m_selected
                    env.Union(e.Geometry.Envelope)
                Next
                Return env
            End Get
        End Property
        Public Sub SelectElement(Element As IElement) Implements IGraphicsContainerSelect.SelectElement
            If Not m_selected.Contains(Element) Then m_selected.Add(Element)
        End Sub
        Public Sub UnselectAllElements() Implements IGraphicsContainerSelect.UnselectAllElements
            m_selected.Clear()
        End Sub
        Public ReadOnly Property StandaloneTableCount As Integer Implements IStandaloneTableCollection.StandaloneTableCount
            Get
                Return m_tables.Count
            End Get
        End Property
        Public ReadOnly Property StandaloneTable(Index As Integer) As IStandaloneTable Implements IStandaloneTableCollection.StandaloneTable
            Get
                Return m_tables(Index)
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(MapClass))> Public Interface Map : Inherits IMap, IActiveView, IGraphicsContainer, IGraphicsContainerSelect, IGraphicsLayer, IStandaloneTableCollection, IActiveViewEvents_Event, IMapEvents_Event, IGraphicsContainerEvents_Event : End Interface
    Public Class PageLayoutClass : Inherits MapClass : Implements IPageLayout
    End Class

    Friend Module LayerFilter
        Public Function Matches(uid As UID, l As ILayer) As Boolean
            Dim v = If(uid Is Nothing OrElse uid.Value Is Nothing, "", uid.Value.ToString().ToUpperInvariant())
            Select Case v
                Case "{40A9E885-5533-11D0-98BE-00805F7CED21}" : Return TypeOf l Is IFeatureLayer
                Case "{D02371C7-35F7-11D2-B1F2-00C04F8EDEFF}" : Return TypeOf l Is IRasterLayer
            End Select
            Return True
        End Function
    End Module
    Public Class EnumLayerClass : Implements IEnumLayer
        Private ReadOnly m_items As List(Of ILayer)
        Private m_pos As Integer
        Friend Sub New(items As IEnumerable(Of ILayer))
            m_items = items.ToList()
        End Sub
        Public Sub Reset() Implements IEnumLayer.Reset
            m_pos = 0
        End Sub
        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            m_pos += 1
            Return If(m_pos <= m_items.Count, m_items(m_pos - 1), Nothing)
        End Function
    End Class
    Public Class EnumElementClass : Implements IEnumElement
        Private ReadOnly m_items As List(Of IElement)
        Private m_pos As Integer
        Friend Sub New(items As IEnumerable(Of IElement))
            m_items = items.ToList()
        End Sub
        Public Sub Reset() Implements IEnumElement.Reset
            m_pos = 0
        End Sub
        Public Function [Next]() As IElement Implements IEnumElement.Next
            m_pos += 1
            Return If(m_pos <= m_items.Count, m_items(m_pos - 1), Nothing)
        End Function
    End Class

    Public MustInherit Class LayerBase : Implements ILayer
        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible
        Public MustOverride ReadOnly Property Valid As Boolean Implements ILayer.Valid
    End Class
    Public Class FeatureLayerClass : Inherits LayerBase : Implements IFeatureLayer, IFeatureSelection, IGeoDataset, FeatureLayer
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
        Public Property SelectionSet As ISelectionSet = New SelectionSetClass Implements IFeatureSelection.SelectionSet
        Public Overrides ReadOnly Property Valid As Boolean
            Get
                Return FeatureClass IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property DataSourceType As String Implements IFeatureLayer.DataSourceType
            Get
                Return If(FeatureClass Is Nothing, String.Empty, "Feature Class")
            End Get
        End Property
        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Return CType(FeatureClass, IGeoDataset).Extent
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return CType(FeatureClass, IGeoDataset).SpatialReference
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(FeatureLayerClass))> Public Interface FeatureLayer : Inherits IFeatureLayer, IFeatureSelection, IGeoDataset, ILayer : End Interface
    Public Class SelectionSetClass : Implements ISelectionSet
        Public ReadOnly IDs As New List(Of Integer)
        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return IDs.Count
            End Get
        End Property
    End Class
    Public Class RasterLayerClass : Inherits LayerBase : Implements IRasterLayer, IGeoDataset, RasterLayer
        Private m_dataset As DataSourcesRaster.RasterDatasetClass
        Public Property Renderer As IRasterRenderer Implements IRasterLayer.Renderer
        Public Sub CreateFromDataset(rasterDataset As IRasterDataset) Implements IRasterLayer.CreateFromDataset
            m_dataset = CType(rasterDataset, DataSourcesRaster.RasterDatasetClass)
            If Name Is Nothing Then Name = m_dataset.Name
        End Sub
        Public Overrides ReadOnly Property Valid As Boolean
            Get
                Return m_dataset IsNot Nothing AndAlso m_dataset.CanDelete()
            End Get
        End Property
        Public ReadOnly Property Raster As IRaster Implements IRasterLayer.Raster
            Get
                Return m_dataset?.CreateFullRaster()
            End Get
        End Property
        Public ReadOnly Property FilePath As String Implements IRasterLayer.FilePath
            Get
                Return m_dataset?.CompleteName
            End Get
        End Property
        Public ReadOnly Property AreaOfInterest As IEnvelope Implements IRasterLayer.AreaOfInterest, IGeoDataset.Extent
            Get
                Return m_dataset.Extent
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return m_dataset.SpatialReference
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(RasterLayerClass))> Public Interface RasterLayer : Inherits IRasterLayer, IGeoDataset, ILayer : End Interface
    Public Class TinLayerClass : Inherits LayerBase : Implements ITinLayer2, IGeoDataset, TinLayer
        Public Property Dataset As ITin Implements ITinLayer.Dataset
        Public Overrides ReadOnly Property Valid As Boolean
            Get
                Return Dataset IsNot Nothing
            End Get
        End Property
        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Return CType(Dataset, IGeoDataset).Extent
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return CType(Dataset, IGeoDataset).SpatialReference
            End Get
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(TinLayerClass))> Public Interface TinLayer : Inherits ITinLayer2, IGeoDataset, ILayer : End Interface

    Public MustInherit Class ElementBase : Implements IElement, IElementProperties2
        Public Property Geometry As IGeometry Implements IElement.Geometry
        Public Property Name As String Implements IElementProperties.Name
        Public Property CustomProperty As Object Implements IElementProperties2.CustomProperty
        Public Sub QueryBounds(Display As IDisplay, Bounds As IEnvelope) Implements IElement.QueryBounds
            Dim e = Geometry.Envelope
            Bounds.PutCoords(e.XMin, e.YMin, e.XMax, e.YMax)
            Bounds.SpatialReference = e.SpatialReference
        End Sub
    End Class
    Public Class LineElementClass : Inherits ElementBase : Implements ILineElement, LineElement
        Public Property Symbol As ILineSymbol = New SimpleLineSymbolClass Implements ILineElement.Symbol
    End Class
    <Runtime.InteropServices.CoClass(GetType(LineElementClass))> Public Interface LineElement : Inherits ILineElement, IElement, IElementProperties2 : End Interface
    Public Class MarkerElementClass : Inherits ElementBase : Implements IMarkerElement, MarkerElement
        Public Property Symbol As IMarkerSymbol = New SimpleMarkerSymbolClass Implements IMarkerElement.Symbol
    End Class
    <Runtime.InteropServices.CoClass(GetType(MarkerElementClass))> Public Interface MarkerElement : Inherits IMarkerElement, IElement, IElementProperties2 : End Interface
    Public Class PolygonElementClass : Inherits ElementBase : Implements IFillShapeElement, PolygonElement
        Public Property Symbol As IFillSymbol = New SimpleFillSymbolClass Implements IFillShapeElement.Symbol
    End Class
    <Runtime.InteropServices.CoClass(GetType(PolygonElementClass))> Public Interface PolygonElement : Inherits IFillShapeElement, IElement, IElementProperties2 : End Interface
    Public Class TextElementClass : Inherits ElementBase : Implements ITextElement, TextElement
        Public Property Symbol As ITextSymbol = New TextSymbolClass Implements ITextElement.Symbol
        Public Property Text As String Implements ITextElement.Text
    End Class
    <Runtime.InteropServices.CoClass(GetType(TextElementClass))> Public Interface TextElement : Inherits ITextElement, IElement, IElementProperties2 : End Interface
    ' A group's geometry is the envelope of its members.
    Public Class GroupElementClass : Inherits ElementBase : Implements IGroupElement, GroupElement
        Public ReadOnly Elements As New List(Of IElement)
        Public Sub AddElement(Element As IElement) Implements IGroupElement.AddElement
            Elements.Add(Element)
            Dim env As New EnvelopeClass
            For Each e In Elements
                env.Union(e.Geometry.Envelope)
            Next
            Geometry = env
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(GroupElementClass))> Public Interface GroupElement : Inherits IGroupElement, IElement, IElementProperties2 : End Interface

    ' Class breaks with their labels and symbols; Update rebuilds the classes for the raster.
    Public Class RasterClassifyColorRampRendererClass : Implements IRasterRenderer, IRasterClassifyColorRampRenderer, RasterClassifyColorRampRenderer
        Private ReadOnly m_breaks As New Dictionary(Of Integer, Double), m_labels As New Dictionary(Of Integer, String), m_symbols As New Dictionary(Of Integer, ISymbol)
        Public Property Raster As IRaster Implements IRasterRenderer.Raster
        Public Property ClassCount As Integer Implements IRasterClassifyColorRampRenderer.ClassCount
        Public Sub Update() Implements IRasterRenderer.Update
            If Raster Is Nothing OrElse ClassCount < 1 Then Return
            Dim st = CType(Raster, DataSourcesRaster.IRasterBandCollection).Item(0).Statistics
            For i = 0 To ClassCount
                If Not m_breaks.ContainsKey(i) Then m_breaks(i) = st.Minimum + i * (st.Maximum - st.Minimum) / ClassCount
            Next
        End Sub
        Public Property Break(Index As Integer) As Double Implements IRasterClassifyColorRampRenderer.Break
            Get
                Return m_breaks(Index)
            End Get
            Set(value As Double)
                m_breaks(Index) = value
            End Set
        End Property
        Public Property Label(Index As Integer) As String Implements IRasterClassifyColorRampRenderer.Label
            Get
                Dim s As String = Nothing
                Return If(m_labels.TryGetValue(Index, s), s, String.Empty)
            End Get
            Set(value As String)
                m_labels(Index) = value
            End Set
        End Property
        Public Property Symbol(Index As Integer) As ISymbol Implements IRasterClassifyColorRampRenderer.Symbol
            Get
                Dim s As ISymbol = Nothing
                Return If(m_symbols.TryGetValue(Index, s), s, Nothing)
            End Get
            Set(value As ISymbol)
                m_symbols(Index) = value
            End Set
        End Property
    End Class
    <Runtime.InteropServices.CoClass(GetType(RasterClassifyColorRampRendererClass))> Public Interface RasterClassifyColorRampRenderer : Inherits IRasterRenderer, IRasterClassifyColorRampRenderer : End Interface

    ' Collects what must be redrawn; the stand-in display has no cached screen to invalidate.
    Public Class InvalidAreaClass : Implements IInvalidArea, InvalidArea
        Public ReadOnly Items As New List(Of Object)
        Public Property Display As IScreenDisplay Implements IInvalidArea.Display
        Public Sub Add(unk As Object) Implements IInvalidArea.Add
            Items.Add(unk)
        End Sub
        Public Sub Invalidate(screenCache As Short) Implements IInvalidArea.Invalidate
            Items.Clear()
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(InvalidAreaClass))> Public Interface InvalidArea : Inherits IInvalidArea : End Interface

    Public Enum esriViewDrawPhase
        esriViewNone = 0
        esriViewBackground = 1
        esriViewGeography = 2
        esriViewGeoSelection = 4
        esriViewGraphics = 8
        esriViewGraphicSelection = 16
        esriViewForeground = 32
    End Enum
    Public Enum esriScreenCache
        esriAllScreenCaches = -2
        esriNoScreenCache = -1
    End Enum
End Namespace
