' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geodatabase data elements (descriptions of datasets by catalog path) and GP data types.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Geodatabase
    ' A data element is a GP value whose text is the dataset's catalog path.
    Public MustInherit Class DataElementBase
        Implements IGPValue, IClone, IDEFeatureClass, IDERasterDataset, DataSourcesFile.IDETin
        Public Property CatalogPath As String = String.Empty
        Public Property Extent As IEnvelope Implements IDEGeoDataset.Extent
        Public Property SpatialReference As ISpatialReference Implements IDEGeoDataset.SpatialReference
        Public Property Fields As IFields Implements IDETable.Fields
        Public Property ShapeType As esriGeometryType Implements IDEFeatureClass.ShapeType
        Public Property HasZ As Boolean Implements IDEFeatureClass.HasZ
        Public Property BandCount As Integer Implements IDERasterDataset.BandCount
        Protected MustOverride Function NewDataType() As IGPDataType
        Public ReadOnly Property DataType As IGPDataType Implements IGPValue.DataType
            Get
                Return NewDataType()
            End Get
        End Property
        Public Function IsEmpty() As Boolean Implements IGPValue.IsEmpty
            Return String.IsNullOrEmpty(CatalogPath)
        End Function
        Public Function GetAsText() As String Implements IGPValue.GetAsText
            Return CatalogPath
        End Function
        Public Function SetAsText(text As String) As IGPMessage Implements IGPValue.SetAsText
            CatalogPath = text
            Return New GPMessageClass
        End Function
        Public Function Clone() As IClone Implements IClone.Clone
            Dim c = CType(MemberwiseClone(), DataElementBase)
            If Extent IsNot Nothing Then c.Extent = CType(CType(Extent, IClone).Clone(), IEnvelope)
            If TypeOf Fields Is IClone Then c.Fields = CType(CType(Fields, IClone).Clone(), IFields)
            Return c
        End Function
    End Class
    Public Class DEFeatureClassClass : Inherits DataElementBase : Implements DEFeatureClass
        Protected Overrides Function NewDataType() As IGPDataType
            Return New DEFeatureClassTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(DEFeatureClassClass))> Public Interface DEFeatureClass : Inherits IGPValue, IClone, IDEFeatureClass, IDERasterDataset, DataSourcesFile.IDETin : End Interface
    Public Class DERasterDatasetClass : Inherits DataElementBase : Implements DERasterDataset
        Protected Overrides Function NewDataType() As IGPDataType
            Return New DERasterDatasetTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(DERasterDatasetClass))> Public Interface DERasterDataset : Inherits IGPValue, IClone, IDEFeatureClass, IDERasterDataset, DataSourcesFile.IDETin : End Interface

    ' Makes a data element for a catalog path, of the kind its file name shows.
    Public Class DEUtilitiesClass : Implements IDEUtilities, DEUtilities
        Public Function MakeDataElement(catalogPath As String, pContainer As Object, pBrowseOptions As Object) As IDataElement Implements IDEUtilities.MakeDataElement
            Dim de As DataElementBase
            Select Case IO.Path.GetExtension(catalogPath).ToLowerInvariant()
                Case ".shp" : de = New DEFeatureClassClass
                Case ".txt", ".csv", ".dat" : de = New DataSourcesFile.DETextFileClass
                Case Else : de = If(TinStore.IsTin(catalogPath), CType(New DataSourcesFile.DETinClass, DataElementBase), New DERasterDatasetClass)
            End Select
            de.CatalogPath = catalogPath
            Return de
        End Function
        ' There is no catalog window to refresh in the stand-in host.
        Public Sub RefreshCatalog(pDataElement As IDataElement) Implements IDEUtilities.RefreshCatalog
        End Sub
    End Class
    <Runtime.InteropServices.CoClass(GetType(DEUtilitiesClass))> Public Interface DEUtilities : Inherits IDEUtilities : End Interface
    Public Class DEBrowseOptionsClass : Implements IDEBrowseOptions, DEBrowseOptions
    End Class
    <Runtime.InteropServices.CoClass(GetType(DEBrowseOptionsClass))> Public Interface DEBrowseOptions : Inherits IDEBrowseOptions : End Interface

    ' A GP data type is known by its name, the name of its class.
    Public MustInherit Class GPDataTypeBase : Implements IGPDataType
        Public ReadOnly Property Name As String Implements IGPDataType.Name
            Get
                Dim n = Me.GetType().Name
                Return If(n.EndsWith("TypeClass"), n.Substring(0, n.Length - 5), n)
            End Get
        End Property
    End Class
    Public Class DEFeatureClassTypeClass : Inherits GPDataTypeBase : Implements DEFeatureClassType
    End Class
    <Runtime.InteropServices.CoClass(GetType(DEFeatureClassTypeClass))> Public Interface DEFeatureClassType : Inherits IGPDataType : End Interface
    Public Class DERasterDatasetTypeClass : Inherits GPDataTypeBase : Implements DERasterDatasetType
    End Class
    <Runtime.InteropServices.CoClass(GetType(DERasterDatasetTypeClass))> Public Interface DERasterDatasetType : Inherits IGPDataType : End Interface
    Public Class DEGeoDatasetTypeClass : Inherits GPDataTypeBase : Implements DEGeoDatasetType
    End Class
    <Runtime.InteropServices.CoClass(GetType(DEGeoDatasetTypeClass))> Public Interface DEGeoDatasetType : Inherits IGPDataType : End Interface
    Public Class DEWorkspaceTypeClass : Inherits GPDataTypeBase : Implements DEWorkspaceType
    End Class
    <Runtime.InteropServices.CoClass(GetType(DEWorkspaceTypeClass))> Public Interface DEWorkspaceType : Inherits IGPDataType : End Interface
    Public Class FieldTypeClass : Inherits GPDataTypeBase : Implements FieldType
    End Class
    <Runtime.InteropServices.CoClass(GetType(FieldTypeClass))> Public Interface FieldType : Inherits IGPDataType : End Interface
End Namespace
