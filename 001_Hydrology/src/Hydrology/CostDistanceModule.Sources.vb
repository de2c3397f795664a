Imports DormeRia

Namespace Hydrology
    ''' <summary>
    ''' Seeding of the cost solvers: every source cell gets distance 0 and, where an allocation
    ''' grid is given, the source's value. A source on a cell whose cost is the cost nodata value
    ''' is not seeded, since no path may cross such a cell. The ...T forms take weighted sources,
    ''' whose weight goes to the cost grid and travels with the paths.
    ''' </summary>
    Partial Module CostDistanceModule

        Function ETR_CostDistGrid(ByRef cells() As SamplePoint, ByRef gridDistance() As Single, ByRef gridAlloc() As Integer, _
                                  ByRef gridCost() As Single, ByVal iWidth As Integer, ByVal dNodataCost As Double) As Boolean
            For Each c As SamplePoint In cells
                Dim i As Integer = c.x + c.y * iWidth
                If gridCost(i) = CSng(dNodataCost) Then Continue For
                gridDistance(i) = 0
                If gridAlloc IsNot Nothing Then gridAlloc(i) = CInt(c.z)
            Next
            Return True
        End Function

        Function ETR_CostDistGridT(ByRef cells() As clsXYZt, ByRef gridDistance() As Single, ByRef gridAlloc() As Integer, _
                                   ByRef gridCost() As Single, ByVal iWidth As Integer, ByVal dNodataCost As Double) As Boolean
            For Each c As clsXYZt In cells
                Dim i As Integer = c.x + c.y * iWidth
                If c.t = CSng(dNodataCost) Then Continue For
                gridDistance(i) = 0
                gridCost(i) = c.t
                If gridAlloc IsNot Nothing Then gridAlloc(i) = CInt(c.z)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Seeds every cell of the polygon ranges; with bCheckCost only cells whose cost is valid.
        ''' </summary>
        Function ETR_CostDistPRanges(ByRef polys As List(Of clsPolyRange), ByRef gridDistance() As Single, ByRef gridCost() As Single, _
                                     ByVal iWidth As Integer, ByVal dNodataCost As Double, ByVal bCheckCost As Boolean) As Boolean
            For Each pr As clsPolyRange In polys
                For Each rg As clsRange In pr.lineRanges
                    For x As Integer = rg.StartX To rg.EndX
                        Dim i As Integer = x + rg.Row * iWidth
                        If Not (bCheckCost And gridCost(i) = CSng(dNodataCost)) Then gridDistance(i) = 0
                    Next
                Next
            Next
            Return True
        End Function

        ' Seeds one cell on disk: distance 0, the weight when given, the allocation value when given.
        Private Function SeedCell(ByVal x As Integer, ByVal y As Integer, ByVal fAlloc As Single, ByVal fWeight As Single, ByVal bWeight As Boolean, _
                                  ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster) As Boolean
            Dim fCell(0) As Single
            If Not costRaster.readBlock(x, y, 1, 1, fCell) Then Return False
            If bWeight Then
                If fWeight = CSng(costRaster.bandList(0).noDataValue) Then Return True
                fCell(0) = fWeight
                If Not costRaster.writeBlock(x, y, 1, 1, fCell) Then Return False
            ElseIf fCell(0) = CSng(costRaster.bandList(0).noDataValue) Then
                Return True
            End If
            fCell(0) = 0
            If Not distRaster.writeBlock(x, y, 1, 1, fCell) Then Return False
            If allocRaster Is Nothing Then Return True
            fCell(0) = fAlloc
            Return allocRaster.writeBlock(x, y, 1, 1, fCell)
        End Function

        Function ETR_CostDistSources(ByRef cells() As SamplePoint, ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster) As Boolean
            For Each c As SamplePoint In cells
                If Not SeedCell(c.x, c.y, CSng(c.z), 0, False, distRaster, allocRaster, costRaster) Then Return False
            Next
            Return True
        End Function

        Function ETR_CostDistSourcesT(ByRef cells() As clsXYZt, ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster) As Boolean
            For Each c As clsXYZt In cells
                If Not SeedCell(c.x, c.y, c.z, c.t, True, distRaster, allocRaster, costRaster) Then Return False
            Next
            Return True
        End Function

        Function ETR_CostDistSPRanges(ByRef polys As List(Of clsPolyRange), ByRef distRaster As clsRaster, ByRef allocRaster As clsRaster, ByRef costRaster As clsRaster) As Boolean
            For Each pr As clsPolyRange In polys
                For Each rg As clsRange In pr.lineRanges
                    For x As Integer = rg.StartX To rg.EndX
                        If Not SeedCell(x, rg.Row, pr.rangeValue, 0, False, distRaster, allocRaster, costRaster) Then Return False
                    Next
                Next
            Next
            Return True
        End Function
    End Module
End Namespace
