' Handles the profile form's toolbar, file and chart-maintenance actions. These cover choosing the
' active chart tool, removing profiles and their dependants, pushing stored settings into the
' chart control, rerunning the visibility analysis, toggling the profile list panel, and saving or
' opening profile projects. All methods work on the shared chart control cControl, whose colNames
' and ColProfiles collections and chartPane feed both the chart and ProfileTreeList.
' _currentFileName links the save and open handlers: opening a project or saving it successfully
' sets the field, and Save reuses it to skip the dialog. Each method catches its own exceptions
' and logs them with a method-specific dictionary entry instead of rethrowing.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports Microsoft.Win32
Imports System.IO
Imports RasterTools
Namespace FenlaNia
Partial Public Class frmETS_Profile
    Inherits System.Windows.Forms.Form

#Region "Eigene Variablen"
    ''' <summary>
    ''' Path of the profile project last opened or successfully saved; while it is unset,
    ''' SaveFileClick behaves like Save As. In VB string comparison Nothing equals String.Empty, so
    ''' the initial Nothing value counts as unset.
    ''' </summary>
    Private _currentFileName As String
#End Region

#Region "Eigene Methoden"
    Private Sub ZoomOutClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomOutFixedButton.Click
        Try
            ' Zooms around the chart pane's midpoint, so the centre of the view stays where it is;
            ' the same factor is passed for both axes so they scale alike, and Refresh then
            ' repaints the form.
            cControl.zoomAndCentre(cControl.chartPane.midX, cControl.chartPane.midY, 0.9090908765792847, 0.9090908765792847)
            Refresh()

        Catch ex As Exception
            ' The log text joins a generic prefix, the exception message and the version string;
            ' the second argument tags the entry with the form name and a dictionary entry that
            ' differs for every method in this file, so a log line points to the method that
            ' failed.
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(94806), False)
        End Try
    End Sub
    ''' <summary>
    ''' Wired to IdentifyButton; that is the button checked below as the active tool.
    ''' </summary>
    Private Sub InfoToolClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IdentifyButton.Click
        ' The four tool handlers share one sequence: set cControl.Tool to a dictionary string,
        ' uncheck every ToolStripButton on MainToolStrip (other item types are skipped by
        ' TryCast), check the handler's own button, set MeasureTextBox visibility, and build the
        ' matching cursor from an embedded byte array. Keep these steps aligned across all four so
        ' the checked button, text box and cursor agree with the active tool.
        Try

            cControl.Tool = EmbeddedResources.GetDictionaryValue(69623)
            Dim msInfo As IO.MemoryStream
            Dim tItem As Object
            For Each tItem In MainToolStrip.Items
                Dim toolButton As ToolStripButton = TryCast(tItem, ToolStripButton)
                If Not toolButton Is Nothing Then
                    toolButton.CheckState = CheckState.Unchecked
                End If
            Next

            IdentifyButton.CheckState = CheckState.Checked
            MeasureTextBox.Visible = False

            msInfo = New MemoryStream(ImageResources.cursorInfo)
            cControl.Cursor = New Cursor(msInfo)

        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(94847), False)
        End Try
    End Sub

    Private Sub MeasureToolClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MeasureButton.Click
        ' Same sequence as the identify tool; this is the one tool handler that makes
        ' MeasureTextBox visible, while the other three hide it.
        Try

            cControl.Tool = EmbeddedResources.GetDictionaryValue(69640)
            Dim tItem As Object
            Dim msMeasureIn As IO.MemoryStream
            For Each tItem In MainToolStrip.Items
                Dim toolButton As ToolStripButton = TryCast(tItem, ToolStripButton)
                If Not toolButton Is Nothing Then
                    toolButton.CheckState = CheckState.Unchecked
                End If
            Next

            MeasureButton.CheckState = CheckState.Checked
            MeasureTextBox.Visible = True
            msMeasureIn = New MemoryStream(ImageResources.cursorMeasure)
            cControl.Cursor = New Cursor(msMeasureIn)
        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(94880), False)
        End Try
    End Sub

    ''' <summary>
    ''' Wired to LabelButton; that is the button checked below.
    ''' </summary>
    Private Sub LabelToolClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelButton.Click
        ' Same sequence as the other tool handlers, with the label cursor and MeasureTextBox
        ' hidden.
        Try

            cControl.Tool = EmbeddedResources.GetDictionaryValue(69655)
            Dim tItem As Object
            Dim msLabelIn As IO.MemoryStream
            For Each tItem In MainToolStrip.Items
                Dim toolButton As ToolStripButton = TryCast(tItem, ToolStripButton)
                If Not toolButton Is Nothing Then
                    toolButton.CheckState = CheckState.Unchecked
                End If
            Next

            LabelButton.CheckState = CheckState.Checked
            MeasureTextBox.Visible = False
            msLabelIn = New MemoryStream(ImageResources.cursorLabel)
            cControl.Cursor = New Cursor(msLabelIn)


        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(94911), False)
        End Try
    End Sub

    ''' <summary>
    ''' Wired to RemoveLabelButton; that is the button checked below.
    ''' </summary>
    Private Sub LabelDeleteToolClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveLabelButton.Click
        ' Same sequence as the other tool handlers, with the label-delete cursor and
        ' MeasureTextBox hidden.
        Try

            cControl.Tool = EmbeddedResources.GetDictionaryValue(69666)
            Dim tItem As Object
            Dim msLabelOut As IO.MemoryStream
            For Each tItem In MainToolStrip.Items
                Dim toolButton As ToolStripButton = TryCast(tItem, ToolStripButton)
                If Not toolButton Is Nothing Then
                    toolButton.CheckState = CheckState.Unchecked
                End If
            Next

            RemoveLabelButton.CheckState = CheckState.Checked
            MeasureTextBox.Visible = False
            msLabelOut = New MemoryStream(ImageResources.cursorLabelDelete)
            cControl.Cursor = New Cursor(msLabelOut)

        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(94938), False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when cControl.removeProfile was actually called for prName. It returns
    ''' False when prName is not in colNames, when the user cancels a prompt, when the form closes
    ''' instead, or when an exception is logged. bMap True skips every OkCancel prompt; in the
    ''' last-entry case it still shows an OK-only notice.
    ''' </summary>
    Public Function removeProfile(ByVal prName As String, ByVal bMap As Boolean) As Boolean
        Try
            removeProfile = False
            Dim myLayer As ZalsaZo.layerDef = Nothing
            ' counter counts colNames entries whose pType equals dictionary entry 69383, the same
            ' type tested for the found layer below; it decides whether prName is the last entry
            ' of that type.
            Dim counter As Integer = 0
            For Each item In cControl.colNames
                If item.pType = EmbeddedResources.GetDictionaryValue(69383) Then
                    counter = counter + 1
                End If
                ' There is no Exit For, because the loop must finish the count; if names repeat,
                ' the last match is kept.
                If item.pName = prName Then
                    myLayer = item
                End If
            Next

            If Not myLayer Is Nothing Then
                Dim selNames As New List(Of String)
                ' Only layers of this type are checked for dependants: pInter or pPoint items in
                ' ColProfiles whose Surface equals prName. Layers of other types go straight to
                ' removal in the Else branch.
                If myLayer.pType = EmbeddedResources.GetDictionaryValue(69383) Then
                    'Check, ob dieses Profile als Child selektiert wurde

                    For Each item In cControl.ColProfiles
                        Dim myInter As ZalsaZo.pInter = TryCast(item, ZalsaZo.pInter)
                        If Not myInter Is Nothing Then
                            If myInter.Surface = prName Then
                                selNames.Add(myInter.Name)
                            End If

                        Else
                            Dim myPoint As ZalsaZo.pPoint = TryCast(item, ZalsaZo.pPoint)
                            If Not myPoint Is Nothing Then
                                If myPoint.Surface = prName Then
                                    selNames.Add(myPoint.Name)
                                End If
                            End If
                        End If
                    Next

                    If selNames.Count > 0 Then
                        Dim dependantNames As String = String.Empty
                        ' Dependant names are joined with a dictionary separator for the prompt;
                        ' with bMap True no prompt is shown and they are removed without asking.
                        dependantNames = Join(selNames.ToArray, EmbeddedResources.GetDictionaryValue(6969))
                        If bMap = False Then
                            Dim result As MsgBoxResult = MsgBox(EmbeddedResources.GetDictionaryValue(94977) & dependantNames & EmbeddedResources.GetDictionaryValue(95088), MsgBoxStyle.OkCancel)
                            If result = MsgBoxResult.Cancel Then
                                Return False

                            End If
                        End If
                    End If


                    ' Worked case: if colNames holds one entry of the tested type (counter = 1)
                    ' and it is prName, nothing is removed. The form closes after the user agrees,
                    ' or after an OK-only notice when bMap is True, and the function returns
                    ' False. With two such entries A and B, removing A whose surface carries point
                    ' P1 gives selNames = {P1}; after OK, P1 and then A are removed and True is
                    ' returned.
                    If counter = 1 Then
                        If bMap = False Then
                            Dim x = MsgBox(EmbeddedResources.GetDictionaryValue(95141), _
                                                                  MsgBoxStyle.OkCancel)
                            If x = MsgBoxResult.Cancel Then
                                Return False
                            End If
                        Else
                            Dim x = MsgBox(EmbeddedResources.GetDictionaryValue(95339), _
                                                                MsgBoxStyle.OkOnly)
                        End If
                        ' Closing takes the place of removal here, so neither the dependants nor
                        ' the profile pass through cControl.removeProfile.
                        Me.Close()
                    Else

                        ' Dependants collected above are removed before the profile itself.
                        If selNames.Count > 0 Then
                            For Each item In selNames
                                cControl.removeProfile(item)
                            Next
                        End If

                        cControl.removeProfile(prName)
                        Return True
                    End If

                Else
                    ' Layers of other types get neither the dependant check nor the last-entry
                    ' check.
                    cControl.removeProfile(prName)
                    Return True
                End If
            End If

        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(69559), False)
        End Try
    End Function

    ''' <summary>
    ''' Regenerates the list icon for the named profile from the chart and refreshes that row in
    ''' ProfileTreeList. bExtent True also runs calculateExtent and then configExtent before the
    ''' chart repaints. prName must be present in colNames: otherwise myLayer stays Nothing and the
    ''' exception from the image assignment is caught and logged.
    ''' </summary>
    Public Sub updateProfileSymbol(ByVal prName As String, Optional ByVal bExtent As Boolean = False)
        Try
            Dim myLayer As ZalsaZo.layerDef = Nothing
            For Each item In cControl.colNames
                If item.pName = prName Then
                    myLayer = item
                    Exit For
                End If
            Next

            myLayer.pImage = cControl.createProfileImage(prName)
            ProfileTreeList.RefreshObject(myLayer)
            If bExtent = True Then
                cControl.calculateExtent()
                cControl.configExtent()
            End If
            cControl.Refresh()
        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(95543), False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies AppSettingsModule.Settings onto cControl's title, control pane, profile line and
    ''' fill, both axes and chartPane. Fill type, hatch, gradient and dash style settings pass
    ''' through StyleParser before assignment; colours, widths, lengths, fonts and flags are
    ''' assigned directly. bReload True rebuilds the current profile from _currentPolyline; False
    ''' only reruns configExtent on the data already loaded.
    ''' </summary>
    Public Sub updateChartSettings(ByVal bReload As Boolean)
        Try
            cControl.ChartTitle.Visible = AppSettingsModule.Settings.TitleVisible
            cControl.ChartTitle.titleText = AppSettingsModule.Settings.TitleText
            cControl.ChartTitle.displayBack = AppSettingsModule.Settings.TitleBackDisplay
            cControl.ChartTitle.Fill.pColor = AppSettingsModule.Settings.TitleBackColor
            cControl.ChartTitle.Border.color = AppSettingsModule.Settings.TitleBackLineColor
            cControl.ChartTitle.titleColor = AppSettingsModule.Settings.TitleColor
            cControl.ChartTitle.titleFont = AppSettingsModule.Settings.TitleFont
            'control
            cControl.controlPane.Fill.pType = StyleParser.getFillStyle(AppSettingsModule.Settings.ControlFillType)
            cControl.controlPane.Fill.pColor = AppSettingsModule.Settings.ControlFillColor
            cControl.controlPane.Fill.pColor2 = AppSettingsModule.Settings.ControlFillColor2
            cControl.controlPane.Fill.pHatch = StyleParser.getHatchStyle(AppSettingsModule.Settings.ControlFillHatchStyle)
            cControl.controlPane.Fill.pGradientMode = StyleParser.getGradientStyle(AppSettingsModule.Settings.ControlFillGradientStyle)
            'Profile

            cControl.chartLine.color = AppSettingsModule.Settings.ChartLineColor
            cControl.chartLine.style = StyleParser.getDashStyle(AppSettingsModule.Settings.ChartLineStyle)
            cControl.chartLine.width = AppSettingsModule.Settings.ChartLineWidth

            cControl.chartFill.pColor = AppSettingsModule.Settings.ChartFillColor
            cControl.chartFill.pColor2 = AppSettingsModule.Settings.ChartFillColor2
            cControl.chartFill.pType = StyleParser.getFillStyle(AppSettingsModule.Settings.ChartFillType)
            cControl.chartFill.pHatch = StyleParser.getHatchStyle(AppSettingsModule.Settings.ChartFillHatchStyle)
            cControl.chartFill.pGradientMode = StyleParser.getGradientStyle(AppSettingsModule.Settings.ChartFillGradientStyle)

            'axis X
            cControl.xAxis.axisFont = AppSettingsModule.Settings.AxisXFont
            cControl.xAxis.tColor = AppSettingsModule.Settings.AxisXFontColor
            cControl.xAxis.majorTick.color = AppSettingsModule.Settings.XmajorTickColor
            ' Tick line style is always Solid; unlike the grid lines, no setting is read for it.
            cControl.xAxis.majorTick.style = Drawing.Drawing2D.DashStyle.Solid
            cControl.xAxis.majorTick.width = AppSettingsModule.Settings.XmajorTickWidth
            cControl.xAxis.majorTickLength = AppSettingsModule.Settings.XmajorTickLength
            cControl.xAxis.majorTick.visible = AppSettingsModule.Settings.XmajorTickVisible
            cControl.xAxis.minorTick.color = AppSettingsModule.Settings.XminorTickColor
            cControl.xAxis.minorTick.style = Drawing.Drawing2D.DashStyle.Solid
            cControl.xAxis.minorTick.width = AppSettingsModule.Settings.XminorTickWidth
            cControl.xAxis.minorTickLength = AppSettingsModule.Settings.XminorTickLength
            cControl.xAxis.minorTick.visible = AppSettingsModule.Settings.XminorTickVisible

            cControl.xAxis.majorGrid.color = AppSettingsModule.Settings.XmajorGridColor
            cControl.xAxis.majorGrid.Style = StyleParser.getDashStyle(AppSettingsModule.Settings.XmajorGridStyle)
            cControl.xAxis.majorGrid.width = AppSettingsModule.Settings.XmajorGridWidth
            cControl.xAxis.majorGrid.visible = AppSettingsModule.Settings.XmajorGridVisible
            cControl.xAxis.minorGrid.color = AppSettingsModule.Settings.XminorGridColor
            cControl.xAxis.minorGrid.Style = StyleParser.getDashStyle(AppSettingsModule.Settings.XminorGridStyle)
            cControl.xAxis.minorGrid.width = AppSettingsModule.Settings.XminorGridWidth
            cControl.xAxis.minorGrid.visible = AppSettingsModule.Settings.XminorGridVisible

            'axis Y
            cControl.yAxis.axisFont = AppSettingsModule.Settings.AxisYFont
            cControl.yAxis.tColor = AppSettingsModule.Settings.AxisYFontColor
            cControl.yAxis.majorTick.color = AppSettingsModule.Settings.YmajorTickColor
            cControl.yAxis.majorTick.style = Drawing.Drawing2D.DashStyle.Solid
            cControl.yAxis.majorTick.width = AppSettingsModule.Settings.YmajorTickWidth
            cControl.yAxis.majorTickLength = AppSettingsModule.Settings.YmajorTickLength
            cControl.yAxis.majorTick.visible = AppSettingsModule.Settings.YmajorTickVisible
            cControl.yAxis.minorTick.color = AppSettingsModule.Settings.YminorTickColor
            cControl.yAxis.minorTick.style = Drawing.Drawing2D.DashStyle.Solid
            cControl.yAxis.minorTick.width = AppSettingsModule.Settings.YminorTickWidth
            cControl.yAxis.minorTickLength = AppSettingsModule.Settings.YminorTickLength
            cControl.yAxis.minorTick.visible = AppSettingsModule.Settings.YminorTickVisible

            cControl.yAxis.majorGrid.color = AppSettingsModule.Settings.YmajorGridColor
            cControl.yAxis.majorGrid.Style = StyleParser.getDashStyle(AppSettingsModule.Settings.YmajorGridStyle)
            cControl.yAxis.majorGrid.width = AppSettingsModule.Settings.YmajorGridWidth
            cControl.yAxis.majorGrid.visible = AppSettingsModule.Settings.YmajorGridVisible
            cControl.yAxis.minorGrid.color = AppSettingsModule.Settings.YminorGridColor
            cControl.yAxis.minorGrid.style = StyleParser.getDashStyle(AppSettingsModule.Settings.YminorGridStyle)
            cControl.yAxis.minorGrid.width = AppSettingsModule.Settings.YminorGridWidth
            cControl.yAxis.minorGrid.visible = AppSettingsModule.Settings.YminorGridVisible

            ' chartPane is read into a local, changed and assigned back; the assignment back is
            ' what reaches the control if chartDetails is a value type.
            Dim myChartDef As ZalsaZo.chartDetails = cControl.chartPane

            myChartDef.zScaleAuto = AppSettingsModule.Settings.ZScaleAuto
            myChartDef.userZScale = AppSettingsModule.Settings.UserZScale
            myChartDef.chartBase = AppSettingsModule.Settings.ChartBase
            cControl.chartPane = myChartDef

            If bReload = True Then
                ' _profileType picks the rebuild: dictionary entry 71310 calls newProfile, entry
                ' 70475 calls newVisibilityProfile, and any other value rebuilds nothing, though
                ' Refresh still runs.
                If _profileType = EmbeddedResources.GetDictionaryValue(71310) Then
                    newProfile(_currentPolyline)
                ElseIf _profileType = EmbeddedResources.GetDictionaryValue(70475) Then
                    newVisibilityProfile(_currentPolyline)
                End If
            Else
                cControl.configExtent()

            End If

            Me.Refresh()

        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(95584), False)

        End Try
    End Sub

    ''' <summary>
    ''' Does anything only when the item at index 1 of ColProfiles is a ZalsaZo.Profile. In that
    ''' case it reconfigures the chart, reruns the visibility analysis on that profile, resets the
    ''' extent and draws the result on the map along _currentPolyline.
    ''' </summary>
    Public Sub updateVisibility()
        Try
            Dim myprof As Object = cControl.ColProfiles.Item(1)
            Dim profil As ZalsaZo.Profile = TryCast(myprof, ZalsaZo.Profile)
            If Not profil Is Nothing Then
                ' analyzeVisibility runs before the map drawing below, which reads
                ' cControl.visCollection.
                cControl.configChart()
                cControl.analyzeVisibility(profil)
                cControl.configExtent()

                MapDrawingHelpers.ETS_DrawVisibilityOnMap(_currentPolyline, cControl.visCollection)
            End If

        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(95625), False)
        End Try
    End Sub

    ''' <summary>
    ''' _chartVisible True means ProfileTreeList is shown. Hiding it moves the form's left edge
    ''' right by 200 and narrows it by 200, so the right edge stays put. The chart, menu and three
    ''' tool strips then shift left by 200, and the chart widens by 200 to fill the space. Example:
    ''' Left 100, Width 800 becomes Left 300, Width 600, right edge still 900. Showing undoes every
    ''' step, so both branches must use the same offset.
    ''' </summary>
    Private Sub TogglePanelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToggleProfileListMenuItem.Click
        Try
            If _chartVisible = True Then
                ProfileTreeList.Visible = False
                Me.Left = Me.Left + 200
                Me.Width = Me.Width - 200
                cControl.Left = cControl.Left - 200
                cControl.Width = cControl.Width + 200
                MainMenu.Left = MainMenu.Left - 200
                MainToolStrip.Left = MainToolStrip.Left - 200
                SecondaryToolStrip.Left = SecondaryToolStrip.Left - 200
                AnimationToolStrip.Left = AnimationToolStrip.Left - 200
                ' The menu item text swaps between two dictionary entries on each toggle.
                ToggleProfileListMenuItem.Text = EmbeddedResources.GetDictionaryValue(95660)
                _chartVisible = False
            Else
                ProfileTreeList.Visible = True
                Me.Left = Me.Left - 200
                Me.Width = Me.Width + 200
                cControl.Left = cControl.Left + 200
                cControl.Width = cControl.Width - 200
                MainMenu.Left = MainMenu.Left + 200
                MainToolStrip.Left = MainToolStrip.Left + 200
                SecondaryToolStrip.Left = SecondaryToolStrip.Left + 200
                AnimationToolStrip.Left = AnimationToolStrip.Left + 200
                ToggleProfileListMenuItem.Text = EmbeddedResources.GetDictionaryValue(90457)
                _chartVisible = True

            End If

        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(95705), False)
        End Try
    End Sub

    ''' <summary>
    ''' With no current file this acts like Save As. The dialog picks a path, and only a successful
    ''' ETS_SaveProfile stores it in _currentFileName and updates the title. With a current file it
    ''' saves there without a dialog. A failed save shows dictionary message 95808 in both cases;
    ''' cancelling the dialog does nothing.
    ''' </summary>
    Private Sub SaveFileClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveFileButton.Click
        Try
            If _currentFileName = String.Empty Then
                If SaveProfileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

                    Dim bSave As Boolean = ProjectKeys.ETS_SaveProfile(SaveProfileDialog.FileName(), _profileType, cControl)
                    If bSave = True Then
                        _currentFileName = SaveProfileDialog.FileName

                        ' The title is the file path plus a suffix chosen by _profileType: entry
                        ' 70475 gets one suffix and every other type the other. Save As and Open
                        ' use the same rule.
                        If _profileType = EmbeddedResources.GetDictionaryValue(70475) Then
                            Me.Text = _currentFileName & EmbeddedResources.GetDictionaryValue(95738)
                        Else
                            Me.Text = _currentFileName & EmbeddedResources.GetDictionaryValue(95779)
                        End If
                    Else
                        Dim x As MsgBoxResult = MsgBox(EmbeddedResources.GetDictionaryValue(95808), MsgBoxStyle.OkOnly, Nothing)
                    End If
                End If
            Else

                Dim bSave As Boolean = ProjectKeys.ETS_SaveProfile(_currentFileName, _profileType, cControl)
                If bSave = False Then
                    Dim x As Microsoft.VisualBasic.MsgBoxResult = MsgBox(EmbeddedResources.GetDictionaryValue(95808), MsgBoxStyle.OkOnly, Nothing)
                End If
            End If

        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(95911), False)
        End Try
    End Sub
    ''' <summary>
    ''' Always asks for a path, even when one is already set. _currentFileName switches only after
    ''' the save succeeds, so a failed Save As keeps the previous file for later Save clicks.
    ''' </summary>
    Private Sub SaveFileAsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsButton.Click
        Try

            If SaveProfileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' An empty file name under an OK result is ignored without a message.
                If SaveProfileDialog.FileName <> String.Empty Then
                    Dim bSave As Boolean = ProjectKeys.ETS_SaveProfile(SaveProfileDialog.FileName(), _profileType, cControl)
                    If bSave = True Then
                        _currentFileName = SaveProfileDialog.FileName

                        If _profileType = EmbeddedResources.GetDictionaryValue(70475) Then
                            Me.Text = _currentFileName & EmbeddedResources.GetDictionaryValue(95738)
                        Else
                            Me.Text = _currentFileName & EmbeddedResources.GetDictionaryValue(95779)
                        End If
                    Else
                        Dim x As Microsoft.VisualBasic.MsgBoxResult = MsgBox(EmbeddedResources.GetDictionaryValue(95808), MsgBoxStyle.OkOnly, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(95954), False)
        End Try

    End Sub

    ''' <summary>
    ''' The open dialog is given this form; on OK its FileNameTextBox text is taken as the project
    ''' path. ETS_OpenProfile loads into cControl and is given _currentPolyline. On success the path
    ''' becomes _currentFileName and the title is rebuilt with the suffix for the current
    ''' _profileType.
    ''' </summary>
    Private Sub OpenProjectClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenProjectMenuItem.Click
        Try

            Dim myOpenForm As New frmETS_OpenProject(Me)

            If myOpenForm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim sProject As String = myOpenForm.FileNameTextBox.Text

                Dim bReadProject As Boolean = ProjectKeys.ETS_OpenProfile(sProject, cControl, _currentPolyline)
                If bReadProject = True Then
                    ProfileTreeList.Roots = cControl.colNames
                    _currentFileName = sProject
                    If _profileType = EmbeddedResources.GetDictionaryValue(70475) Then
                        Me.Text = _currentFileName & EmbeddedResources.GetDictionaryValue(95738)
                    Else
                        Me.Text = _currentFileName & EmbeddedResources.GetDictionaryValue(95779)
                    End If
                End If
                ' Roots is reassigned even when reading fails, so the tree shows whatever
                ' cControl.colNames holds after the attempt.
                ProfileTreeList.Roots = cControl.colNames
            End If

        Catch ex As Exception
            Dim message As String = EmbeddedResources.GetDictionaryValue(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()

            LogFile.ET_WriteLogEntry(message, Me.Name & EmbeddedResources.GetDictionaryValue(96001), False)
        End Try
    End Sub
#End Region

End Class
End Namespace
