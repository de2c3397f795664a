' Stands in for ObjectListView (BrightIdeasSoftware): event arguments, drag and drop sinks and row decorations.
Imports System.Collections
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace BrightIdeasSoftware

    Public Enum DropTargetLocation
        Background
        Item
        AboveItem
        BelowItem
    End Enum

    Public Class CellClickEventArgs
        Inherits EventArgs
        Public Property Item As OLVListItem
        Public Property ClickCount As Integer
    End Class

    Public Class CellRightClickEventArgs
        Inherits EventArgs
        Public Property Item As OLVListItem
        Public Property MenuStrip As ContextMenuStrip
    End Class

    Public Class CellEditEventArgs
        Inherits EventArgs
        Public Property ListViewItem As OLVListItem
        Public Property Column As OLVColumn
        Public Property CellBounds As Rectangle
        Public Property Cancel As Boolean
    End Class

    Public Class FormatCellEventArgs
        Inherits EventArgs
        Public Property Item As OLVListItem
        Public Property ColumnIndex As Integer
        Public Property SubItem As ListViewItem.ListViewSubItem
    End Class

    Public Class FormatRowEventArgs
        Inherits EventArgs
        Public Property Model As Object
        Public Property Item As OLVListItem
    End Class

    Public Class ModelDropEventArgs
        Inherits EventArgs
        Public Property SourceModels As IList
        Public Property TargetModel As Object
        Public Property DropTargetItem As OLVListItem
        Public Property DropTargetIndex As Integer
        Public Property DropTargetLocation As DropTargetLocation
        Public Property Effect As DragDropEffects
    End Class

    ' Marks a list as a drag source (the selected models are dragged).
    Public Class SimpleDragSource
    End Class

    ' Says where drops are accepted.
    Public Class SimpleDropSink
        Public Property CanDropBetween As Boolean
        Public Property CanDropOnItem As Boolean = True
        Public Property CanDropOnSubItem As Boolean
        Public Property CanDropOnBackground As Boolean
    End Class

    Public Interface IDecoration
        Sub Draw(ByVal g As Graphics, ByVal rowBounds As Rectangle)
    End Interface

    Public Class RowBorderDecoration
        Implements IDecoration
        Public Property BorderPen As Pen = Pens.DarkBlue
        Public Property FillBrush As Brush
        Public Property BoundsPadding As Size
        Public Property CornerRounding As Single

        Public Sub Draw(ByVal g As Graphics, ByVal rowBounds As Rectangle) Implements IDecoration.Draw
            Dim r As RectangleF = Rectangle.Inflate(rowBounds, BoundsPadding.Width, BoundsPadding.Height)
            Dim d = Math.Min(CornerRounding * 2, Math.Min(r.Width, r.Height))
            Using path As New GraphicsPath
                If d > 0 Then
                    path.AddArc(r.X, r.Y, d, d, 180, 90)
                    path.AddArc(r.Right - d, r.Y, d, d, 270, 90)
                    path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90)
                    path.AddArc(r.X, r.Bottom - d, d, d, 90, 90)
                    path.CloseFigure()
                Else
                    path.AddRectangle(r)
                End If
                If FillBrush IsNot Nothing Then g.FillPath(FillBrush, path)
                If BorderPen IsNot Nothing Then g.DrawPath(BorderPen, path)
            End Using
        End Sub
    End Class

    Public Class ImageDecoration
        Implements IDecoration
        Private ReadOnly m_image As Image
        Private ReadOnly m_align As ContentAlignment

        Public Sub New(ByVal image As Image, ByVal alignment As ContentAlignment)
            m_image = image
            m_align = alignment
        End Sub

        Public Sub Draw(ByVal g As Graphics, ByVal rowBounds As Rectangle) Implements IDecoration.Draw
            If m_image Is Nothing Then Return
            Dim a = CInt(Math.Log(CInt(m_align), 2))     ' 0..10: rows of four flags (Top, Middle, Bottom)
            Dim col = a Mod 4, row = a \ 4
            Dim x = rowBounds.X + col * (rowBounds.Width - m_image.Width) \ 2
            Dim y = rowBounds.Y + row * (rowBounds.Height - m_image.Height) \ 2
            g.DrawImage(m_image, x, y, m_image.Width, m_image.Height)
        End Sub
    End Class

End Namespace
