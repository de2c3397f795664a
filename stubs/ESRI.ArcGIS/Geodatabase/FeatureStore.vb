' Part of the ArcObjects stand-in: feature classes kept as OGR layers (GDAL): shapefiles in a folder, or the
' feature classes of a file geodatabase (OpenFileGDB). Personal geodatabases (.mdb) are refused for writing.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports OSGeo.OGR
Imports OgrFieldType = OSGeo.OGR.FieldType
Imports NtsGeometry = NetTopologySuite.Geometries.Geometry
Namespace ESRI.ArcGIS.Geodatabase
    Friend Module FeatureStore
        ' One open update connection per data source, shared by all who write to it; each write is synced to disk,
        ' so readers (which open their own connection) and the Hydrology engine see it at once. A shapefile that
        ' changed on disk since (another program rewrote it) is opened anew.
        Private ReadOnly Writers As New Dictionary(Of String, DataSource)(StringComparer.Ordinal)
        Private ReadOnly Stamps As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Private Function Stamp(source As String) As String
            Return String.Join("|", {source, IO.Path.ChangeExtension(source, ".dbf")}.Select(Function(f) New IO.FileInfo(f)).Select(Function(i) If(i.Exists, i.Length & ":" & i.LastWriteTimeUtc.Ticks, "-")))
        End Function
        Private Sub Synced(l As Layer, source As String)
            l.SyncToDisk()
            Stamps(source) = Stamp(source)
        End Sub

        Private Function IsFolder(ws As WorkspaceClass) As Boolean
            Return ws.Type = esriWorkspaceType.esriFileSystemWorkspace
        End Function
        ' A class's data source: its shapefile in a folder, else the geodatabase.
        Private Function SourceOf(ws As WorkspaceClass, name As String, ByRef layerName As String) As String
            layerName = If(IsFolder(ws) AndAlso name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase), IO.Path.GetFileNameWithoutExtension(name), name)
            Return If(IsFolder(ws), IO.Path.Combine(ws.PathName, layerName & ".shp"), ws.PathName)
        End Function
        Private Function OpenSource(path As String, update As Boolean) As DataSource
            If update AndAlso path.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Writing to a personal geodatabase (.mdb): " & path)
            Ogr.RegisterAll()
            Dim ds = Ogr.Open(path, If(update, 1, 0))
            If ds Is Nothing Then Throw New IO.FileNotFoundException("OGR cannot open " & path & If(update, " for writing", ""), path)
            Return ds
        End Function
        Private Function LayerOf(ds As DataSource, fc As FeatureClassClass) As Layer
            Dim l = ds.GetLayerByName(fc.LayerName)
            If l Is Nothing Then Throw New ArgumentException("No feature class '" & fc.LayerName & "' in " & fc.Source)
            Return l
        End Function
        Private Function Writer(source As String) As DataSource
            Dim ds As DataSource = Nothing
            If Writers.TryGetValue(source, ds) AndAlso Stamps.ContainsKey(source) AndAlso Stamps(source) <> Stamp(source) Then Release(source) : ds = Nothing
            If ds Is Nothing Then
                ds = OpenSource(source, True) : Writers(source) = ds
                Stamps.Remove(source)
            End If
            Return ds
        End Function
        ' Closes the shared connection to a data source, before its files are removed.
        Public Sub Release(source As String)
            SyncLock Writers
                Dim ds As DataSource = Nothing
                If Writers.TryGetValue(source, ds) Then ds.Dispose() : Writers.Remove(source) : Stamps.Remove(source)
            End SyncLock
        End Sub
        Private Sub Check(err As Integer, what As String)
            If err <> 0 Then Throw New InvalidOperationException(what & " failed (OGR error " & err & ")")
        End Sub

        Public Function SrsOf(sr As ISpatialReference) As OSGeo.OSR.SpatialReference
            Dim b = TryCast(sr, SpatialReferenceBase)
            Return If(b Is Nothing OrElse b.Wkt = "", Nothing, New OSGeo.OSR.SpatialReference(b.Wkt))
        End Function
        Public Function SrOf(l As Layer) As ISpatialReference
            Dim srs = l.GetSpatialRef()
            If srs Is Nothing Then Return New UnknownCoordinateSystemClass
            Dim wkt As String = Nothing
            srs.ExportToWkt(wkt)
            srs.Dispose()
            Return SpatialReferenceBase.FromWkt(wkt)
        End Function

        ' The class as OGR reports it: object ID (index 0), shape (index 1), then the attribute fields.
        Private Sub Describe(fc As FeatureClassClass, l As Layer)
            Dim hasZ As Boolean
            fc.ShapeType = OgrBridge.ShapeType(l.GetGeomType(), hasZ)
            fc.HasZ = hasZ
            fc.SpatialReference = SrOf(l)
            Dim fid = l.GetFIDColumn(), geom = l.GetGeometryColumn()
            fc.ShapeFieldName = If(String.IsNullOrEmpty(geom), "Shape", geom)
            Dim fs As New FieldsClass
            fs.AddField(New FieldClass With {.Name = If(String.IsNullOrEmpty(fid), "FID", fid), .Type = esriFieldType.esriFieldTypeOID})
            fs.AddField(New FieldClass With {.Name = fc.ShapeFieldName, .Type = esriFieldType.esriFieldTypeGeometry,
                        .GeometryDef = New GeometryDefClass With {.GeometryType = fc.ShapeType, .HasZ = hasZ, .SpatialReference = fc.SpatialReference}})
            fc.OgrTypes.Clear()
            Dim defn = l.GetLayerDefn()
            For i = 0 To defn.GetFieldCount() - 1
                Dim fd = defn.GetFieldDefn(i), t = fd.GetFieldType()
                fc.OgrTypes.Add(t)
                fs.AddField(New FieldClass With {.Name = fd.GetName(), .Type = EsriType(t, fd.GetWidth()), .Length = fd.GetWidth(), .Precision = fd.GetWidth(), .Scale = fd.GetPrecision()})
            Next
            fc.Fields = fs
        End Sub
        ' As ArcGIS reads dBASE fields: up to 4 digits a short integer, wide integers as doubles.
        Private Function EsriType(t As OgrFieldType, width As Integer) As esriFieldType
            Select Case t
                Case OgrFieldType.OFTInteger : Return If(width > 0 AndAlso width <= 4, esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger)
                Case OgrFieldType.OFTReal, OgrFieldType.OFTInteger64 : Return esriFieldType.esriFieldTypeDouble
                Case OgrFieldType.OFTDate, OgrFieldType.OFTDateTime : Return esriFieldType.esriFieldTypeDate
            End Select
            Return esriFieldType.esriFieldTypeString
        End Function
        Private Sub NewField(l As Layer, f As IField)
            Dim t As OgrFieldType, width = 0, prec = 0, fe = TryCast(f, FieldClass)
            Select Case f.Type
                Case esriFieldType.esriFieldTypeSmallInteger : t = OgrFieldType.OFTInteger : width = 4
                Case esriFieldType.esriFieldTypeInteger : t = OgrFieldType.OFTInteger : width = 9
                Case esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble
                    t = OgrFieldType.OFTReal
                    If fe IsNot Nothing AndAlso fe.Precision > 0 Then width = fe.Precision : prec = fe.Scale
                Case esriFieldType.esriFieldTypeDate : t = OgrFieldType.OFTDate
                Case esriFieldType.esriFieldTypeString, esriFieldType.esriFieldTypeGUID, esriFieldType.esriFieldTypeGlobalID, esriFieldType.esriFieldTypeXML
                    t = OgrFieldType.OFTString : width = If(fe IsNot Nothing AndAlso fe.Length > 0, fe.Length, 50)
                Case Else : Return ' object IDs and shapes are the layer's own; blobs and rasters have no column here
            End Select
            Using fd As New FieldDefn(f.Name, t)
                If width > 0 Then fd.SetWidth(width)
                If prec > 0 Then fd.SetPrecision(prec)
                Check(l.CreateField(fd, 1), "Adding field " & f.Name)
            End Using
        End Sub

        Public Function Open(ws As WorkspaceClass, name As String) As FeatureClassClass
            Dim fc As New FeatureClassClass With {.WorkspaceObject = ws}
            fc.Source = SourceOf(ws, name, fc.LayerName)
            fc.Name = fc.LayerName
            Using ds = OpenSource(fc.Source, False)
                Describe(fc, LayerOf(ds, fc))
            End Using
            Return fc
        End Function

        Public Function Create(ws As WorkspaceClass, name As String, fields As IFields, shapeFieldName As String) As FeatureClassClass
            Dim fc As New FeatureClassClass With {.WorkspaceObject = ws}
            fc.Source = SourceOf(ws, name, fc.LayerName)
            fc.Name = fc.LayerName
            Dim gdef = Enumerable.Range(0, fields.FieldCount).Select(Function(i) fields.Field(i)).FirstOrDefault(Function(f) f.Type = esriFieldType.esriFieldTypeGeometry)?.GeometryDef
            If gdef Is Nothing Then Throw New ArgumentException("A feature class needs a shape field with a geometry definition")
            SyncLock Writers
                Dim ds As DataSource
                If IsFolder(ws) Then
                    If IO.File.Exists(fc.Source) Then Throw New IO.IOException("Feature class " & fc.Source & " already exists")
                    Ogr.RegisterAll()
                    Release(fc.Source)
                    ds = Ogr.GetDriverByName("ESRI Shapefile").CreateDataSource(fc.Source, Nothing)
                    Writers(fc.Source) = ds
                Else
                    ds = Writer(fc.Source)
                    If ds.GetLayerByName(fc.LayerName) IsNot Nothing Then Throw New IO.IOException("Feature class " & fc.LayerName & " already exists in " & fc.Source)
                End If
                Dim srs = SrsOf(gdef.SpatialReference)
                ' A multipatch shapefile is written as one (shape type 31).
                Dim opts = If(IsFolder(ws) AndAlso gdef.GeometryType = esriGeometryType.esriGeometryMultiPatch, {"SHPT=MULTIPATCH"}, Nothing)
                Dim l = ds.CreateLayer(fc.LayerName, srs, OgrBridge.LayerType(gdef.GeometryType, gdef.HasZ, Not IsFolder(ws)), opts)
                srs?.Dispose()
                For i = 0 To fields.FieldCount - 1
                    NewField(l, fields.Field(i))
                Next
                Synced(l, fc.Source)
                Describe(fc, l)
            End SyncLock
            If gdef.GeometryType = esriGeometryType.esriGeometryMultiPatch Then fc.ShapeType = gdef.GeometryType
            Return fc
        End Function

        Public Function Extent(fc As FeatureClassClass) As IEnvelope
            Dim e As New EnvelopeClass With {.SpatialReference = fc.SpatialReference}
            Dim env As New OSGeo.OGR.Envelope
            Using ds = OpenSource(fc.Source, False)
                If LayerOf(ds, fc).GetExtent(env, 1) = 0 Then e.PutCoords(env.MinX, env.MinY, env.MaxX, env.MaxY)
            End Using
            Return e
        End Function

        Public Function Count(fc As FeatureClassClass, filter As IQueryFilter) As Integer
            If filter Is Nothing OrElse (String.IsNullOrWhiteSpace(filter.WhereClause) AndAlso TryCast(filter, ISpatialFilter)?.Geometry Is Nothing) Then
                Using ds = OpenSource(fc.Source, False)
                    Return CInt(LayerOf(ds, fc).GetFeatureCount(1))
                End Using
            End If
            Return Search(fc, filter).Count()
        End Function

        ' The features that pass the where clause (OGR SQL) and the spatial filter (tested with NetTopologySuite).
        Public Iterator Function Search(fc As FeatureClassClass, filter As IQueryFilter) As IEnumerable(Of IFeature)
            Using ds = OpenSource(fc.Source, False)
                Dim l = LayerOf(ds, fc)
                If filter IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(filter.WhereClause) Then
                    If l.SetAttributeFilter(filter.WhereClause) <> 0 Then Throw New ArgumentException("Invalid where clause: " & filter.WhereClause)
                End If
                Dim sf = TryCast(filter, ISpatialFilter), q As NtsGeometry = Nothing
                If sf IsNot Nothing AndAlso sf.Geometry IsNot Nothing AndAlso Not sf.Geometry.IsEmpty Then
                    Dim g = sf.Geometry
                    If Not SpatialReferenceBase.SameAs(g.SpatialReference, fc.SpatialReference) Then
                        g = CType(CType(g, IClone).Clone(), IGeometry)
                        g.Project(fc.SpatialReference)
                    End If
                    q = NtsBridge.ToNts(g)
                End If
                Dim f = l.GetNextFeature()
                Do While f IsNot Nothing
                    Dim row = ToRow(fc, f)
                    f.Dispose()
                    If q Is Nothing OrElse Relates(q, row.Shape, sf.SpatialRel) Then Yield row
                    f = l.GetNextFeature()
                Loop
            End Using
        End Function
        ' ArcObjects reads a relation as "query geometry REL feature".
        Private Function Relates(q As NtsGeometry, shape As IGeometry, rel As esriSpatialRelEnum) As Boolean
            If shape Is Nothing OrElse shape.IsEmpty Then Return False
            Dim g = NtsBridge.ToNts(shape)
            If Not q.EnvelopeInternal.Intersects(g.EnvelopeInternal) Then Return False
            Select Case rel
                Case esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects, esriSpatialRelEnum.esriSpatialRelIndexIntersects : Return True
                Case esriSpatialRelEnum.esriSpatialRelTouches : Return q.Touches(g)
                Case esriSpatialRelEnum.esriSpatialRelOverlaps : Return q.Overlaps(g)
                Case esriSpatialRelEnum.esriSpatialRelCrosses : Return q.Crosses(g)
                Case esriSpatialRelEnum.esriSpatialRelWithin : Return q.Within(g)
                Case esriSpatialRelEnum.esriSpatialRelContains : Return q.Contains(g)
                Case esriSpatialRelEnum.esriSpatialRelRelation : Throw New NotSupportedException("ISpatialFilter.SpatialRel esriSpatialRelRelation")
            End Select
            Return q.Intersects(g)
        End Function

        Private Function ToRow(fc As FeatureClassClass, f As Feature) As FeatureRow
            Dim row As New FeatureRow(fc) With {.OID = CInt(f.GetFID())}
            For a = 0 To fc.OgrTypes.Count - 1
                row.Values(a + 2) = ReadValue(fc, f, a)
            Next
            Dim g = f.GetGeometryRef()
            If g IsNot Nothing Then row.Shape = If(fc.ShapeType = esriGeometryType.esriGeometryMultiPatch, OgrBridge.MultiPatchFromOgr(g, fc.SpatialReference), OgrBridge.FromOgr(g, fc.SpatialReference))
            Return row
        End Function
        Private Function ReadValue(fc As FeatureClassClass, f As Feature, a As Integer) As Object
            If Not f.IsFieldSetAndNotNull(a) Then Return DBNull.Value
            Select Case fc.OgrTypes(a)
                Case OgrFieldType.OFTInteger
                    Dim v = f.GetFieldAsInteger(a)
                    Return If(fc.Fields.Field(a + 2).Type = esriFieldType.esriFieldTypeSmallInteger, CObj(CShort(v)), v)
                Case OgrFieldType.OFTReal, OgrFieldType.OFTInteger64 : Return f.GetFieldAsDouble(a)
                Case OgrFieldType.OFTDate, OgrFieldType.OFTDateTime
                    Dim d As Date
                    Return If(Date.TryParse(f.GetFieldAsString(a), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d), CObj(d), DBNull.Value)
            End Select
            Return f.GetFieldAsString(a)
        End Function
        Private Sub WriteValue(f As Feature, a As Integer, t As OgrFieldType, v As Object)
            If v Is Nothing OrElse TypeOf v Is DBNull Then f.SetFieldNull(a) : Return
            Select Case t
                Case OgrFieldType.OFTInteger : f.SetField(a, CInt(v))
                Case OgrFieldType.OFTReal, OgrFieldType.OFTInteger64 : f.SetField(a, CDbl(v))
                Case OgrFieldType.OFTDate, OgrFieldType.OFTDateTime : f.SetField(a, If(TypeOf v Is Date, CDate(v).ToString("yyyy\/MM\/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture), CStr(v)))
                Case Else : f.SetField(a, CStr(v))
            End Select
        End Sub

        ' Writes a row as a new feature (asNew, or a row never stored) or over the feature with its OID; gives its OID.
        Public Function Write(fc As FeatureClassClass, row As FeatureRow, asNew As Boolean) As Integer
            SyncLock Writers
                Dim l = LayerOf(Writer(fc.Source), fc)
                Using f As New Feature(l.GetLayerDefn())
                    For a = 0 To fc.OgrTypes.Count - 1
                        Dim v As Object = Nothing
                        If row.Values.TryGetValue(a + 2, v) Then WriteValue(f, a, fc.OgrTypes(a), v)
                    Next
                    Dim shape = row.Shape
                    If shape IsNot Nothing AndAlso Not shape.IsEmpty Then
                        If Not SpatialReferenceBase.SameAs(shape.SpatialReference, fc.SpatialReference) Then
                            shape = CType(CType(shape, IClone).Clone(), IGeometry)
                            shape.Project(fc.SpatialReference)
                        End If
                        Using g = OgrBridge.ToOgr(shape, fc.HasZ)
                            f.SetGeometry(g)
                        End Using
                    End If
                    If asNew OrElse row.OID < 0 Then
                        Check(l.CreateFeature(f), "Inserting a feature into " & fc.Name)
                    Else
                        f.SetFID(row.OID)
                        Check(l.SetFeature(f), "Storing feature " & row.OID & " of " & fc.Name)
                    End If
                    Synced(l, fc.Source)
                    Return CInt(f.GetFID())
                End Using
            End SyncLock
        End Function

        Public Sub AddField(fc As FeatureClassClass, field As IField)
            SyncLock Writers
                Dim l = LayerOf(Writer(fc.Source), fc)
                NewField(l, field)
                Synced(l, fc.Source)
                Describe(fc, l)
            End SyncLock
        End Sub
        Public Sub DeleteField(fc As FeatureClassClass, field As IField)
            Dim i = fc.FindField(field.Name) - 2
            If i < 0 Then Throw New ArgumentException("No attribute field '" & field.Name & "' in " & fc.Name)
            SyncLock Writers
                Dim l = LayerOf(Writer(fc.Source), fc)
                Check(l.DeleteField(i), "Deleting field " & field.Name)
                Synced(l, fc.Source)
                Describe(fc, l)
            End SyncLock
        End Sub
        ' An attribute index per field: OGR's .ind/.idm files beside a shapefile, a geodatabase index otherwise.
        Public Sub AddIndex(fc As FeatureClassClass, index As IIndex)
            SyncLock Writers
                Dim ds = Writer(fc.Source)
                For i = 0 To index.Fields.FieldCount - 1
                    Dim n = index.Fields.Field(i).Name
                    Dim sql = If(IsFolder(fc.WorkspaceObject), "CREATE INDEX ON " & fc.LayerName & " USING " & n, "CREATE INDEX idx_" & n & " ON " & fc.LayerName & "(" & n & ")")
                    ds.ExecuteSQL(sql, Nothing, "")?.Dispose()
                Next
                Release(fc.Source) ' the index files are complete once the connection closes
            End SyncLock
        End Sub

        ' The feature classes and tables of a geodatabase.
        Public Function Names(ws As WorkspaceClass) As List(Of IDatasetName)
            Using ds = OpenSource(ws.PathName, False)
                Return Enumerable.Range(0, ds.GetLayerCount()).Select(Function(i) ds.GetLayerByIndex(i)).Select(Function(l) CType(New DatasetNameClass With {
                    .Name = l.GetName(), .WorkspacePath = ws.PathName,
                    .Type = If(CInt(l.GetGeomType()) = 100, esriDatasetType.esriDTTable, esriDatasetType.esriDTFeatureClass)}, IDatasetName)).ToList()
            End Using
        End Function
        Public Sub DeleteClass(ws As WorkspaceClass, name As String)
            SyncLock Writers
                Dim ds = Writer(ws.PathName)
                For i = 0 To ds.GetLayerCount() - 1
                    If String.Equals(ds.GetLayerByIndex(i).GetName(), name, StringComparison.OrdinalIgnoreCase) Then Check(ds.DeleteLayer(i), "Deleting " & name) : Return
                Next
            End SyncLock
        End Sub
        ' A new, empty file geodatabase; GDAL cannot write personal geodatabases.
        Public Sub CreateGeodatabase(path As String)
            If path.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("IWorkspaceFactory.Create (personal geodatabase .mdb)")
            Ogr.RegisterAll()
            Ogr.GetDriverByName("OpenFileGDB").CreateDataSource(path, Nothing).Dispose()
        End Sub
    End Module
End Namespace
