' Part of the ArcObjects stand-in: converts stand-in geometries to and from OGR geometries (GDAL) for feature storage.
Imports OSGeo.OGR
Imports OgrGeometry = OSGeo.OGR.Geometry
Namespace ESRI.ArcGIS.Geometry
    Friend Module OgrBridge
        Private Const Z25D As Integer = &H80000000

        Private Function Kind(flat As Integer, hasZ As Boolean) As wkbGeometryType
            Return CType(If(hasZ, flat Or Z25D, flat), wkbGeometryType)
        End Function

        ' The OGR layer type of a shape type; shapefiles keep lines and polygons single, geodatabases multi.
        ' A multipatch is stored as polygons with Z (a shapefile of the multipatch shape type, see FeatureStore.Create).
        Public Function LayerType(t As esriGeometryType, hasZ As Boolean, multi As Boolean) As wkbGeometryType
            Select Case t
                Case esriGeometryType.esriGeometryPoint : Return Kind(1, hasZ)
                Case esriGeometryType.esriGeometryMultipoint : Return Kind(4, hasZ)
                Case esriGeometryType.esriGeometryPolyline : Return Kind(If(multi, 5, 2), hasZ)
                Case esriGeometryType.esriGeometryPolygon : Return Kind(If(multi, 6, 3), hasZ)
                Case esriGeometryType.esriGeometryMultiPatch : Return Kind(If(multi, 6, 3), True)
            End Select
            Throw New NotSupportedException("A feature class of " & t.ToString())
        End Function

        ' The shape type of an OGR layer type (flat, 2.5D or ISO), and whether it has Z. OGR's shapefile driver
        ' gives a multipatch shapefile the unknown type.
        Public Function ShapeType(t As wkbGeometryType, ByRef hasZ As Boolean) As esriGeometryType
            Dim v = CInt(t)
            If v = 0 Then hasZ = True : Return esriGeometryType.esriGeometryMultiPatch
            hasZ = (v And Z25D) <> 0 OrElse ((v And &HFFFF) \ 1000) Mod 2 = 1
            Select Case (v And &HFFFF) Mod 1000
                Case 1 : Return esriGeometryType.esriGeometryPoint
                Case 4 : Return esriGeometryType.esriGeometryMultipoint
                Case 2, 5 : Return esriGeometryType.esriGeometryPolyline
                Case 3, 6 : Return esriGeometryType.esriGeometryPolygon
            End Select
            Return esriGeometryType.esriGeometryNull
        End Function

        Private Sub Add(g As OgrGeometry, x As Double, y As Double, z As Double, hasZ As Boolean)
            If hasZ Then g.AddPoint(x, y, If(Double.IsNaN(z), 0, z)) Else g.AddPoint_2D(x, y)
        End Sub
        Private Function Ring(pts As IEnumerable(Of PointClass), hasZ As Boolean) As OgrGeometry
            Dim r As New OgrGeometry(wkbGeometryType.wkbLinearRing)
            Dim l = pts.ToList()
            For Each p In l.Concat(l.Take(If(l.Count > 0 AndAlso (l(0).X <> l(l.Count - 1).X OrElse l(0).Y <> l(l.Count - 1).Y), 1, 0)))
                Add(r, p.X, p.Y, p.Z, hasZ)
            Next
            Return r
        End Function
        Private Function Ring(cs As NetTopologySuite.Geometries.Coordinate(), hasZ As Boolean) As OgrGeometry
            Return Ring(cs.Select(Function(c) New PointClass With {.X = c.X, .Y = c.Y, .Z = c.Z}), hasZ)
        End Function

        ' A new OGR geometry (the caller owns it) for a stand-in shape.
        Public Function ToOgr(g As IGeometry, hasZ As Boolean) As OgrGeometry
            Select Case True
                Case TypeOf g Is PointClass
                    Dim p = CType(g, PointClass), r As New OgrGeometry(Kind(1, hasZ))
                    Add(r, p.X, p.Y, p.Z, hasZ)
                    Return r
                Case TypeOf g Is MultipointClass
                    Dim r As New OgrGeometry(Kind(4, hasZ))
                    For Each p In CType(g, PointListBase).Vertices()
                        r.AddGeometryDirectly(ToOgr(p, hasZ))
                    Next
                    Return r
                Case TypeOf g Is MultiPatchClass
                    ' Each ring, and each triangle of a strip, becomes a polygon.
                    Dim mp = CType(g, MultiPatchClass), r As New OgrGeometry(Kind(6, True))
                    For i = 0 To mp.Parts.Count - 1
                        Dim part = mp.Parts(i)
                        Dim rings As IEnumerable(Of IEnumerable(Of PointClass)) = {part}
                        If mp.PartKinds(i) = esriGeometryType.esriGeometryTriangleStrip Then rings = Enumerable.Range(0, Math.Max(0, part.Count - 2)).Select(Function(k) part.Skip(k).Take(3))
                        For Each rp In rings
                            Dim pg As New OgrGeometry(Kind(3, True))
                            pg.AddGeometryDirectly(Ring(rp, True))
                            r.AddGeometryDirectly(pg)
                        Next
                    Next
                    Return r
                Case TypeOf g Is PolygonClass, TypeOf g Is RingClass, TypeOf g Is EnvelopeClass
                    ' Rings are grouped into shells and their holes as NetTopologySuite groups them.
                    Dim n = NtsBridge.ToNts(g), r As New OgrGeometry(Kind(6, hasZ))
                    For i = 0 To n.NumGeometries - 1
                        Dim poly = CType(n.GetGeometryN(i), NetTopologySuite.Geometries.Polygon)
                        If poly.IsEmpty Then Continue For
                        Dim pg As New OgrGeometry(Kind(3, hasZ))
                        pg.AddGeometryDirectly(Ring(poly.Shell.Coordinates, hasZ))
                        For Each h In poly.Holes
                            pg.AddGeometryDirectly(Ring(h.Coordinates, hasZ))
                        Next
                        r.AddGeometryDirectly(pg)
                    Next
                    Return r
                Case TypeOf g Is PointListBase
                    Dim r As New OgrGeometry(Kind(5, hasZ))
                    For Each part In CType(g, PointListBase).Parts.Where(Function(p) p.Count >= 2)
                        Dim ls As New OgrGeometry(Kind(2, hasZ))
                        For Each p In part
                            Add(ls, p.X, p.Y, p.Z, hasZ)
                        Next
                        r.AddGeometryDirectly(ls)
                    Next
                    Return r
            End Select
            Throw New NotSupportedException("Storing a " & g.GeometryType.ToString() & " in a feature class")
        End Function

        Private Function Points(g As OgrGeometry, hasZ As Boolean) As List(Of PointClass)
            Return Enumerable.Range(0, g.GetPointCount()).Select(Function(i) New PointClass With {.X = g.GetX(i), .Y = g.GetY(i), .Z = If(hasZ, g.GetZ(i), Double.NaN)}).ToList()
        End Function
        Private Function Parts(g As OgrGeometry) As IEnumerable(Of OgrGeometry)
            Return Enumerable.Range(0, g.GetGeometryCount()).Select(Function(i) g.GetGeometryRef(i))
        End Function

        ' A multipatch of the OGR geometry of a multipatch feature (polygons, triangles, TINs or a collection of
        ' them): every ring becomes a ring part.
        Public Function MultiPatchFromOgr(g As OgrGeometry, sr As ISpatialReference) As IGeometry
            Dim mp As New MultiPatchClass With {.SpatialReference = sr, .ZAware = True}
            AddRings(mp, g)
            Return mp
        End Function
        Private Sub AddRings(mp As MultiPatchClass, g As OgrGeometry)
            If g.GetGeometryCount() = 0 Then
                If g.GetPointCount() > 0 Then mp.Parts.Add(Points(g, True)) : mp.PartKinds.Add(esriGeometryType.esriGeometryRing)
                Return
            End If
            For Each p In Parts(g)
                AddRings(mp, p)
            Next
        End Sub

        ' The stand-in shape of an OGR geometry; polygon rings come clockwise outside, counter-clockwise for holes.
        Public Function FromOgr(g As OgrGeometry, sr As ISpatialReference) As IGeometry
            Dim hasZ = g.GetCoordinateDimension() = 3, flat = (CInt(g.GetGeometryType()) And &HFFFF) Mod 1000
            Dim result As GeometryBase
            Select Case flat
                Case 1
                    result = If(g.IsEmpty(), New PointClass, Points(g, hasZ)(0))
                Case 4
                    Dim mp As New MultipointClass
                    mp.Parts.Add(Parts(g).Select(Function(p) Points(p, hasZ)(0)).ToList())
                    result = mp
                Case 2, 5
                    Dim pl As New PolylineClass
                    pl.Parts.AddRange(If(flat = 2, {g}, Parts(g)).Select(Function(p) Points(p, hasZ)))
                    result = pl
                Case 3, 6
                    Dim pg As New PolygonClass
                    For Each poly In If(flat = 3, {g}, Parts(g))
                        For r = 0 To poly.GetGeometryCount() - 1
                            Dim part = Points(poly.GetGeometryRef(r), hasZ)
                            If (PointListBase.SignedArea(part) > 0) = (r = 0) Then part.Reverse()
                            pg.Parts.Add(part)
                        Next
                    Next
                    result = pg
                Case Else
                    Dim bag As New GeometryBagClass
                    bag.Items.AddRange(Parts(g).Select(Function(p) FromOgr(p, sr)))
                    result = bag
            End Select
            result.SpatialReference = sr : result.ZAware = hasZ
            Return result
        End Function
    End Module
End Namespace
