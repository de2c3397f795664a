' Part of the ArcObjects stand-in: ESRI.ArcGIS.DataSourcesGDB (personal and file geodatabase factories).
Imports ESRI.ArcGIS.Geodatabase
Namespace ESRI.ArcGIS.DataSourcesGDB
    <Runtime.InteropServices.ProgId("esriDataSourcesGDB.FileGDBWorkspaceFactory")> Public Class FileGDBWorkspaceFactoryClass : Inherits WorkspaceFactoryBase : Implements FileGDBWorkspaceFactory
        Public Sub New()
            MyBase.New(esriWorkspaceType.esriLocalDatabaseWorkspace)
        End Sub
        Protected Overrides ReadOnly Property ProgID As String = "esriDataSourcesGDB.FileGDBWorkspaceFactory"
    End Class
    <Runtime.InteropServices.CoClass(GetType(FileGDBWorkspaceFactoryClass))> Public Interface FileGDBWorkspaceFactory : Inherits IWorkspaceFactory : End Interface
    <Runtime.InteropServices.ProgId("esriDataSourcesGDB.AccessWorkspaceFactory")> Public Class AccessWorkspaceFactoryClass : Inherits WorkspaceFactoryBase : Implements AccessWorkspaceFactory
        Public Sub New()
            MyBase.New(esriWorkspaceType.esriLocalDatabaseWorkspace)
        End Sub
        Protected Overrides ReadOnly Property ProgID As String = "esriDataSourcesGDB.AccessWorkspaceFactory"
    End Class
    <Runtime.InteropServices.CoClass(GetType(AccessWorkspaceFactoryClass))> Public Interface AccessWorkspaceFactory : Inherits IWorkspaceFactory : End Interface
End Namespace
