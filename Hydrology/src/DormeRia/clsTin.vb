Imports OSGeo.OGR

Namespace DormeRia
''' <summary>
''' A point with x, y and a height z.
''' </summary>
Public Class clsTPoint
    Public x As Double
    Public y As Double
    Public z As Double
    Public Sub New(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double)
        x = dX
        y = dY
        z = dZ
    End Sub
End Class

''' <summary>
''' A triangulated surface read from a PolygonZ TIN: a vector layer whose features are triangles
''' with Z. Heights are found through a grid of buckets over the triangles' extent.
''' </summary>
Public Class clsTin
    Public xMin, xMax, yMin, yMax As Double
    Private tri As New List(Of clsTPoint())
    Private buckets(,) As List(Of Integer)
    Private nB As Integer

    ''' <summary>
    ''' Reads the first three points of the outer ring of each feature of the first layer of
    ''' sTinName. False when the file cannot be opened or holds no triangle.
    ''' </summary>
    Public Function readTin(ByVal sTinName As String, ByRef frmProg As frmRun) As Boolean
        Ogr.RegisterAll()
        Dim oDS As DataSource = Ogr.Open(sTinName, 0)
        If oDS Is Nothing Then Return False
        Dim oLayer As Layer = oDS.GetLayerByIndex(0)
        oLayer.ResetReading()
        Dim oFeature As Feature = oLayer.GetNextFeature()
        Do Until oFeature Is Nothing
            Dim oGeom As Geometry = oFeature.GetGeometryRef()
            If oGeom IsNot Nothing AndAlso oGeom.GetGeometryCount() > 0 Then
                Dim oRing As Geometry = oGeom.GetGeometryRef(0)
                If oRing.GetPointCount() >= 3 Then
                    Dim pTri(2) As clsTPoint
                    For i As Integer = 0 To 2
                        pTri(i) = New clsTPoint(oRing.GetX(i), oRing.GetY(i), oRing.GetZ(i))
                    Next
                    tri.Add(pTri)
                End If
            End If
            oFeature.Dispose()
            oFeature = oLayer.GetNextFeature()
        Loop
        oDS.Dispose()
        If tri.Count = 0 Then Return False
        xMin = tri(0)(0).x
        xMax = tri(0)(0).x
        yMin = tri(0)(0).y
        yMax = tri(0)(0).y
        For Each pTri As clsTPoint() In tri
            For Each pPnt As clsTPoint In pTri
                xMin = Math.Min(xMin, pPnt.x)
                xMax = Math.Max(xMax, pPnt.x)
                yMin = Math.Min(yMin, pPnt.y)
                yMax = Math.Max(yMax, pPnt.y)
            Next
        Next
        nB = CInt(Math.Ceiling(Math.Sqrt(tri.Count)))
        ReDim buckets(nB - 1, nB - 1)
        For k As Integer = 0 To tri.Count - 1
            Dim pTri As clsTPoint() = tri(k)
            Dim dTriXMin As Double = Math.Min(Math.Min(pTri(0).x, pTri(1).x), pTri(2).x)
            Dim dTriXMax As Double = Math.Max(Math.Max(pTri(0).x, pTri(1).x), pTri(2).x)
            Dim dTriYMin As Double = Math.Min(Math.Min(pTri(0).y, pTri(1).y), pTri(2).y)
            Dim dTriYMax As Double = Math.Max(Math.Max(pTri(0).y, pTri(1).y), pTri(2).y)
            For iBX As Integer = BucketX(dTriXMin) To BucketX(dTriXMax)
                For iBY As Integer = BucketY(dTriYMin) To BucketY(dTriYMax)
                    If buckets(iBX, iBY) Is Nothing Then buckets(iBX, iBY) = New List(Of Integer)
                    buckets(iBX, iBY).Add(k)
                Next
            Next
        Next
        Return True
    End Function

    Private Function BucketX(ByVal dX As Double) As Integer
        Return Math.Max(0, Math.Min(nB - 1, CInt(Math.Floor((dX - xMin) / (xMax - xMin) * nB))))
    End Function
    Private Function BucketY(ByVal dY As Double) As Integer
        Return Math.Max(0, Math.Min(nB - 1, CInt(Math.Floor((dY - yMin) / (yMax - yMin) * nB))))
    End Function

    ''' <summary>
    ''' The given points with z taken from the triangle that holds each, in the same order. A
    ''' point on no triangle gets fNoData when bNoData is set, else keeps its own z.
    ''' </summary>
    Public Function getZfromTin(ByVal pList As List(Of clsTPoint), ByVal bNoData As Boolean, ByVal fNoData As Single) As List(Of clsTPoint)
        Dim outList As New List(Of clsTPoint)
        For Each pPnt As clsTPoint In pList
            Dim dZ As Double
            If bNoData Then
                dZ = fNoData
            Else
                dZ = pPnt.z
            End If
            If pPnt.x >= xMin And pPnt.x <= xMax And pPnt.y >= yMin And pPnt.y <= yMax Then
                Dim pCand As List(Of Integer) = buckets(BucketX(pPnt.x), BucketY(pPnt.y))
                If pCand IsNot Nothing Then
                    For Each k As Integer In pCand
                        Dim pTri As clsTPoint() = tri(k)
                        Dim dDet As Double = (pTri(1).y - pTri(2).y) * (pTri(0).x - pTri(2).x) + (pTri(2).x - pTri(1).x) * (pTri(0).y - pTri(2).y)
                        If dDet = 0 Then Continue For
                        Dim dA As Double = ((pTri(1).y - pTri(2).y) * (pPnt.x - pTri(2).x) + (pTri(2).x - pTri(1).x) * (pPnt.y - pTri(2).y)) / dDet
                        Dim dB As Double = ((pTri(2).y - pTri(0).y) * (pPnt.x - pTri(2).x) + (pTri(0).x - pTri(2).x) * (pPnt.y - pTri(2).y)) / dDet
                        If dA >= 0 And dB >= 0 And dA + dB <= 1 Then
                            dZ = dA * pTri(0).z + dB * pTri(1).z + (1 - dA - dB) * pTri(2).z
                            Exit For
                        End If
                    Next
                End If
            End If
            outList.Add(New clsTPoint(pPnt.x, pPnt.y, dZ))
        Next
        Return outList
    End Function

    ''' <summary>
    ''' The fractions (0 to 1, ascending) along the line from (dX1, dY1) to (dX2, dY2) at which it
    ''' crosses a triangle edge.
    ''' </summary>
    Friend Function edgeCrossings(ByVal dX1 As Double, ByVal dY1 As Double, ByVal dX2 As Double, ByVal dY2 As Double) As List(Of Double)
        Dim pFractions As New SortedSet(Of Double)
        Dim pSeen As New HashSet(Of Integer)
        For iBX As Integer = BucketX(Math.Min(dX1, dX2)) To BucketX(Math.Max(dX1, dX2))
            For iBY As Integer = BucketY(Math.Min(dY1, dY2)) To BucketY(Math.Max(dY1, dY2))
                If buckets(iBX, iBY) Is Nothing Then Continue For
                For Each k As Integer In buckets(iBX, iBY)
                    If Not pSeen.Add(k) Then Continue For
                    Dim pTri As clsTPoint() = tri(k)
                    For iEdge As Integer = 0 To 2
                        Dim pA As clsTPoint = pTri(iEdge), pB As clsTPoint = pTri((iEdge + 1) Mod 3)
                        Dim dDen As Double = (dX2 - dX1) * (pB.y - pA.y) - (dY2 - dY1) * (pB.x - pA.x)
                        If dDen = 0 Then Continue For
                        Dim dS As Double = ((pA.x - dX1) * (pB.y - pA.y) - (pA.y - dY1) * (pB.x - pA.x)) / dDen
                        Dim dU As Double = ((pA.x - dX1) * (dY2 - dY1) - (pA.y - dY1) * (dX2 - dX1)) / dDen
                        If dS > 0 And dS < 1 And dU >= 0 And dU <= 1 Then pFractions.Add(dS)
                    Next
                Next
            Next
        Next
        Return New List(Of Double)(pFractions)
    End Function
End Class
End Namespace
