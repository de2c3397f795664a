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
    ''' For each cell of an nX by nY grid, the index into pCells of its nearest source, or -1 when
    ''' there is none. A later source on the same cell wins.
    ''' </summary>
    Friend Function ETR_NearestSource(ByVal pCells() As SamplePoint, ByVal nX As Integer, ByVal nY As Integer) As Integer()
        Dim iNear(nX * nY - 1) As Integer
        For i As Integer = 0 To iNear.Length - 1
            iNear(i) = -1
        Next
        For k As Integer = 0 To pCells.Length - 1
            iNear(pCells(k).x + pCells(k).y * nX) = k
        Next
        For iPass As Integer = 1 To 2
            For iY As Integer = 0 To nY - 1
                For iX As Integer = 0 To nX - 1
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, -1, 0)
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, -1, -1)
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, 0, -1)
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, 1, -1)
                Next
                For iX As Integer = nX - 1 To 0 Step -1
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, 1, 0)
                Next
            Next
            For iY As Integer = nY - 1 To 0 Step -1
                For iX As Integer = nX - 1 To 0 Step -1
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, 1, 0)
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, 1, 1)
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, 0, 1)
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, -1, 1)
                Next
                For iX As Integer = 0 To nX - 1
                    TestNeighbour(iNear, pCells, nX, nY, iX, iY, -1, 0)
                Next
            Next
        Next
        Return iNear
    End Function

    ' The squared distance in cells from (iX, iY) to source k.
    Private Function SourceDistSq(ByVal pCells() As SamplePoint, ByVal iX As Integer, ByVal iY As Integer, ByVal k As Integer) As Double
        Return CLng(pCells(k).x - iX) ^ 2 + CLng(pCells(k).y - iY) ^ 2
    End Function

    ' Takes the source of neighbour (iX + iDX, iY + iDY) for (iX, iY) when it is nearer.
    Private Sub TestNeighbour(ByVal iNear() As Integer, ByVal pCells() As SamplePoint, ByVal nX As Integer, ByVal nY As Integer, _
                              ByVal iX As Integer, ByVal iY As Integer, ByVal iDX As Integer, ByVal iDY As Integer)
        Dim iNbrX As Integer = iX + iDX, iNbrY As Integer = iY + iDY
        If iNbrX < 0 Or iNbrX >= nX Or iNbrY < 0 Or iNbrY >= nY Then Return
        Dim iNbrSource As Integer = iNear(iNbrX + iNbrY * nX)
        If iNbrSource < 0 Then Return
        Dim iSource As Integer = iNear(iX + iY * nX)
        If iSource < 0 OrElse SourceDistSq(pCells, iX, iY, iNbrSource) < SourceDistSq(pCells, iX, iY, iSource) Then iNear(iX + iY * nX) = iNbrSource
    End Sub

    ' The source cells of a layer: its points, the cells its lines cross or the cells its polygons cover.
    Private Function LayerCells(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun) As SamplePoint()
        Dim iGeomType As Integer = oLayer.geometryType And &HFF
        If iGeomType = wkbGeometryType.wkbPoint Or iGeomType = wkbGeometryType.wkbMultiPoint Then
            Return VectorRasterizer.ETR_PointsToCells(oLayer.hLayer, oRaster, oLayer.valueField, frmProg)
        ElseIf iGeomType = wkbGeometryType.wkbLineString Or iGeomType = wkbGeometryType.wkbMultiLineString Then
            Return VectorRasterizer.ETR_PolylinesToCells(oLayer.hLayer, oRaster, oLayer.valueField, False, frmProg)
        End If
        Dim pCells As New List(Of SamplePoint)
        For Each pPoly As clsPolyRange In VectorRasterizer.ETR_PolygonsToRanges(oLayer.hLayer, oRaster, oLayer.valueField, frmProg)
            For Each pRange As clsRange In pPoly.lineRanges
                For iX As Integer = pRange.StartX To pRange.EndX
                    pCells.Add(New SamplePoint(iX, pRange.Row, pPoly.rangeValue))
                Next
            Next
        Next
        Return pCells.ToArray()
    End Function

    ' Fills oRaster with pCellValue(cell index, nearest source, raster width, cell size) for every
    ' cell that has a source, else with its nodata.
    Private Function WriteFromSources(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun, _
                                      ByVal pCellValue As Func(Of Integer, SamplePoint, Integer, Double, Single)) As Boolean
        Dim pCells() As SamplePoint = LayerCells(oLayer, oRaster, frmProg)
        If pCells Is Nothing OrElse pCells.Length = 0 Then Return False
        Dim iNear() As Integer = ETR_NearestSource(pCells, oRaster.sizeX, oRaster.sizeY)
        Dim outData(iNear.Length - 1) As Single
        For i As Integer = 0 To iNear.Length - 1
            If iNear(i) < 0 Then
                outData(i) = CSng(oRaster.bandList(0).noDataValue)
            Else
                outData(i) = pCellValue(i, pCells(iNear(i)), oRaster.sizeX, oRaster.cellSize)
            End If
        Next
        Return oRaster.writeBlock(0, 0, oRaster.sizeX, oRaster.sizeY, outData)
    End Function

    ' The distance in map units from cell i to source pSource.
    Private Function DistanceValue(ByVal i As Integer, ByVal pSource As SamplePoint, ByVal nX As Integer, ByVal dCellSize As Double) As Single
        Return CSng(Math.Sqrt((pSource.x - i Mod nX) ^ 2 + (pSource.y - i \ nX) ^ 2) * dCellSize)
    End Function

    ' The direction from cell i to source pSource in degrees clockwise from north (1 to 360); 0 on the source.
    Private Function DirectionValue(ByVal i As Integer, ByVal pSource As SamplePoint, ByVal nX As Integer, ByVal dCellSize As Double) As Single
        Dim iDX As Integer = pSource.x - i Mod nX, iDY As Integer = i \ nX - pSource.y
        If iDX = 0 And iDY = 0 Then Return 0
        Dim dAngle As Double = Math.Atan2(iDX, iDY) * 180 / Math.PI
        If dAngle <= 0 Then
            Return CSng(dAngle + 360)
        Else
            Return CSng(dAngle)
        End If
    End Function

    ' The value of source pSource.
    Private Function AllocationValue(ByVal i As Integer, ByVal pSource As SamplePoint, ByVal nX As Integer, ByVal dCellSize As Double) As Single
        Return CSng(pSource.z)
    End Function

    ''' <summary>
    ''' The distance in map units from each cell centre to the nearest source cell centre.
    ''' </summary>
    Public Function ETR_EuclideanDistance(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Return WriteFromSources(oLayer, oRaster, frmProg, AddressOf DistanceValue)
    End Function

    ''' <summary>
    ''' The direction from each cell to its nearest source in degrees clockwise from north (1 to
    ''' 360); 0 on the sources.
    ''' </summary>
    Public Function ETR_EuclideanDirection(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Return WriteFromSources(oLayer, oRaster, frmProg, AddressOf DirectionValue)
    End Function

    ''' <summary>
    ''' The value of each cell's nearest source.
    ''' </summary>
    Public Function ETR_EuclideanAllocation(ByRef oLayer As clsLayer, ByRef oRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Return WriteFromSources(oLayer, oRaster, frmProg, AddressOf AllocationValue)
    End Function
End Module
End Namespace
