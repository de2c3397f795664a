' Runs the profile list panel of the profile form. The panel is a tree list whose top-level rows
' are the layerDef entries in cControl.colNames. ConfigureTreeList wires in the delegates for
' expanding, checkboxes, icons and tooltips, and the event handlers cover drag reordering,
' highlighting, visibility toggles, double-click options and the context menu. Typed rows look up
' their data in cControl.ColProfiles and their drawing options in cControl.ColSymbology, both
' keyed by pName; rows with an empty pType act as plain, non-expandable entries that cannot be
' dropped. Reordering rewrites colNames itself and reloads the list from it. Every method logs its
' exceptions instead of letting them escape.
Imports ETSCommonApp
Imports BrightIdeasSoftware
Imports RasterTools

Namespace FenlaNia
Partial Public Class frmETS_Profile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set animation extents by the height range of all profiles
    ''' </summary>
    Private Sub UpdateExtent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AniExtentButton.Click
        ' The range only ever widens. It starts from the control's current minHeight and
        ' maxHeight, so profiles lying inside that range cannot shrink the extent.
        Try
            Dim overallMin As Single = Me.cControl.minHeight
            Dim overallMax As Single = Me.cControl.maxHeight

            Dim tProf As ZalsaZo.Profile
            Dim singlePoint As ZalsaZo.pPoint
            ' Each entry is tested as a Profile first and then as a pPoint. Entries of any other
            ' type, such as pInter, add nothing to the range.
            For Each prof As Object In Me.cControl.ColProfiles
                tProf = TryCast(prof, ZalsaZo.Profile)
                If Not (tProf Is Nothing) Then
                    If CSng(tProf.MinHeight) < overallMin Then overallMin = CSng(tProf.MinHeight)
                    If CSng(tProf.MaxHeight) > overallMax Then overallMax = CSng(tProf.MaxHeight)
                    Continue For
                End If
                singlePoint = TryCast(prof, ZalsaZo.pPoint)
                If Not (singlePoint Is Nothing) Then
                    ' Point heights equal to -1000000000 are left out of the comparison, so that
                    ' value never becomes the overall minimum or maximum.
                    If singlePoint.MinHeight <> -1000000000 Then
                        If CSng(singlePoint.MinHeight) < overallMin Then overallMin = CSng(singlePoint.MinHeight)
                    End If
                    If singlePoint.MaxHeight <> -1000000000 Then
                        If CSng(singlePoint.MaxHeight) > overallMax Then overallMax = CSng(singlePoint.MaxHeight)
                    End If
                    Continue For
                End If
            Next

            ' Example: a control range of 10 to 50 and one profile spanning 5 to 40 gives
            ' overallMin 5, so configAnimationExtent(5, 50) is called. If every profile fits
            ' inside 10 to 50, no call is made.
            If overallMin < Me.cControl.minHeight Or overallMax > Me.cControl.maxHeight Then
                Me.cControl.configAnimationExtent(overallMin, overallMax)
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".ssExtents_Click", False)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the navigation buttons from AppGlobals.ProfileOffset. At 0, move previous and move
    ''' first are off; at ProfileLine.Length, move next and move last are off. PauseAnimationButton
    ''' ends up disabled on every path.
    ''' </summary>
    Private Sub UpdateButtonStates()
        Try
            ' When ProfileLine.Length is also 0, this first branch wins, so move next and move
            ' last stay enabled.
            If AppGlobals.ProfileOffset = 0 Then
                Me.MovePreviousButton.Enabled = False
                Me.MoveFirstButton.Enabled = False
                Me.MoveNextButton.Enabled = True
                Me.MoveLastButton.Enabled = True
            ElseIf AppGlobals.ProfileOffset = AppGlobals.ProfileLine.Length Then
                Me.MovePreviousButton.Enabled = True
                Me.MoveFirstButton.Enabled = True
                Me.MoveNextButton.Enabled = False
                Me.MoveLastButton.Enabled = False
            Else
                Me.MovePreviousButton.Enabled = True
                Me.MoveFirstButton.Enabled = True
                Me.MoveNextButton.Enabled = True
                Me.MoveLastButton.Enabled = True
            End If
            Me.PauseAnimationButton.Enabled = False
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".profileNavigate", False)
        End Try
    End Sub

