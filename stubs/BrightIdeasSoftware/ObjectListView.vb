' Stands in for ObjectListView (BrightIdeasSoftware): a WinForms ListView that shows model objects through OLVColumns.
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms

Namespace BrightIdeasSoftware

    Public Interface IModelFilter
        Function Filter(ByVal modelObject As Object) As Boolean
    End Interface

    Public Delegate Function ImageGetterDelegate(ByVal rowObject As Object) As Object
    Public Delegate Function CellToolTipGetterDelegate(ByVal column As OLVColumn, ByVal modelObject As Object) As String
    Public Delegate Function CheckStateGetterDelegate(ByVal rowObject As Object) As CheckState
    Public Delegate Function CheckStatePutterDelegate(ByVal rowObject As Object, ByVal newValue As CheckState) As CheckState
    Public Delegate Function CanExpandGetterDelegate(ByVal model As Object) As Boolean
    Public Delegate Function ChildrenGetterDelegate(ByVal model As Object) As IEnumerable

    Public Class OLVColumn
        Inherits ColumnHeader
        Public Property AspectName As String
        Public Property ImageAspectName As String
        Public Property ImageGetter As ImageGetterDelegate
        Public Property IsEditable As Boolean = True
        Public Property FillsFreeSpace As Boolean
        Public Property MinimumWidth As Integer = -1
        Public Property MaximumWidth As Integer = -1

        ' Follows a dotted property/field path ("obj.Text") on the model; Nothing where a step is missing.
        Friend Shared Function GetValue(ByVal model As Object, ByVal path As String) As Object
            If String.IsNullOrEmpty(path) Then Return Nothing
            For Each part In path.Split("."c)
                If model Is Nothing Then Return Nothing
                Dim t = model.GetType()
                Dim p = t.GetProperty(part)
                If p IsNot Nothing AndAlso p.GetIndexParameters().Length = 0 Then
                    model = p.GetValue(model, Nothing)
                Else
                    Dim f = t.GetField(part)
                    If f Is Nothing Then Return Nothing
                    model = f.GetValue(model)
                End If
            Next
            Return model
        End Function
    End Class

    Public Class OLVListItem
        Inherits ListViewItem
        Public ReadOnly Property RowObject As Object
        Public ReadOnly Property Decorations As New List(Of IDecoration)

        Public Sub New(ByVal model As Object)
            RowObject = model
        End Sub

        Public Property Decoration As IDecoration
            Get
                Return Decorations.FirstOrDefault()
            End Get
            Set(value As IDecoration)
                Decorations.Clear()
                If value IsNot Nothing Then Decorations.Add(value)
            End Set
        End Property
    End Class

    Public Class ObjectListView
        Inherits ListView
        Implements ISupportInitialize

        Public Enum CellEditActivateMode
            None
            SingleClick
            DoubleClick
        End Enum

        Public Event CellClick As EventHandler(Of CellClickEventArgs)
        Public Event CellRightClick As EventHandler(Of CellRightClickEventArgs)
        Public Event CellEditStarting As EventHandler(Of CellEditEventArgs)
        Public Event FormatCell As EventHandler(Of FormatCellEventArgs)
        Public Event FormatRow As EventHandler(Of FormatRowEventArgs)
        Public Event ModelCanDrop As EventHandler(Of ModelDropEventArgs)
        Public Event ModelDropped As EventHandler(Of ModelDropEventArgs)

        Public ReadOnly Property AllColumns As New List(Of OLVColumn)
        Public Property CellEditActivation As CellEditActivateMode
        Public Property CellToolTipGetter As CellToolTipGetterDelegate
        Public Property CheckStateGetter As CheckStateGetterDelegate
        Public Property CheckStatePutter As CheckStatePutterDelegate
        Public Property DragSource As SimpleDragSource
        Public Property ModelFilter As IModelFilter
        Public Property UseFiltering As Boolean
        Public Property UseCellFormatEvents As Boolean
        Public Property RowHeight As Integer = -1
        Public Property SelectColumnsOnRightClick As Boolean = True
        Public Property ShowImagesOnSubItems As Boolean
        Public Property ShowSortIndicators As Boolean = True
        Public Property TriStateCheckBoxes As Boolean
        Public Property UseTranslucentSelection As Boolean
        ' The list is always built from the model objects, so virtual mode is only recorded.
        Public Shadows Property VirtualMode As Boolean
        Protected m_objects As IEnumerable
        Private m_dropSink As SimpleDropSink
        Private m_building As Boolean

        Public Property DropSink As SimpleDropSink
            Get
                Return m_dropSink
            End Get
            Set(value As SimpleDropSink)
                m_dropSink = value
                AllowDrop = value IsNot Nothing
            End Set
        End Property

        Public Property IsSimpleDragSource As Boolean
            Get
                Return DragSource IsNot Nothing
            End Get
            Set(value As Boolean)
                DragSource = If(value, New SimpleDragSource, Nothing)
            End Set
        End Property

        Public Property IsSimpleDropSink As Boolean
            Get
                Return DropSink IsNot Nothing
            End Get
            Set(value As Boolean)
                DropSink = If(value, New SimpleDropSink, Nothing)
            End Set
        End Property

        Public ReadOnly Property SelectedIndex As Integer
            Get
                Return If(SelectedIndices.Count > 0, SelectedIndices(0), -1)
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Sub SetObjects(ByVal collection As IEnumerable)
            m_objects = collection
            BuildList()
        End Sub

        Public Sub BuildList()
            m_building = True
            BeginUpdate()
            Try
                Items.Clear()
                ClearRows()
                If m_objects IsNot Nothing Then
                    For Each o In m_objects
                        If Not UseFiltering OrElse ModelFilter Is Nothing OrElse ModelFilter.Filter(o) Then AddRow(o, Nothing)
                    Next
                End If
                FitColumns()
            Finally
                EndUpdate()
                m_building = False
            End Try
        End Sub

        Protected Overridable Sub ClearRows()
        End Sub

        Protected Overridable Sub AddRow(ByVal model As Object, ByVal parent As Object)
            Dim item As New OLVListItem(model)
            If parent IsNot Nothing Then item.IndentCount = 1
            Items.Add(item)
            FillItem(item)
        End Sub

        Public Sub RefreshObject(ByVal model As Object)
            For Each item In Items.OfType(Of OLVListItem)().Where(Function(i) Equals(i.RowObject, model)).ToList()
                RefreshItem(item)
            Next
        End Sub

        Public Sub RefreshObjects(ByVal models As IList)
            For Each m In models
                RefreshObject(m)
            Next
        End Sub

        Public Sub RefreshItem(ByVal item As OLVListItem)
            Dim was = m_building
            m_building = True
            Try
                FillItem(item)
            Finally
                m_building = was
            End Try
        End Sub

        ' Texts, image, check state and tooltip of one row, from its model through the columns.
        Private Sub FillItem(ByVal item As OLVListItem)
            Dim model = item.RowObject
            item.UseItemStyleForSubItems = Not UseCellFormatEvents
            While item.SubItems.Count < Columns.Count
                item.SubItems.Add(String.Empty)
            End While
            Dim imageSet As Boolean
            For i = 0 To Columns.Count - 1
                Dim col = TryCast(Columns(i), OLVColumn)
                If col Is Nothing Then Continue For
                Dim v = OLVColumn.GetValue(model, col.AspectName)
                item.SubItems(i).Text = If(v Is Nothing, String.Empty, v.ToString())
                If Not imageSet Then imageSet = SetImage(item, If(col.ImageGetter IsNot Nothing, col.ImageGetter(model), OLVColumn.GetValue(model, col.ImageAspectName)))
                If UseCellFormatEvents Then RaiseEvent FormatCell(Me, New FormatCellEventArgs With {.Item = item, .ColumnIndex = i, .SubItem = item.SubItems(i)})
            Next
            If CheckStateGetter IsNot Nothing Then item.Checked = CheckStateGetter(model) = CheckState.Checked
            If CellToolTipGetter IsNot Nothing AndAlso Columns.Count > 0 Then item.ToolTipText = CellToolTipGetter(TryCast(Columns(0), OLVColumn), model)
            RaiseEvent FormatRow(Me, New FormatRowEventArgs With {.Model = model, .Item = item})
        End Sub

        ' An image getter answers with an image index, an image key or an Image.
        Private Function SetImage(ByVal item As OLVListItem, ByVal img As Object) As Boolean
            If TypeOf img Is Integer Then
                item.ImageIndex = CInt(img)
            ElseIf TypeOf img Is String AndAlso CStr(img) <> String.Empty Then
                item.ImageKey = CStr(img)
            ElseIf TypeOf img Is Image Then
                If SmallImageList Is Nothing Then SmallImageList = New ImageList
                Dim key = "olv" & Runtime.CompilerServices.RuntimeHelpers.GetHashCode(img).ToString()
                If Not SmallImageList.Images.ContainsKey(key) Then SmallImageList.Images.Add(key, CType(img, Image))
                item.ImageKey = key
            Else
                Return False
            End If
            Return True
        End Function

        Private Sub FitColumns()
            Dim fill = Columns.OfType(Of OLVColumn)().FirstOrDefault(Function(c) c.FillsFreeSpace)
            If fill Is Nothing Then Return
            Dim w = ClientSize.Width - Columns.Cast(Of ColumnHeader)().Where(Function(c) c IsNot fill).Sum(Function(c) c.Width)
            If fill.MaximumWidth > 0 Then w = Math.Min(w, fill.MaximumWidth)
            fill.Width = Math.Max(w, Math.Max(fill.MinimumWidth, 0))
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            FitColumns()
        End Sub

        Protected Overrides Sub OnItemCheck(ByVal ice As ItemCheckEventArgs)
            If m_building Then Return
            If CheckStatePutter IsNot Nothing Then ice.NewValue = CheckStatePutter(CType(Items(ice.Index), OLVListItem).RowObject, ice.NewValue)
            MyBase.OnItemCheck(ice)
        End Sub

        Protected Overrides Sub OnItemChecked(ByVal e As ItemCheckedEventArgs)
            If Not m_building Then MyBase.OnItemChecked(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim hit = HitTest(e.Location)
            Dim item = TryCast(hit.Item, OLVListItem)
            If e.Button = MouseButtons.Right Then
                Dim a As New CellRightClickEventArgs With {.Item = item}
                RaiseEvent CellRightClick(Me, a)
                If a.MenuStrip IsNot Nothing Then a.MenuStrip.Show(Me, e.Location)
            ElseIf e.Button = MouseButtons.Left Then
                RaiseEvent CellClick(Me, New CellClickEventArgs With {.Item = item, .ClickCount = e.Clicks})
                Dim byClick = (CellEditActivation = CellEditActivateMode.SingleClick AndAlso e.Clicks = 1) OrElse
                              (CellEditActivation = CellEditActivateMode.DoubleClick AndAlso e.Clicks = 2)
                If Not byClick OrElse item Is Nothing OrElse hit.SubItem Is Nothing Then Return
                Dim col = TryCast(Columns(item.SubItems.IndexOf(hit.SubItem)), OLVColumn)
                If col IsNot Nothing AndAlso col.IsEditable Then
                    RaiseEvent CellEditStarting(Me, New CellEditEventArgs With {.ListViewItem = item, .Column = col, .CellBounds = hit.SubItem.Bounds})
                End If
            End If
        End Sub

        Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
            MyBase.OnItemDrag(e)
            If DragSource Is Nothing Then Return
            Dim models As IList = SelectedItems.OfType(Of OLVListItem)().Select(Function(i) i.RowObject).ToList()
            If models.Count = 0 AndAlso TypeOf e.Item Is OLVListItem Then models.Add(CType(e.Item, OLVListItem).RowObject)
            If models.Count > 0 Then DoDragDrop(New DataObject(GetType(OLVListItem).FullName, models), DragDropEffects.Move Or DragDropEffects.Copy)
        End Sub

        Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
            MyBase.OnDragOver(e)
            If DropSink IsNot Nothing Then e.Effect = DropArgs(e).Effect
        End Sub

        Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
            MyBase.OnDragDrop(e)
            If DropSink Is Nothing Then Return
            Dim a = DropArgs(e)
            If a.Effect <> DragDropEffects.None Then RaiseEvent ModelDropped(Me, a)
        End Sub

        ' Where a drag stands over the list; ModelCanDrop handlers decide the effect.
        Private Function DropArgs(ByVal e As DragEventArgs) As ModelDropEventArgs
            Dim p = PointToClient(New Point(e.X, e.Y))
            Dim item = TryCast(HitTest(p).Item, OLVListItem)
            Dim a As New ModelDropEventArgs With {.SourceModels = TryCast(e.Data.GetData(GetType(OLVListItem).FullName), IList), .DropTargetItem = item, .DropTargetIndex = -1}
            If item Is Nothing Then
                a.DropTargetLocation = DropTargetLocation.Background
            Else
                a.TargetModel = item.RowObject
                a.DropTargetIndex = item.Index
                a.DropTargetLocation = If(Not DropSink.CanDropBetween, DropTargetLocation.Item,
                    If(p.Y < item.Bounds.Top + item.Bounds.Height \ 2, DropTargetLocation.AboveItem, DropTargetLocation.BelowItem))
            End If
            If a.SourceModels Is Nothing OrElse (item Is Nothing AndAlso Not DropSink.CanDropOnBackground) Then Return a
            RaiseEvent ModelCanDrop(Me, a)
            Return a
        End Function

        ' Owner drawing: rows draw themselves, then their decorations go on top.
        Protected Overrides Sub OnDrawColumnHeader(ByVal e As DrawListViewColumnHeaderEventArgs)
            e.DrawDefault = True
            MyBase.OnDrawColumnHeader(e)
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawListViewItemEventArgs)
            e.DrawDefault = View <> View.Details
            MyBase.OnDrawItem(e)
        End Sub

        Protected Overrides Sub OnDrawSubItem(ByVal e As DrawListViewSubItemEventArgs)
            Dim item = TryCast(e.Item, OLVListItem)
            If item Is Nothing OrElse item.Decorations.Count = 0 Then
                e.DrawDefault = True
            Else
                e.DrawBackground()
                Dim x = e.Bounds.X
                If e.ColumnIndex = 0 AndAlso CheckBoxes Then
                    ControlPaint.DrawCheckBox(e.Graphics, New Rectangle(x + 2, e.Bounds.Y + (e.Bounds.Height - 13) \ 2, 13, 13),
                        If(item.Checked, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                    x += 18
                End If
                If e.ColumnIndex = 0 AndAlso SmallImageList IsNot Nothing Then
                    Dim img = If(item.ImageKey <> String.Empty, SmallImageList.Images(item.ImageKey), If(item.ImageIndex >= 0, SmallImageList.Images(item.ImageIndex), Nothing))
                    If img IsNot Nothing Then e.Graphics.DrawImage(img, x, e.Bounds.Y)
                    x += SmallImageList.ImageSize.Width
                End If
                TextRenderer.DrawText(e.Graphics, e.SubItem.Text, Font, New Rectangle(x, e.Bounds.Y, e.Bounds.Right - x, e.Bounds.Height), ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                If e.ColumnIndex = e.Item.SubItems.Count - 1 Then
                    For Each d In item.Decorations
                        d.Draw(e.Graphics, e.Item.Bounds)
                    Next
                End If
            End If
            MyBase.OnDrawSubItem(e)
        End Sub
    End Class

    Public Class TreeListView
        Inherits ObjectListView

        Public Class TreeRenderer
            Public Property IsShowLines As Boolean = True
        End Class

        Public Property CanExpandGetter As CanExpandGetterDelegate
        Public Property ChildrenGetter As ChildrenGetterDelegate
        Public Property TreeColumnRenderer As New TreeRenderer
        Private ReadOnly m_parents As New Dictionary(Of Object, Object)

        Public Property Roots As IEnumerable
            Get
                Return m_objects
            End Get
            Set(value As IEnumerable)
                SetObjects(value)
            End Set
        End Property

        ' The parent of a child row shown in the list; Nothing for a root.
        Public Function GetParent(ByVal model As Object) As Object
            Dim p As Object = Nothing
            If model IsNot Nothing Then m_parents.TryGetValue(model, p)
            Return p
        End Function

        Protected Overrides Sub ClearRows()
            m_parents.Clear()
        End Sub

        ' Branches are shown expanded: each root is followed by its children.
        Protected Overrides Sub AddRow(ByVal model As Object, ByVal parent As Object)
            MyBase.AddRow(model, parent)
            If parent IsNot Nothing Then
                m_parents(model) = parent
            ElseIf CanExpandGetter IsNot Nothing AndAlso ChildrenGetter IsNot Nothing AndAlso CanExpandGetter(model) Then
                Dim children = ChildrenGetter(model)
                If children IsNot Nothing Then
                    For Each c In children
                        AddRow(c, model)
                    Next
                End If
            End If
        End Sub
    End Class

End Namespace
