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
        ' A folder workspace is a new directory, a geodatabase a new file geodatabase.
        Public Function Create(parentDirectory As String, Name As String, ConnectionProperties As IPropertySet, hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            Dim path = IO.Path.Combine(parentDirectory, Name)
            If m_type = esriWorkspaceType.esriFileSystemWorkspace Then IO.Directory.CreateDirectory(path) Else FeatureStore.CreateGeodatabase(path)
            Dim ps As New PropertySetClass
            ps.SetProperty("DATABASE", path)
            Return New WorkspaceNameClass With {.ConnectionProperties = ps, .WorkspaceFactoryProgID = ProgID}
        End Function
        Protected MustOverride ReadOnly Property ProgID As String
    End Class

    ' A folder (shapefiles, raster files, TIN folders) or a geodatabase path.
    Public Class WorkspaceClass : Implements IWorkspace, IWorkspace2, IFeatureWorkspace, IFeatureWorkspaceManage, DataSourcesRaster.IRasterWorkspace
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
        ' A raster file (or grid folder) of the folder, read through GDAL.
        Public Function OpenRasterDataset(Name As String) As IRasterDataset Implements DataSourcesRaster.IRasterWorkspace.OpenRasterDataset
            Dim path = IO.Path.Combine(PathName, Name)
            If Not (IO.File.Exists(path) OrElse IO.Directory.Exists(path)) Then Throw New IO.FileNotFoundException("No raster dataset " & path, path)
            Return New DataSourcesRaster.RasterDatasetClass(path)
        End Function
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
        ' The OGR data source and layer that hold the class, and what OGR says of it.
        Friend Source As String, LayerName As String, HasZ As Boolean
        Friend ReadOnly OgrTypes As New List(Of OSGeo.OGR.FieldType)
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
        ' The object ID and shape fields give the row's OID and shape.
        Public Property Value(Index As Integer) As Object Implements IRowBuffer.Value
            Get
                Select Case Fields.Field(Index).Type
                    Case esriFieldType.esriFieldTypeOID : Return OID
                    Case esriFieldType.esriFieldTypeGeometry : Return Shape
                End Select
                Dim v As Object = Nothing
                Return If(Values.TryGetValue(Index, v), v, DBNull.Value)
            End Get
            Set(v As Object)
                Select Case Fields.Field(Index).Type
                    Case esriFieldType.esriFieldTypeOID
                    Case esriFieldType.esriFieldTypeGeometry : Shape = CType(v, IGeometry)
                    Case Else : Values(Index) = v
                End Select
            End Set
        End Property
        Public Property Shape As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Return If(Shape Is Nothing, Nothing, CType(CType(Shape, IClone).Clone(), IGeometry))
            End Get
        End Property
        Public Sub Store() Implements IRow.Store
            OID = FeatureStore.Write(Owner, Me, False)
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
            Return FeatureStore.Write(m_class, CType(buffer, FeatureRow), True)
        End Function
        ' Inserted features are written and synced at once, so there is nothing left to flush.
        Public Sub Flush() Implements IFeatureCursor.Flush
        End Sub
    End Class

    ' What a workspace folder holds, found by file name.
    Friend Module DatasetStore
        Private ReadOnly RasterExtensions As String() = {".tif", ".tiff", ".img", ".asc", ".bil", ".flt", ".dem", ".bmp", ".jpg", ".png", ".sdat", ".rst"}
        Public Function List(ws As WorkspaceClass, type As esriDatasetType) As IEnumerable(Of IDatasetName)
            Dim any = type = esriDatasetType.esriDTAny
            If ws.Type <> esriWorkspaceType.esriFileSystemWorkspace Then Return FeatureStore.Names(ws).Where(Function(n) any OrElse CType(n, DatasetNameClass).Type = type)
            Dim result As New List(Of IDatasetName)
            For Each f In IO.Directory.GetFiles(ws.PathName)
                Dim ext = IO.Path.GetExtension(f).ToLowerInvariant()
                Dim t = If(ext = ".shp", esriDatasetType.esriDTFeatureClass, If(RasterExtensions.Contains(ext) OrElse (ext = "" AndAlso IsTiff(f)), esriDatasetType.esriDTRasterDataset, CType(0, esriDatasetType)))
                If t <> 0 AndAlso (any OrElse t = type) Then result.Add(New DatasetNameClass With {.Name = If(t = esriDatasetType.esriDTFeatureClass, IO.Path.GetFileNameWithoutExtension(f), IO.Path.GetFileName(f)), .Type = t, .WorkspacePath = ws.PathName})
            Next
            For Each d In IO.Directory.GetDirectories(ws.PathName)
                Dim t = If(IO.File.Exists(IO.Path.Combine(d, "hdr.adf")), esriDatasetType.esriDTRasterDataset, If(TinStore.IsTin(d), esriDatasetType.esriDTTin, CType(0, esriDatasetType)))
                If t <> 0 AndAlso (any OrElse t = type) Then result.Add(New DatasetNameClass With {.Name = IO.Path.GetFileName(d), .Type = t, .WorkspacePath = ws.PathName})
            Next
            Return result
        End Function
        ' A GeoTIFF without extension (what a GRID output becomes here).
        Private Function IsTiff(path As String) As Boolean
            Dim b(3) As Byte
            Using s = IO.File.OpenRead(path)
                If s.Read(b, 0, 4) < 4 Then Return False
            End Using
            Return (b(0) = &H49 AndAlso b(1) = &H49 AndAlso b(2) = 42) OrElse (b(0) = &H4D AndAlso b(1) = &H4D AndAlso b(3) = 42)
        End Function
        ' Removes a dataset: a geodatabase class, or its folder, or the file with all files of the same base name.
        Public Sub Delete(ws As WorkspaceClass, name As String)
            If ws.Type <> esriWorkspaceType.esriFileSystemWorkspace Then FeatureStore.DeleteClass(ws, name) : Return
            Dim full = IO.Path.Combine(ws.PathName, name)
            If IO.Directory.Exists(full) Then IO.Directory.Delete(full, True) : Return
            Dim ext = IO.Path.GetExtension(name).ToLowerInvariant()
            Dim baseName = If(ext = "" OrElse ext = ".shp", IO.Path.GetFileNameWithoutExtension(name), name)
            FeatureStore.Release(IO.Path.Combine(ws.PathName, baseName & ".shp"))
            If IO.File.Exists(full) Then IO.File.Delete(full)
            For Each f In IO.Directory.GetFiles(ws.PathName, baseName & ".*")
                IO.File.Delete(f)
            Next
        End Sub
    End Module
End Namespace