#Region "Profiles List"

#Region "initialize"
    Private Sub ConfigureTreeList()
        Try
            ' The tree is driven by delegates, each keyed on the layerDef row object. CanExpand
            ' and treeGetChildren decide the hierarchy, and the others supply the checkbox state,
            ' icon and tooltip for each row.
            Me.ProfileTreeList.CanExpandGetter = AddressOf CanExpand
            Me.ProfileTreeList.ChildrenGetter = AddressOf treeGetChildren

            Me.ProfileColumn.ImageGetter = AddressOf GetRowImage
            Me.ProfileTreeList.CheckStateGetter = AddressOf GetCheckState
            Me.ProfileTreeList.CheckStatePutter = AddressOf PutCheckState

            Me.ProfileTreeList.CellToolTipGetter = AddressOf GetCellToolTip

            ' Drops are allowed only between rows, never onto a row or the background. This
            ' matches HandleDrop, which treats every drop as a reorder by DropTargetLocation.
            Dim DropSink As New BrightIdeasSoftware.SimpleDropSink
            DropSink.CanDropBetween = True
            DropSink.CanDropOnItem = False
            DropSink.CanDropOnSubItem = False
            DropSink.CanDropOnBackground = False
            Me.ProfileTreeList.DropSink = DropSink
            Me.ProfileTreeList.DragSource = New BrightIdeasSoftware.SimpleDragSource()

            ' Configure the appearance of TreeView lines
            Dim r As BrightIdeasSoftware.TreeListView.TreeRenderer = Me.ProfileTreeList.TreeColumnRenderer
            ' The renderer is read, changed and assigned back so the tree column is drawn without
            ' connecting lines.
            r.IsShowLines = False
            Me.ProfileTreeList.TreeColumnRenderer = r

            ' Make the checkboxes tri-state
            Me.ProfileTreeList.TriStateCheckBoxes = True

            ' colNames supplies the top-level rows. HandleDrop reorders this same collection and
            ' calls SetObjects again.
            Me.ProfileTreeList.SetObjects(Me.cControl.colNames)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".configure_ProfileList", False)
        End Try
    End Sub
#End Region

