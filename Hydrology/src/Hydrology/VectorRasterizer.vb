Imports DormeRia
Imports OSGeo.OGR

Namespace Hydrology
''' <summary>
''' Turns vector features into raster cells of a target raster: points and lines into cell lists,
''' polygons into row ranges of the cells whose centres they hold. A cell's value comes from the
''' value field; the field name clsDormeRia.ETM_ValueField_Z takes the geometry's Z, and an empty
''' name gives 1. Cells off the raster are left out. Rows count from the top.
''' </summary>
Friend Module VectorRasterizer

    Private Function FieldValue(ByVal oFeat As Feature, ByVal sField As String) As Double
        If sField = String.Empty Then Return 1
        Return oFeat.GetFieldAsDouble(sField)
    End Function

    ' The point geometries (parts) of a point or multipoint, or the lines of a line or multiline.
    Private Function Parts(ByVal oGeom As Geometry) As List(Of Geometry)
        Dim pList As New List(Of Geometry)
        If oGeom Is Nothing Then Return pList
        If oGeom.GetGeometryCount() = 0 Then
            pList.Add(oGeom)
        Else
            For i As Integer = 0 To oGeom.GetGeometryCount() - 1
                pList.AddRange(Parts(oGeom.GetGeometryRef(i)))
            Next
        End If
        Return pList
    End Function

    ' Steps the progress bar to the share of features done.
    Private Sub ShowFeatureProgress(ByRef frmProg As frmRun, ByVal iDone As Long, ByVal iCount As Long)
        If frmProg Is Nothing Or iCount <= 0 Then Exit Sub
        Dim iPercent As Integer = CInt(iDone * 100 \ iCount)
        If iDone = 0 Then frmProg.initBar("", 0, 100, 1)
        frmProg.updateProgress("", iPercent.ToString() & " %", iPercent)
    End Sub

    ''' <summary>
    ''' One cell per point of every feature, valued from sValueField.
    ''' </summary>
    Public Function ETR_PointsToCells(ByRef hLayer As Layer, ByRef outRaster As clsRaster, ByVal sValueField As String, ByRef frmProg As frmRun) As SamplePoint()
        Dim pCells As New List(Of SamplePoint)
        For Each pCell As clsXYZt In ETR_PointsToCellsW(hLayer, outRaster, sValueField, String.Empty, frmProg)
            pCells.Add(New SamplePoint(pCell.x, pCell.y, pCell.z))
        Next
        Return pCells.ToArray()
    End Function

    ''' <summary>
    ''' One cell per point of every feature, with z from sValueField and t from sWeightField.
    ''' </summary>
    Public Function ETR_PointsToCellsW(ByRef hLayer As Layer, ByRef outRaster As clsRaster, ByVal sValueField As String, ByVal sWeightField As String, _
                                       Optional ByRef frmProg As frmRun = Nothing) As clsXYZt()
        Dim pCells As New List(Of clsXYZt)
        Dim nFeat As Long = hLayer.GetFeatureCount(1), iFeat As Long = 0
        hLayer.ResetReading()
        Dim oFeat As Feature = hLayer.GetNextFeature()
        Do Until oFeat Is Nothing
            ShowFeatureProgress(frmProg, iFeat, nFeat)
            For Each oPart As Geometry In Parts(oFeat.GetGeometryRef())
                If oPart.GetPointCount() = 0 Then Continue For
                Dim iCol As Integer = CInt(Math.Floor((oPart.GetX(0) - outRaster.xMin) / outRaster.cellSize))
                Dim iRow As Integer = CInt(Math.Floor((outRaster.yMax - oPart.GetY(0)) / outRaster.cellSize))
                If iCol < 0 Or iCol >= outRaster.sizeX Or iRow < 0 Or iRow >= outRaster.sizeY Then Continue For
                Dim dZ As Double
                If sValueField = clsDormeRia.ETM_ValueField_Z Then
                    dZ = oPart.GetZ(0)
                Else
                    dZ = FieldValue(oFeat, sValueField)
                End If
                pCells.Add(New clsXYZt(iCol, iRow, CSng(dZ), CSng(FieldValue(oFeat, sWeightField))))
            Next
            oFeat.Dispose()
            oFeat = hLayer.GetNextFeature()
            iFeat += 1
        Loop
        Return pCells.ToArray()
    End Function

    ''' <summary>
    ''' The cells each line passes through, in order along the line, valued from sValueField (Z
    ''' varies along each segment). Thin lines step to diagonal neighbours; with bThick every step
    ''' goes to a side neighbour, adding the corner cell.
    ''' </summary>
    Public Function ETR_PolylinesToCells(ByRef hLayer As Layer, ByRef outRaster As clsRaster, ByVal sValueField As String, ByVal bThick As Boolean, ByRef frmProg As frmRun) As SamplePoint()
        Dim pCells As New List(Of SamplePoint)
        Dim dCellSize As Double = outRaster.cellSize
        Dim nFeat As Long = hLayer.GetFeatureCount(1), iFeat As Long = 0
        hLayer.ResetReading()
        Dim oFeat As Feature = hLayer.GetNextFeature()
        Do Until oFeat Is Nothing
            ShowFeatureProgress(frmProg, iFeat, nFeat)
            Dim bZ As Boolean = sValueField = clsDormeRia.ETM_ValueField_Z
            Dim dVal As Double
            If bZ Then
                dVal = 0
            Else
                dVal = FieldValue(oFeat, sValueField)
            End If
            For Each oLine As Geometry In Parts(oFeat.GetGeometryRef())
                Dim iLastCol As Integer = Integer.MinValue, iLastRow As Integer = Integer.MinValue
                For i As Integer = 0 To oLine.GetPointCount() - 2
                    Dim dX0 As Double = (oLine.GetX(i) - outRaster.xMin) / dCellSize, dY0 As Double = (outRaster.yMax - oLine.GetY(i)) / dCellSize
                    Dim dX1 As Double = (oLine.GetX(i + 1) - outRaster.xMin) / dCellSize, dY1 As Double = (outRaster.yMax - oLine.GetY(i + 1)) / dCellSize
                    Dim iSteps As Integer = Math.Max(1, CInt(Math.Ceiling(2 * Math.Max(Math.Abs(dX1 - dX0), Math.Abs(dY1 - dY0)))))
                    For k As Integer = 0 To iSteps
                        Dim dF As Double = k / iSteps
                        Dim iCol As Integer = CInt(Math.Floor(dX0 + dF * (dX1 - dX0)))
                        Dim iRow As Integer = CInt(Math.Floor(dY0 + dF * (dY1 - dY0)))
                        If iCol = iLastCol And iRow = iLastRow Then Continue For
                        If bZ Then dVal = oLine.GetZ(i) + dF * (oLine.GetZ(i + 1) - oLine.GetZ(i))
                        If bThick And iLastCol <> Integer.MinValue And iCol <> iLastCol And iRow <> iLastRow Then AddCell(pCells, outRaster, iCol, iLastRow, dVal)
                        AddCell(pCells, outRaster, iCol, iRow, dVal)
                        iLastCol = iCol
                        iLastRow = iRow
                    Next
                Next
            Next
            oFeat.Dispose()
            oFeat = hLayer.GetNextFeature()
            iFeat += 1
        Loop
        Return pCells.ToArray()
    End Function

    Private Sub AddCell(ByVal pCells As List(Of SamplePoint), ByVal oRaster As clsRaster, ByVal iCol As Integer, ByVal iRow As Integer, ByVal dVal As Double)
        If iCol >= 0 And iCol < oRaster.sizeX And iRow >= 0 And iRow < oRaster.sizeY Then pCells.Add(New SamplePoint(iCol, iRow, dVal))
    End Sub

    ''' <summary>
    ''' One range list per polygon feature, valued from sValueField (the polygon's first Z for the
    ''' Z field).
    ''' </summary>
    Public Function ETR_PolygonsToRanges(ByRef hLayer As Layer, ByRef outRaster As clsRaster, ByVal sValueField As String, ByRef frmProg As frmRun) As List(Of clsPolyRange)
        Dim pPolys As New List(Of clsPolyRange)
        Dim nFeat As Long = hLayer.GetFeatureCount(1), iFeat As Long = 0
        hLayer.ResetReading()
        Dim oFeat As Feature = hLayer.GetNextFeature()
        Do Until oFeat Is Nothing
            ShowFeatureProgress(frmProg, iFeat, nFeat)
            Dim oGeom As Geometry = oFeat.GetGeometryRef()
            If oGeom IsNot Nothing Then
                Dim pRings As List(Of Geometry) = Parts(oGeom)
                Dim dVal As Double
                If sValueField = clsDormeRia.ETM_ValueField_Z Then
                    If pRings.Count > 0 AndAlso pRings(0).GetPointCount() > 0 Then
                        dVal = pRings(0).GetZ(0)
                    Else
                        dVal = 0
                    End If
                Else
                    dVal = FieldValue(oFeat, sValueField)
                End If
                pPolys.Add(ETR_PolygonToRanges(oGeom, outRaster, CSng(dVal)))
            End If
            oFeat.Dispose()
            oFeat = hLayer.GetNextFeature()
            iFeat += 1
        Loop
        Return pPolys
    End Function

    ''' <summary>
    ''' The cells of outRaster whose centres lie inside the polygon, with value fValue.
    ''' </summary>
    Public Function ETR_PolygonToRanges(ByVal oGeom As Geometry, ByRef outRaster As clsRaster, ByVal fValue As Single) As clsPolyRange
        Return ETR_PolygonToRanges(oGeom, outRaster.getExtent(), outRaster.sizeX, outRaster.sizeY, outRaster.cellSize, fValue)
    End Function

    ''' <summary>
    ''' The cells of a grid (nX by nY cells of size dCellSize, top left at oExtent.xMin,
    ''' oExtent.yMax) whose centres lie inside the polygon, holes and all parts counted by the
    ''' even-odd rule: one range per row and inside span, with value fValue.
    ''' </summary>
    Public Function ETR_PolygonToRanges(ByVal oGeom As Geometry, ByVal oExtent As clsExtent, ByVal nX As Integer, ByVal nY As Integer, ByVal dCellSize As Double, ByVal fValue As Single) As clsPolyRange
        Dim pRanges As New List(Of clsRange)
        Dim pEdges As New List(Of Double())
        For Each oRing As Geometry In Parts(oGeom)
            For i As Integer = 0 To oRing.GetPointCount() - 2
                pEdges.Add(New Double() {oRing.GetX(i), oRing.GetY(i), oRing.GetX(i + 1), oRing.GetY(i + 1)})
            Next
        Next
        If pEdges.Count > 0 Then
            Dim dTop As Double = Math.Max(pEdges(0)(1), pEdges(0)(3))
            Dim dBottom As Double = Math.Min(pEdges(0)(1), pEdges(0)(3))
            For Each dEdge As Double() In pEdges
                dTop = Math.Max(dTop, Math.Max(dEdge(1), dEdge(3)))
                dBottom = Math.Min(dBottom, Math.Min(dEdge(1), dEdge(3)))
            Next
            Dim iRow0 As Integer = Math.Max(0, CInt(Math.Floor((oExtent.yMax - dTop) / dCellSize)))
            Dim iRow1 As Integer = Math.Min(nY - 1, CInt(Math.Floor((oExtent.yMax - dBottom) / dCellSize)))
            For iRow As Integer = iRow0 To iRow1
                Dim dYc As Double = oExtent.yMax - (iRow + 0.5) * dCellSize
                ' the x of each edge crossing the row's centre line, ascending
                Dim pXs As New List(Of Double)
                For Each dEdge As Double() In pEdges
                    If (dEdge(1) > dYc) <> (dEdge(3) > dYc) Then pXs.Add(dEdge(0) + (dYc - dEdge(1)) * (dEdge(2) - dEdge(0)) / (dEdge(3) - dEdge(1)))
                Next
                pXs.Sort()
                For k As Integer = 0 To pXs.Count - 2 Step 2
                    Dim iCol0 As Integer = Math.Max(0, CInt(Math.Ceiling((pXs(k) - oExtent.xMin) / dCellSize - 0.5)))
                    Dim iCol1 As Integer = Math.Min(nX - 1, CInt(Math.Floor((pXs(k + 1) - oExtent.xMin) / dCellSize - 0.5)))
                    If iCol0 <= iCol1 Then pRanges.Add(New clsRange(iRow, iCol0, iCol1))
                Next
            Next
        End If
        Return New clsPolyRange(fValue, pRanges)
    End Function

    ''' <summary>
    ''' The cells on the straight line from cell (iX0, iY0) to cell (iX1, iY1), the start cell twice
    ''' first: the viewshed walk skips element 0, takes element 1 (z 0) as level and starts its
    ''' horizon at element 2. z is each cell's distance from the start in map units and t half the
    ''' line's length within one cell.
    ''' </summary>
    Public Function ETG_DrawCellLine(ByVal iX0 As Integer, ByVal iY0 As Integer, ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal dCellsize As Double) As clsXYZt()
        Dim iSteps As Integer = Math.Max(Math.Abs(iX1 - iX0), Math.Abs(iY1 - iY0))
        If iSteps = 0 Then Return New clsXYZt() {New clsXYZt(iX0, iY0, 0, CSng(dCellsize / 2))}
        Dim fHalf As Single = CSng(Math.Sqrt((iX1 - iX0) ^ 2 + (iY1 - iY0) ^ 2) / iSteps * dCellsize / 2)
        Dim pCells(iSteps + 1) As clsXYZt
        pCells(0) = New clsXYZt(iX0, iY0, 0, fHalf)
        For i As Integer = 0 To iSteps
            Dim iX As Integer = iX0 + CInt(Math.Round(i * (iX1 - iX0) / iSteps))
            Dim iY As Integer = iY0 + CInt(Math.Round(i * (iY1 - iY0) / iSteps))
            pCells(i + 1) = New clsXYZt(iX, iY, CSng(Math.Sqrt((iX - iX0) ^ 2 + (iY - iY0) ^ 2) * dCellsize), fHalf)
        Next
        Return pCells
    End Function
End Module
End Namespace
