' Hosts a profile chart window: it builds elevation and visibility profiles along a polyline
' picked on the map and shows them in a chart control next to a tree list of layers. newProfile
' refreshes every layer already listed in the chart, surfaces first and then interfaces and
' points, while newVisibilityProfile and LoadSelectedProfile replace the chart contents with the
' one profile named in AppGlobals.ProfileName. RefreshSelectedProfile later regenerates that same
' profile from the stored name and polyline. The toolbar handlers switch the chart's active tool
' and cursor, and the resize handlers share the _chartVisible flag to lay out the chart beside or
' without the tree.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports Microsoft.Win32

Imports FenlaNia.ZalsaZo
Imports RasterTools

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.ArcMapUI
Imports BrightIdeasSoftware


Namespace FenlaNia
Partial Public Class frmETS_Profile
    Inherits System.Windows.Forms.Form

#Region "Layout"
    Friend WithEvents SeparatorFour2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SeparatorFive2 As System.Windows.Forms.ToolStripSeparator

    '######################################
    'Einstellungen
    '######################################
    Friend WithEvents ProfileSettingsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LosSettingsMenu As System.Windows.Forms.ToolStripMenuItem

    'toolstripbuttons
    Friend WithEvents ZoomInFixedButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ZoomOutFixedButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SeparatorTwo As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MeasureButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MeasureTextBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ShowDataPointsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VisExtentButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents AniExtentButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveProfileSymbologyMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Chart control whose collections ColProfiles, colNames and ColLabelPoints hold the state that
    ''' every profile method here reads and rewrites.
    ''' </summary>
    Public WithEvents cControl As ZalsaZo.chartControl
