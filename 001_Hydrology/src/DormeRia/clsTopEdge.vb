Namespace DormeRia
''' <summary>
''' A point of a topology segment. pType 0 is a vertex; 1 and 2 are arc centres, 1 turning
''' counter-clockwise and 2 clockwise when the segment is walked forwards. pType is an Int16
''' because it is written to the binary files as two bytes.
''' </summary>
Public Class clsTopPnt
    Public x As Double
    Public y As Double
    Public pType As Int16
    Public Sub New(ByVal px As Double, ByVal py As Double, ByVal iType As Int16)
        x = px : y = py : pType = iType
    End Sub
End Class

''' <summary>
''' One direction of a segment, from node key n1 to node key n2, with its twin (the other
''' direction), the next edge of its face and the face's ring id.
''' </summary>
Public Class clsTopEdge
    Public n1 As String
    Public n2 As String
    Public segmentID As Integer
    Public twinE As clsTopEdge
    Public nextE As clsTopEdge
    Public edgeDirection As Boolean
    Public segAngle As Double
    Public polyID As Integer = 0
    Public Sub New(ByVal fromNode As String, ByVal toNode As String, ByVal segID As Integer)
        n1 = fromNode : n2 = toNode : segmentID = segID
    End Sub
End Class

''' <summary>
''' A closed ring of edges (its id is passed in but not kept), walked from startEdge along nextE,
''' with its extent, orientation and the holes assigned to it.
''' </summary>
Public Class clsTopRing
    Public startEdge As clsTopEdge
    Public xMin, xMax, yMin, yMax As Double
    Public ringOrientation As Integer
    Public innerRingList As New List(Of clsTopRing)
    Public Sub New(ByVal id As Integer, ByVal firstEdge As clsTopEdge)
        startEdge = firstEdge
    End Sub

    Public ReadOnly Property extentArea() As Double
        Get
            Return (xMax - xMin) * (yMax - yMin)
        End Get
    End Property

    ''' <summary>
    ''' True when pnt lies inside the ring's outline (its vertices in walking order, ray casting).
    ''' </summary>
    Public Function contains(ByVal pnt As clsTopPnt, ByVal segDict As Dictionary(Of Integer, List(Of clsTopPnt))) As Boolean
        Dim pts As New List(Of clsTopPnt)
        Dim ed As clsTopEdge = startEdge
        Do
            Dim seg As List(Of clsTopPnt) = segDict.Item(ed.segmentID)
            If ed.edgeDirection Then pts.AddRange(seg) Else pts.AddRange(Enumerable.Reverse(seg))
            ed = ed.nextE
        Loop Until ed Is startEdge
        Dim inside As Boolean = False
        Dim j As Integer = pts.Count - 1
        For i As Integer = 0 To pts.Count - 1
            If (pts(i).y > pnt.y) <> (pts(j).y > pnt.y) AndAlso _
               pnt.x < (pts(j).x - pts(i).x) * (pnt.y - pts(i).y) / (pts(j).y - pts(i).y) + pts(i).x Then inside = Not inside
            j = i
        Next
        Return inside
    End Function
End Class
End Namespace
