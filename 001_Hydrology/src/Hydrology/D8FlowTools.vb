Imports DormeRia

Namespace Hydrology
''' <summary>
''' Eight-direction flow: each cell drains to its steepest lower neighbour, coded 1 (east), 2
''' (south-east), 4, 8, 16 (west), 32, 64 (north), 128 (north-east); 0 where no neighbour is lower.
''' </summary>
Friend Module D8FlowTools
    Private colOffset As Integer() = {1, 1, 0, -1, -1, -1, 0, 1}
    Private rowOffset As Integer() = {0, 1, 1, 1, 0, -1, -1, -1}

    ''' <summary>
    ''' Writes the D8 direction of every cell of demRaster to dirRaster; nodata cells stay nodata
    ''' and nodata or outside neighbours are not drained to.
    ''' </summary>
    Public Function ETR_FlowDirD8(ByRef demRaster As clsRaster, ByRef dirRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = demRaster.sizeX, nY As Integer = demRaster.sizeY
        Dim cs As Double = demRaster.cellSize
        Dim fNoData As Single = CSng(demRaster.bandList(0).noDataValue)
        Dim dem(nX * nY - 1) As Single, dirs(nX * nY - 1) As Integer
        If Not demRaster.readBlock(0, 0, nX, nY, dem) Then Return False
        If frmProg IsNot Nothing Then frmProg.initBar("", 0, 100, 1)
        For y As Integer = 0 To nY - 1
            If frmProg IsNot Nothing Then frmProg.updateProgress("", (y * 100 \ nY).ToString() & " %", y * 100 \ nY)
            For x As Integer = 0 To nX - 1
                Dim z As Single = dem(x + y * nX)
                If z = fNoData Then
                    dirs(x + y * nX) = CInt(dirRaster.bandList(0).noDataValue)
                    Continue For
                End If
                Dim best As Double = 0, code As Integer = 0
                For k As Integer = 0 To 7
                    Dim nx1 As Integer = x + colOffset(k), ny1 As Integer = y + rowOffset(k)
                    If nx1 < 0 Or nx1 >= nX Or ny1 < 0 Or ny1 >= nY Then Continue For
                    Dim zn As Single = dem(nx1 + ny1 * nX)
                    If zn = fNoData Then Continue For
                    Dim drop As Double = (z - zn) / (cs * If(k Mod 2 = 1, Math.Sqrt(2), 1))
                    If drop > best Then best = drop : code = 1 << k
                Next
                dirs(x + y * nX) = code
            Next
        Next
        Return dirRaster.writeBlock(0, 0, nX, nY, dirs)
    End Function

    ''' <summary>
    ''' Writes to accRaster the number of cells that drain through each cell of the D8 direction
    ''' raster dirRaster (the cell itself not counted); nodata directions stay nodata.
    ''' </summary>
    Public Function ETR_FlowAccD8(ByRef dirRaster As clsRaster, ByRef accRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = dirRaster.sizeX, nY As Integer = dirRaster.sizeY
        Dim iNoData As Integer = CInt(dirRaster.bandList(0).noDataValue)
        Dim dirs(nX * nY - 1) As Integer, acc(nX * nY - 1) As Single, inflow(nX * nY - 1) As Integer
        If Not dirRaster.readBlock(0, 0, nX, nY, dirs) Then Return False
        ' The cell each cell drains to, or -1.
        Dim down = Function(i As Integer) As Integer
                       Dim d As Integer = dirs(i)
                       If d <= 0 Or d = iNoData Or d > 128 Then Return -1
                       Dim k As Integer = CInt(Math.Log(d) / Math.Log(2))
                       Dim x As Integer = i Mod nX + colOffset(k), y As Integer = i \ nX + rowOffset(k)
                       If x < 0 Or x >= nX Or y < 0 Or y >= nY OrElse dirs(x + y * nX) = iNoData Then Return -1
                       Return x + y * nX
                   End Function
        For i As Integer = 0 To dirs.Length - 1
            If down(i) >= 0 Then inflow(down(i)) += 1
        Next
        ' Cells are passed on once all their inflows are counted, from the ridges downwards.
        Dim ready As New Stack(Of Integer)
        For i As Integer = 0 To dirs.Length - 1
            If inflow(i) = 0 Then ready.Push(i)
        Next
        Dim nDone As Long = 0
        If frmProg IsNot Nothing Then frmProg.initBar("", 0, 100, 1)
        Do While ready.Count > 0
            Dim i As Integer = ready.Pop()
            nDone += 1
            If frmProg IsNot Nothing AndAlso nDone Mod nX = 0 Then frmProg.updateProgress("", "", CInt(nDone * 100 \ dirs.Length))
            Dim j As Integer = down(i)
            If j < 0 Then Continue Do
            acc(j) += acc(i) + 1
            inflow(j) -= 1
            If inflow(j) = 0 Then ready.Push(j)
        Loop
        For i As Integer = 0 To dirs.Length - 1
            If dirs(i) = iNoData Then acc(i) = CSng(accRaster.bandList(0).noDataValue)
        Next
        Return accRaster.writeBlock(0, 0, nX, nY, acc)
    End Function
End Module
End Namespace