#Region "get info for profiles"
    Private Function GetRowImage(ByVal model As Object) As Object
        Try
            ' CType throws for a model that is not a layerDef. The catch then logs the error and
            ' the row shows no image.
            Dim lyrObj As ZalsaZo.layerDef = CType(model, ZalsaZo.layerDef)
            ' Only rows with an empty pType get the stored pImage; typed rows show no icon in the
            ' profile column.
            If lyrObj.pType = "" Then
                Return lyrObj.pImage
            Else
                Return Nothing
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeGetImage", False)
            Return Nothing
        End Try
    End Function

    Private Function GetCheckState(ByVal model As Object) As System.Windows.Forms.CheckState
        Try
            Dim lyrObj As ZalsaZo.layerDef = CType(model, ZalsaZo.layerDef)
            ' Untyped rows always report Indeterminate, which is visible because ConfigureTreeList
            ' turns on tri-state checkboxes. Typed rows mirror the visible flag of the symbology
            ' stored under their pName.
            Select Case lyrObj.pType
                Case ""
                    Return CheckState.Indeterminate
                Case Else
                    ' A failed lookup or cast here lands in the catch, so the row is drawn
                    ' Unchecked.
                    Dim lyrSym As ZalsaZo.profileSymbology = CType(Me.cControl.ColSymbology.Item(lyrObj.pName), ZalsaZo.profileSymbology)
                    If lyrSym.visible = True Then
                        Return CheckState.Checked
                    Else
                        Return CheckState.Unchecked
                    End If
            End Select
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeGetChecked", False)
            Return CheckState.Unchecked
        End Try
    End Function

    ''' <summary>
    ''' The requested state newValue is not consulted. Each call flips the symbology's visible flag
    ''' and returns the state that matches the new value.
    ''' </summary>
    Private Function PutCheckState(ByVal model As Object, ByVal newValue As System.Windows.Forms.CheckState) As System.Windows.Forms.CheckState
        Try
            Dim lyrObj As ZalsaZo.layerDef = CType(model, ZalsaZo.layerDef)
            ' Untyped rows stay Indeterminate and no symbology is touched.
            If lyrObj.pType = "" Then
                Return CheckState.Indeterminate
            Else
                Dim lyrSym As ZalsaZo.profileSymbology = CType(Me.cControl.ColSymbology.Item(lyrObj.pName), ZalsaZo.profileSymbology)
                If lyrSym.visible = True Then
                    lyrSym.visible = False
                    Return CheckState.Unchecked
                Else
                    lyrSym.visible = True
                    Return CheckState.Checked
                End If
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeGetChecked2", False)
            Return CheckState.Unchecked
        End Try
    End Function

    Private Function GetCellToolTip(ByVal column As OLVColumn, ByVal model As Object) As String
        Try
            Dim lyrObj As ZalsaZo.layerDef = CType(model, ZalsaZo.layerDef)
            Dim obj As ZalsaZo.Profile
            Select Case lyrObj.pType
                Case "profile"
                    ' Example tooltips: a "profile" row named A whose Type is T reads "A (T
                    ' profile)", while a "poi" or "inter" row named A with three points reads
                    ' "A(Locations : 3)".
                    obj = CType(Me.cControl.ColProfiles.Item(lyrObj.pName), ZalsaZo.Profile)
                    Return lyrObj.pName & " (" & obj.Type & " profile)"
                Case "poi"
                    Dim singlePoint As ZalsaZo.pPoint = CType(Me.cControl.ColProfiles.Item(lyrObj.pName), ZalsaZo.pPoint)
                    Dim n As Integer = singlePoint.pointList.Count
                    Return lyrObj.pName & "(Locations : " & n.ToString & ")"
                Case "inter"
                    Dim interProfile As ZalsaZo.pInter = CType(Me.cControl.ColProfiles.Item(lyrObj.pName), ZalsaZo.pInter)
                    Dim n As Integer = interProfile.pointList.Count
                    Return lyrObj.pName & "(Locations : " & n.ToString & ")"
                ' Untyped rows and any other pType show only the name.
                Case Else
                    Return lyrObj.pName
            End Select
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeGetTip", False)
            Return String.Empty
        End Try
    End Function

    Private Function CanExpand(ByVal model As Object) As Boolean
        Try
            Dim obj As ZalsaZo.layerDef = CType(model, ZalsaZo.layerDef)
            Select Case obj.pType
                ' Any non-empty pType can expand; an empty pType marks a leaf row.
                Case Is <> "" : Return True
                Case Else : Return False
            End Select
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeCanExpand", False)
            Return False
        End Try
    End Function

#End Region

