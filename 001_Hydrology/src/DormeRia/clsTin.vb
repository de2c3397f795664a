Imports OSGeo.OGR

Namespace DormeRia
''' <summary>
''' A point with x, y and a height z.
''' </summary>
Public Class clsTPoint
    Public x As Double
    Public y As Double
    Public z As Double
    Public Sub New(ByVal px As Double, ByVal py As Double, ByVal pz As Double)
        x = px : y = py : z = pz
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
        Dim ds As DataSource = Ogr.Open(sTinName, 0)
        If ds Is Nothing Then Return False
        Dim lyr As Layer = ds.GetLayerByIndex(0)
        lyr.ResetReading()
        Dim f As Feature = lyr.GetNextFeature()
        Do Until f Is Nothing
            Dim g As Geometry = f.GetGeometryRef()
            If g IsNot Nothing AndAlso g.GetGeometryCount() > 0 Then
                Dim r As Geometry = g.GetGeometryRef(0)
                If r.GetPointCount() >= 3 Then
                    tri.Add(Enumerable.Range(0, 3).Select(Function(i) New clsTPoint(r.GetX(i), r.GetY(i), r.GetZ(i))).ToArray())
                End If
            End If
            f.Dispose()
            f = lyr.GetNextFeature()
        Loop
        ds.Dispose()
        If tri.Count = 0 Then Return False
        xMin = tri.Min(Function(t) t.Min(Function(p) p.x)) : xMax = tri.Max(Function(t) t.Max(Function(p) p.x))
        yMin = tri.Min(Function(t) t.Min(Function(p) p.y)) : yMax = tri.Max(Function(t) t.Max(Function(p) p.y))
        nB = CInt(Math.Ceiling(Math.Sqrt(tri.Count)))
        ReDim buckets(nB - 1, nB - 1)
        For k As Integer = 0 To tri.Count - 1
            Dim t As clsTPoint() = tri(k)
            For bx As Integer = BucketX(t.Min(Function(p) p.x)) To BucketX(t.Max(Function(p) p.x))
                For by As Integer = BucketY(t.Min(Function(p) p.y)) To BucketY(t.Max(Function(p) p.y))
                    If buckets(bx, by) Is Nothing Then buckets(bx, by) = New List(Of Integer)
                    buckets(bx, by).Add(k)
                Next
            Next
        Next
        Return True
    End Function

    Private Function BucketX(ByVal x As Double) As Integer
        Return Math.Max(0, Math.Min(nB - 1, CInt(Math.Floor((x - xMin) / (xMax - xMin) * nB))))
    End Function
    Private Function BucketY(ByVal y As Double) As Integer
        Return Math.Max(0, Math.Min(nB - 1, CInt(Math.Floor((y - yMin) / (yMax - yMin) * nB))))
    End Function

    ''' <summary>
    ''' The given points with z taken from the triangle that holds each, in the same order. A
    ''' point on no triangle gets fNoData when bNoData is set, else keeps its own z.
    ''' </summary>
    Public Function getZfromTin(ByVal pList As List(Of clsTPoint), ByVal bNoData As Boolean, ByVal fNoData As Single) As List(Of clsTPoint)
        Dim outList As New List(Of clsTPoint)
        For Each p As clsTPoint In pList
            Dim z As Double = If(bNoData, fNoData, p.z)
            If p.x >= xMin And p.x <= xMax And p.y >= yMin And p.y <= yMax Then
                Dim cand As List(Of Integer) = buckets(BucketX(p.x), BucketY(p.y))
                If cand IsNot Nothing Then
                    For Each k As Integer In cand
                        Dim t As clsTPoint() = tri(k)
                        Dim d As Double = (t(1).y - t(2).y) * (t(0).x - t(2).x) + (t(2).x - t(1).x) * (t(0).y - t(2).y)
                        If d = 0 Then Continue For
                        Dim a As Double = ((t(1).y - t(2).y) * (p.x - t(2).x) + (t(2).x - t(1).x) * (p.y - t(2).y)) / d
                        Dim b As Double = ((t(2).y - t(0).y) * (p.x - t(2).x) + (t(0).x - t(2).x) * (p.y - t(2).y)) / d
                        If a >= 0 And b >= 0 And a + b <= 1 Then
                            z = a * t(0).z + b * t(1).z + (1 - a - b) * t(2).z
                            Exit For
                        End If
                    Next
                End If
            End If
            outList.Add(New clsTPoint(p.x, p.y, z))
        Next
        Return outList
    End Function

    ''' <summary>
    ''' The fractions (0 to 1, ascending) along the line from (x1, y1) to (x2, y2) at which it
    ''' crosses a triangle edge.
    ''' </summary>
    Friend Function edgeCrossings(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As List(Of Double)
        Dim ts As New SortedSet(Of Double)
        Dim seen As New HashSet(Of Integer)
        For bx As Integer = BucketX(Math.Min(x1, x2)) To BucketX(Math.Max(x1, x2))
            For by As Integer = BucketY(Math.Min(y1, y2)) To BucketY(Math.Max(y1, y2))
                If buckets(bx, by) Is Nothing Then Continue For
                For Each k As Integer In buckets(bx, by)
                    If Not seen.Add(k) Then Continue For
                    Dim t As clsTPoint() = tri(k)
                    For e As Integer = 0 To 2
                        Dim a As clsTPoint = t(e), b As clsTPoint = t((e + 1) Mod 3)
                        Dim den As Double = (x2 - x1) * (b.y - a.y) - (y2 - y1) * (b.x - a.x)
                        If den = 0 Then Continue For
                        Dim s As Double = ((a.x - x1) * (b.y - a.y) - (a.y - y1) * (b.x - a.x)) / den
                        Dim u As Double = ((a.x - x1) * (y2 - y1) - (a.y - y1) * (x2 - x1)) / den
                        If s > 0 And s < 1 And u >= 0 And u <= 1 Then ts.Add(s)
                    Next
                Next
            Next
        Next
        Return ts.ToList()
    End Function
End Class
End Namespace
