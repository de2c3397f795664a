Namespace DormeRia
''' <summary>
''' A cell offset or cell position: column x and row y.
''' </summary>
Public Class clsXY
    Public x As Integer
    Public y As Integer
    Public Sub New(ByVal iCol As Integer, ByVal iRow As Integer)
        x = iCol
        y = iRow
    End Sub
End Class

''' <summary>
''' A border node of the edge correction: cell x, row y, distance d and node type t (1 start
''' edge, 10 start node, 11 end node, -4 end of row, -9 dropped). The allocation value at the
''' node is passed in but not kept.
''' </summary>
Public Class clsXYcon
    Public x As Integer
    Public y As Integer
    Public d As Single
    Public t As Integer
    Public Sub New(ByVal iCol As Integer, ByVal iRow As Integer, ByVal fDist As Single, ByVal fAlloc As Single, ByVal iNodeType As Integer)
        x = iCol
        y = iRow
        d = fDist
        t = iNodeType
    End Sub
End Class

''' <summary>
''' A cell x, y with a value z and a second value t (a weight, or the half length of a line in
''' the cell).
''' </summary>
Public Class clsXYZt
    Public x As Integer
    Public y As Integer
    Public z As Single
    Public t As Single
    Public Sub New(ByVal iCol As Integer, ByVal iRow As Integer, ByVal fZ As Single, ByVal fT As Single)
        x = iCol
        y = iRow
        z = fZ
        t = fT
    End Sub
End Class

''' <summary>
''' A sample cell: column x, row y (row 0 at the top) and its value z.
''' </summary>
Public Class SamplePoint
    Public x As Integer
    Public y As Integer
    Public z As Double
    Public Sub New(ByVal iCol As Integer, ByVal iRow As Integer, ByVal dZ As Double)
        x = iCol
        y = iRow
        z = dZ
    End Sub
End Class

''' <summary>
''' A horizon point of the viewshed ring walk (cell, height and slope are passed in but only the
''' angle is kept), linked to its neighbours by angle.
''' </summary>
Public Class clsHorPoint
    Public angle As Double
    Public nextP As clsHorPoint
    Public prevP As clsHorPoint
    Public Sub New(ByVal iCol As Integer, ByVal iRow As Integer, ByVal dHeight As Double, ByVal dSlope As Double, ByVal dAngle As Double)
        angle = dAngle
    End Sub
End Class
End Namespace