#End Region

    ''' <summary>
    ''' Polyline of the last profile built; LoadSelectedProfile and RefreshSelectedProfile generate
    ''' from it, so it must be set before they run.
    ''' </summary>
    Private _currentPolyline As IPolyline
    ''' <summary>
    ''' Compared with the orientation-profile resource text to decide whether newProfile or
    ''' newVisibilityProfile may run; the two methods refuse opposite cases.
    ''' </summary>
    Private _profileType As String
    ''' <summary>
    ''' Set by ResizeChartPanel from the tree list's visibility and reused by OnResize to pick the
    ''' same layout.
    ''' </summary>
    Private _chartVisible As Boolean
    ''' <summary>
    ''' Holds the value returned by SetWindowLong in SetOwnerWindow.
    ''' </summary>
    Private _previousWindowStyle As Long
    ''' <summary>
    ''' Copy of AppGlobals.ProfileName taken by LoadSelectedProfile, so a later refresh regenerates
    ''' the same profile even if the global changes.
    ''' </summary>
    Private _selectedProfileName As String
    ''' <summary>
    ''' When True, newProfile keeps the global profile state, the animation toolbar and the chart
    ''' extent as they are.
    ''' </summary>
    Public bAnimation As Boolean

    Public ReadOnly Property pPolyline() As IPolyline
        Get
            Return _currentPolyline
        End Get
    End Property

    Public ReadOnly Property DisplayType() As String
        Get
            Return _profileType
        End Get
    End Property

    ''' <summary>
    ''' Starts a visibility profile for a new polyline, but only when the form is in
    ''' orientation-profile mode; otherwise the user gets a message and nothing changes.
    ''' </summary>
    Public Sub newVisibilityProfile(ByVal pPolyline As IPolyline)
        Try
            If _profileType <> My.Resources.msgTypeOrientationProfile Then
                MsgBox(My.Resources.msgVisProfileError, MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            ' A Nothing polyline leaves the previous line and chart untouched.
            If pPolyline Is Nothing Then
                Exit Sub
            Else
                _currentPolyline = pPolyline
            End If

            LoadSelectedProfile()

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessToVisSettings, False)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes every profile already registered in the chart for a new polyline, reusing each
    ''' profile object in place so its settings and tree entry survive. Surfaces are done in a first
    ''' pass because the second pass reads surface profiles back from ColProfiles to set interface
    ''' heights.
    ''' </summary>
    Public Sub newProfile(ByVal pPolyline As IPolyline)
        Dim pProfile As Profile
        Dim profileObject As Object
        Dim layer As layerDef
        Dim name As String
        Dim profileCollection As Collection

        Dim pZAware As IZAware
        Dim surface As Profile
        Dim pPointProf As Profile
        Dim pointList As List(Of profPoint)
        Dim Vline0 As profPoint
        Dim Vline1 As profPoint
        Dim leftStation As profPoint
        Dim rightStation As profPoint

        Dim pInter As pInter
        Dim sCol As List(Of sInter)
        Dim sProf As Profile

        Dim linePoint As pPoint
        Dim sPointCol As List(Of sPoint)
        Dim stackedHeight As Integer
        Dim tempMin As Double
        Dim tempMax As Double
        Dim lowHeight As Double
        Dim highHeight As Double
        Dim sPoint As sPoint

        Try
            ' Regular profiles are refused while the form shows an orientation profile, the
            ' reverse of newVisibilityProfile.
            If _profileType = My.Resources.msgTypeOrientationProfile Then
                MsgBox(My.Resources.msgProfileError, MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            If pPolyline Is Nothing Then Exit Sub
            profileCollection = New Collection
            pZAware = CType(pPolyline, IZAware)

            ' ##############################################
            ' calculate extent profiles
            ' ##############################################
            For Each layer In cControl.colNames

                name = layer.pName
                ' colNames supplies the order and names; ColProfiles, keyed by the same name,
                ' holds the object whose type decides the branch.
                profileObject = cControl.ColProfiles.Item(name)

                If TypeOf (profileObject) Is Profile Then
                    pProfile = CType(profileObject, Profile)

                    ' Layers whose type is the surface-extent resource text get the default
                    ' visibility profile; every other Profile gets an extent profile for its own
                    ' name.
                    If pProfile.Type <> My.Resources.msgTextSurfaceExtent Then
                        surface = ProfileGenerator.ET_GetExtentProfile(name, pPolyline)
                        ' Only the points and ranges are copied from the new result, so the
                        ' existing object keeps its name, type and display settings.
                        If surface IsNot Nothing Then
                            pProfile.pointList = surface.pointList
                            pProfile.MinStationing = surface.MinStationing
                            pProfile.MaxStationing = surface.MaxStationing
                            pProfile.MinHeight = surface.MinHeight
                            pProfile.MaxHeight = surface.MaxHeight
                        Else
                            'support vertical line
                            pointList = New List(Of profPoint)
                            Vline0.Station = 0
                            Vline0.Height = -1000000000
                            Vline0.Type = 1 '[only legend]
                            pointList.Add(Vline0)

                            Vline1.Station = pPolyline.Length
                            Vline1.Height = -1000000000
                            Vline1.Type = 1 '[only legend]
                            pointList.Add(Vline1)

                            pProfile.pointList = pointList
                            pProfile.MinStationing = 0
                            pProfile.MaxStationing = pPolyline.Length
                            ' Min above max leaves the height range inverted, marking the layer as
                            ' having no real heights.
                            pProfile.MinHeight = 999999999
                            pProfile.MaxHeight = -999999999
                        End If
                    Else 'default visibility profile
                        pPointProf = ProfileGenerator.ET_GetVisibilityProfile(pPolyline)
                        If pPointProf IsNot Nothing Then
                            pProfile.pointList = pPointProf.pointList
                            pProfile.MinStationing = pPointProf.MinStationing
                            pProfile.MaxStationing = pPointProf.MaxStationing
                            pProfile.MinHeight = pPointProf.MinHeight
                            pProfile.MaxHeight = pPointProf.MaxHeight
                        Else
                            ' Same two-point fallback as for extent profiles, here for a missing
                            ' visibility profile.
                            pointList = New List(Of profPoint)
                            leftStation.Station = 0
                            leftStation.Height = -1000000000
                            leftStation.Type = 1 '[only legend]
                            pointList.Add(leftStation)

                            rightStation.Station = (pPolyline.Length)
                            rightStation.Height = -1000000000
                            rightStation.Type = 1 '[only legend]
                            pointList.Add(rightStation)

                            pProfile.pointList = pointList
                            pProfile.MinStationing = 0
                            pProfile.MaxStationing = pPolyline.Length
                            pProfile.MinHeight = 999999999
                            pProfile.MaxHeight = -999999999
                        End If
                    End If

                End If
            Next

            ' ##############################################
            ' calculate interface profiles
            ' ##############################################
            For Each layer In cControl.colNames

                name = layer.pName
                profileObject = cControl.ColProfiles.Item(name)

                If TypeOf (profileObject) Is pInter Then
                    pInter = CType(profileObject, pInter)
                    sCol = ProfileGenerator.ET_GetInterfaceProfile(pPolyline, name, pInter.NameField)
                    pInter.pointList = sCol

                    ' pInter.Surface names a surface profile in ColProfiles; it must be present
                    ' there and be a Profile, or the cast fails and the whole update is logged as
                    ' an error.
                    sProf = CType(cControl.ColProfiles.Item(pInter.Surface), ZalsaZo.Profile)
                    ProfileGenerator.ETSetInterfaceHeights(pInter, sProf)

                ' ##############################################
                ' points
                ' ##############################################
                ElseIf TypeOf (profileObject) Is pPoint Then
                    linePoint = CType(profileObject, pPoint)
                    ' Point profiles are built from the layer's own settings: surface name, name
                    ' field, buffer, type, elevation type, stacking and definition list.
                    sPointCol = ProfileGenerator.ET_GetPointsProfile(pPolyline, name, linePoint.Surface, linePoint.NameField, linePoint.Buffer, linePoint.Type, linePoint.elevationType, linePoint.bStacked, linePoint.definitionList)
                    linePoint.pointList = sPointCol

                    stackedHeight = 0

                    ' Start values are inverted so the first valid point replaces both.
                    tempMin = 999999999
                    tempMax = -999999999
                    '##################
                    'Boolean
                    '##################
                    If sPointCol.Count > 0 Then
                        For Each sPoint In sPointCol
                            ' Points with either height at -1000000000 are left out of the range.
                            ' For pHeight 120 and bHeight 95 the low value is 95 and the high
                            ' value 120.
                            If Not sPoint.pHeight = -1000000000 And Not sPoint.bHeight = -1000000000 Then
                                lowHeight = Math.Min(sPoint.bHeight, sPoint.pHeight)
                                highHeight = Math.Max(sPoint.bHeight, sPoint.pHeight)

                                If lowHeight < tempMin Then
                                    tempMin = lowHeight
                                End If

                                If highHeight > tempMax Then
                                    tempMax = highHeight
                                End If
                            End If
                        Next
                        ' If no point had valid heights, tempMin is still at its start value and
                        ' the range is stored as -1000000000, the missing-height marker.
                        Select Case tempMin
                            Case Is = 999999999
                                linePoint.MinHeight = -1000000000
                            Case Else
                                linePoint.MinHeight = tempMin
                        End Select
                        Select Case tempMax
                            Case Is = -999999999
                                linePoint.MaxHeight = -1000000000
                            Case Else
                                linePoint.MaxHeight = tempMax
                        End Select
                    Else
                        linePoint.MinHeight = -1000000000
                        linePoint.MaxHeight = -1000000000
                    End If


                End If
            Next

            ' A fresh, non-animated profile resets the global offset and distances, hides the
            ' animation toolbar, clears the stored profile line and removes transect point
            ' graphics from the map.
            If Not bAnimation Then
                AppGlobals.IsProfileVisible = True
                AppGlobals.ProfileOffset = 0
                AppGlobals.StartDistance = 0
                AppGlobals.EndDistance = 0

                AnimationToolStrip.Visible = False
                AppGlobals.ProfileLine = Nothing
                MapDrawingHelpers.ETS_DeleteGraphicElements(My.Resources.lyrTransectPoint, True, False)
            End If

            _currentPolyline = pPolyline

            ' Label points belong to the previous line and are cleared on every run, animated or
            ' not.
            cControl.ColLabelPoints.Clear()

            ' The chart extent is only recomputed outside animation, so animation frames keep the
            ' current extent.
            If Not bAnimation Then
                cControl.calculateExtent()
                cControl.configExtent()
            End If

            ProfileTreeList.RefreshObjects(cControl.colNames)

            Me.Refresh()

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessProfile, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the chart contents with the single profile named in AppGlobals.ProfileName, built
    ''' along _currentPolyline, and draws the chart's visibility collection on the map.
    ''' </summary>
    Friend Sub LoadSelectedProfile()
        Dim pProfile As Profile
        Dim ExtentName As String

        Try
            ExtentName = AppGlobals.ProfileName
            _selectedProfileName = AppGlobals.ProfileName

            pProfile = ProfileGenerator.ET_GetExtentProfile(ExtentName, _currentPolyline)
            ' If generation fails the method leaves before clearing, so the old chart stays on
            ' screen.
            If pProfile Is Nothing Then Exit Sub

            cControl.ColProfiles.Clear()
            cControl.colNames.Clear()
            cControl.ColLabelPoints.Clear()

            ' The profile is stored under its own name, the key RefreshSelectedProfile later
            ' removes.
            cControl.ColProfiles.Add(pProfile, pProfile.Name)
            ' Chart configuration runs before analyzeProfile, and configExtent after it.
            cControl.configChart()

            cControl.analyzeProfile(pProfile)
            cControl.configExtent()

            ProfileTreeList.Roots = cControl.colNames
            ' Assumes the tree has at least one item after taking colNames as roots; with none,
            ' the indexer throws and the error is logged.
            ProfileTreeList.RefreshItem((ProfileTreeList.Items.Item(0)))
            ProfileTreeList.Invalidate()

            MapDrawingHelpers.ETS_DrawVisibilityOnMap(_currentPolyline, cControl.visCollection)
            Me.Refresh()
        Catch ex As Exception
            Dim Message As Boolean = LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessToVisSettings, False)
        End Try
    End Sub

    ''' <summary>
    ''' Regenerates the profile from the stored name and polyline and swaps it into ColProfiles
    ''' without clearing the other collections or calling configExtent.
    ''' </summary>
    Friend Sub RefreshSelectedProfile()
        Dim pProfile As Profile
        Dim ExtentName As String

        Try
            ExtentName = _selectedProfileName
            pProfile = ProfileGenerator.ET_GetExtentProfile(ExtentName, _currentPolyline)
            If pProfile Is Nothing Then Exit Sub

            ' Remove comes first because a VB Collection rejects a second item with the same key;
            ' if the key is not present, Remove throws and the error is logged instead.
            cControl.ColProfiles.Remove(pProfile.Name)
            cControl.ColProfiles.Add(pProfile, pProfile.Name)
            cControl.analyzeProfile(pProfile)

            MapDrawingHelpers.ETS_DrawVisibilityOnMap(_currentPolyline, cControl.visCollection)
            Me.Refresh()
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessToVisSettings, False)
        End Try
    End Sub

#Region "profile toolbar"
    ''' <summary>
    ''' Calls SetWindowLong on this form's handle with the ArcMap application window handle and
    ''' keeps the returned value.
    ''' </summary>
    Private Sub SetOwnerWindow(ByVal sender As Object, ByVal e As System.EventArgs)
        'Get application hWnd
        Dim pApp As IApplication
        Try
            pApp = CType(ElevationTools.MxApplication, IApplication)
            _previousWindowStyle = AppGlobals.SetWindowLong(Me.Handle.ToInt32, -8, pApp.hWnd)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessApp, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the chart from the tree list's visibility and stores that state for OnResize. With
    ''' a visible tree 200 wide in an 800x600 client area, the chart sits at (200, 25) with size
    ''' 600x575; without it, at (1, 25) and full width.
    ''' </summary>
    Private Sub ResizeChartPanel(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim splitterTop As Integer

        Try
            _chartVisible = ProfileTreeList.Visible

            If _chartVisible Then
                splitterTop = ProfileTreeList.Width
                cControl.Location = New System.Drawing.Point(splitterTop, 25)
                cControl.Size = New System.Drawing.Size(ClientSize.Width - splitterTop, ClientSize.Height - 25)
            Else
                cControl.Location = New System.Drawing.Point(1, 25)
                cControl.Size = New System.Drawing.Size(ClientSize.Width, ClientSize.Height - 25)
            End If

            ' The status bar shows the chart's current z scaling, formatted with the resource
            ' format string.
            StatusLabel.Text = My.Resources.msgZScaling & cControl.zScale.ToString(My.Resources.formatThousand)
            ProfileTreeList.Roots = cControl.colNames
            ProfileTreeList.BuildList()
            cControl.Refresh()
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessProfile, False)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the chart layout from ResizeChartPanel, using the cached _chartVisible flag instead
    ''' of reading the tree list again.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        Dim splitterTop As Integer

        Try
            MyBase.OnResize(e)
            ' Resize can be raised before the chart control is assigned, so layout is skipped
            ' until it exists.
            If cControl IsNot Nothing Then
                If _chartVisible Then
                    splitterTop = ProfileTreeList.Width
                    cControl.Location = New System.Drawing.Point(splitterTop, 25)
                    cControl.Size = New System.Drawing.Size(ClientSize.Width - splitterTop, ClientSize.Height - 25)
                Else
                    cControl.Location = New System.Drawing.Point(1, 25)
                    cControl.Size = New System.Drawing.Size(ClientSize.Width, ClientSize.Height - 25)
                End If

                StatusLabel.Text = My.Resources.msgZScaling & cControl.zScale.ToString(My.Resources.formatThousand)
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessResize, False)
        End Try
    End Sub

    ''' <summary>
    ''' Makes zoom-in the chart's active tool. All buttons on the main toolbar are unchecked first,
    ''' so only the chosen tool appears pressed.
    ''' </summary>
    Private Sub ActivateZoomInTool(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomInButton.Click
        Dim ms As System.IO.MemoryStream
        Dim Button As ToolStripButton

        Try
            cControl.Tool = My.Resources.strZoomIn
            For Each toolItem As Object In MainToolStrip.Items
                If TypeOf toolItem Is ToolStripButton Then
                    Button = CType(toolItem, ToolStripButton)
                    Button.CheckState = CheckState.Unchecked
                End If
            Next
            ZoomInButton.CheckState = CheckState.Checked

            ' The measure text box is hidden whenever a tool other than measure is picked.
            MeasureTextBox.Visible = False
            ' The cursor is built from the byte data in ImageResources, read through a memory
            ' stream.
            ms = New System.IO.MemoryStream(ImageResources.cursorZoomIn)
            cControl.Cursor = New Cursor(ms)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessZoomin, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the zoom-in tool: set the chart tool, check only this button, hide the
    ''' measure box and load the matching cursor from resource bytes.
    ''' </summary>
    Private Sub ActivateZoomOutTool(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomOutButton.Click
        Dim ms As System.IO.MemoryStream
        Dim Button As ToolStripButton

        Try
            cControl.Tool = My.Resources.strZoomOut
            For Each toolItem As Object In MainToolStrip.Items
                If TypeOf toolItem Is ToolStripButton Then
                    Button = CType(toolItem, ToolStripButton)
                    Button.CheckState = CheckState.Unchecked
                End If
            Next
            ZoomOutButton.CheckState = CheckState.Checked

            MeasureTextBox.Visible = False
            ms = New System.IO.MemoryStream(ImageResources.cursorZoomOut)
            cControl.Cursor = New Cursor(ms)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessZoomOut, False)
        End Try
    End Sub

    ''' <summary>
    ''' Pan uses the built-in hand cursor rather than a resource cursor.
    ''' </summary>
    Private Sub ActivatePanTool(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanButton.Click
        Dim Button As ToolStripButton

        Try
            cControl.Tool = My.Resources.strPan
            For Each toolItem As Object In MainToolStrip.Items
                If TypeOf toolItem Is ToolStripButton Then
                    Button = CType(toolItem, ToolStripButton)
                    Button.CheckState = CheckState.Unchecked
                End If
            Next
            PanButton.CheckState = CheckState.Checked
            MeasureTextBox.Visible = False
            cControl.Cursor = Cursors.Hand
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessMeasure, False)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves the zoom behaviour to the chart control's zoomAll.
    ''' </summary>
    Private Sub ZoomAllClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomToFullExtentButton.Click
        Try
            cControl.zoomAll()
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessZoomout, False)
        End Try
    End Sub

    ''' <summary>
    ''' Zooms about the centre of the chart pane with a factor of 1.1 on both axes, then repaints
    ''' the form.
    ''' </summary>
    Private Sub ZoomInOneStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomInFixedButton.Click
        Try
            cControl.zoomAtPoint(cControl.chartPane.midX, cControl.chartPane.midY, 1.1F, 1.1F)
            Me.Refresh()
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(My.Resources.MsgErrNr & ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & My.Resources.msgProcessZoomin, False)
        End Try
    End Sub
#End Region

End Class
End Namespace
