' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geodatabase interfaces and enums.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Geodatabase
    Public Interface IClass
        ReadOnly Property Fields As IFields
        Function FindField(Name As String) As Integer
        Sub AddField(Field As IField)
        Sub DeleteField(Field As IField)
        Sub AddIndex(Index As IIndex)
    End Interface
    Public Interface IObjectClass : Inherits IClass
        ReadOnly Property AliasName As String
    End Interface
    Public Interface IFeatureClass : Inherits IObjectClass
        ReadOnly Property ShapeType As esriGeometryType
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property FeatureType As esriFeatureType
        Function FeatureCount(QueryFilter As IQueryFilter) As Integer
        Function Search(filter As IQueryFilter, Recycling As Boolean) As IFeatureCursor
        Function Insert(useBuffering As Boolean) As IFeatureCursor
        Function CreateFeature() As IFeature
        Function CreateFeatureBuffer() As IFeatureBuffer
    End Interface
    Public Interface IRowBuffer
        ReadOnly Property Fields As IFields
        Property Value(Index As Integer) As Object
    End Interface
    Public Interface IRow : Inherits IRowBuffer
        ReadOnly Property OID As Integer
        Sub Store()
    End Interface
    Public Interface IObject : Inherits IRow : End Interface
    Public Interface IFeature : Inherits IObject
        Property Shape As IGeometry
        ReadOnly Property ShapeCopy As IGeometry
    End Interface
    Public Interface IFeatureBuffer : Inherits IRowBuffer
        Property Shape As IGeometry
    End Interface
    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Function InsertFeature(buffer As IFeatureBuffer) As Object
        Sub Flush()
    End Interface
    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(Index As Integer) As IField
        Function FindField(Name As String) As Integer
    End Interface
    Public Interface IFieldsEdit : Inherits IFields
        Shadows Property FieldCount As Integer
        Shadows Property Field(Index As Integer) As IField
        WriteOnly Property Field_2(Index As Integer) As IField
        Sub AddField(Field As IField)
    End Interface
    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property GeometryDef As IGeometryDef
        ReadOnly Property Editable As Boolean
    End Interface
    Public Interface IFieldEdit : Inherits IField
        Shadows Property Name As String
        Shadows Property Type As esriFieldType
        WriteOnly Property Name_2 As String
        WriteOnly Property Type_2 As esriFieldType
        WriteOnly Property Length_2 As Integer
        WriteOnly Property Precision_2 As Integer
        WriteOnly Property Scale_2 As Integer
        WriteOnly Property GeometryDef_2 As IGeometryDef
    End Interface
    Public Interface IFieldChecker
        Property ValidateWorkspace As IWorkspace
        Function ValidateTableName(TableName As String, ByRef fixedName As String) As Integer
    End Interface
    Public Interface IIndex
        ReadOnly Property Fields As IFields
    End Interface
    Public Interface IIndexEdit : Inherits IIndex
        Shadows Property Fields As IFields
    End Interface
    Public Interface IGeometryDef
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property SpatialReference As ISpatialReference
        ReadOnly Property HasZ As Boolean
        ReadOnly Property HasM As Boolean
    End Interface
    Public Interface IGeometryDefEdit : Inherits IGeometryDef
        WriteOnly Property GeometryType_2 As esriGeometryType
        WriteOnly Property SpatialReference_2 As ISpatialReference
        WriteOnly Property HasZ_2 As Boolean
        WriteOnly Property HasM_2 As Boolean
    End Interface
    Public Interface IQueryFilter
        Property WhereClause As String
        Property OutputSpatialReference(FieldName As String) As ISpatialReference
    End Interface
    Public Interface IQueryFilter2 : Inherits IQueryFilter : End Interface
    Public Interface ISpatialFilter : Inherits IQueryFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
    End Interface
    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property Type As esriWorkspaceType
        ReadOnly Property DatasetNames(DatasetType As esriDatasetType) As IEnumDatasetName
    End Interface
    Public Interface IWorkspace2
        ReadOnly Property NameExists(Type As esriDatasetType, Name As String) As Boolean
    End Interface
    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(Name As String) As IFeatureClass
        Function CreateFeatureClass(Name As String, Fields As IFields, CLSID As UID, EXTCLSID As UID, FeatureType As esriFeatureType, ShapeFieldName As String, ConfigKeyword As String) As IFeatureClass
    End Interface
    Public Interface IFeatureWorkspaceManage
        Function CanDelete(aName As IName) As Boolean
        Sub DeleteByName(aName As IDatasetName)
    End Interface
    Public Interface IWorkspaceFactory
        Function Open(ConnectionProperties As IPropertySet, hWnd As Integer) As IWorkspace
        Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace
        Function Create(parentDirectory As String, Name As String, ConnectionProperties As IPropertySet, hWnd As Integer) As IWorkspaceName
    End Interface
    Public Interface IWorkspaceName
        Property WorkspaceFactoryProgID As String
        Property ConnectionProperties As IPropertySet
        ReadOnly Property WorkspaceFactory As IWorkspaceFactory
    End Interface
    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property BrowseName As String
        ReadOnly Property Workspace As IWorkspace
        Function CanDelete() As Boolean
        Sub Delete()
    End Interface
    Public Interface IDatasetName
        ReadOnly Property Name As String
    End Interface
    Public Interface IEnumDatasetName
        Function [Next]() As IDatasetName
    End Interface
    Public Interface IFeatureDataset : End Interface
    Public Interface IFeatureDatasetName : End Interface
    Public Interface IGeoDataset
        ReadOnly Property Extent As IEnvelope
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface
    Public Interface ISaveAs
        Function CanSaveAs(fmt As String) As Boolean
        Function SaveAs(Name As String, Workspace As IWorkspace, fmt As String) As IDataset
    End Interface
    Public Interface ISaveAs2 : Inherits ISaveAs : End Interface
    Public Interface IRaster : End Interface
    Public Interface IRasterDataset
        ReadOnly Property CompleteName As String
    End Interface
    Public Interface IRasterDataset2 : Inherits IRasterDataset
        Function CreateFullRaster() As IRaster
    End Interface
    Public Interface IFunctionalSurface
        ReadOnly Property Z(X As Double, Y As Double) As Double
    End Interface
    Public Interface ITin
        ReadOnly Property DataTriangleCount As Integer
    End Interface
    Public Interface ITinEdit
        Sub InitNew(pExtent As IEnvelope)
        Sub AddFromFeatureClass(pFeatureClass As IFeatureClass, pFilter As IQueryFilter, pHeightField As IField, pTagValueField As IField, type As esriTinSurfaceType, Optional ByRef pbUseShapeZ As Object = Nothing)
        Sub AddShapeZ(pShape As IGeometry, type As esriTinSurfaceType, tagValue As Integer, Optional ByRef pbUseShapeZ As Object = Nothing)
        Sub AddPointZ(pPoint As IPoint, tagValue As Integer)
        Sub SaveAs(sName As String, Optional ByRef pbOverwrite As Object = Nothing)
    End Interface
    Public Interface ITinAdvanced
        ReadOnly Property TriangleCount As Integer
        Function GetTriangle(Index As Integer) As ITinTriangle
    End Interface
    Public Interface ITinAdvanced2 : Inherits ITinAdvanced : End Interface
    Public Interface ITinElement
        ReadOnly Property IsEmpty As Boolean
    End Interface
    Public Interface ITinEdge : Inherits ITinElement
        Sub QueryAsLine(pLine As ILine)
    End Interface
    Public Interface ITinNode : Inherits ITinElement
        ReadOnly Property X As Double
        ReadOnly Property Y As Double
        ReadOnly Property Z As Double
    End Interface
    Public Interface ITinTriangle : Inherits ITinElement
        ReadOnly Property Area As Double
        ReadOnly Property IsInsideDataArea As Boolean
        ReadOnly Property Node(Index As Integer) As ITinNode
        Sub QueryAsRing(pRing As IRing)
    End Interface
    Public Interface IEnumTinEdge
        Sub Reset()
        Sub QueryNext(pEdge As ITinEdge)
    End Interface
    Public Interface ITinSelection
        Sub ClearSelection(elementType As esriTinElementType)
        Sub SelectByArea(elementType As esriTinElementType, pPolygon As IPolygon, bIncludeBorder As Boolean, bExcludeHidden As Boolean, selectionType As esriTinSelectionType)
        Function GetSelection(elementType As esriTinElementType) As Object
    End Interface

    Public Interface IDataElement : End Interface
    Public Interface IDEDataset : Inherits IDataElement : End Interface
    Public Interface IDEGeoDataset : Inherits IDEDataset
        Property Extent As IEnvelope
        Property SpatialReference As ISpatialReference
    End Interface
    Public Interface IDETable : Inherits IDEDataset
        Property Fields As IFields
    End Interface
    Public Interface IDEFeatureClass : Inherits IDETable, IDEGeoDataset
        Property ShapeType As esriGeometryType
        Property HasZ As Boolean
    End Interface
    Public Interface IDERasterDataset : Inherits IDEGeoDataset
        Property BandCount As Integer
    End Interface
    Public Interface IDEUtilities
        Function MakeDataElement(catalogPath As String, pContainer As Object, pBrowseOptions As Object) As IDataElement
        Sub RefreshCatalog(pDataElement As IDataElement)
    End Interface
    Public Interface IDEBrowseOptions : End Interface

    Public Interface IGPValue
        ReadOnly Property DataType As IGPDataType
        Function IsEmpty() As Boolean
        Function GetAsText() As String
        Function SetAsText(text As String) As IGPMessage
    End Interface
    Public Interface IGPDataType
        ReadOnly Property Name As String
    End Interface
    Public Interface IGPDomain : End Interface
    Public Interface IGPCodedValueDomain : Inherits IGPDomain
        Sub AddStringCode(Value As String, code As String)
    End Interface
    Public Interface IGPVariable : End Interface
    Public Interface IGPMessage
        ReadOnly Property Type As esriGPMessageType
        ReadOnly Property ErrorCode As Integer
        ReadOnly Property Description As String
        Function IsError() As Boolean
    End Interface
    Public Interface IGPMessages : Inherits IGPMessage
        ReadOnly Property Count As Integer
        Function GetMessage(Index As Integer) As IGPMessage
        Sub AddError(errorCode As Integer, message As String)
        Sub AddWarning(message As String)
        Sub ReplaceError(Index As Integer, errorCode As Integer, message As String)
        Sub ReplaceWarning(Index As Integer, message As String)
    End Interface
    Public Interface IGPName
        Property Name As String
        Property Factory As Geoprocessing.IGPFunctionFactory
    End Interface
    Public Interface IEnumGPName
        Function [Next]() As IGPName
        Sub Reset()
    End Interface

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeRaster = 9
        esriFieldTypeGUID = 10
        esriFieldTypeGlobalID = 11
        esriFieldTypeXML = 12
    End Enum
    Public Enum esriSpatialRelEnum
        esriSpatialRelUndefined = 0
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
        esriSpatialRelIndexIntersects = 3
        esriSpatialRelTouches = 4
        esriSpatialRelOverlaps = 5
        esriSpatialRelCrosses = 6
        esriSpatialRelWithin = 7
        esriSpatialRelContains = 8
        esriSpatialRelRelation = 9
    End Enum
    Public Enum esriDatasetType
        esriDTAny = 1
        esriDTContainer = 2
        esriDTGeo = 3
        esriDTFeatureDataset = 4
        esriDTFeatureClass = 5
        esriDTPlanarGraph = 6
        esriDTGeometricNetwork = 7
        esriDTTopology = 8
        esriDTText = 9
        esriDTTable = 10
        esriDTRelationshipClass = 11
        esriDTRasterDataset = 12
        esriDTRasterBand = 13
        esriDTTin = 14
        esriDTCadDrawing = 15
        esriDTRasterCatalog = 16
        esriDTToolbox = 17
        esriDTTool = 18
        esriDTNetworkDataset = 19
        esriDTTerrain = 20
    End Enum
    Public Enum esriFeatureType
        esriFTSimple = 1
        esriFTSimpleJunction = 7
        esriFTSimpleEdge = 8
        esriFTComplexJunction = 9
        esriFTComplexEdge = 10
        esriFTAnnotation = 11
        esriFTCoverageAnnotation = 12
        esriFTDimension = 13
        esriFTRasterCatalogItem = 14
    End Enum
    Public Enum esriWorkspaceType
        esriFileSystemWorkspace = 0
        esriLocalDatabaseWorkspace = 1
        esriRemoteDatabaseWorkspace = 2
    End Enum
    Public Enum rstPixelType
        PT_UNKNOWN = -1
        PT_U1 = 0
        PT_U2 = 1
        PT_U4 = 2
        PT_UCHAR = 3
        PT_CHAR = 4
        PT_USHORT = 5
        PT_SHORT = 6
        PT_ULONG = 7
        PT_LONG = 8
        PT_FLOAT = 9
        PT_DOUBLE = 10
        PT_COMPLEX = 11
        PT_DCOMPLEX = 12
    End Enum
    Public Enum esriTinElementType
        esriTinNode = 0
        esriTinEdge = 1
        esriTinTriangle = 2
    End Enum
    Public Enum esriTinSurfaceType
        esriTinMassPoint = 0
        esriTinHardLine = 1
        esriTinSoftLine = 2
    End Enum
    Public Enum esriTinSelectionType
        esriTinSelectionNew = 0
        esriTinSelectionAdd = 1
        esriTinSelectionSubtract = 2
    End Enum
    Public Enum esriGPMessageSeverity
        esriGPMessageSeverityInformative = 0
        esriGPMessageSeverityWarning = 1
        esriGPMessageSeverityError = 2
    End Enum
    Public Enum esriGPMessageType
        esriGPMessageTypeEmpty = 0
        esriGPMessageTypeInformative = 1
        esriGPMessageTypeProcessDefinition = 2
        esriGPMessageTypeProcessStart = 3
        esriGPMessageTypeProcessStop = 4
        esriGPMessageTypeWarning = 50
        esriGPMessageTypeError = 100
        esriGPMessageTypeAbort = 101
    End Enum
End Namespace
