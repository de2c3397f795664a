Namespace DormeRia
''' <summary>
''' One stream link: its id, its start and end node ids, the centre of its first cell and its
''' pieces, each a list of points from one cell centre to the next cell downstream.
''' </summary>
Public Class clsStream
    Public id As Integer
    Public fromNode As Integer
    Public toNode As Integer
    Public startX As Double
    Public startY As Double
    Public segmentList As New List(Of List(Of clsTopPnt))
    Public Sub New(ByVal iLinkID As Integer)
        id = iLinkID
    End Sub
End Class
End Namespace
