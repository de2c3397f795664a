' Sorts clsRange items by Row, then by StartX, giving a row-by-row, left-to-right order.
Namespace DormeRia
Public Class rangeComparer
    Implements IComparer(Of clsRange)
    Public Function Compare(ByVal e1 As clsRange, ByVal e2 As clsRange) As Integer Implements System.Collections.Generic.IComparer(Of clsRange).Compare
        If e1.Row < e2.Row Then Return -1
        If e1.Row > e2.Row Then Return 1
        If e1.StartX < e2.StartX Then Return -1
        If e1.StartX > e2.StartX Then Return 1
        ' Ranges that share both Row and StartX count as equal.
        Return 0
    End Function
End Class
End Namespace
