' Part of the ArcObjects stand-in: ESRI.ArcGIS.DataSourcesFile (shapefile workspaces, TIN/file data elements).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Namespace ESRI.ArcGIS.DataSourcesFile
    Public Interface IDETin : Inherits IDEGeoDataset : End Interface

    Public Class ShapefileWorkspaceFactoryClass : Inherits WorkspaceFactoryBase : Implements ShapefileWorkspaceFactory
        Public Sub New()
            MyBase.New(esriWorkspaceType.esriFileSystemWorkspace)
        End Sub
        Protected Overrides ReadOnly Property ProgID As String = "esriDataSourcesFile.ShapefileWorkspaceFactory"
    End Class
    <Runtime.InteropServices.CoClass(GetType(ShapefileWorkspaceFactoryClass))> Public Interface ShapefileWorkspaceFactory : Inherits IWorkspaceFactory : End Interface

    Public Class DETinClass : Inherits DataElementBase : Implements DETin
        Protected Overrides Function NewDataType() As IGPDataType
            Return New DETinTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(DETinClass))> Public Interface DETin : Inherits IGPValue, IClone, IDEFeatureClass, IDERasterDataset, DataSourcesFile.IDETin : End Interface
    Public Class DEFileClass : Inherits DataElementBase : Implements DEFile
        Protected Overrides Function NewDataType() As IGPDataType
            Return New DEFileTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(DEFileClass))> Public Interface DEFile : Inherits IGPValue, IClone, IDEFeatureClass, IDERasterDataset, DataSourcesFile.IDETin : End Interface
    Public Class DETextFileClass : Inherits DataElementBase : Implements DETextFile
        Protected Overrides Function NewDataType() As IGPDataType
            Return New DETextFileTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(DETextFileClass))> Public Interface DETextFile : Inherits IGPValue, IClone, IDEFeatureClass, IDERasterDataset, DataSourcesFile.IDETin : End Interface
    Public Class DELayerClass : Inherits DataElementBase : Implements DELayer
        Protected Overrides Function NewDataType() As IGPDataType
            Return New DELayerTypeClass
        End Function
    End Class
    <Runtime.InteropServices.CoClass(GetType(DELayerClass))> Public Interface DELayer : Inherits IGPValue, IClone, IDEFeatureClass, IDERasterDataset, DataSourcesFile.IDETin : End Interface

    Public Class DETinTypeClass : Inherits GPDataTypeBase : Implements DETinType
    End Class
    <Runtime.InteropServices.CoClass(GetType(DETinTypeClass))> Public Interface DETinType : Inherits IGPDataType : End Interface
    Public Class DEFileTypeClass : Inherits GPDataTypeBase : Implements DEFileType
    End Class
    <Runtime.InteropServices.CoClass(GetType(DEFileTypeClass))> Public Interface DEFileType : Inherits IGPDataType : End Interface
    Public Class DETextFileTypeClass : Inherits GPDataTypeBase : Implements DETextFileType
    End Class
    <Runtime.InteropServices.CoClass(GetType(DETextFileTypeClass))> Public Interface DETextFileType : Inherits IGPDataType : End Interface
    Public Class DELayerTypeClass : Inherits GPDataTypeBase
    End Class
End Namespace
