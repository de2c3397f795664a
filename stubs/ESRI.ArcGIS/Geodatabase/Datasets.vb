' Part of the ArcObjects stand-in: ESRI.ArcGIS.Geodatabase workspaces, feature classes, features and cursors.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Namespace ESRI.ArcGIS.Geodatabase
    Public MustInherit Class WorkspaceFactoryBase : Implements IWorkspaceFactory
        Private ReadOnly m_type As esriWorkspaceType
        Protected Sub New(type As esriWorkspaceType)
            m_type = type
        End Sub
        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not (IO.Directory.Exists(fileName) OrElse IO.File.Exists(fileName)) Then Throw New IO.DirectoryNotFoundException(fileName)
            Return New WorkspaceClass(fileName, m_type)
        End Function
        Public Function Open(ConnectionProperties As IPropertySet, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            Return OpenFromFile(CStr(ConnectionProperties.GetProperty("DATABASE")), hWnd)
        End Function
        ' A folder workspace is a new directory; a geodatabase needs a geodatabase writer.
        Public Function Create(parentDirectory As String, Name As String, ConnectionProperties As IPropertySet, hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            Dim path = IO.Path.Combine(parentDirectory, Name)
            If m_type <> esriWorkspaceType.esriFileSystemWorkspace Then Throw New NotImplementedException("IWorkspaceFactory.Create (geodatabase)")
            IO.Directory.CreateDirectory(path)
            Dim ps As New PropertySetClass
            ps.SetProperty("DATABASE", path)
            Return New WorkspaceNameClass With {.ConnectionProperties = ps, .WorkspaceFactoryProgID = ProgID}
        End Function
        Protected MustOverride ReadOnly Property ProgID As String
    End Class

    ' A folder (shapefiles, raster files, TIN folders) or a geodatabase path.
    Public Class WorkspaceClass : Implements IWorkspace, IWorkspace2, IFeatureWorkspace, IFeatureWorkspaceManage
        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
        Public ReadOnly Property Type As esriWorkspaceType Implements IWorkspace.Type
        Friend Sub New(path As String, type As esriWorkspaceType)
            PathName = path : Me.Type = type
        End Sub
        Public ReadOnly Property DatasetNames(DatasetType As esriDatasetType) As IEnumDatasetName Implements IWorkspace.DatasetNames
            Get
                Return New EnumDatasetNameClass(DatasetStore.List(Me, DatasetType))
            End Get
        End Property
        Public ReadOnly Property NameExists(Type As esriDatasetType, Name As String) As Boolean Implements IWorkspace2.NameExists
            Get
                Return DatasetStore.List(Me, Type).Any(Function(n) String.Equals(n.Name, Name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Public Function CanDelete(aName As IName) As Boolean Implements IFeatureWorkspaceManage.CanDelete
            Return TypeOf aName Is IDatasetName AndAlso DatasetStore.List(Me, esriDatasetType.esriDTAny).Any(Function(n) String.Equals(n.Name, CType(aName, IDatasetName).Name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Sub DeleteByName(aName As IDatasetName) Implements IFeatureWorkspaceManage.DeleteByName
            DatasetStore.Delete(Me, aName.Name)
        End Sub
        Public Function OpenFeatureClass(Name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return FeatureStore.Open(Me, Name)
        End Function
        Public Function CreateFeatureClass(Name As String, Fields As IFields, CLSID As UID, EXTCLSID As UID, FeatureType As esriFeatureType, ShapeFieldName As String, ConfigKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            Return FeatureStore.Create(Me, Name, Fields, ShapeFieldName)
        End Function
    End Class

    Public Class FeatureClassClass : Implements IFeatureClass, IDataset, IGeoDataset
        Public Property Name As String Implements IDataset.Name
        Public ReadOnly Property AliasName As String Implements IObjectClass.AliasName
            Get
                Return Name
            End Get
        End Property
        Public Property WorkspaceObject As WorkspaceClass
        Public Property Fields As IFields = New FieldsClass Implements IClass.Fields
        Public Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
        Public Property ShapeFieldName As String = "Shape" Implements IFeatureClass.ShapeFieldName
        Public Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
        Public ReadOnly Property FeatureType As esriFeatureType Implements IFeatureClass.FeatureType
            Get
                Return esriFeatureType.esriFTSimple
            End Get
        End Property
        Public ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name
            End Get
        End Property
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return WorkspaceObject
            End Get
        End Property
        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Return FeatureStore.Extent(Me)
            End Get
        End Property
        Public Function FindField(Name As String) As Integer Implements IClass.FindField
            Return Fields.FindField(Name)
        End Function
        Public Sub AddField(Field As IField) Implements IClass.AddField
            FeatureStore.AddField(Me, Field)
        End Sub
        Public Sub DeleteField(Field As IField) Implements IClass.DeleteField
            FeatureStore.DeleteField(Me, Field)
        End Sub
        Public Sub AddIndex(Index As IIndex) Implements IClass.AddIndex
            FeatureStore.AddIndex(Me, Index)
        End Sub
        Public Function FeatureCount(QueryFilter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return FeatureStore.Count(Me, QueryFilter)
        End Function
        Public Function Search(filter As IQueryFilter, Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return New FeatureCursorClass(Me, FeatureStore.Search(Me, filter))
        End Function
        Public Function Insert(useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Return New FeatureCursorClass(Me, Nothing)
        End Function
        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Return New FeatureRow(Me)
        End Function
        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return New FeatureRow(Me)
        End Function
        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return WorkspaceObject IsNot Nothing
        End Function
        Public Sub Delete() Implements IDataset.Delete
            DatasetStore.Delete(WorkspaceObject, Name)
        End Sub
    End Class

    ' One feature: its values by field index and its shape; Store writes it to its class.
    Public Class FeatureRow : Implements IFeature, IFeatureBuffer
        Friend ReadOnly Owner As FeatureClassClass
        Friend ReadOnly Values As New Dictionary(Of Integer, Object)
        Public Property OID As Integer = -1 Implements IRow.OID
        Public Sub New(owner As FeatureClassClass)
            Me.Owner = owner
        End Sub
        Public ReadOnly Property Fields As IFields Implements IRowBuffer.Fields
            Get
                Return Owner.Fields
            End Get
        End Property
        Public Property Value(Index As Integer) As Object Implements IRowBuffer.Value
            Get
                Dim v As Object = Nothing
                Return If(Values.TryGetValue(Index, v), v, DBNull.Value)
            End Get
            Set(v As Object)
                Values(Index) = v
            End Set
        End Property
        Public Property Shape As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Return If(Shape Is Nothing, Nothing, CType(CType(Shape, IClone).Clone(), IGeometry))
            End Get
        End Property
        Public Sub Store() Implements IRow.Store
            OID = FeatureStore.Write(Owner, Me)
        End Sub
    End Class

    Public Class FeatureCursorClass : Implements IFeatureCursor
        Private ReadOnly m_class As FeatureClassClass
        Private ReadOnly m_rows As IEnumerator(Of IFeature)
        Friend Sub New(owner As FeatureClassClass, rows As IEnumerable(Of IFeature))
            m_class = owner
            If rows IsNot Nothing Then m_rows = rows.GetEnumerator()
        End Sub
        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return If(m_rows IsNot Nothing AndAlso m_rows.MoveNext(), m_rows.Current, Nothing)
        End Function
        Public Function InsertFeature(buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            Return FeatureStore.Write(m_class, CType(buffer, FeatureRow))
        End Function
        ' Inserted features are written at once, so there is nothing left to flush.
        Public Sub Flush() Implements IFeatureCursor.Flush
        End Sub
    End Class

    ' What a workspace folder holds, found by file name.
    Friend Module DatasetStore
        Private ReadOnly RasterExtensions As String() = {".tif", ".tiff", ".img", ".asc", ".bil", ".flt", ".dem", ".bmp", ".jpg", ".png", ".sdat", ".rst"}
        Public Function List(ws As WorkspaceClass, type As esriDatasetType) As IEnumerable(Of IDatasetName)
            If ws.Type <> esriWorkspaceType.esriFileSystemWorkspace Then Throw New NotImplementedException("IWorkspace.DatasetNames (geodatabase)")
            Dim result As New List(Of IDatasetName)
            Dim any = type = esriDatasetType.esriDTAny
            For Each f In IO.Directory.GetFiles(ws.PathName)
                Dim ext = IO.Path.GetExtension(f).ToLowerInvariant()
                Dim t = If(ext = ".shp", esriDatasetType.esriDTFeatureClass, If(RasterExtensions.Contains(ext), esriDatasetType.esriDTRasterDataset, CType(0, esriDatasetType)))
                If t <> 0 AndAlso (any OrElse t = type) Then result.Add(New DatasetNameClass With {.Name = If(t = esriDatasetType.esriDTFeatureClass, IO.Path.GetFileNameWithoutExtension(f), IO.Path.GetFileName(f)), .Type = t, .WorkspacePath = ws.PathName})
            Next
            For Each d In IO.Directory.GetDirectories(ws.PathName)
                Dim t = If(IO.File.Exists(IO.Path.Combine(d, "hdr.adf")), esriDatasetType.esriDTRasterDataset, If(IO.File.Exists(IO.Path.Combine(d, "tdenv.adf")), esriDatasetType.esriDTTin, CType(0, esriDatasetType)))
                If t <> 0 AndAlso (any OrElse t = type) Then result.Add(New DatasetNameClass With {.Name = IO.Path.GetFileName(d), .Type = t, .WorkspacePath = ws.PathName})
            Next
            Return result
        End Function
        ' Removes a dataset's files: all files of the same base name, or its folder.
        Public Sub Delete(ws As WorkspaceClass, name As String)
            Dim full = IO.Path.Combine(ws.PathName, name)
            If IO.Directory.Exists(full) Then IO.Directory.Delete(full, True) : Return
            Dim baseName = If(IO.Path.GetExtension(name) = "" OrElse IO.Path.GetExtension(name).ToLowerInvariant() = ".shp", IO.Path.GetFileNameWithoutExtension(name), name)
            For Each f In IO.Directory.GetFiles(ws.PathName, baseName & ".*")
                IO.File.Delete(f)
            Next
        End Sub
    End Module

    ' Reading and writing feature data (shapefiles through OGR) belongs here.
    Friend Module FeatureStore
        Public Function Open(ws As WorkspaceClass, name As String) As FeatureClassClass
            Throw New NotImplementedException("IFeatureWorkspace.OpenFeatureClass")
        End Function
        Public Function Create(ws As WorkspaceClass, name As String, fields As IFields, shapeFieldName As String) As FeatureClassClass
            Throw New NotImplementedException("IFeatureWorkspace.CreateFeatureClass")
        End Function
        Public Function Extent(fc As FeatureClassClass) As IEnvelope
            Throw New NotImplementedException("IGeoDataset.Extent (feature class)")
        End Function
        Public Function Count(fc As FeatureClassClass, filter As IQueryFilter) As Integer
            Throw New NotImplementedException("IFeatureClass.FeatureCount")
        End Function
        Public Function Search(fc As FeatureClassClass, filter As IQueryFilter) As IEnumerable(Of IFeature)
            Throw New NotImplementedException("IFeatureClass.Search")
        End Function
        Public Function Write(fc As FeatureClassClass, row As FeatureRow) As Integer
            Throw New NotImplementedException("IFeatureCursor.InsertFeature/IFeature.Store")
        End Function
        Public Sub AddField(fc As FeatureClassClass, field As IField)
            Throw New NotImplementedException("IClass.AddField")
        End Sub
        Public Sub DeleteField(fc As FeatureClassClass, field As IField)
            Throw New NotImplementedException("IClass.DeleteField")
        End Sub
        Public Sub AddIndex(fc As FeatureClassClass, index As IIndex)
            Throw New NotImplementedException("IClass.AddIndex")
        End Sub
    End Module
End Namespace
