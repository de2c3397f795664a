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
        Dim dCellSize As Double = demRaster.cellSize
        Dim fNoData As Single = CSng(demRaster.bandList(0).noDataValue)
        Dim fDem(nX * nY - 1) As Single, iDirs(nX * nY - 1) As Integer
        If Not demRaster.readBlock(0, 0, nX, nY, fDem) Then Return False
        If frmProg IsNot Nothing Then frmProg.initBar("", 0, 100, 1)
        For iY As Integer = 0 To nY - 1
            If frmProg IsNot Nothing Then frmProg.updateProgress("", (iY * 100 \ nY).ToString() & " %", iY * 100 \ nY)
            For iX As Integer = 0 To nX - 1
                Dim fZ As Single = fDem(iX + iY * nX)
                If fZ = fNoData Then
                    iDirs(iX + iY * nX) = CInt(dirRaster.bandList(0).noDataValue)
                    Continue For
                End If
                Dim dBest As Double = 0, iCode As Integer = 0
                For k As Integer = 0 To 7
                    Dim iNbrX As Integer = iX + colOffset(k), iNbrY As Integer = iY + rowOffset(k)
                    If iNbrX < 0 Or iNbrX >= nX Or iNbrY < 0 Or iNbrY >= nY Then Continue For
                    Dim fZn As Single = fDem(iNbrX + iNbrY * nX)
                    If fZn = fNoData Then Continue For
                    Dim dStep As Double
                    If k Mod 2 = 1 Then
                        dStep = Math.Sqrt(2)
                    Else
                        dStep = 1
                    End If
                    Dim dDrop As Double = (fZ - fZn) / (dCellSize * dStep)
                    If dDrop > dBest Then
                        dBest = dDrop
                        iCode = 1 << k
                    End If
                Next
                iDirs(iX + iY * nX) = iCode
            Next
        Next
        Return dirRaster.writeBlock(0, 0, nX, nY, iDirs)
    End Function

    ''' <summary>
    ''' Writes to accRaster the number of cells that drain through each cell of the D8 direction
    ''' raster dirRaster (the cell itself not counted); nodata directions stay nodata.
    ''' </summary>
    Public Function ETR_FlowAccD8(ByRef dirRaster As clsRaster, ByRef accRaster As clsRaster, ByRef frmProg As frmRun) As Boolean
        Dim nX As Integer = dirRaster.sizeX, nY As Integer = dirRaster.sizeY
        Dim iNoData As Integer = CInt(dirRaster.bandList(0).noDataValue)
        Dim iDirs(nX * nY - 1) As Integer, fAcc(nX * nY - 1) As Single, iInflow(nX * nY - 1) As Integer
        If Not dirRaster.readBlock(0, 0, nX, nY, iDirs) Then Return False
        For i As Integer = 0 To iDirs.Length - 1
            If DownCell(iDirs, i, nX, nY, iNoData) >= 0 Then iInflow(DownCell(iDirs, i, nX, nY, iNoData)) += 1
        Next
        ' Cells are passed on once all their inflows are counted, from the ridges downwards.
        Dim pReady As New Stack(Of Integer)
        For i As Integer = 0 To iDirs.Length - 1
            If iInflow(i) = 0 Then pReady.Push(i)
        Next
        Dim nDone As Long = 0
        If frmProg IsNot Nothing Then frmProg.initBar("", 0, 100, 1)
        Do While pReady.Count > 0
            Dim i As Integer = pReady.Pop()
            nDone += 1
            If frmProg IsNot Nothing AndAlso nDone Mod nX = 0 Then frmProg.updateProgress("", "", CInt(nDone * 100 \ iDirs.Length))
            Dim j As Integer = DownCell(iDirs, i, nX, nY, iNoData)
            If j < 0 Then Continue Do
            fAcc(j) += fAcc(i) + 1
            iInflow(j) -= 1
            If iInflow(j) = 0 Then pReady.Push(j)
        Loop
        For i As Integer = 0 To iDirs.Length - 1
            If iDirs(i) = iNoData Then fAcc(i) = CSng(accRaster.bandList(0).noDataValue)
        Next
        Return accRaster.writeBlock(0, 0, nX, nY, fAcc)
    End Function

    ' The cell that cell i of the nX by nY direction grid iDirs drains to, or -1.
    Private Function DownCell(ByVal iDirs() As Integer, ByVal i As Integer, ByVal nX As Integer, ByVal nY As Integer, ByVal iNoData As Integer) As Integer
        Dim iDir As Integer = iDirs(i)
        If iDir <= 0 Or iDir = iNoData Or iDir > 128 Then Return -1
        Dim k As Integer = CInt(Math.Log(iDir) / Math.Log(2))
        Dim iX As Integer = i Mod nX + colOffset(k), iY As Integer = i \ nX + rowOffset(k)
        If iX < 0 Or iX >= nX Or iY < 0 Or iY >= nY OrElse iDirs(iX + iY * nX) = iNoData Then Return -1
        Return iX + iY * nX
    End Function
End Module
End Namespace
