' Part of the ArcObjects stand-in: ESRI.ArcGIS.ArcMapUI (the ArcMap application and its document).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxApplication : End Interface
    Public Interface IMxDocument : Inherits Framework.IDocument
        Property FocusMap As IMap
        Property ActiveView As IActiveView
        ReadOnly Property PageLayout As IPageLayout
        Property SearchTolerance As Double
        Sub UpdateContents()
    End Interface
    Public Interface IDocumentEvents_Event
        Event NewDocument()
        Event OpenDocument()
    End Interface
    Public Interface IQueryAttributes
        Property Application As Object
        Property Layer As ILayer
        Property SelectFeaturesInLayerOnOK As Boolean
        ReadOnly Property QueryFilter As IQueryFilter
        Sub DoModal(hWnd As Integer)
    End Interface

    ' The stand-in ArcMap: one document, a status bar, and the editor extension.
    Public Class MxApplicationClass : Implements IMxApplication, Framework.IApplication
        Public ReadOnly Property Document As Framework.IDocument = New MxDocumentClass Implements Framework.IApplication.Document
        Public ReadOnly Property StatusBar As IStatusBar = New StatusBarClass Implements Framework.IApplication.StatusBar
        Public Property hWnd As Integer Implements Framework.IApplication.hWnd
        Public ReadOnly Property Editor As New Editor.EditorClass
        ' The editor is found by its ProgID or by the CLSID of ArcMap's editor.
        Public Function FindExtensionByCLSID(extensionCLSID As UID) As Object Implements Framework.IApplication.FindExtensionByCLSID
            Dim v = If(extensionCLSID?.Value, "").ToString().ToUpperInvariant()
            If v = "ESRIEDITOR.EDITOR" OrElse v = "ESRICORE.EDITOR" OrElse v = "{F8842F20-BB23-11D0-802B-0000F8037368}" Then Return Editor
            Return Nothing
        End Function
    End Class
    Public Class MxDocumentClass : Implements IMxDocument, IBasicDocumentDefaultSymbols, IDocumentEvents_Event
        Private m_map As IMap = New MapClass
        ' The stand-in host has one document from the start; it neither opens nor makes another.
        Public Event NewDocument() Implements IDocumentEvents_Event.NewDocument
        Public Event OpenDocument() Implements IDocumentEvents_Event.OpenDocument
        Public Property ActiveView As IActiveView = CType(m_map, IActiveView) Implements IMxDocument.ActiveView
        Public ReadOnly Property PageLayout As IPageLayout = New PageLayoutClass Implements IMxDocument.PageLayout
        Public Property SearchTolerance As Double = 1 Implements IMxDocument.SearchTolerance
        Public Property FocusMap As IMap Implements IMxDocument.FocusMap
            Get
                Return m_map
            End Get
            Set(value As IMap)
                m_map = value : ActiveView = CType(value, IActiveView)
            End Set
        End Property
        ' There is no table of contents window to update.
        Public Sub UpdateContents() Implements IMxDocument.UpdateContents
        End Sub
        Public ReadOnly Property MarkerSymbol As IMarkerSymbol = New SimpleMarkerSymbolClass Implements IBasicDocumentDefaultSymbols.MarkerSymbol
        Public ReadOnly Property LineSymbol As ILineSymbol = New SimpleLineSymbolClass Implements IBasicDocumentDefaultSymbols.LineSymbol
        Public ReadOnly Property FillSymbol As IFillSymbol = New SimpleFillSymbolClass Implements IBasicDocumentDefaultSymbols.FillSymbol
    End Class
    ' ArcMap's query builder dialog is part of ArcMap itself.
    Public Class QueryAttributesClass : Implements IQueryAttributes, QueryAttributes
        Public Property Application As Object Implements IQueryAttributes.Application
        Public Property Layer As ILayer Implements IQueryAttributes.Layer
        Public Property SelectFeaturesInLayerOnOK As Boolean Implements IQueryAttributes.SelectFeaturesInLayerOnOK
        Public ReadOnly Property QueryFilter As IQueryFilter = New QueryFilterClass Implements IQueryAttributes.QueryFilter
        Public Sub DoModal(hWnd As Integer) Implements IQueryAttributes.DoModal
            Throw New NotSupportedException("IQueryAttributes.DoModal")
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(QueryAttributesClass))> Public Interface QueryAttributes : Inherits IQueryAttributes : End Interface
End Namespace
