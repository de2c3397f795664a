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
    Public Sub New(ByVal dX As Double, ByVal dY As Double, ByVal iType As Int16)
        x = dX
        y = dY
        pType = iType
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
    Public Sub New(ByVal sFromNode As String, ByVal sToNode As String, ByVal iSegID As Integer)
        n1 = sFromNode
        n2 = sToNode
        segmentID = iSegID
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
    Public Sub New(ByVal iID As Integer, ByVal pFirstEdge As clsTopEdge)
        startEdge = pFirstEdge
    End Sub

    Public ReadOnly Property extentArea() As Double
        Get
            Return (xMax - xMin) * (yMax - yMin)
        End Get
    End Property

    ''' <summary>
    ''' True when pPnt lies inside the ring's outline (its vertices in walking order, ray casting).
    ''' </summary>
    Public Function contains(ByVal pPnt As clsTopPnt, ByVal pSegDict As Dictionary(Of Integer, List(Of clsTopPnt))) As Boolean
        Dim pPts As New List(Of clsTopPnt)
        Dim pEdge As clsTopEdge = startEdge
        Do
            Dim pSeg As List(Of clsTopPnt) = pSegDict.Item(pEdge.segmentID)
            If pEdge.edgeDirection Then
                pPts.AddRange(pSeg)
            Else
                For k As Integer = pSeg.Count - 1 To 0 Step -1
                    pPts.Add(pSeg(k))
                Next
            End If
            pEdge = pEdge.nextE
        Loop Until pEdge Is startEdge
        Dim bInside As Boolean = False
        Dim j As Integer = pPts.Count - 1
        For i As Integer = 0 To pPts.Count - 1
            If (pPts(i).y > pPnt.y) <> (pPts(j).y > pPnt.y) AndAlso _
               pPnt.x < (pPts(j).x - pPts(i).x) * (pPnt.y - pPts(i).y) / (pPts(j).y - pPts(i).y) + pPts(i).x Then bInside = Not bInside
            j = i
        Next
        Return bInside
    End Function
End Class
End Namespace
