' Part of the ArcObjects stand-in: converts stand-in geometries to and from NetTopologySuite for topology work.
Imports NetTopologySuite.Geometries
Imports NtsGeometry = NetTopologySuite.Geometries.Geometry
Namespace ESRI.ArcGIS.Geometry
    Friend Module NtsBridge
        Private ReadOnly F As New GeometryFactory()

        Private Function Coord(p As PointClass) As Coordinate
            Return If(Double.IsNaN(p.Z), New Coordinate(p.X, p.Y), New CoordinateZ(p.X, p.Y, p.Z))
        End Function
        Friend Function ToPoint(c As Coordinate) As PointClass
            Return New PointClass With {.X = c.X, .Y = c.Y, .Z = c.Z}
        End Function
        Private Function Coords(part As List(Of PointClass), close As Boolean) As Coordinate()
            Dim cs = part.Select(Function(p) Coord(p)).ToList()
            If close AndAlso cs.Count > 0 AndAlso Not cs(0).Equals2D(cs(cs.Count - 1)) Then cs.Add(cs(0).Copy())
            Return cs.ToArray()
        End Function

        Public Function ToNts(g As IGeometry) As NtsGeometry
            Select Case True
                Case TypeOf g Is PointClass
                    Dim p = CType(g, PointClass)
                    Return If(p.IsEmpty, F.CreatePoint(), F.CreatePoint(Coord(p)))
                Case TypeOf g Is EnvelopeClass
                    Dim e = CType(g, EnvelopeClass)
                    Return If(e.IsEmpty, F.CreatePolygon(), F.ToGeometry(New NetTopologySuite.Geometries.Envelope(e.XMin, e.XMax, e.YMin, e.YMax)))
                Case TypeOf g Is GeometryBagClass
                    Return F.CreateGeometryCollection(CType(g, GeometryBagClass).Items.Select(Function(i) ToNts(i)).ToArray())
                Case TypeOf g Is MultipointClass
                    Return F.CreateMultiPointFromCoords(CType(g, PointListBase).Vertices().Select(Function(p) Coord(p)).ToArray())
                Case TypeOf g Is MultiPatchClass
                    Dim mp = CType(g, MultiPatchClass)
                    Return F.CreateGeometryCollection(Enumerable.Range(0, mp.GeometryCount).Select(Function(i) ToNts(mp.Geometry(i))).ToArray()).Union()
                Case TypeOf g Is TriangleStripClass
                    Dim pts = CType(g, PointListBase).Vertices().ToList()
                    Return F.CreateGeometryCollection(Enumerable.Range(0, Math.Max(0, pts.Count - 2)).Select(Function(i) CType(F.CreatePolygon({Coord(pts(i)), Coord(pts(i + 1)), Coord(pts(i + 2)), Coord(pts(i))}), NtsGeometry)).ToArray()).Union()
                Case TypeOf g Is PolygonClass, TypeOf g Is RingClass
                    Return ToPolygons(CType(g, PointListBase).Parts.Where(Function(p) p.Count >= 3).ToList())
                Case TypeOf g Is PointListBase
                    Dim lines = CType(g, PointListBase).Parts.Where(Function(p) p.Count >= 2).Select(Function(p) F.CreateLineString(Coords(p, False))).ToArray()
                    Return If(lines.Length = 1, CType(lines(0), NtsGeometry), F.CreateMultiLineString(lines))
            End Select
            Throw New ArgumentException("not a stand-in geometry: " & g.GetType().Name)
        End Function

        ' Clockwise rings are outer shells; each counter-clockwise ring is a hole of the shell holding it.
        Private Function ToPolygons(parts As List(Of List(Of PointClass))) As NtsGeometry
            Dim rings = parts.Select(Function(p) F.CreateLinearRing(Coords(p, True))).ToList()
            Dim shells = rings.Where(Function(r) Not NetTopologySuite.Algorithm.Orientation.IsCCW(r.CoordinateSequence)).ToList()
            If shells.Count = 0 Then shells = rings
            Dim holes = rings.Except(shells).ToList()
            Dim polys = shells.Select(Function(s)
                                          Dim shellPoly = F.CreatePolygon(s)
                                          Dim mine = holes.Where(Function(h) shellPoly.Contains(F.CreatePoint(h.GetCoordinateN(0)))).ToArray()
                                          Return F.CreatePolygon(s, mine)
                                      End Function).ToArray()
            Return If(polys.Length = 1, CType(polys(0), NtsGeometry), F.CreateMultiPolygon(polys))
        End Function

        Public Function FromNts(g As NtsGeometry, sr As ISpatialReference) As IGeometry
            Dim result As IGeometry
            Select Case True
                Case TypeOf g Is NetTopologySuite.Geometries.Point
                    result = If(g.IsEmpty, New PointClass, ToPoint(g.Coordinate))
                Case TypeOf g Is NetTopologySuite.Geometries.MultiPoint
                    Dim mp As New MultipointClass
                    For Each c In g.Coordinates
                        mp.AddPoint(ToPoint(c))
                    Next
                    result = mp
                Case TypeOf g Is NetTopologySuite.Geometries.LineString, TypeOf g Is NetTopologySuite.Geometries.MultiLineString
                    Dim pl As New PolylineClass
                    For i = 0 To g.NumGeometries - 1
                        If Not g.GetGeometryN(i).IsEmpty Then pl.Parts.Add(g.GetGeometryN(i).Coordinates.Select(Function(c) ToPoint(c)).ToList())
                    Next
                    result = pl
                Case TypeOf g Is NetTopologySuite.Geometries.Polygon, TypeOf g Is NetTopologySuite.Geometries.MultiPolygon
                    Dim pg As New PolygonClass
                    For i = 0 To g.NumGeometries - 1
                        Dim poly = CType(g.GetGeometryN(i), NetTopologySuite.Geometries.Polygon)
                        If poly.IsEmpty Then Continue For
                        AddRing(pg, poly.Shell, False)
                        For Each h In poly.Holes
                            AddRing(pg, h, True)
                        Next
                    Next
                    result = pg
                Case Else
                    Dim bag As New GeometryBagClass
                    For i = 0 To g.NumGeometries - 1
                        bag.Items.Add(FromNts(g.GetGeometryN(i), sr))
                    Next
                    result = bag
            End Select
            result.SpatialReference = sr
            Return result
        End Function
        Private Sub AddRing(pg As PolygonClass, r As NetTopologySuite.Geometries.LineString, ccw As Boolean)
            Dim part = r.Coordinates.Select(Function(c) ToPoint(c)).ToList()
            If NetTopologySuite.Algorithm.Orientation.IsCCW(r.CoordinateSequence) <> ccw Then part.Reverse()
            pg.Parts.Add(part)
        End Sub
    End Module
End Namespace