#Region "drag drop"
    Private Sub FormatRow(ByVal sender As Object, ByVal e As BrightIdeasSoftware.FormatRowEventArgs) Handles ProfileTreeList.FormatRow
        Try
            Dim lyrObj As ZalsaZo.layerDef = CType(e.Model, ZalsaZo.layerDef)
            ' The border is set or cleared only while some profile is active. With activeProfile
            ' empty, a row keeps whatever Decoration it already had.
            If Me.cControl.activeProfile <> "" Then
                If lyrObj.pName = Me.cControl.activeProfile Then
                    Dim myBorderDecoration As New RowBorderDecoration() ' 1. add a border to a row
                    ' An alpha of 128 makes the border half transparent over the row.
                    myBorderDecoration.BorderPen = New System.Drawing.Pen(System.Drawing.Color.FromArgb(128, System.Drawing.Color.Firebrick))
                    myBorderDecoration.BorderPen.Width = 3.0F ' <-- hard to notice - slightly wider than default
                    myBorderDecoration.BoundsPadding = New System.Drawing.Size(-1, -3)
                    Dim fillBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Transparent) ' 2. transparent fill beneath the border
                    myBorderDecoration.FillBrush = fillBrush
                    myBorderDecoration.CornerRounding = 5.0F
                    e.Item.Decoration = myBorderDecoration
                Else
                    e.Item.Decoration = Nothing
                End If
            End If
            ' Contains is checked first so that rows with no symbology entry skip the label icon
            ' instead of reaching Item.
            If Me.cControl.ColSymbology.Contains(lyrObj.pName) Then
                Dim lyr As ZalsaZo.profileSymbology = CType(Me.cControl.ColSymbology.Item(lyrObj.pName), ZalsaZo.profileSymbology)
                If lyr.labelPoints Then
                    e.Item.Decorations.Add(New ImageDecoration(ImageResources.LabelPoint, System.Drawing.ContentAlignment.MiddleRight))
                End If
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeFormatRowTemplate", False)
        End Try
    End Sub

    Private Sub ValidateDrop(ByVal pSender As Object, ByVal pe As BrightIdeasSoftware.ModelDropEventArgs) Handles ProfileTreeList.ModelCanDrop
        Try
            ' Only the first dragged model is inspected, and an untyped source is never allowed to
            ' drop.
            Dim sourceObj As ZalsaZo.layerDef = CType(pe.SourceModels(0), ZalsaZo.layerDef)
            If sourceObj IsNot Nothing Then
                If sourceObj.pType = "" Then
                    pe.Effect = DragDropEffects.None
                    Exit Sub
                End If
            End If

            Dim targetObj As ZalsaZo.layerDef = CType(pe.TargetModel, ZalsaZo.layerDef)
            ' A drop needs a target model. Without one the cursor shows no drop; otherwise it
            ' shows Move.
            If targetObj Is Nothing Then
                pe.Effect = DragDropEffects.None
                Exit Sub
            Else
                pe.Effect = DragDropEffects.Move
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeDragOver", False)
        End Try
    End Sub

    Private Sub HandleDrop(ByVal pSender As Object, ByVal pe As BrightIdeasSoftware.ModelDropEventArgs) Handles ProfileTreeList.ModelDropped
        ' possInt starts at 0 and keeps that value if no name in colNames matches the target, so
        ' an unmatched target is treated as the first entry.
        Dim possInt As Integer
        Try
            ' The method works on colNames indices: sourceIndex is the dragged row's position, and
            ' possInt is the position of the top-level row at the drop target.
            If pe.TargetModel Is Nothing Then Exit Sub
            Dim sourceObj As ZalsaZo.layerDef = CType(pe.SourceModels(0), ZalsaZo.layerDef)
            Dim sourceIndex As Integer = cControl.colNames.IndexOf(sourceObj)

            Dim tItem As BrightIdeasSoftware.OLVListItem = pe.DropTargetItem
            Dim tObj As Object = tItem.RowObject
            'check if it can be swaped

            Dim tParent As Object = ProfileTreeList.GetParent(tObj)
            ' A target with no parent is itself a top-level row. A child target is resolved to its
            ' parent, so dropping onto a child moves the source next to that child's top-level
            ' row.
            If tParent Is Nothing Then 'the target item is a group layer and can be inserted there
                Dim s As ZalsaZo.layerDef = CType(tObj, ZalsaZo.layerDef)
                Dim tindex As Integer = 0
                ' Matching is by pName and the loop does not stop early, so with duplicate names
                ' the last match wins.
                For Each p As ZalsaZo.layerDef In Me.cControl.colNames
                    If s.pName = p.pName Then
                        possInt = tindex
                    End If
                    tindex += 1
                Next
            Else
                Dim s As ZalsaZo.layerDef = CType(tParent, ZalsaZo.layerDef)
                Dim tindex As Integer = 0
                For Each p As ZalsaZo.layerDef In Me.cControl.colNames
                    If s.pName = p.pName Then
                        possInt = tindex
                    End If
                    tindex += 1
                Next
            End If

            ' Dropping a row on its own position changes nothing and skips the reload.
            If possInt <> sourceIndex Then
                Select Case possInt
                    Case Is > sourceIndex
                        'the target is after the source
                        Select Case pe.DropTargetLocation
                            Case DropTargetLocation.AboveItem
                                ' Insert runs before RemoveAt because sourceIndex lies before
                                ' possInt, so the target index stays valid. Example: in [A,B,C,D],
                                ' dragging A above C inserts at 2 to give [A,B,A,C,D], then
                                ' removes index 0 to give [B,A,C,D]. Dropping above B is skipped
                                ' because A already sits there.
                                If possInt <> sourceIndex + 1 Then
                                    Me.cControl.colNames.Insert(possInt, sourceObj)
                                    Me.cControl.colNames.RemoveAt(sourceIndex)
                                End If
                            Case DropTargetLocation.BelowItem
                                ' Example: in [A,B,C,D], dragging A below C inserts at 3 to give
                                ' [A,B,C,A,D], then removes index 0 to give [B,C,A,D].
                                Me.cControl.colNames.Insert(possInt + 1, sourceObj)
                                Me.cControl.colNames.RemoveAt(sourceIndex)
                        End Select
                    ' When the target precedes the source, removing first keeps possInt valid. The
                    ' source then lands at possInt, just above the target, whatever drop location
                    ' was reported. Example: in [A,B,C,D], dropping D on B removes index 3 to give
                    ' [A,B,C], then inserts at 1 to give [A,D,B,C].
                    Case Else
                        'the target is before the source
                        Me.cControl.colNames.RemoveAt(sourceIndex)
                        Me.cControl.colNames.Insert(possInt, sourceObj)
                End Select
                ' The list is reloaded from colNames, and both the list and cControl are repainted
                ' so the new order shows in each.
                ProfileTreeList.SetObjects(Me.cControl.colNames)

                Me.ProfileTreeList.Refresh()
                Me.cControl.Refresh()
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeDragDrop", False)
        End Try
    End Sub

    ''' <summary>
    ''' The drag source is set each time a drag starts. A top-level row gets a fresh
    ''' SimpleDragSource and a child row gets none, so only top-level rows are meant to be dragged.
    ''' </summary>
    Private Sub StartItemDrag(ByVal pSender As Object, ByVal pe As System.Windows.Forms.ItemDragEventArgs) Handles ProfileTreeList.ItemDrag
        Try
            Dim tobject As Object = pe.Item
            Dim tItem As BrightIdeasSoftware.OLVListItem = TryCast(tobject, BrightIdeasSoftware.OLVListItem)
            If Not tItem Is Nothing Then
                Dim tobject2 As Object = tItem.RowObject
                Dim tparent As Object = Me.ProfileTreeList.GetParent(tobject2)
                If tparent Is Nothing Then
                    'can drag and drop
                    Me.ProfileTreeList.DragSource = New BrightIdeasSoftware.SimpleDragSource()
                Else
                    Me.ProfileTreeList.DragSource = Nothing
                End If
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeItemDrag", False)
        End Try
    End Sub

