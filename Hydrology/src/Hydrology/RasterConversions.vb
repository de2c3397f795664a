Imports DormeRia
Imports OSGeo.OGR

Namespace Hydrology
''' <summary>
''' Helpers of the conversions in RasterConversions.Features.vb: heights for geometries, density, distance and
''' allocation from line cells, the mid-lines between contour zones, and the nodata rule of the
''' polygon clips.
''' </summary>
Partial Module RasterConversions

    ''' <summary>
    ''' A 25D copy of pGeom, part by part. With oTin the vertices of each line or ring get their z
    ''' through RasterAlgorithms.TinZ (bVertex as there), which may add vertices; without it they
    ''' get it through RasterZ from oRaster (from fBuffer when given). A closed line becomes a
    ''' linear ring, so a copied ring can go into a polygon.
    ''' </summary>
    Friend Function ETR_Copy3D(ByVal pGeom As Geometry, ByVal oTin As clsTin, ByVal bVertex As Boolean, ByVal oRaster As clsRaster, ByVal fBuffer() As Single) As Geometry
        Dim iGeomType As Integer = pGeom.GetGeometryType() And &HFF
        Dim nParts As Integer = pGeom.GetGeometryCount()
        Dim pPts As New List(Of clsTPoint)
        For i As Integer = 0 To pGeom.GetPointCount() - 1
            pPts.Add(New clsTPoint(pGeom.GetX(i), pGeom.GetY(i), pGeom.GetZ(i)))
        Next
        Dim bRing As Boolean = nParts = 0 And iGeomType = wkbGeometryType.wkbLineString AndAlso pPts.Count >= 4 AndAlso _
                               pPts(0).x = pPts(pPts.Count - 1).x AndAlso pPts(0).y = pPts(pPts.Count - 1).y
        Dim pOutGeom As Geometry
        If bRing Then
            pOutGeom = New Geometry(wkbGeometryType.wkbLinearRing)
        Else
            pOutGeom = New Geometry(CType(iGeomType Or &H80000000, wkbGeometryType))
        End If
        For i As Integer = 0 To nParts - 1
            pOutGeom.AddGeometry(ETR_Copy3D(pGeom.GetGeometryRef(i), oTin, bVertex, oRaster, fBuffer))
        Next
        If nParts = 0 Then
            If oTin IsNot Nothing Then
                pPts = RasterAlgorithms.TinZ(pPts, oTin, bVertex)
            Else
                pPts = RasterZ(pPts, oRaster, fBuffer)
            End If
            For Each pPnt As clsTPoint In pPts
                pOutGeom.AddPoint(pPnt.x, pPnt.y, pPnt.z)
            Next
        End If
        Return pOutGeom
    End Function

    ' The points with z from the raster cell each lies on, taken from fBuffer (the whole of band 1)
    ' or, without it, read from inRaster; a point off the raster or on nodata keeps its z. A failed
    ' read throws InvalidOperationException.
    Private Function RasterZ(ByVal pPts As List(Of clsTPoint), ByRef inRaster As clsRaster, ByVal fBuffer() As Single) As List(Of clsTPoint)
        Dim fNoData As Single = CSng(inRaster.bandList(0).noDataValue)
        For Each pPnt As clsTPoint In pPts
            Dim iCol As Integer = CInt(Math.Floor((pPnt.x - inRaster.xMin) / inRaster.cellSize))
            Dim iRow As Integer = CInt(Math.Floor((inRaster.yMax - pPnt.y) / inRaster.cellSize))
            If iCol < 0 Or iCol >= inRaster.sizeX Or iRow < 0 Or iRow >= inRaster.sizeY Then Continue For
            Dim fValue As Single
            If fBuffer IsNot Nothing Then
                fValue = fBuffer(iCol + iRow * inRaster.sizeX)
            Else
                Dim fCell(0) As Single
                If Not inRaster.readBlock(iCol, iRow, 1, 1, fCell) Then Throw New InvalidOperationException("read failed")
                fValue = fCell(0)
            End If
            If fValue <> fNoData Then pPnt.z = fValue
        Next
        Return pPts
    End Function

    ''' <summary>
    ''' A 25D copy of pGeometry with z from pRaster, the whole of inRaster's band 1 in memory.
    ''' </summary>
    Public Function ETR_CopyTo3DFromBuffer(ByVal pGeometry As Geometry, ByRef inRaster As clsRaster, ByRef pRaster() As Single) As Geometry
        Return ETR_Copy3D(pGeometry, Nothing, False, inRaster, pRaster)
    End Function

    ''' <summary>
    ''' A 25D copy of pGeometry with z read cell by cell from inRaster; Nothing when a read fails.
    ''' </summary>
    Public Function ETR_CopyTo3DFromRaster(ByVal pGeometry As Geometry, ByRef inRaster As clsRaster) As Geometry
        Try
            Return ETR_Copy3D(pGeometry, Nothing, False, inRaster, Nothing)
        Catch ex As InvalidOperationException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Simple density: each cell gets dCoef times the sum of the sample values within dRadius (map
    ''' units) of its centre, divided by the circle's area. False for a radius under one cell.
    ''' </summary>
    Public Function ETR_CellsToDensity(ByRef pCells() As SamplePoint, ByRef outRaster As clsRaster, ByVal dRadius As Double, ByVal dCoef As Double, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = outRaster.sizeX, nY As Integer = outRaster.sizeY
        Dim iRadius As Integer = CInt(Math.Floor(dRadius / outRaster.cellSize))
        If iRadius < 1 Then Return False
        Dim dSums(nX * nY - 1) As Double
        For k As Integer = 0 To pCells.Length - 1
            If frmProg IsNot Nothing AndAlso k Mod 100 = 0 Then frmProg.updateProgress("", "", CInt(k * 100L \ pCells.Length))
            Dim pCell As SamplePoint = pCells(k)
            For iDY As Integer = Math.Max(-iRadius, -pCell.y) To Math.Min(iRadius, nY - 1 - pCell.y)
                For iDX As Integer = Math.Max(-iRadius, -pCell.x) To Math.Min(iRadius, nX - 1 - pCell.x)
                    If iDX * iDX + iDY * iDY <= iRadius * iRadius Then dSums(pCell.x + iDX + (pCell.y + iDY) * nX) += pCell.z
                Next
            Next
        Next
        Dim outData(nX * nY - 1) As Single
        Dim dArea As Double = Math.PI * dRadius * dRadius
        For i As Integer = 0 To outData.Length - 1
            outData(i) = CSng(dCoef * dSums(i) / dArea)
        Next
        Return outRaster.writeBlock(0, 0, nX, nY, outData)
    End Function

    ''' <summary>
    ''' From the contour line cells: distRaster gets each cell's distance to the nearest line cell
    ''' (map units), allocRaster that line cell's value.
    ''' </summary>
    Public Function ETR_LinesToRasters(ByRef pCells() As SamplePoint, ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = distRaster.sizeX
        Dim iNear() As Integer = DistanceTools.ETR_NearestSource(pCells, nX, distRaster.sizeY)
        Dim fDist(iNear.Length - 1) As Single, fAlloc(iNear.Length - 1) As Single
        For i As Integer = 0 To iNear.Length - 1
            Dim pSource As SamplePoint = pCells(iNear(i))
            fDist(i) = CSng(Math.Sqrt((pSource.x - i Mod nX) ^ 2 + (pSource.y - i \ nX) ^ 2) * distRaster.cellSize)
            fAlloc(i) = CSng(pSource.z)
        Next
        Return distRaster.writeBlock(0, 0, nX, distRaster.sizeY, fDist) And allocRaster.writeBlock(0, 0, nX, distRaster.sizeY, fAlloc)
    End Function

    ''' <summary>
    ''' The mid-line cells between contour zones: cells, valid in maskRaster, that border a side
    ''' neighbour of another allocation value in allocRaster. Each gets the mean of its own and that
    ''' neighbour's value, the height half way between the two contours.
    ''' </summary>
    Public Function ETR_MidContourCells(ByRef allocRaster As clsRaster, ByRef maskRaster As clsRaster, ByRef frmProg As frmRun) As SamplePoint()
        Dim nX As Integer = allocRaster.sizeX, nY As Integer = allocRaster.sizeY
        Dim fAlloc(nX * nY - 1) As Single, fMask(nX * nY - 1) As Single
        If Not allocRaster.readBlock(0, 0, nX, nY, fAlloc) Or Not maskRaster.readBlock(0, 0, nX, nY, fMask) Then Return Nothing
        Dim fNoA As Single = CSng(allocRaster.bandList(0).noDataValue), fNoM As Single = CSng(maskRaster.bandList(0).noDataValue)
        Dim pMids As New List(Of SamplePoint)
        For iY As Integer = 0 To nY - 1
            For iX As Integer = 0 To nX - 1
                Dim fA As Single = fAlloc(iX + iY * nX)
                If fA = fNoA Or fMask(iX + iY * nX) = fNoM Then Continue For
                For Each iOffset As Integer() In New Integer()() {New Integer() {1, 0}, New Integer() {-1, 0}, New Integer() {0, 1}, New Integer() {0, -1}}
                    Dim iNbrX As Integer = iX + iOffset(0), iNbrY As Integer = iY + iOffset(1)
                    If iNbrX < 0 Or iNbrX >= nX Or iNbrY < 0 Or iNbrY >= nY Then Continue For
                    Dim fB As Single = fAlloc(iNbrX + iNbrY * nX)
                    If fB <> fNoA And fB <> fA Then
                        pMids.Add(New SamplePoint(iX, iY, (CDbl(fA) + fB) / 2))
                        Exit For
                    End If
                Next
            Next
        Next
        Return pMids.ToArray()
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
