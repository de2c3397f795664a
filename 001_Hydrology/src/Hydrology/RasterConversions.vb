Imports DormeRia
Imports OSGeo.OGR

Namespace Hydrology
''' <summary>
''' Helpers of the conversions in T.bb.vb: heights for geometries, density, distance and
''' allocation from line cells, the mid-lines between contour zones, and the nodata rule of the
''' polygon clips.
''' </summary>
Partial Module RasterConversions

    ''' <summary>
    ''' A 25D copy of pGeom, part by part; the vertices of each line or ring pass through setZ,
    ''' which gives them their z and may add vertices. A closed line becomes a linear ring, so a
    ''' copied ring can go into a polygon.
    ''' </summary>
    Friend Function ETR_Copy3D(ByVal pGeom As Geometry, ByVal setZ As Func(Of List(Of clsTPoint), List(Of clsTPoint))) As Geometry
        Dim gType As Integer = pGeom.GetGeometryType() And &HFF
        Dim nParts As Integer = pGeom.GetGeometryCount()
        Dim pts As New List(Of clsTPoint)
        For i As Integer = 0 To pGeom.GetPointCount() - 1
            pts.Add(New clsTPoint(pGeom.GetX(i), pGeom.GetY(i), pGeom.GetZ(i)))
        Next
        Dim bRing As Boolean = nParts = 0 And gType = wkbGeometryType.wkbLineString AndAlso pts.Count >= 4 AndAlso _
                               pts(0).x = pts(pts.Count - 1).x And pts(0).y = pts(pts.Count - 1).y
        Dim outGeom As New Geometry(If(bRing, wkbGeometryType.wkbLinearRing, CType(gType Or &H80000000, wkbGeometryType)))
        For i As Integer = 0 To nParts - 1
            outGeom.AddGeometry(ETR_Copy3D(pGeom.GetGeometryRef(i), setZ))
        Next
        If nParts = 0 Then
            For Each p As clsTPoint In setZ(pts)
                outGeom.AddPoint(p.x, p.y, p.z)
            Next
        End If
        Return outGeom
    End Function

    ' The points with z from the raster cell each lies on, read through cellValue; a point off the
    ' raster or on nodata keeps its z.
    Private Function RasterZ(ByVal pts As List(Of clsTPoint), ByRef inRaster As clsRaster, ByVal cellValue As Func(Of Integer, Integer, Single)) As List(Of clsTPoint)
        Dim fNoData As Single = CSng(inRaster.bandList(0).noDataValue)
        For Each p As clsTPoint In pts
            Dim col As Integer = CInt(Math.Floor((p.x - inRaster.xMin) / inRaster.cellSize))
            Dim row As Integer = CInt(Math.Floor((inRaster.yMax - p.y) / inRaster.cellSize))
            If col < 0 Or col >= inRaster.sizeX Or row < 0 Or row >= inRaster.sizeY Then Continue For
            Dim f As Single = cellValue(col, row)
            If f <> fNoData Then p.z = f
        Next
        Return pts
    End Function

    ''' <summary>
    ''' A 25D copy of pGeometry with z from pRaster, the whole of inRaster's band 1 in memory.
    ''' </summary>
    Public Function ETR_CopyTo3DFromBuffer(ByVal pGeometry As Geometry, ByRef inRaster As clsRaster, ByRef pRaster() As Single) As Geometry
        Dim buf() As Single = pRaster, oRaster As clsRaster = inRaster
        Return ETR_Copy3D(pGeometry, Function(pts) RasterZ(pts, oRaster, Function(c, r) buf(c + r * oRaster.sizeX)))
    End Function

    ''' <summary>
    ''' A 25D copy of pGeometry with z read cell by cell from inRaster; Nothing when a read fails.
    ''' </summary>
    Public Function ETR_CopyTo3DFromRaster(ByVal pGeometry As Geometry, ByRef inRaster As clsRaster) As Geometry
        Dim oRaster As clsRaster = inRaster
        Dim readCell = Function(c As Integer, r As Integer) As Single
                           Dim f(0) As Single
                           If Not oRaster.readBlock(c, r, 1, 1, f) Then Throw New InvalidOperationException("read failed")
                           Return f(0)
                       End Function
        Try
            Return ETR_Copy3D(pGeometry, Function(pts) RasterZ(pts, oRaster, readCell))
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Simple density: each cell gets dCoef times the sum of the sample values within dRadius (map
    ''' units) of its centre, divided by the circle's area. False for a radius under one cell.
    ''' </summary>
    Public Function ETR_CellsToDensity(ByRef cells() As SamplePoint, ByRef outRaster As clsRaster, ByVal dRadius As Double, ByVal dCoef As Double, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = outRaster.sizeX, nY As Integer = outRaster.sizeY
        Dim r As Integer = CInt(Math.Floor(dRadius / outRaster.cellSize))
        If r < 1 Then Return False
        Dim sums(nX * nY - 1) As Double
        For k As Integer = 0 To cells.Length - 1
            If frmProg IsNot Nothing AndAlso k Mod 100 = 0 Then frmProg.updateProgress("", "", CInt(k * 100L \ cells.Length))
            Dim c As SamplePoint = cells(k)
            For dy As Integer = Math.Max(-r, -c.y) To Math.Min(r, nY - 1 - c.y)
                For dx As Integer = Math.Max(-r, -c.x) To Math.Min(r, nX - 1 - c.x)
                    If dx * dx + dy * dy <= r * r Then sums(c.x + dx + (c.y + dy) * nX) += c.z
                Next
            Next
        Next
        Dim outData(nX * nY - 1) As Single
        Dim area As Double = Math.PI * dRadius * dRadius
        For i As Integer = 0 To outData.Length - 1
            outData(i) = CSng(dCoef * sums(i) / area)
        Next
        Return outRaster.writeBlock(0, 0, nX, nY, outData)
    End Function

    ''' <summary>
    ''' From the contour line cells: distRaster gets each cell's distance to the nearest line cell
    ''' (map units), allocRaster that line cell's value.
    ''' </summary>
    Public Function ETR_LinesToRasters(ByRef cells() As SamplePoint, ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = distRaster.sizeX
        Dim near() As Integer = DistanceTools.ETR_NearestSource(cells, nX, distRaster.sizeY)
        Dim dist(near.Length - 1) As Single, alloc(near.Length - 1) As Single
        For i As Integer = 0 To near.Length - 1
            Dim s As SamplePoint = cells(near(i))
            dist(i) = CSng(Math.Sqrt((s.x - i Mod nX) ^ 2 + (s.y - i \ nX) ^ 2) * distRaster.cellSize)
            alloc(i) = CSng(s.z)
        Next
        Return distRaster.writeBlock(0, 0, nX, distRaster.sizeY, dist) And allocRaster.writeBlock(0, 0, nX, distRaster.sizeY, alloc)
    End Function

    ''' <summary>
    ''' The mid-line cells between contour zones: cells, valid in maskRaster, that border a side
    ''' neighbour of another allocation value in allocRaster. Each gets the mean of its own and that
    ''' neighbour's value, the height half way between the two contours.
    ''' </summary>
    Public Function ETR_IMC(ByRef allocRaster As clsRaster, ByRef maskRaster As clsRaster, ByRef frmProg As frmRun) As SamplePoint()
        Dim nX As Integer = allocRaster.sizeX, nY As Integer = allocRaster.sizeY
        Dim alloc(nX * nY - 1) As Single, mask(nX * nY - 1) As Single
        If Not allocRaster.readBlock(0, 0, nX, nY, alloc) Or Not maskRaster.readBlock(0, 0, nX, nY, mask) Then Return Nothing
        Dim fNoA As Single = CSng(allocRaster.bandList(0).noDataValue), fNoM As Single = CSng(maskRaster.bandList(0).noDataValue)
        Dim mids As New List(Of SamplePoint)
        For y As Integer = 0 To nY - 1
            For x As Integer = 0 To nX - 1
                Dim a As Single = alloc(x + y * nX)
                If a = fNoA Or mask(x + y * nX) = fNoM Then Continue For
                For Each d In {New Integer() {1, 0}, New Integer() {-1, 0}, New Integer() {0, 1}, New Integer() {0, -1}}
                    Dim nx1 As Integer = x + d(0), ny1 As Integer = y + d(1)
                    If nx1 < 0 Or nx1 >= nX Or ny1 < 0 Or ny1 >= nY Then Continue For
                    Dim b As Single = alloc(nx1 + ny1 * nX)
                    If b <> fNoA And b <> a Then
                        mids.Add(New SamplePoint(x, y, (CDbl(a) + b) / 2))
                        Exit For
                    End If
                Next
            Next
        Next
        Return mids.ToArray()
    End Function

    ''' <summary>
    ''' Where band iBandIndex of inRaster marks nodata with another value than outRaster, copied
    ''' input nodata cells must become the output's nodata: then fAOIValue is the input nodata,
    ''' fBlankValue the output nodata, and the result True.
    ''' </summary>
    Public Function ETR_UseInputLayerNoData(ByRef inRaster As clsRaster, ByRef outRaster As clsRaster, ByVal iBandIndex As Integer, _
                                            ByRef fAOIValue As Single, ByRef fBlankValue As Single) As Boolean
        Dim fIn As Single = CSng(inRaster.bandList(iBandIndex).noDataValue)
        Dim fOut As Single = CSng(outRaster.bandList(iBandIndex).noDataValue)
        If fIn = fOut Then Return False
        fAOIValue = fIn
        fBlankValue = fOut
        Return True
    End Function
End Module
End Namespace