#End Region

    Private Sub SyncSymbolVisibility(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ProfileTreeList.ItemChecked
        Try
            ' The row text is matched against each symbology entry's Name, and every entry with
            ' that name takes the item's checked state. The whole form is then repainted.
            Dim tName As String = e.Item.Text
            For Each item As ZalsaZo.profileSymbology In Me.cControl.ColSymbology
                Select Case item.Name
                    Case tName
                        item.visible = e.Item.Checked
                End Select
            Next
            Me.Refresh()
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeItem_Check", False)
        End Try
    End Sub

    Private Sub HandleCellDoubleClick(ByVal sender As System.Object, ByVal e As BrightIdeasSoftware.CellClickEventArgs) Handles ProfileTreeList.CellClick
        Try
            ' A CellClick with ClickCount 2 serves as the double-click.
            If (e.ClickCount = 2) And (e.Item IsNot Nothing) Then
                Dim lvi As BrightIdeasSoftware.OLVListItem = e.Item
                If lvi Is Nothing Then Exit Sub

                Dim t As Object = lvi.RowObject

                Dim parentRow As Object = ProfileTreeList.GetParent(t)
                ' A row counts as top level when its parent is not a layerDef, which includes a
                ' parent of Nothing. Only such rows open the options for their pName.
                If Not (TypeOf parentRow Is ZalsaZo.layerDef) Then
                    'a top level item
                    Dim obj As Object = lvi.RowObject
                    If TypeOf obj Is ZalsaZo.layerDef Then
                        Dim row As ZalsaZo.layerDef = CType(obj, ZalsaZo.layerDef)
                        Dim pName As String = row.pName
                        Me.OpenProfileOptions(pName)
                    End If
                End If
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeitem_Click", False)
        End Try
    End Sub

    Private Sub ShowContextMenu(ByVal sender As System.Object, ByVal e As BrightIdeasSoftware.CellRightClickEventArgs) Handles ProfileTreeList.CellRightClick
        Try

            ' Child rows exit before MenuStrip is set, so they get no context menu.
            Dim lvi As BrightIdeasSoftware.OLVListItem = e.Item
            If lvi Is Nothing Then Exit Sub

            Dim t As Object = lvi.RowObject
            Dim tparent As Object = ProfileTreeList.GetParent(t)
            Dim parentLayer As ZalsaZo.layerDef = TryCast(tparent, ZalsaZo.layerDef)
            If parentLayer IsNot Nothing Then
                'not a top level item
                Exit Sub
            Else
                Dim tObject As Object = lvi.RowObject
                Dim slayer As ZalsaZo.layerDef = TryCast(tObject, ZalsaZo.layerDef)
                If slayer IsNot Nothing Then
                    Dim pName As String = slayer.pName
                    ' The entry is fetched from ColProfiles by pName. A pPoint or pInter entry
                    ' fails the Profile cast, so the profile-only items are disabled.
                    Dim p As Object = cControl.ColProfiles.Item(pName)
                    Dim v As ZalsaZo.Profile = TryCast(p, ZalsaZo.Profile)
                    ' Data points, zoom in and label points are enabled only for Profile
                    ' entries. The checks reflect that profile's symbol visibility and
                    ' labelPoints.
                    If v IsNot Nothing Then
                        Me.ShowDataPointsMenu.Enabled = True
                        Me.ZoomInMenuItem.Enabled = True
                        Me.LabelPointsMenuItem.Enabled = True
                        Dim modelObj As ZalsaZo.profileSymbology = CType(Me.cControl.ColSymbology.Item(pName), ZalsaZo.profileSymbology)
                        Me.ShowDataPointsMenu.Checked = modelObj.symbol.visible
                        Me.LabelPointsMenuItem.Checked = modelObj.labelPoints
                    Else
                        Me.ShowDataPointsMenu.Enabled = False
                        Me.ZoomInMenuItem.Enabled = False
                        Me.LabelPointsMenuItem.Enabled = False
                    End If
                End If
            End If
            ' A top-level row whose object is not a layerDef reaches here without touching the
            ' menu items, so those items keep the states left by the previous right-click.
            e.MenuStrip = Me.ChartContextMenu
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(gApp.Messages("msgError") & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".treeRClick", False)
        End Try
    End Sub

#End Region

End Class
End Namespace
