Imports DormeRia

Namespace Hydrology
    ''' <summary>
    ''' Seeding of the cost solvers: every source cell gets distance 0 and, where an allocation
    ''' grid is given, the source's value. A source on a cell whose cost is the cost nodata value
    ''' is not seeded, since no path may cross such a cell. The ...T forms take weighted sources,
    ''' whose weight goes to the cost grid and travels with the paths.
    ''' </summary>
    Partial Module CostDistanceModule

        Function ETR_CostDistGrid(ByRef pCells() As SamplePoint, ByRef fGridDistance() As Single, ByRef iGridAlloc() As Integer, _
                                  ByRef fGridCost() As Single, ByVal iWidth As Integer, ByVal dNodataCost As Double) As Boolean
            For Each pCell As SamplePoint In pCells
                Dim iPos As Integer = pCell.x + pCell.y * iWidth
                If fGridCost(iPos) = CSng(dNodataCost) Then Continue For
                fGridDistance(iPos) = 0
                If iGridAlloc IsNot Nothing Then iGridAlloc(iPos) = CInt(pCell.z)
            Next
            Return True
        End Function

        Function ETR_CostDistGridT(ByRef pCells() As clsXYZt, ByRef fGridDistance() As Single, ByRef iGridAlloc() As Integer, _
                                   ByRef fGridCost() As Single, ByVal iWidth As Integer, ByVal dNodataCost As Double) As Boolean
            For Each pCell As clsXYZt In pCells
                Dim iPos As Integer = pCell.x + pCell.y * iWidth
                If pCell.t = CSng(dNodataCost) Then Continue For
                fGridDistance(iPos) = 0
                fGridCost(iPos) = pCell.t
                If iGridAlloc IsNot Nothing Then iGridAlloc(iPos) = CInt(pCell.z)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Seeds every cell of the polygon ranges; with bCheckCost only cells whose cost is valid.
        ''' </summary>
        Function ETR_CostDistPRanges(ByRef pPolys As List(Of clsPolyRange), ByRef fGridDistance() As Single, ByRef fGridCost() As Single, _
                                     ByVal iWidth As Integer, ByVal dNodataCost As Double, ByVal bCheckCost As Boolean) As Boolean
            For Each pPoly As clsPolyRange In pPolys
                For Each pRange As clsRange In pPoly.lineRanges
                    For iX As Integer = pRange.StartX To pRange.EndX
                        Dim iPos As Integer = iX + pRange.Row * iWidth
                        If Not (bCheckCost And fGridCost(iPos) = CSng(dNodataCost)) Then fGridDistance(iPos) = 0
                    Next
                Next
            Next
            Return True
        End Function

        ' Seeds one cell on disk: distance 0, the weight when given, the allocation value when given.
        Private Function SeedCell(ByVal iX As Integer, ByVal iY As Integer, ByVal fAlloc As Single, ByVal fWeight As Single, ByVal bWeight As Boolean, _
                                  ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster) As Boolean
            Dim fCell(0) As Single
            If Not costRaster.readBlock(iX, iY, 1, 1, fCell) Then Return False
            If bWeight Then
                If fWeight = CSng(costRaster.bandList(0).noDataValue) Then Return True
                fCell(0) = fWeight
                If Not costRaster.writeBlock(iX, iY, 1, 1, fCell) Then Return False
            ElseIf fCell(0) = CSng(costRaster.bandList(0).noDataValue) Then
                Return True
            End If
            fCell(0) = 0
            If Not distRaster.writeBlock(iX, iY, 1, 1, fCell) Then Return False
            If allocRaster Is Nothing Then Return True
            fCell(0) = fAlloc
            Return allocRaster.writeBlock(iX, iY, 1, 1, fCell)
        End Function

        Function ETR_CostDistSources(ByRef pCells() As SamplePoint, ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster) As Boolean
            For Each pCell As SamplePoint In pCells
                If Not SeedCell(pCell.x, pCell.y, CSng(pCell.z), 0, False, distRaster, allocRaster, costRaster) Then Return False
            Next
            Return True
        End Function

        Function ETR_CostDistSourcesT(ByRef pCells() As clsXYZt, ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster) As Boolean
            For Each pCell As clsXYZt In pCells
                If Not SeedCell(pCell.x, pCell.y, pCell.z, pCell.t, True, distRaster, allocRaster, costRaster) Then Return False
            Next
            Return True
        End Function

        Function ETR_CostDistSPRanges(ByRef pPolys As List(Of clsPolyRange), ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster) As Boolean
            For Each pPoly As clsPolyRange In pPolys
                For Each pRange As clsRange In pPoly.lineRanges
                    For iX As Integer = pRange.StartX To pRange.EndX
                        If Not SeedCell(iX, pRange.Row, pPoly.rangeValue, 0, False, distRaster, allocRaster, costRaster) Then Return False
                    Next
                Next
            Next
            Return True
        End Function
    End Module
End Namespace
