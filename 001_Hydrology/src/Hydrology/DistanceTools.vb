Imports DormeRia
Imports OSGeo.OGR

Namespace Hydrology
''' <summary>
''' Straight-line distance, direction and allocation from source cells. The nearest source of each
''' cell is found by passing nearest-source candidates between neighbouring cells, forwards and
''' backwards over the grid.
''' </summary>
Friend Module DistanceTools

    ''' <summary>
    ''' For each cell of an nX by nY grid, the index into cells of its nearest source, or -1 when
    ''' there is none. A later source on the same cell wins.
    ''' </summary>
    Friend Function ETR_NearestSource(ByVal cells() As SamplePoint, ByVal nX As Integer, ByVal nY As Integer) As Integer()
        Dim near(nX * nY - 1) As Integer
        For i As Integer = 0 To near.Length - 1
            near(i) = -1
        Next
        For k As Integer = 0 To cells.Length - 1
            near(cells(k).x + cells(k).y * nX) = k
        Next
        Dim d2 = Function(x As Integer, y As Integer, k As Integer) CLng(cells(k).x - x) ^ 2 + CLng(cells(k).y - y) ^ 2
        ' Takes the source of neighbour (x + dx, y + dy) for (x, y) when it is nearer.
        Dim test = Sub(x As Integer, y As Integer, dx As Integer, dy As Integer)
                       Dim nx1 As Integer = x + dx, ny1 As Integer = y + dy
                       If nx1 < 0 Or nx1 >= nX Or ny1 < 0 Or ny1 >= nY Then Return
                       Dim kn As Integer = near(nx1 + ny1 * nX)
                       If kn < 0 Then Return
                       Dim k As Integer = near(x + y * nX)
                       If k < 0 OrElse d2(x, y, kn) < d2(x, y, k) Then near(x + y * nX) = kn
                   End Sub
        For iPass As Integer = 1 To 2
            For y As Integer = 0 To nY - 1
                For x As Integer = 0 To nX - 1
                    test(x, y, -1, 0) : test(x, y, -1, -1) : test(x, y, 0, -1) : test(x, y, 1, -1)
                Next
                For x As Integer = nX - 1 To 0 Step -1
                    test(x, y, 1, 0)
                Next
            Next
            For y As Integer = nY - 1 To 0 Step -1
                For x As Integer = nX - 1 To 0 Step -1
                    test(x, y, 1, 0) : test(x, y, 1, 1) : test(x, y, 0, 1) : test(x, y, -1, 1)
                Next
                For x As Integer = 0 To nX - 1
                    test(x, y, -1, 0)
                Next
            Next
        Next
        Return near
    End Function

    ' The source cells of a layer: its points, the cells its lines cross or the cells its polygons cover.
    Private Function LayerCells(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun) As SamplePoint()
        Dim gType As Integer = oLayer.geometryType And &HFF
        If gType = wkbGeometryType.wkbPoint Or gType = wkbGeometryType.wkbMultiPoint Then
            Return VectorRasterizer.ETR_PointsToCells(oLayer.hLayer, oRaster, oLayer.valueField, frmProg)
        ElseIf gType = wkbGeometryType.wkbLineString Or gType = wkbGeometryType.wkbMultiLineString Then
            Return VectorRasterizer.ETR_PolylinesToCells(oLayer.hLayer, oRaster, oLayer.valueField, False, frmProg)
        End If
        Dim cells As New List(Of SamplePoint)
        For Each pr As clsPolyRange In VectorRasterizer.ETR_PolygonsToRanges(oLayer.hLayer, oRaster, oLayer.valueField, frmProg)
            For Each rg As clsRange In pr.lineRanges
                For x As Integer = rg.StartX To rg.EndX
                    cells.Add(New SamplePoint(x, rg.Row, pr.rangeValue))
                Next
            Next
        Next
        Return cells.ToArray()
    End Function

    ' Fills oRaster with f(cell index, nearest source) for every cell that has a source, else with its nodata.
    Private Function WriteFromSources(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun, _
                                      ByVal f As Func(Of Integer, SamplePoint, Single)) As Boolean
        Dim cells() As SamplePoint = LayerCells(oLayer, oRaster, frmProg)
        If cells Is Nothing OrElse cells.Length = 0 Then Return False
        Dim near() As Integer = ETR_NearestSource(cells, oRaster.sizeX, oRaster.sizeY)
        Dim outData(near.Length - 1) As Single
        For i As Integer = 0 To near.Length - 1
            outData(i) = If(near(i) < 0, CSng(oRaster.bandList(0).noDataValue), f(i, cells(near(i))))
        Next
        Return oRaster.writeBlock(0, 0, oRaster.sizeX, oRaster.sizeY, outData)
    End Function

    ''' <summary>
    ''' The distance in map units from each cell centre to the nearest source cell centre.
    ''' </summary>
    Public Function ETR_EuclideanDistance(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = oRaster.sizeX, cs As Double = oRaster.cellSize
        Return WriteFromSources(oLayer, oRaster, frmProg, Function(i, s) CSng(Math.Sqrt((s.x - i Mod nX) ^ 2 + (s.y - i \ nX) ^ 2) * cs))
    End Function

    ''' <summary>
    ''' The direction from each cell to its nearest source in degrees clockwise from north (1 to
    ''' 360); 0 on the sources.
    ''' </summary>
    Public Function ETR_EuclideanDirection(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = oRaster.sizeX
        Return WriteFromSources(oLayer, oRaster, frmProg, _
            Function(i, s)
                Dim dx As Integer = s.x - i Mod nX, dy As Integer = i \ nX - s.y
                If dx = 0 And dy = 0 Then Return 0
                Dim a As Double = Math.Atan2(dx, dy) * 180 / Math.PI
                Return CSng(If(a <= 0, a + 360, a))
            End Function)
    End Function

    ''' <summary>
    ''' The value of each cell's nearest source.
    ''' </summary>
    Public Function ETR_EuclideanAllocation(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Return WriteFromSources(oLayer, oRaster, frmProg, Function(i, s) CSng(s.z))
    End Function
End Module
End Namespace
