' Edits the display and graph options of one named profile held by the calling frmETS_Profile:
' label font, colours, visibility and position, buffer, surface, graph type, stacking, and the
' ordered list of graph definitions. The constructor copies Clone results of the profile's graph
' definitions into a private working list and loads the controls. Every later edit (drag
' reordering, colour dialogs, the floating SelectList for symbol, line type and size) changes only
' that working list or the controls themselves. Only apply, run from ApplyButton, assigns to the
' profile's fields or to pProfileSym. It then regenerates the sampled points and hands the result
' to fMainForm.updateProfileSymbol.
Imports BrightIdeasSoftware
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI

Namespace FenlaNia
Public Class frmETS_PointPointOptions
    Dim fMainForm As frmETS_Profile 'Variable to hold instance of calling form
    Dim pProfileName As String
    ''' <summary>
    ''' Symbology entry looked up by profile name; initPointProperties reads it into the controls,
    ''' and only apply writes to it.
    ''' </summary>
    Dim pProfileSym As FenlaNia.ZalsaZo.profileSymbology
    ''' <summary>
    ''' Working list of cloned graph definitions; drag-drop, colour and SelectList edits change
    ''' these objects, and apply copies clones of them, in this order, back into the profile.
    ''' </summary>
    Dim pProfileGraphs As List(Of FenlaNia.ZalsaZo.graphDefinition) = New List(Of FenlaNia.ZalsaZo.graphDefinition)
    ''' <summary>
    ''' Row whose symbol, line type or size the floating SelectList will set when clicked; set by
    ''' DefinitionList_CellEditStarting and read by SelectList_Click.
    ''' </summary>
    Dim pDragDropDefinition As FenlaNia.ZalsaZo.graphDefinition
    ''' <summary>
    ''' Column index of the cell that opened SelectList, telling SelectList_Click which property of
    ''' pDragDropDefinition to write.
    ''' </summary>
    Dim pListChangeCol As Integer
    ''' <summary>
    ''' Graph type currently chosen; starts as the profile's Type, follows GraphTypeCombo, and is
    ''' stored on the profile by apply.
    ''' </summary>
    Dim pLastGraphType As String
    ''' <summary>
    ''' profName must be a key of both cControl.ColSymbology and cControl.ColProfiles; a failed
    ''' lookup is caught below and logged, leaving the remaining controls unfilled.
    ''' </summary>
    Sub New(ByRef mainForm As frmETS_Profile, ByVal profName As String)
        Call InitializeComponent()
        fMainForm = mainForm
        Try
            pProfileName = profName
            pProfileSym = fMainForm.cControl.ColSymbology.Item(pProfileName)
            Dim pProfile As FenlaNia.ZalsaZo.pPoint = fMainForm.cControl.ColProfiles.Item(pProfileName)
            pLastGraphType = pProfile.Type
            For Each oGraph As FenlaNia.ZalsaZo.graphDefinition In pProfile.definitionList
                ' The working list holds the results of Clone, not the profile's own list objects;
                ' apply later rebuilds the profile's list from this one.
                pProfileGraphs.Add(oGraph.Clone())
            Next
            'Fill our buffer textbox with the buffer value
            BufferBox.Text = pProfile.Buffer.ToString
            ' Column layout for each graph type, where a zero minimum, maximum and width hides a
            ' column. These widths are provisional: when setting GraphTypeCombo.Text at the end
            ' changes the combo text, GraphTypeCombo_TextChanged repeats this layout with its own
            ' widths.
            Select Case pLastGraphType
                Case "5" 'Graph is Point-Point and Stacked by Point
                    DataPointsGroup.Text = "Point Labels"
                    SymbolColumn.MinimumWidth = 60
                    SymbolColumn.MaximumWidth = 60
                    SymbolColumn.Width = 60
                    LineTypeColumn.MinimumWidth = 0
                    LineTypeColumn.MaximumWidth = 0
                    LineTypeColumn.Width = 0
                    LineColorColumn.MinimumWidth = 35
                    LineColorColumn.MaximumWidth = 35
                    LineColorColumn.Width = 35
                    StackedCheck.Visible = False
                    StackedCheck.Checked = False
                Case "3" 'Graph is Point-Point and Stacked by Graph Definition
                    DataPointsGroup.Text = "Graph Details"
                    SymbolColumn.MinimumWidth = 0
                    SymbolColumn.MaximumWidth = 0
                    SymbolColumn.Width = 0
                    LineTypeColumn.MinimumWidth = 50
                    LineTypeColumn.MaximumWidth = 50
                    LineTypeColumn.Width = 50
                    LineColorColumn.MinimumWidth = 0
                    LineColorColumn.MaximumWidth = 0
                    LineColorColumn.Width = 0
                    StackedCheck.Visible = True
                    StackedCheck.Checked = pProfile.bStacked
                Case "7" 'Graph is Point-Point
                    DataPointsGroup.Text = "Point Details"
                    SymbolColumn.MinimumWidth = 0
                    SymbolColumn.MaximumWidth = 0
                    SymbolColumn.Width = 0
                    LineTypeColumn.MinimumWidth = 0
                    LineTypeColumn.MaximumWidth = 0
                    LineTypeColumn.Width = 0
                    LineColorColumn.MinimumWidth = 35
                    LineColorColumn.MaximumWidth = 35
                    LineColorColumn.Width = 35
                    StackedCheck.Visible = True
                    StackedCheck.Checked = pProfile.bStacked
            End Select
            ' Only layers whose pType is "5" are offered as surfaces; the profile's current
            ' surface is then set as the text even if it is not among them.
            For Each oLayerDef As FenlaNia.ZalsaZo.layerDef In fMainForm.cControl.colNames
                If oLayerDef.pType = "5" Then SurfaceCombo.Items.Add(oLayerDef.pName)
            Next
            SurfaceCombo.Text = pProfile.Surface 'Read the name of the surface dataset used for creating this profile (only surface that can be modified)
            initPointProperties(pProfileSym) 'Fills the form entries based on the loaded profile property structure
            ' Done last: if this changes the combo text, GraphTypeCombo_TextChanged fires,
            ' stamping this type on every working definition, rebuilding their images and
            ' refreshing DefinitionList.
            GraphTypeCombo.Text = pProfile.Type 'Read the graph type
        Catch ex As Exception
            ' Errors are logged with the version string and swallowed, so the form can still open
            ' partly filled.
            Dim message = "Error: Message: " & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString()
            Dim method As String = Name & ".New"
            Dim bresult = RasterTools.LogFile.ET_WriteLogEntry(message, method, False)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the symbology into the label controls and binds the working graph list to
    ''' DefinitionList; the buttons themselves hold the chosen font and colours, which apply later
    ''' reads back.
    ''' </summary>
    Public Sub initPointProperties(ByRef pProfileSym As FenlaNia.ZalsaZo.profileSymbology)
        Try
            LayerNameBox.Text = pProfileSym.Name
            initList(pProfileGraphs)
            LabelFontButton.Font = pProfileSym.symbol.labelFont
            LabelFontButton.ForeColor = pProfileSym.symbol.labelColor
            LabelBackCheck.Checked = pProfileSym.symbol.labelBackDisplay
            LabelBackButton.BackColor = pProfileSym.symbol.labelBackground
            LabelLineButton.BackColor = pProfileSym.symbol.labelBorder
            ' apply stores 8 for checked and 0 for unchecked; here the value is only tested for
            ' truth.
            If pProfileSym.symbol.labelVisible Then
                LabelsCheck.Checked = True
            Else
                LabelsCheck.Checked = False
            End If
            If pProfileSym.symbol.labelFromName Then
                NameOption.Checked = True
            Else
                CategoryOption.Checked = True
            End If
            ' Positions 1 to 9 map to the nine option buttons; any other value leaves every
            ' position option as it was.
            Select Case pProfileSym.symbol.labelPosition
                Case 1
                    Position1Option.Checked = True
                Case 2
                    Position2Option.Checked = True
                Case 3
                    Position3Option.Checked = True
                Case 4
                    Position4Option.Checked = True
                Case 5
                    Position5Option.Checked = True
                Case 6
                    Position6Option.Checked = True
                Case 7
                    Position7Option.Checked = True
                Case 8
                    Position8Option.Checked = True
                Case 9
                    Position9Option.Checked = True
            End Select
            ' The combo is refilled with the three graph type codes; clearing first keeps repeated
            ' calls from duplicating them.
            GraphTypeCombo.Items.Clear()
            Dim itemPos = GraphTypeCombo.Items.Add("5")
            Dim itemPos1 = GraphTypeCombo.Items.Add("3")
            Dim itemPos2 = GraphTypeCombo.Items.Add("7")
        Catch ex As Exception
            Dim message = "Error: Message: " & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString()
            Dim method As String = Name & ".initPointProperties"
            Dim bresult = RasterTools.LogFile.ET_WriteLogEntry(message, method, False)
        End Try
    End Sub
    Private Sub LabelFontButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelFontButton.Click
        Try
            'Load our font dialog
            FontPicker.Font = LabelFontButton.Font
            ' The font dialog starts from the button's current font and colour; Cancel leaves them
            ' unchanged, otherwise the button becomes the stored choice that apply reads.
            FontPicker.Color = LabelFontButton.ForeColor
            If FontPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            Else
                LabelFontButton.Font = FontPicker.Font
                LabelFontButton.ForeColor = FontPicker.Color
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub LabelBackButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelBackButton.Click
        Try
            ColorPicker.Color = LabelBackButton.BackColor
            If ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            Else
                LabelBackButton.BackColor = ColorPicker.Color
                ' The font button also takes the background colour, so it previews the label text
                ' on that background.
                LabelFontButton.BackColor = ColorPicker.Color
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub LabelLineButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LabelLineButton.Click
        Try
            ColorPicker.Color = LabelLineButton.BackColor
            If ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            Else
                LabelLineButton.BackColor = ColorPicker.Color
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads the profile only for its bStacked flag. Each working definition gets the new type and
    ''' a fresh image from GetImage so the list icons match the type. Stacking is reset from the
    ''' saved profile, so an unapplied tick in StackedCheck is lost when the type changes.
    ''' </summary>
    Private Sub GraphTypeCombo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphTypeCombo.TextChanged
        Dim pProfile As FenlaNia.ZalsaZo.pPoint = fMainForm.cControl.ColProfiles.Item(pProfileName)
        'Changing the graph type. Update the graph type of each definition and refresh its image
        Dim graph1 As FenlaNia.ZalsaZo.graphDefinition
        pLastGraphType = GraphTypeCombo.Text
        For Each graph1 In pProfileGraphs
            graph1.pType = pLastGraphType
            Dim pType = graph1.GetImage
            graph1.pImage = pType
        Next
        Select Case pLastGraphType
            ' Type 5 hides and unticks StackedCheck, so apply stores bStacked as False for it.
            Case "5" 'Graph is Point-Point and Stacked by Point
                DataPointsGroup.Text = "Point Labels"
                SymbolColumn.MinimumWidth = 40
                SymbolColumn.MaximumWidth = 60
                SymbolColumn.Width = 50
                LineTypeColumn.MinimumWidth = 0
                LineTypeColumn.MaximumWidth = 0
                LineTypeColumn.Width = 0
                LineColorColumn.MinimumWidth = 40
                LineColorColumn.MaximumWidth = 40
                LineColorColumn.Width = 40
                StackedCheck.Visible = False
                StackedCheck.Checked = False
            Case "3" 'Graph is Point-Point and Stacked by Graph Definition
                DataPointsGroup.Text = "Graph Details"
                SymbolColumn.MinimumWidth = 0
                SymbolColumn.MaximumWidth = 0
                SymbolColumn.Width = 0
                LineTypeColumn.MinimumWidth = 40
                LineTypeColumn.MaximumWidth = 60
                LineTypeColumn.Width = 50
                LineColorColumn.MinimumWidth = 0
                LineColorColumn.MaximumWidth = 0
                LineColorColumn.Width = 0
                StackedCheck.Visible = True
                StackedCheck.Checked = pProfile.bStacked
            Case "7" 'Graph is Point-Point
                DataPointsGroup.Text = "Point Details"
                SymbolColumn.MinimumWidth = 0
                SymbolColumn.MaximumWidth = 0
                SymbolColumn.Width = 0
                LineTypeColumn.MinimumWidth = 0
                LineTypeColumn.MaximumWidth = 0
                LineTypeColumn.Width = 0
                LineColorColumn.MinimumWidth = 40
                LineColorColumn.MaximumWidth = 40
                LineColorColumn.Width = 40
                StackedCheck.Visible = True
                StackedCheck.Checked = pProfile.bStacked
        End Select
        ' Rebind so the list redraws with the new images and column layout.
        Me.DefinitionList.SetObjects(pProfileGraphs)
    End Sub
    Private Sub ApplyButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Try
            apply()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            ' Closing sets Cancel and does not call apply, so changes not yet applied go no
            ' further than this form's controls and working list.
            DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub apply()
        ' Order matters: symbology first, then the definitions, then buffer, stacking and type,
        ' because ET_GenerateGraph below reads all of them from pProfile. An exception at any step
        ' is logged and the rest is skipped, so fields already written stay written and
        ' updateProfileSymbol is not called.
        Try

            'Load our options into the Profile symbology collection
            pProfileSym.symbol.labelFont = LabelFontButton.Font
            pProfileSym.symbol.labelColor = LabelFontButton.ForeColor
            pProfileSym.symbol.labelBackDisplay = LabelBackCheck.Checked
            pProfileSym.symbol.labelBackground = LabelBackButton.BackColor
            pProfileSym.symbol.labelBorder = LabelLineButton.BackColor
            If LabelsCheck.Checked = True Then
                pProfileSym.symbol.labelVisible = 8
            Else
                pProfileSym.symbol.labelVisible = 0
            End If
            pProfileSym.symbol.labelFromName = NameOption.Checked
            ' If no position option is checked, labelPosition keeps its previous value.
            If Position1Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 1
            ElseIf Position2Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 2
            ElseIf Position3Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 3
            ElseIf Position4Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 4
            ElseIf Position5Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 5
            ElseIf Position6Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 6
            ElseIf Position7Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 7
            ElseIf Position8Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 8
            ElseIf Position9Option.Checked = True Then
                pProfileSym.symbol.labelPosition = 9
            End If

            'Assign the ordered pProfileGraphs list to our pProfileGraph array
            Dim pProfile As FenlaNia.ZalsaZo.pPoint = fMainForm.cControl.ColProfiles.Item(pProfileName)
            ' Emptied and refilled with a Clone of each working definition, in the working list's
            ' current order, which reflects any drag reordering.
            pProfile.definitionList.Clear()
            Dim oProfile As FenlaNia.ZalsaZo.graphDefinition
            For Each oProfile In pProfileGraphs
                pProfile.definitionList.Add(oProfile.Clone)
            Next

            'Check if the profile surface has changed
            pProfile.Buffer = BufferBox.Text
            pProfile.bStacked = StackedCheck.Checked
            pProfile.Type = pLastGraphType
            ' Height bounds are recomputed only when the surface text differs from the stored one;
            ' otherwise MinHeight and MaxHeight keep their previous values.
            Dim bSurfaceChanged = False
            If pProfile.Surface <> SurfaceCombo.Text Then
                pProfile.Surface = SurfaceCombo.Text
                bSurfaceChanged = True
            End If
            Dim pPointList As List(Of FenlaNia.ZalsaZo.sPoint)
            ' Regenerates the sampled points along the main form's pPolyline from the just-updated
            ' settings; this runs on every apply, not only when the surface changes.
            pPointList = RasterTools.ProfileGenerator.ET_GenerateGraph(fMainForm.pPolyline, pProfile.Name, pProfile.Surface, pProfile.NameField, pProfile.Buffer, pProfile.Type, pProfile.elevationType, pProfile.bStacked, pProfile.definitionList)
            pProfile.pointList = pPointList
            If bSurfaceChanged = True Then
                ' The start values lie outside the expected range so the first valid height
                ' replaces them; -1000000000 marks a missing height both in the points and in the
                ' stored bounds.
                Dim pMinValue As Double = 999999999
                Dim pMaxValue As Double = -999999999
                If pPointList.Count <= 0 Then
                    pProfile.MinHeight = -1000000000
                    pProfile.MaxHeight = -1000000000
                Else
                    For Each sPoint1 As FenlaNia.ZalsaZo.sPoint In pPointList
                        'Find the min and max value of the sampled offsets (before Min/Max)
                        If sPoint1.pHeight <> -1000000000 And sPoint1.bHeight <> -1000000000 Then
                            Dim pVal1 As Double = Math.Min(sPoint1.bHeight, sPoint1.pHeight)
                            Dim pVal2 As Double = Math.Max(sPoint1.bHeight, sPoint1.pHeight)
                            If pVal1 < pMinValue Then pMinValue = pVal1
                            If pVal2 > pMaxValue Then pMaxValue = pVal2
                        End If
                    Next
                    ' If every point was skipped, the start values survive and both bounds are
                    ' stored as the missing marker, the same as for an empty list.
                    If pMinValue <> 999999999 Then
                        pProfile.MinHeight = pMinValue
                    Else
                        pProfile.MinHeight = -1000000000
                    End If
                    If pMaxValue <> -999999999 Then
                        pProfile.MaxHeight = pMaxValue
                    Else
                        pProfile.MaxHeight = -1000000000
                    End If
                End If
            End If
            'Return the updated profile with associated symbology and graph details back to the profile creator module (so that we only update the full profile once)
            fMainForm.updateProfileSymbol(pProfileName, bSurfaceChanged)

        Catch ex As Exception
            Dim message = "Error: Message: " & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString()
            Dim method As String = Name & ".apply"
            RasterTools.LogFile.ET_WriteLogEntry(message, method, False)
        End Try
    End Sub
    ''' <summary>
    ''' Rows may be dropped only between other rows, never on a row or on the empty background;
    ''' DefinitionList_ModelDropped turns such a drop into a move within the list.
    ''' </summary>
    Private Sub initList(ByRef pGraphList As List(Of FenlaNia.ZalsaZo.graphDefinition))
        Try
            Dim dropSink1 As New SimpleDropSink
            dropSink1.CanDropBetween = True
            dropSink1.CanDropOnItem = False
            dropSink1.CanDropOnBackground = False
            DefinitionList.DropSink = dropSink1

            Me.DefinitionList.DragSource = New SimpleDragSource
            Me.DefinitionList.SmallImageList = SymbolImages
            Me.DefinitionList.ModelFilter = New pointFilter
            ' Binds the list passed in, which is pProfileGraphs; every later refresh in this form
            ' rebinds that same list.
            Me.DefinitionList.SetObjects(pGraphList)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub DefinitionList_CellClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DefinitionList.CellClick
        ' Any click on a cell hides the floating SelectList, so a choice cannot be applied after
        ' the user has moved on to another row.
        Me.SelectList.Visible = False
    End Sub
    Private Sub DefinitionList_CanDrop(ByVal sender As System.Object, ByVal e As BrightIdeasSoftware.ModelDropEventArgs) Handles DefinitionList.ModelCanDrop
        Try
            Dim targetDef As FenlaNia.ZalsaZo.graphDefinition = e.TargetModel
            ' Refusing drops with no target row matches the drop sink, which allows only drops
            ' between rows.
            If targetDef Is Nothing Then
                e.Effect = DragDropEffects.None
            Else
                e.Effect = DragDropEffects.Move
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Moves the dragged definition within pProfileGraphs; only the first dragged model is moved.
    ''' </summary>
    Private Sub DefinitionList_ModelDropped(ByVal sender As System.Object, ByVal e As BrightIdeasSoftware.ModelDropEventArgs) Handles DefinitionList.ModelDropped
        Try
            If e.TargetModel Is Nothing Then Exit Sub
            Dim sourceDef As FenlaNia.ZalsaZo.graphDefinition = CType(e.SourceModels(0), FenlaNia.ZalsaZo.graphDefinition)
            Dim sourceIndex As Integer = Me.pProfileGraphs.IndexOf(sourceDef)
            Dim targetIndex As Integer = e.DropTargetIndex
            If targetIndex <> sourceIndex Then
                ' Moving down, the insert happens before the removal: the source index still
                ' points at the original entry because it lies before the insert point. Example:
                ' in [A,B,C,D], A dragged above D inserts at 3 to give [A,B,C,A,D], then removing
                ' index 0 gives [B,C,A,D].
                If targetIndex > sourceIndex Then
                    Select Case e.DropTargetLocation
                        Case DropTargetLocation.AboveItem

                            ' Dropping above the row right after the source would leave it where
                            ' it is, so nothing is done.
                            If targetIndex <> sourceIndex + 1 Then
                                Me.pProfileGraphs.Insert(targetIndex, sourceDef)
                                Me.pProfileGraphs.RemoveAt(sourceIndex)
                            End If
                        Case DropTargetLocation.BelowItem
                            ' Example: A dropped below C in [A,B,C,D] inserts at 3 and removes
                            ' index 0, giving [B,C,A,D].
                            Me.pProfileGraphs.Insert(targetIndex + 1, sourceDef)
                            Me.pProfileGraphs.RemoveAt(sourceIndex)
                    End Select
                Else
                    ' Moving up, the removal comes first: indices before the source do not shift,
                    ' so targetIndex still names the same row. Example: D dragged above B in
                    ' [A,B,C,D] removes index 3 to give [A,B,C], then inserts at 1 to give
                    ' [A,D,B,C].
                    Me.pProfileGraphs.RemoveAt(sourceIndex)
                    If e.DropTargetLocation = DropTargetLocation.BelowItem Then
                        Me.pProfileGraphs.Insert(targetIndex + 1, sourceDef)
                    Else
                        Me.pProfileGraphs.Insert(targetIndex, sourceDef)
                    End If
                End If
                Me.DefinitionList.SetObjects(pProfileGraphs)
            End If
        Catch ex As Exception
            Dim message = "Error: Message: " & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString()
            Dim method As String = Name & ".calcProfile"
            RasterTools.LogFile.ET_WriteLogEntry(message, method, False)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces inline editing: each handled column sets e.Cancel and either runs the colour dialog
    ''' or shows SelectList over the cell. Columns not tested here keep the list's normal cell
    ''' editor.
    ''' </summary>
    Private Sub DefinitionList_CellEditStarting(ByVal sender As System.Object, ByVal e As BrightIdeasSoftware.CellEditEventArgs) Handles DefinitionList.CellEditStarting
        Try
            Me.SelectList.Visible = False
            Dim graphDef As FenlaNia.ZalsaZo.graphDefinition
            Dim pEditItem As OLVListItem = e.ListViewItem
            If pEditItem IsNot Nothing Then
                graphDef = pEditItem.RowObject
                ' Fill and line colours are picked with the shared ColorPicker and take effect on
                ' the working definition at once; the list is rebound so FormatCell repaints the
                ' cell.
                If e.Column.Index = Me.FillColorColumn.Index Then
                    e.Cancel = True
                    Me.ColorPicker.Color = graphDef.pColor
                    If Me.ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                    Else
                        graphDef.pColor = Me.ColorPicker.Color
                        Dim pSymbol2 = graphDef.GetImage
                        Me.DefinitionList.SetObjects(pProfileGraphs)
                    End If
                ElseIf e.Column.Index = Me.LineColorColumn.Index Then
                    e.Cancel = True
                    Me.ColorPicker.Color = graphDef.pColor2
                    If Me.ColorPicker.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                    Else
                        graphDef.pColor2 = Me.ColorPicker.Color
                        Dim pSymbol2 = graphDef.GetImage
                        Me.DefinitionList.SetObjects(pProfileGraphs)
                    End If
                ElseIf e.Column.Index = Me.SymbolColumn.Index Then
                    'Don't allow an edit this way
                    e.Cancel = True
                    ' The symbol choices are loaded fresh each time because SelectList is shared
                    ' with the line type and size columns.
                    Me.SelectList.Items.Clear()
                    Me.SelectList.Items.Add("SPLINE")
                    Dim point1 = Me.SelectList.Items.Add("CIRCLE")
                    Dim point2 = Me.SelectList.Items.Add("SQUARE")
                    Dim point3 = Me.SelectList.Items.Add("TRIANGLE")
                    Dim point4 = Me.SelectList.Items.Add("STAR")
                    Dim point5 = Me.SelectList.Items.Add("CROSS")
                    Dim point6 = Me.SelectList.Items.Add("X")
                    Me.SelectList.Items.Add("DIAMOND")
                    Me.SelectList.Text = graphDef.pSymbol
                    ' Adds the group's and the list's offsets to the cell bounds so SelectList
                    ' sits over the clicked cell; the height allows 15 pixels per item, 120 for
                    ' these eight symbols.
                    Dim pleft = Me.DataPointsGroup.Left + Me.DefinitionList.Left + e.CellBounds.Left
                    Dim ptop = Me.DataPointsGroup.Top + Me.DefinitionList.Top + e.CellBounds.Top
                    Me.SelectList.Left = pleft
                    Me.SelectList.Top = ptop
                    Me.SelectList.Width = SymbolColumn.Width
                    Me.SelectList.Height = Me.SelectList.Items.Count * 15
                    ' IndexOf returns -1 if the stored symbol is not in the list, which leaves
                    ' nothing selected.
                    Me.SelectList.SelectedIndex = Me.SelectList.Items.IndexOf(graphDef.pSymbol.ToString)
                    Me.SelectList.Visible = True
                    Me.SelectList.BringToFront()
                    ' Remembers the row and column so SelectList_Click knows what to write.
                    pDragDropDefinition = graphDef
                    pListChangeCol = SymbolColumn.Index
                ElseIf e.Column.Index = Me.LineTypeColumn.Index Then
                    'Don't allow an edit this way
                    e.Cancel = True
                    Me.SelectList.Items.Clear()
                    Dim point1 = Me.SelectList.Items.Add("SOLID")
                    Dim point2 = Me.SelectList.Items.Add("DASHED")
                    Dim point3 = Me.SelectList.Items.Add("DOTTED")
                    Dim point4 = Me.SelectList.Items.Add("DASH-DOT")
                    Dim point5 = Me.SelectList.Items.Add("DASH-DOT-DOT")
                    Me.SelectList.Text = graphDef.lineType
                    Dim pleft = Me.DataPointsGroup.Left + Me.DefinitionList.Left + e.CellBounds.Left
                    Dim ptop = Me.DataPointsGroup.Top + Me.DefinitionList.Top + e.CellBounds.Top
                    Me.SelectList.Left = pleft + 1
                    Me.SelectList.Top = ptop + 1
                    Me.SelectList.Width = LineTypeColumn.Width
                    Me.SelectList.Height = Me.SelectList.Items.Count * 15
                    Me.SelectList.SelectedIndex = Me.SelectList.Items.IndexOf(graphDef.lineType.ToString)
                    Me.SelectList.Visible = True
                    Me.SelectList.BringToFront()
                    pDragDropDefinition = graphDef
                    pListChangeCol = LineTypeColumn.Index
                ElseIf e.Column.Index = Me.SizeColumn.Index Then
                    'Don't allow an edit this way
                    e.Cancel = True
                    Me.SelectList.Items.Clear()
                    Dim i As Integer = 0
                    ' Adds the sizes 0 to 10 inclusive, eleven items, so SelectList becomes 165
                    ' pixels tall.
                    Do Until i > 10
                        Dim item = i.ToString
                        Dim b = Me.SelectList.Items.Add(item)
                        i = i + 1
                    Loop
                    Me.SelectList.Text = graphDef.pSymbol
                    Dim pleft = Me.DataPointsGroup.Left + Me.DefinitionList.Left + e.CellBounds.Left
                    Dim ptop = Me.DataPointsGroup.Top + Me.DefinitionList.Top + e.CellBounds.Top
                    Me.SelectList.Left = pleft
                    Me.SelectList.Top = ptop
                    Me.SelectList.Width = SizeColumn.Width
                    Me.SelectList.Height = Me.SelectList.Items.Count * 15
                    Me.SelectList.SelectedIndex = Me.SelectList.Items.IndexOf(graphDef.pSize.ToString)
                    Me.SelectList.Visible = True
                    Me.SelectList.BringToFront()
                    pDragDropDefinition = graphDef
                    pListChangeCol = SizeColumn.Index
                End If
            End If
        Catch ex As Exception
            Dim message = "Error: Message: " & ex.Message & RasterTools.ArcGisHelpers.ET_GetVerString()
            Dim method As String = Name & ".DefinitionList_CellEditStarting"
            Dim bresult = RasterTools.LogFile.ET_WriteLogEntry(message, method, False)
        End Try
    End Sub
    ''' <summary>
    ''' Colour columns show their colour as the cell background: pColor for the fill column and
    ''' pColor2 for the line colour column.
    ''' </summary>
    Private Sub DefinitionList_FormatCell(ByVal sender As Object, ByVal e As BrightIdeasSoftware.FormatCellEventArgs) Handles DefinitionList.FormatCell
        Try
            If Not e.Item Is Nothing Then
                Dim pListItem As OLVListItem = e.Item
                Dim pProfile As FenlaNia.ZalsaZo.graphDefinition = pListItem.RowObject
                If e.ColumnIndex = Me.FillColorColumn.Index Then

                    Dim pColor As Drawing.Color = pProfile.pColor
                    e.SubItem.BackColor = pColor 'Set the back color of the subitem to the fill color
                ElseIf e.ColumnIndex = Me.LineColorColumn.Index Then
                    Dim pColor As Drawing.Color = pProfile.pColor2
                    e.SubItem.BackColor = pColor 'Set the back color of the subitem to the second color
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Applies the clicked item to the row and property recorded when SelectList opened, then
    ''' rebinds the list. For the size column the text goes through CInt, which the items 0 to 10
    ''' placed there all satisfy.
    ''' </summary>
    Private Sub SelectList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectList.Click
        Try
            Me.SelectList.Visible = False
            If pListChangeCol = Me.SymbolColumn.Index Then
                Me.pDragDropDefinition.pSymbol = Me.SelectList.Text
                Me.DefinitionList.SetObjects(pProfileGraphs)
            ElseIf pListChangeCol = LineTypeColumn.Index Then
                Me.pDragDropDefinition.lineType = Me.SelectList.Text
                Me.DefinitionList.SetObjects(pProfileGraphs)
            ElseIf pListChangeCol = SizeColumn.Index Then
                Me.pDragDropDefinition.pSize = CInt(Me.SelectList.Text)
                Me.DefinitionList.SetObjects(pProfileGraphs)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub BufferBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles BufferBox.KeyPress
        Try
            Dim txtbox As TextBox = CType(sender, TextBox)
            Dim pKey1 As Char = e.KeyChar
            ' When EnforceNumeric returns True, the keystroke is marked handled and never reaches
            ' the text box.
            e.Handled = RasterTools.ArcGisHelpers.EnforceNumeric(txtbox, pKey1, False)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub DefinitionList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles DefinitionList.ColumnClick
        ' Clicking a column header also hides SelectList, for the same reason as a cell click.
        Me.SelectList.Visible = False
    End Sub


End Class
End Namespace
