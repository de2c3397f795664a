' Handles the profile form's menu and toolbar actions. It opens child dialogs for surface
' statistics, labels, cross sections, view and layout placement, and per-profile options. It
' rotates or spins the current polyline, and it steps or plays a cross-section along a profile
' line. The handlers share state through _currentPolyline, cControl and the AppGlobals fields
' (ProfileLine, ProfileOffset, StartDistance, EndDistance, IsBusy, IsProfileVisible).
' CrossSectionClick must run first, because it sets ProfileLine and the distances that the step
' and play handlers read; StopAnimationClick resets that state and clears ProfileLine. Most
' handlers catch every exception and log it with their own tag instead of rethrowing.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase

Imports ETSCommon.ETErrorHandler

Imports FenlaNia.ZalsaZo
Imports RasterTools

Namespace FenlaNia
Partial Public Class frmETS_Profile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only layers whose pType is "surface" go into the statistics dialog's combo box, and the
    ''' dialog also gets the current polyline to work on.
    ''' </summary>
    Private Sub ShowSurfaceStatsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SurfaceStatisticsMenuItem.Click

        Try

            Dim pForm As New frmETS_Stats(Me)

            For Each layerObj In Me.cControl.colNames
                If layerObj.pType = "surface" Then
                    pForm.SurfaceComboBox.Items.Add(layerObj.pName)
                End If
            Next
            pForm.pPolyline = Me._currentPolyline

            Dim res As DialogResult = pForm.ShowDialog

        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".showProfileStats", False)
        End Try

    End Sub

    ''' <summary>
    ''' Asks for a distance along the profile and adds a label there, but only if the distance falls
    ''' inside the chart's current x range.
    ''' </summary>
    Private Sub AddLabelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddLabelToolStripMenuItem.Click

        Try

            Dim pForm As New frmETS_AddLabel
            ' The "#.##" format drops a leading zero and trailing zeros, so a length of 0.5 shows
            ' as ".5" and 12.30 shows as "12.3".
            pForm.LengthLabel.Text = _currentPolyline.Length.ToString("#.##")
            If pForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The text is converted to Double implicitly, so a non-numeric entry throws and is
                ' logged by the Catch below.
                Dim pDistance As Double = pForm.ValueTextBox.Text
                ' Both bounds are inclusive; with xMin 0 and xMax 120, entering 120 adds a label
                ' and 130 silently does nothing.
                If pDistance >= Me.cControl.chartPane.xMin And pDistance <= Me.cControl.chartPane.xMax Then
                    Me.cControl.addLabel(pDistance)
                End If
            End If
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".addLabel", False)
        End Try

    End Sub

    Private Sub CleanUpAxisClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CleanUpAxisToolStripMenuItem.Click
        Try
            Me.cControl.cleanUpAxis()
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".cleanUpAxis", False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the cross-section animation: it trims a line from the profile's first segment,
    ''' charts that line and shows the animation toolbar.
    ''' </summary>
    Private Sub CrossSectionClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowCrossSectionToolStripMenuItem.Click

        Try

            Dim pForm As New frmETS_CrossSection
            pForm.LengthLabel.Text = _currentPolyline.Length.ToString("#.##")
            ' The defaults are 10% and 5% of the profile length; for a 1000-unit line the boxes
            ' start at 100 and 50.
            pForm.CrossTextBox.Text = (_currentPolyline.Length * 0.1).ToString("#.##")
            pForm.LengthTextBox.Text = (_currentPolyline.Length * 0.05).ToString("#.##")

            Dim ChildPt As System.Drawing.Point
            ChildPt = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)

            If ChildPt.X < 0 Then ChildPt.X = 0
            If ChildPt.Y < 0 Then ChildPt.Y = 0
            pForm.Location = ChildPt

            Select Case pForm.ShowDialog()
                Case Windows.Forms.DialogResult.OK
                    ' Both texts are converted implicitly; EndDistance becomes the step that the
                    ' step and play handlers add to or subtract from ProfileOffset, and the offset
                    ' restarts at 0.
                    AppGlobals.StartDistance = pForm.CrossTextBox.Text
                    AppGlobals.EndDistance = pForm.LengthTextBox.Text
                    AppGlobals.ProfileOffset = 0

                    Dim pProfileLine As IPointCollection
                    pProfileLine = _currentPolyline

                    ' Only the first two vertices are used, so a polyline with fewer than two
                    ' points leaves the globals set but draws nothing and keeps the toolbar
                    ' hidden.
                    If pProfileLine.PointCount >= 2 Then
                        Dim pStartPt As IPoint
                        Dim pToPt As IPoint
                        pStartPt = pProfileLine.Point(0)
                        pToPt = pProfileLine.Point(1)

                        Dim pCrossLine As ILine
                        pCrossLine = New Line
                        pCrossLine.PutCoords(pStartPt, pToPt)

                        'Here subtract from each end 5% of the length
                        pCrossLine.Length = (1 - 0.05) * pCrossLine.Length
                        ' Each shortening trims one end; reversing lets the second shortening trim
                        ' the other end, and the final reverse restores the from-to direction.
                        ' Each cut takes 5% of the length at that moment, so a 100-unit segment
                        ' becomes 95 and then 90.25.
                        pCrossLine.ReverseOrientation()
                        pCrossLine.Length = (1 - 0.05) * pCrossLine.Length
                        pCrossLine.ReverseOrientation()

                        Dim pResultLine As IPolyline
                        pResultLine = ET_LineToPolyline(pCrossLine)

                        ' ProfileLine keeps the full polyline, whose Length the step and play
                        ' handlers use as the upper limit for ProfileOffset.
                        AppGlobals.ProfileLine = Me._currentPolyline

                        ' Old cross-section graphics are removed first so repeated runs don't
                        ' stack. The profile line is drawn under the "ProfileLine" tag, which
                        ' StopAnimationClick deletes later.
                        Call ETS_DeleteGraphicElements("CrosSectionProfile", True, False)
                        Call ETS_DrawPolyline(AppGlobals.ProfileLine, True, "ProfileLine", 0, 2, 0)

                        Call ETS_DrawPolyline(pResultLine, True, "CrosSectionProfile", 16711680, 1, 0)
                        ' Both end points go under the same "CrosSectionProfile" tag as the line,
                        ' so one delete call removes all three graphics.
                        Call ETS_DrawPoint(pResultLine.FromPoint, True, "CrosSectionProfile", 2, 65280, 0)
                        Call ETS_DrawPoint(pResultLine.ToPoint, True, "CrosSectionProfile", 2, 16711680, 0)

                        Dim chart As ZalsaZo.chartDetails
                        ' The pane is read into a local, edited and written back, so the change
                        ' takes effect even if chartDetails is a value type.
                        chart = cControl.chartPane
                        chart.xMin = 0
                        chart.xMax = pResultLine.Length
                        ' The x axis spans 0 to the trimmed line's length; with paneWidth 600 and
                        ' a length of 90.25, scaleX is about 6.65 per unit.
                        chart.scaleX = chart.paneWidth / chart.xMax
                        chart.offsetX = 0
                        cControl.chartPane = chart

                        ' Set before newProfile runs. StopAnimationClick sets it back to False
                        ' before its own newProfile call.
                        bAnimation = True
                        Call Me.newProfile(pResultLine)

                        Call UpdateButtonStates()
                        Me.AnimationToolStrip.Visible = True

                    End If
            End Select

        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".showCrossSection", False)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the overhead-view dialog with the surface layers and the current polyline, placed just
    ''' off this form.
    ''' </summary>
    Private Sub ShowOnViewClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowOverheadToolStripMenuItem.Click

        Try
            Dim pForm As New frmETS_ProfileOnView(Me)
            For Each layerObj In Me.cControl.colNames
                If layerObj.pType = "surface" Then
                    pForm.cmbSurface.Items.Add(layerObj.pName)
                End If
            Next
            pForm.pPolyline = Me._currentPolyline

            Dim ChildPt As System.Drawing.Point
            ' The child opens 20 px right of and 40 px below this form's top-left corner, and
            ' negative coordinates are clamped to 0, so a form at (-50, 10) puts the child at (0,
            ' 50).
            ChildPt = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)

            If ChildPt.X < 0 Then ChildPt.X = 0
            If ChildPt.Y < 0 Then ChildPt.Y = 0
            pForm.Location = ChildPt

            Dim result As DialogResult = pForm.ShowDialog
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".showCrossSectionToView", False)
        End Try

    End Sub

    ''' <summary>
    ''' Same placement as the other child dialogs; this one takes only the polyline, with no surface
    ''' list.
    ''' </summary>
    Private Sub ShowOnLayoutClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowOnLayoutToolStripMenuItem.Click
        Try
            Dim pForm As New frmETS_ProfileOnLayout(Me)

            pForm.pPolyline = Me._currentPolyline
            Dim ChildPt As System.Drawing.Point
            ChildPt = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)

            If ChildPt.X < 0 Then ChildPt.X = 0
            If ChildPt.Y < 0 Then ChildPt.Y = 0
            pForm.Location = ChildPt

            Dim result As DialogResult = pForm.ShowDialog
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".showCrossSectiononLayout", False)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the profile through cControl, then rebinds the tree list to colNames so the new entry
    ''' appears in it.
    ''' </summary>
    Public Sub addNewProfile(ByVal newProfile As Object)
        Try
            Call Me.cControl.addProfile(newProfile)
            ProfileTreeList.SetObjects(Me.cControl.colNames)
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".addNewProfile", False)
        End Try
    End Sub

    ''' <summary>
    ''' Offers to save before closing: Yes saves, No closes without saving, and Cancel keeps the
    ''' form open. Unless closing was cancelled, the "ETSProfile" custom property is cleared from
    ''' graphics in the focus map.
    ''' </summary>
    Private Sub SaveOnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Dim pApp As IApplication = ElevationTools.MxApplication
        Dim pDoc As IMxDocument = pApp.Document
        Try
            Dim btn As MsgBoxResult
            btn = MsgBox("Do you want to save the Profile(s) ?", MsgBoxStyle.YesNoCancel)
            Select Case btn
                Case MsgBoxResult.Yes
                    ' A known file name is reused without asking; otherwise the save dialog
                    ' supplies the path.
                    If Not _currentFileName = String.Empty Then
                        If ProjectKeys.ETS_SaveProfile(_currentFileName, _profileType, Me.cControl) Then
                            MsgBox("Profile(s) saved in " + _currentFileName)
                        Else
                            MsgBox("Profile(s) could not be saved. Did you allow write permission ?")
                        End If
                    Else
                        ' If the save dialog is dismissed, nothing is saved and the close still
                        ' goes ahead.
                        Select Case SaveProfileDialog.ShowDialog
                            Case Windows.Forms.DialogResult.OK
                                If ProjectKeys.ETS_SaveProfile(SaveProfileDialog.FileName, _profileType, Me.cControl) Then
                                    MsgBox("Profile(s) saved in " + SaveProfileDialog.FileName)
                                Else
                                    MsgBox("Profile(s) could not be saved. Did you allow write permission ?")
                                End If
                        End Select
                    End If
                Case MsgBoxResult.No
                Case MsgBoxResult.Cancel
                    e.Cancel = True
            End Select

            ' This runs for both Yes and No; Cancel skips the cleanup, so the tagged graphics keep
            ' their property while the form stays open.
            If e.Cancel = False Then
                Dim pMap As IMap
                pMap = pDoc.FocusMap

                Dim pGraphicsCont As IGraphicsContainer
                pGraphicsCont = pMap
                ' Reset puts the enumerator before the first element; Next returns Nothing after
                ' the last one, which ends the loop.
                pGraphicsCont.Reset()

                Dim pElement As IElement
                pElement = pGraphicsCont.Next
                Do While Not pElement Is Nothing
                    Dim pElementProps As IElementProperties2
                    Dim value As Object
                    pElementProps = pElement
                    value = pElementProps.CustomProperty
                    If Not value Is Nothing Then
                        Dim sCheck As String
                        sCheck = value.ToString
                        If sCheck = "ETSProfile" Then
                            ' Only the custom property is cleared; the element itself stays in the
                            ' map.
                            pElementProps.CustomProperty = Nothing
                        End If
                    End If
                    pElement = pGraphicsCont.Next
                Loop
                'if we are called again... keep at front
                Dim returnVal As Long = AppGlobals.SetForegroundWindow(pApp.hWnd)
                Exit Sub
            End If
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".removeIDRIpolyLine", False)
        Finally
            ' Finally runs on every path, including the early Exit Sub above.
            pDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the options dialog that fits the profile stored under pIndex. The symbology entry must
    ''' be a profileSymbology, or nothing opens. A Profile or a pInter gets a dialog built from that
    ''' symbology, a pPoint gets a dialog built from the key instead, and any other type opens
    ''' nothing. The form refreshes only when a dialog returns OK.
    ''' </summary>
    Private Sub OpenProfileOptions(ByVal pIndex As String)
        Try
            Dim ChildPt As System.Drawing.Point
            ' Unlike the other child dialogs, this position is not clamped to 0.
            ChildPt = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)

            Dim chartProperties As profileSymbology
            Dim lObj As Object
            lObj = cControl.ColSymbology.Item(pIndex)

            If TypeOf lObj Is profileSymbology Then
                chartProperties = cControl.ColSymbology.Item(pIndex)

                Dim lObj2 As Object
                lObj2 = cControl.ColProfiles.Item(pIndex)

                If TypeOf lObj2 Is Profile Then
                    Dim pForm As New frmETS_ProfileOptions(Me)
                    pForm.initProfileProperties(chartProperties)
                    pForm.Location = ChildPt
                    Select Case pForm.ShowDialog
                        Case Windows.Forms.DialogResult.OK
                            Me.Refresh()
                    End Select
                Else
                    Dim lObj3 As Object
                    lObj3 = cControl.ColProfiles.Item(pIndex)
                    If TypeOf lObj3 Is pInter Then
                        Dim interProfile As pInter
                        interProfile = cControl.ColProfiles.Item(pIndex)
                        ' Only these two Type strings open a dialog; a pInter with any other Type
                        ' opens nothing.
                        If interProfile.Type = "Point profile" Then
                            Dim pFormIP As New frmETS_InterPointOptions(Me)
                            pFormIP.initInterPointProperties(chartProperties)
                            pFormIP.Location = ChildPt
                            If pFormIP.ShowDialog = Windows.Forms.DialogResult.OK Then
                                Me.Refresh()
                            End If
                        ElseIf interProfile.Type = "Interval profile" Then
                            Dim pFormIL As New frmETS_InterLineOptions(Me)
                            pFormIL.initInterLineProperties(chartProperties)
                            pFormIL.Location = ChildPt
                            If pFormIL.ShowDialog = Windows.Forms.DialogResult.OK Then
                                Me.Refresh()
                            End If
                        End If
                    Else
                        Dim lObj4 As Object
                        lObj4 = cControl.ColProfiles.Item(pIndex)

                        If TypeOf lObj4 Is pPoint Then
                            Dim pointProfile As pPoint
                            pointProfile = cControl.ColProfiles.Item(pIndex)
                            Dim pFormP As New frmETS_PointPointOptions(Me, pIndex)

                            pFormP.Location = ChildPt
                            Select Case pFormP.ShowDialog
                                Case Windows.Forms.DialogResult.OK
                                    Me.Refresh()
                            End Select
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".showChartPropertiesAsync", False)
        End Try
    End Sub

    ''' <summary>
    ''' Rotates the current polyline clockwise by the configured angle about its own FromPoint,
    ''' which therefore stays fixed, then redraws the selected profile.
    ''' </summary>
    Private Sub RotateClockwiseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotateClockwiseButton.Click

        Try

            ' Degrees to radians, with the sign flipped. At 15 degrees this is about -0.2618. The
            ' clockwise and counterclockwise handlers differ only in this sign.
            Dim dAngle As Double = AppSettingsModule.Settings.VisRotationAngle * -1 * Math.PI / 180.0
            Dim pPoint As IPoint
            pPoint = _currentPolyline.FromPoint

            Dim pTransform2D As ITransform2D
            pTransform2D = _currentPolyline
            ' ITransform2D.Rotate changes the geometry in place; a positive angle turns
            ' counterclockwise, which is why the angle is negated above.
            pTransform2D.Rotate(pPoint, dAngle)
            _currentPolyline = pTransform2D
            Call Me.RefreshSelectedProfile()
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".lineLeft", False)
        End Try

    End Sub

    Private Sub RotateCounterclockwiseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RotateCounterclockwiseButton.Click

        Try

            ' No sign flip here, so the same setting turns the line counterclockwise.
            Dim dAngle As Double = AppSettingsModule.Settings.VisRotationAngle * Math.PI / 180.0

            Dim pPoint As IPoint
            pPoint = _currentPolyline.FromPoint

            Dim pTransform2D As ITransform2D
            pTransform2D = _currentPolyline
            pTransform2D.Rotate(pPoint, dAngle)
            _currentPolyline = pTransform2D
            Call Me.RefreshSelectedProfile()

        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".lineRight", False)
        End Try

    End Sub

    ''' <summary>
    ''' Turns the line through a full circle in steps of the configured angle, redrawing after each
    ''' step, until the turn is done or StopSpinClick sets IsBusy.
    ''' </summary>
    Private Sub SpinClockwiseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpinClockwiseButton.Click

        Try

            Dim dAngle As Double = AppSettingsModule.Settings.VisRotationAngle * -1 * Math.PI / 180.0
            Dim pPoint As IPoint
            pPoint = _currentPolyline.FromPoint

            ' Clearing the flag first stops an earlier stop request from ending this spin before
            ' its first step.
            AppGlobals.IsBusy = False

            Dim intCntSteps As Integer
            ' CType rounds the quotient to the nearest integer, and halves to even. An angle of 15
            ' gives 24 steps and exactly one turn; 7 gives 51 steps, ending at 357 degrees; 144
            ' gives 2.5, which rounds to 2.
            intCntSteps = CType(360 / AppSettingsModule.Settings.VisRotationAngle, Integer)

            For intNextStep As Integer = 1 To intCntSteps
                If AppGlobals.IsBusy Then
                    Exit For
                Else
                    Dim pTransform2D As ITransform2D
                    pTransform2D = _currentPolyline
                    pTransform2D.Rotate(pPoint, dAngle)
                    _currentPolyline = pTransform2D
                    Call Me.RefreshSelectedProfile()
                    ' DoEvents lets the stop button's click run between steps; without it, IsBusy
                    ' could not change while the loop is running.
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".LineUpFullButton_Click", False)
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of SpinClockwiseClick with a positive angle.
    ''' </summary>
    Private Sub SpinCounterclockwiseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpinCounterclockwiseButton.Click

        Try

            Dim dAngle As Double = AppSettingsModule.Settings.VisRotationAngle * Math.PI / 180.0
            Dim pPoint As IPoint
            pPoint = _currentPolyline.FromPoint

            AppGlobals.IsBusy = False

            Dim intCntSteps As Integer
            intCntSteps = CType(360 / AppSettingsModule.Settings.VisRotationAngle, Integer)

            For intNextStep As Integer = 1 To intCntSteps
                If AppGlobals.IsBusy Then
                    Exit For
                Else
                    Dim pTransform2D As ITransform2D
                    pTransform2D = _currentPolyline
                    pTransform2D.Rotate(pPoint, dAngle)
                    _currentPolyline = pTransform2D
                    Call Me.RefreshSelectedProfile()
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".LineDownFullButton_Click", False)
        End Try

    End Sub

    ''' <summary>
    ''' Takes effect at the next step check in either spin loop; the step already in progress still
    ''' completes.
    ''' </summary>
    Private Sub StopSpinClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StopSpinButton.Click

        AppGlobals.IsBusy = True

    End Sub

    Private Sub UpdateVisibilityClick(sender As Object, e As EventArgs) Handles VisExtentButton.Click
        Try
            Call Me.updateVisibility()
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".UpdateVisButtonClick", False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the cross-section one EndDistance along ProfileLine, capped at its length. This needs
    ''' the ProfileLine that CrossSectionClick set.
    ''' </summary>
    Private Sub StepForwardClick(sender As Object, e As EventArgs) Handles MoveNextButton.Click
        Try
            Dim fLen As Double = AppGlobals.ProfileLine.Length

            ' With length 1000, a step of 50 and an offset of 980, the sum 1030 exceeds the
            ' length, so the offset becomes exactly 1000.
            If (AppGlobals.ProfileOffset + AppGlobals.EndDistance) > fLen Then
                AppGlobals.ProfileOffset = fLen
            Else
                AppGlobals.ProfileOffset = (AppGlobals.ProfileOffset + AppGlobals.EndDistance)
            End If

            Call ET_Refresh_Profile()
            Me.UpdateButtonStates()
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".animateForwardAuto", False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the cross-section back one EndDistance, never below 0.
    ''' </summary>
    Private Sub StepBackClick(sender As Object, e As EventArgs) Handles MovePreviousButton.Click
        Try

            'Calculate Intervall
            If ((AppGlobals.ProfileOffset - AppGlobals.EndDistance)) <= 0 Then
                AppGlobals.ProfileOffset = 0
            Else
                AppGlobals.ProfileOffset = (AppGlobals.ProfileOffset - AppGlobals.EndDistance)
            End If

            Call ET_Refresh_Profile()
            Me.UpdateButtonStates()
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".animateBackwardAuto", False)
        End Try
    End Sub

    ''' <summary>
    ''' Steps forward repeatedly until the offset reaches the profile length. IsProfileVisible
    ''' serves as the pause flag, which StopPlaybackClick sets through DoEvents. EndDistance must be
    ''' positive for the offset ever to reach the end.
    ''' </summary>
    Private Sub PlayForwardClick(sender As Object, e As EventArgs) Handles MoveLastButton.Click

        Try

            Dim fLen As Double = AppGlobals.ProfileLine.Length
            ' Clearing the flag first means an earlier pause does not end this run at once.
            AppGlobals.IsProfileVisible = False

            PauseAnimationButton.Enabled = True

            Do Until (AppGlobals.ProfileOffset >= fLen)

                ' The check comes before each step. On pause the sub returns without calling
                ' UpdateButtonStates, because the pause handler has already done so.
                If AppGlobals.IsProfileVisible = True Then
                    PauseAnimationButton.Enabled = False

                    Exit Sub
                End If

                ' The cap sets the offset to exactly fLen, which makes the loop condition true on
                ' the next pass.
                If (AppGlobals.ProfileOffset + AppGlobals.EndDistance) > fLen Then
                    AppGlobals.ProfileOffset = fLen
                Else
                    AppGlobals.ProfileOffset = (AppGlobals.ProfileOffset + AppGlobals.EndDistance)
                End If

                Call ET_Refresh_Profile()
                Call System.Windows.Forms.Application.DoEvents()

            Loop

            Call Me.UpdateButtonStates()
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".animateForwardFullLeftToRight", False)
        End Try
    End Sub

    'Animation Button clicks
    Private Sub PlayBackClick(sender As Object, e As EventArgs) Handles MoveFirstButton.Click
        Try

            AppGlobals.IsProfileVisible = False
            PauseAnimationButton.Enabled = True

            Do Until AppGlobals.ProfileOffset <= 0

                If AppGlobals.IsProfileVisible = True Then
                    PauseAnimationButton.Enabled = False

                    Exit Sub
                End If

                'Calculate Intervall
                If ((AppGlobals.ProfileOffset - AppGlobals.EndDistance)) <= 0 Then
                    AppGlobals.ProfileOffset = 0
                Else
                    AppGlobals.ProfileOffset = (AppGlobals.ProfileOffset - AppGlobals.EndDistance)
                End If
                Call ET_Refresh_Profile()
                Call System.Windows.Forms.Application.DoEvents()

            Loop

            Call Me.UpdateButtonStates()
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".animateBackwardFullRightToLeft", False)
        End Try
    End Sub

    ''' <summary>
    ''' Ends any running play loop at its next check. The offset is kept, so stepping or playing
    ''' resumes from the same place.
    ''' </summary>
    Private Sub StopPlaybackClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseAnimationButton.Click
        Try
            AppGlobals.IsProfileVisible = True
            Call Me.UpdateButtonStates()
        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".StopAnimation", False)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the animation: it stops any play loop, zeroes the distances, hides the toolbar,
    ''' replaces the animation graphics with the full profile line and rebuilds the profile along
    ''' that whole line.
    ''' </summary>
    Private Sub StopAnimationClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopAnimationButton.Click

        Try

            ' The line is captured before ProfileLine is cleared below, because it is needed for
            ' both the redraw and newProfile.
            Dim pLine As IPolyline = AppGlobals.ProfileLine
            AppGlobals.IsProfileVisible = True
            AppGlobals.ProfileOffset = 0
            AppGlobals.StartDistance = 0
            AppGlobals.EndDistance = 0
            Me.AnimationToolStrip.Visible = False

            Call ETS_DeleteGraphicElements("CrosSectionProfile", True, False)
            Call ETS_DeleteGraphicElements("ProfileLine", True, False)
            ' The full line is redrawn under the cross-section tag, so the next CrossSectionClick
            ' deletes it along with any older cross-section graphics.
            Call ETS_DrawPolyline(pLine, True, "CrosSectionProfile", 16711680, 1, 0)

            AppGlobals.ProfileLine = Nothing
            bAnimation = False
            newProfile(pLine)

        Catch ex As Exception
            Call ET_WriteLogEntry(ERR_MESSAGE + ex.Message + ET_GetVerString(), Me.Name + ".StopAnimationReset", False)
        End Try

    End Sub

End Class
End Namespace
