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
        Dim lst As New List(Of Geometry)
        If oGeom Is Nothing Then Return lst
        If oGeom.GetGeometryCount() = 0 Then
            lst.Add(oGeom)
        Else
            For i As Integer = 0 To oGeom.GetGeometryCount() - 1
                lst.AddRange(Parts(oGeom.GetGeometryRef(i)))
            Next
        End If
        Return lst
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
        Dim cells As New List(Of SamplePoint)
        For Each c As clsXYZt In ETR_PointsToCellsW(hLayer, outRaster, sValueField, String.Empty, frmProg)
            cells.Add(New SamplePoint(c.x, c.y, c.z))
        Next
        Return cells.ToArray()
    End Function

    ''' <summary>
    ''' One cell per point of every feature, with z from sValueField and t from sWeightField.
    ''' </summary>
    Public Function ETR_PointsToCellsW(ByRef hLayer As Layer, ByRef outRaster As clsRaster, ByVal sValueField As String, ByVal sWeightField As String, _
                                       Optional ByRef frmProg As frmRun = Nothing) As clsXYZt()
        Dim cells As New List(Of clsXYZt)
        Dim nFeat As Long = hLayer.GetFeatureCount(1), iFeat As Long = 0
        hLayer.ResetReading()
        Dim oFeat As Feature = hLayer.GetNextFeature()
        Do Until oFeat Is Nothing
            ShowFeatureProgress(frmProg, iFeat, nFeat)
            For Each p As Geometry In Parts(oFeat.GetGeometryRef())
                If p.GetPointCount() = 0 Then Continue For
                Dim col As Integer = CInt(Math.Floor((p.GetX(0) - outRaster.xMin) / outRaster.cellSize))
                Dim row As Integer = CInt(Math.Floor((outRaster.yMax - p.GetY(0)) / outRaster.cellSize))
                If col < 0 Or col >= outRaster.sizeX Or row < 0 Or row >= outRaster.sizeY Then Continue For
                Dim z As Double = If(sValueField = clsDormeRia.ETM_ValueField_Z, p.GetZ(0), FieldValue(oFeat, sValueField))
                cells.Add(New clsXYZt(col, row, CSng(z), CSng(FieldValue(oFeat, sWeightField))))
            Next
            oFeat.Dispose()
            oFeat = hLayer.GetNextFeature()
            iFeat += 1
        Loop
        Return cells.ToArray()
    End Function

    ''' <summary>
    ''' The cells each line passes through, in order along the line, valued from sValueField (Z
    ''' varies along each segment). Thin lines step to diagonal neighbours; with bThick every step
    ''' goes to a side neighbour, adding the corner cell.
    ''' </summary>
    Public Function ETR_PolylinesToCells(ByRef hLayer As Layer, ByRef outRaster As clsRaster, ByVal sValueField As String, ByVal bThick As Boolean, ByRef frmProg As frmRun) As SamplePoint()
        Dim cells As New List(Of SamplePoint)
        Dim cs As Double = outRaster.cellSize
        Dim nFeat As Long = hLayer.GetFeatureCount(1), iFeat As Long = 0
        hLayer.ResetReading()
        Dim oFeat As Feature = hLayer.GetNextFeature()
        Do Until oFeat Is Nothing
            ShowFeatureProgress(frmProg, iFeat, nFeat)
            Dim bZ As Boolean = sValueField = clsDormeRia.ETM_ValueField_Z
            Dim dVal As Double = If(bZ, 0, FieldValue(oFeat, sValueField))
            For Each ln As Geometry In Parts(oFeat.GetGeometryRef())
                Dim lastCol As Integer = Integer.MinValue, lastRow As Integer = Integer.MinValue
                For i As Integer = 0 To ln.GetPointCount() - 2
                    Dim fx0 As Double = (ln.GetX(i) - outRaster.xMin) / cs, fy0 As Double = (outRaster.yMax - ln.GetY(i)) / cs
                    Dim fx1 As Double = (ln.GetX(i + 1) - outRaster.xMin) / cs, fy1 As Double = (outRaster.yMax - ln.GetY(i + 1)) / cs
                    Dim n As Integer = Math.Max(1, CInt(Math.Ceiling(2 * Math.Max(Math.Abs(fx1 - fx0), Math.Abs(fy1 - fy0)))))
                    For k As Integer = 0 To n
                        Dim f As Double = k / n
                        Dim col As Integer = CInt(Math.Floor(fx0 + f * (fx1 - fx0)))
                        Dim row As Integer = CInt(Math.Floor(fy0 + f * (fy1 - fy0)))
                        If col = lastCol And row = lastRow Then Continue For
                        If bZ Then dVal = ln.GetZ(i) + f * (ln.GetZ(i + 1) - ln.GetZ(i))
                        If bThick And lastCol <> Integer.MinValue And col <> lastCol And row <> lastRow Then AddCell(cells, outRaster, col, lastRow, dVal)
                        AddCell(cells, outRaster, col, row, dVal)
                        lastCol = col : lastRow = row
                    Next
                Next
            Next
            oFeat.Dispose()
            oFeat = hLayer.GetNextFeature()
            iFeat += 1
        Loop
        Return cells.ToArray()
    End Function

    Private Sub AddCell(ByVal cells As List(Of SamplePoint), ByVal oRaster As clsRaster, ByVal col As Integer, ByVal row As Integer, ByVal dVal As Double)
        If col >= 0 And col < oRaster.sizeX And row >= 0 And row < oRaster.sizeY Then cells.Add(New SamplePoint(col, row, dVal))
    End Sub

    ''' <summary>
    ''' One range list per polygon feature, valued from sValueField (the polygon's first Z for the
    ''' Z field).
    ''' </summary>
    Public Function ETR_PolygonsToRanges(ByRef hLayer As Layer, ByRef outRaster As clsRaster, ByVal sValueField As String, ByRef frmProg As frmRun) As List(Of clsPolyRange)
        Dim polys As New List(Of clsPolyRange)
        Dim nFeat As Long = hLayer.GetFeatureCount(1), iFeat As Long = 0
        hLayer.ResetReading()
        Dim oFeat As Feature = hLayer.GetNextFeature()
        Do Until oFeat Is Nothing
            ShowFeatureProgress(frmProg, iFeat, nFeat)
            Dim oGeom As Geometry = oFeat.GetGeometryRef()
            If oGeom IsNot Nothing Then
                Dim rings As List(Of Geometry) = Parts(oGeom)
                Dim dVal As Double = If(sValueField = clsDormeRia.ETM_ValueField_Z, If(rings.Count > 0 AndAlso rings(0).GetPointCount() > 0, rings(0).GetZ(0), 0), FieldValue(oFeat, sValueField))
                polys.Add(ETR_PolygonToRanges(oGeom, outRaster, CSng(dVal)))
            End If
            oFeat.Dispose()
            oFeat = hLayer.GetNextFeature()
            iFeat += 1
        Loop
        Return polys
    End Function

    ''' <summary>
    ''' The cells of outRaster whose centres lie inside the polygon, with value sValue.
    ''' </summary>
    Public Function ETR_PolygonToRanges(ByVal oGeom As Geometry, ByRef outRaster As clsRaster, ByVal sValue As Single) As clsPolyRange
        Return ETR_PolygonToRanges(oGeom, outRaster.getExtent(), outRaster.sizeX, outRaster.sizeY, outRaster.cellSize, sValue)
    End Function

    ''' <summary>
    ''' The cells of a grid (nX by nY cells of size cs, top left at ext.xMin, ext.yMax) whose
    ''' centres lie inside the polygon, holes and all parts counted by the even-odd rule: one
    ''' range per row and inside span, with value sValue.
    ''' </summary>
    Public Function ETR_PolygonToRanges(ByVal oGeom As Geometry, ByVal ext As clsExtent, ByVal nX As Integer, ByVal nY As Integer, ByVal cs As Double, ByVal sValue As Single) As clsPolyRange
        Dim ranges As New List(Of clsRange)
        Dim edges As New List(Of Double())
        For Each rg As Geometry In Parts(oGeom)
            For i As Integer = 0 To rg.GetPointCount() - 2
                edges.Add(New Double() {rg.GetX(i), rg.GetY(i), rg.GetX(i + 1), rg.GetY(i + 1)})
            Next
        Next
        If edges.Count > 0 Then
            Dim yTop As Double = edges.Max(Function(e) Math.Max(e(1), e(3))), yBot As Double = edges.Min(Function(e) Math.Min(e(1), e(3)))
            Dim r0 As Integer = Math.Max(0, CInt(Math.Floor((ext.yMax - yTop) / cs)))
            Dim r1 As Integer = Math.Min(nY - 1, CInt(Math.Floor((ext.yMax - yBot) / cs)))
            For row As Integer = r0 To r1
                Dim yc As Double = ext.yMax - (row + 0.5) * cs
                Dim xs As List(Of Double) = edges.Where(Function(e) (e(1) > yc) <> (e(3) > yc)) _
                    .Select(Function(e) e(0) + (yc - e(1)) * (e(2) - e(0)) / (e(3) - e(1))).OrderBy(Function(x) x).ToList()
                For k As Integer = 0 To xs.Count - 2 Step 2
                    Dim c0 As Integer = Math.Max(0, CInt(Math.Ceiling((xs(k) - ext.xMin) / cs - 0.5)))
                    Dim c1 As Integer = Math.Min(nX - 1, CInt(Math.Floor((xs(k + 1) - ext.xMin) / cs - 0.5)))
                    If c0 <= c1 Then ranges.Add(New clsRange(row, c0, c1))
                Next
            Next
        End If
        Return New clsPolyRange(sValue, ranges)
    End Function

    ''' <summary>
    ''' The cells on the straight line from cell (x0, y0) to cell (x1, y1), the start cell twice
    ''' first: the viewshed walk skips element 0, takes element 1 (z 0) as level and starts its
    ''' horizon at element 2. z is each cell's distance from the start in map units and t half the
    ''' line's length within one cell.
    ''' </summary>
    Public Function ETG_DrawCellLine(ByVal x0 As Integer, ByVal y0 As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal dCellsize As Double) As clsXYZt()
        Dim n As Integer = Math.Max(Math.Abs(x1 - x0), Math.Abs(y1 - y0))
        If n = 0 Then Return New clsXYZt() {New clsXYZt(x0, y0, 0, CSng(dCellsize / 2))}
        Dim tHalf As Single = CSng(Math.Sqrt((x1 - x0) ^ 2 + (y1 - y0) ^ 2) / n * dCellsize / 2)
        Dim cells(n + 1) As clsXYZt
        cells(0) = New clsXYZt(x0, y0, 0, tHalf)
        For i As Integer = 0 To n
            Dim x As Integer = x0 + CInt(Math.Round(i * (x1 - x0) / n))
            Dim y As Integer = y0 + CInt(Math.Round(i * (y1 - y0) / n))
            cells(i + 1) = New clsXYZt(x, y, CSng(Math.Sqrt((x - x0) ^ 2 + (y - y0) ^ 2) * dCellsize), tHalf)
        Next
        Return cells
    End Function
End Module
End Namespace
