' Handles the profile window's menu commands. Each Click handler gathers candidate names from the
' map layers and from the entries already held in cControl.colNames, opens a modal dialog, and
' acts on its result. The add-surface and add-layer commands turn the user's choice into a profile
' object, built by ProfileGenerator from the shared _currentPolyline, and pass it to
' addNewProfile. The save, statistics and export dialogs are instead handed that same polyline
' plus the names of entries whose pType matches resource 69383. The sample-distance command stores
' a new spacing in the application settings and rebuilds the current profile according to
' _profileType.
Imports System.Math
Imports System.IO

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Imports FenlaNia.ZalsaZo
Imports RasterTools

Namespace FenlaNia
Partial Public Class frmETS_Profile
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Offers each surface layer not yet shown in the chart, plus the polyline's own Z entry when the
  ''' polyline is Z aware, and adds the chosen one as a new profile. Names are compared as plain
  ''' strings, so any layer whose name equals an existing pName is left out of the list.
  ''' </summary>
  Private Sub AddSurfaceProfileClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles AddSurfaceProfileMenuItem.Click

    Try
      'Choices : add a surface
      '*********************
      Dim lItems As Collection = LayerQueries.ET_GfenlaNiaLayers(EmbeddedResources.GetString(71079), False, 0)
      Dim ldSurfaces As New List(Of String)
      ' A null result and an empty collection end the same way: the same message and no dialog.
      If lItems Is Nothing Then
        Dim xy1 As MsgBoxResult = MsgBox(EmbeddedResources.GetString(96044))
        Exit Sub
      End If
      If lItems.Count = 0 Then
        MsgBox(EmbeddedResources.GetString(96044))
        Exit Sub
      End If

      ' The Collection is 1-based, hence the loop from 1 to Count; a candidate is kept only if no
      ' layerDef in colNames has the same pName.
      For i As Integer = 1 To lItems.Count
        Dim bFound As Boolean = False
        For Each ldef As layerDef In Me.cControl.colNames
          If lItems(i).ToString = ldef.pName Then
            bFound = True
            Exit For
          End If
        Next
        If bFound = False Then ldSurfaces.Add(lItems(i).ToString)
      Next

      ' The polyline is read through IZAware; the entry named by resource 94370 is offered only
      ' when the polyline carries Z values and no chart entry of that name exists yet.
      Dim zd As IZAware = _currentPolyline
      If zd.ZAware = True Then
        Dim bZ As Boolean = False
        For Each ldef As layerDef In Me.cControl.colNames
          If ldef.pName = EmbeddedResources.GetString(94370) Then
            bZ = True
            Exit For
          End If
        Next
        If bZ = False Then ldSurfaces.Add(EmbeddedResources.GetString(94370))
      End If

      ' Reached when every surface is already charted and no Z entry applies.
      If ldSurfaces.Count = 0 Then
        Dim rslt10 As MsgBoxResult = MsgBox(EmbeddedResources.GetString(96044))
        Exit Sub
      End If

      Dim surfaceName As String = String.Empty
      Using pForm As New frmETS_AddSurface(Me)
      pForm.profNames = ldSurfaces
      Dim pt As System.Drawing.Point
      ' The dialog opens 20 pixels right of and 40 below the form's corner, clamped at the screen
      ' origin; a form at (-30, 10) puts the dialog at (0, 50).
      pt = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)
      If pt.X < 0 Then pt.X = 0
      If pt.Y < 0 Then pt.Y = 0
      pForm.Location = pt
      If pForm.ShowDialog = Windows.Forms.DialogResult.OK Then
        surfaceName = pForm.SurfaceComboBox.Text
        Dim pProf As Profile
        ' Choosing the entry named by resource 94370 builds the profile from the polyline alone
        ' via getZProfile; any other name is passed with the polyline to gfenlaNiaProfile.
        If surfaceName <> EmbeddedResources.GetString(94370) Then
          pProf = ProfileGenerator.gfenlaNiaProfile(surfaceName, _currentPolyline)
        Else
          pProf = ProfileGenerator.getZProfile(_currentPolyline)
        End If
        ' If the generator returns Nothing, nothing is added and no message is shown.
        If pProf IsNot Nothing Then addNewProfile(pProf)
      End If
      End Using

    Catch ex As Exception
      ' Failures are logged rather than shown: the entry combines a resource prefix, the exception
      ' message and the version string, and the procedure name is the form name plus a per-handler
      ' suffix.
      Dim pMsg As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(96238)
      Dim bMsgBox As Boolean = False
      Dim bWrite As Boolean = LogFile.ET_WriteLogEntry(pMsg, sProc, bMsgBox)
    End Try

  End Sub

  ''' <summary>
  ''' Profiles a feature layer along the current polyline. Polygon and polyline layers yield an
  ''' sInter list wrapped in pInter, point layers yield an sPoint list wrapped in pPoint, and either
  ''' object carries the dialog settings into addNewProfile.
  ''' </summary>
  Private Sub AddLayerProfileClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles AddLayerProfileMenuItem.Click

    Dim itemName As String
    Try
      itemName = EmbeddedResources.GetString(50059)
      Dim lItems As Collection = LayerQueries.ET_GetFeatureLayers(itemName, False)
      If lItems Is Nothing Then
        Dim xy1 As MsgBoxResult = MsgBox(EmbeddedResources.GetString(96279))
        Exit Sub
      End If
      If lItems.Count = 0 Then
        MsgBox(EmbeddedResources.GetString(96279))
        Exit Sub
      End If

      ' Existing chart entries are split by pType: those matching resource 69383 become the
      ' surface choices in the dialog, and all others are layers already profiled, which are kept
      ' out of the layer list below.
      Dim pListProf As New List(Of String)
      Dim pListProfN As New List(Of String)
      For Each l In Me.cControl.colNames
        Select Case l.pType
          Case EmbeddedResources.GetString(69383)
            pListProf.Add(l.pName)
          Case Else
            pListProfN.Add(l.pName)
        End Select
      Next

      Dim pListLayer As New List(Of String)
      For i As Integer = 1 To lItems.Count
        If pListProfN IsNot Nothing Then
          If pListProfN.Contains(lItems.Item(i).ToString) = False Then
            pListLayer.Add(lItems.Item(i).ToString)
          End If
        Else
          pListLayer.Add(lItems.Item(i).ToString)
        End If
      Next
      ' If every feature layer is already profiled, the same message as for an empty result is
      ' shown.
      If pListLayer.Count = 0 Then
        Dim xy1 As MsgBoxResult = MsgBox(EmbeddedResources.GetString(96279))
        Exit Sub
      End If

      Dim pForm As New frmETS_AddLayer
      pForm.profNames = pListProf
      pForm.layerNames = pListLayer
      Select Case pForm.ShowDialog
        Case Windows.Forms.DialogResult.OK
          Dim LayerName As String
          Dim surfaceName As String
          Dim HField As String
          Dim DisplayType As String
          Dim bStack As Boolean
          Dim elevationType As String
          Dim bufferSize As Single
          Dim pDef As List(Of graphDefinition)

          LayerName = pForm.cmbLay.Text
          surfaceName = pForm.cmbSurface.Text
          HField = pForm.NameFieldCombo.Text
          DisplayType = pForm.displayType
          elevationType = pForm.ElevationFieldCombo.Text
          ' The text is converted implicitly to Single, so non-numeric text throws and ends in the
          ' Catch below without adding a profile.
          bufferSize = pForm.BufferTextBox.Text
          bStack = pForm.StackedCheckBox.Checked
          pDef = pForm.defList

          Dim pFLayer As IFeatureLayer = LayerQueries.ET_getLayer(LayerName)
          Dim pFC As IFeatureClass = pFLayer.FeatureClass
          Dim pDs As IDataset = pFC
          Dim pWSpace As IWorkspace = pDs.Workspace
          ' sourceName joins the workspace path, a separator string from resources and the
          ' dataset's browse name, and is stored on the profile as its Source.
          Dim sourceName As String = pWSpace.PathName & EmbeddedResources.GetString(3202) & pDs.BrowseName

          ' Shape types other than polygon, polyline and point add nothing, but the form is still
          ' refreshed.
          If pFC.ShapeType = esriGeometryType.esriGeometryPolygon Or pFC.ShapeType = esriGeometryType.esriGeometryPolyline Then
            'PROFILE analysis
            '****************
            Dim sList As List(Of sInter) = ProfileGenerator.getLayerProfile(_currentPolyline, LayerName, HField)
            Dim pInt As New pInter(LayerName)
            pInt.NameField = HField
            ' Type records whether the source features were polygons or polylines, using one
            ' resource string for each.
            Select Case pFC.ShapeType
              Case esriGeometryType.esriGeometryPolygon
                pInt.Type = EmbeddedResources.GetString(3030)
              Case esriGeometryType.esriGeometryPolyline
                pInt.Type = EmbeddedResources.GetString(3047)
            End Select
            pInt.Source = sourceName
            pInt.Surface = surfaceName
            pInt.pointList = sList
            addNewProfile(pInt)

          ElseIf pFC.ShapeType = esriGeometryType.esriGeometryPoint Then
            'get point list along line with possible stacking
            '***********************************************

            Dim sList As List(Of sPoint) = ProfileGenerator.getLayerProfile(_currentPolyline, LayerName, surfaceName, HField, bufferSize, DisplayType, elevationType, bStack, pDef)

            'set object per layer
            '********************
            'per object : buffer of points
            '*****************************
            Dim pPointProf As New pPoint(LayerName)
            pPointProf.NameField = HField
            pPointProf.Type = DisplayType
            pPointProf.Source = sourceName
            pPointProf.Surface = surfaceName
            pPointProf.Buffer = bufferSize
            pPointProf.definitionList = pDef
            pPointProf.elevationType = elevationType
            pPointProf.bStacked = bStack
            pPointProf.pointList = sList

            'get the height limits
            '*********************
            Dim minHeight As Double = 999999999
            ' The limits start at plus and minus 999999999, so any height inside that range
            ' replaces them; points where either height equals -1000000000.0 are skipped.
            Dim maxHeight As Double = -999999999

            If sList.Count > 0 Then
              For Each sp As sPoint In sList
                ' Each accepted point widens the range by the lower and the higher of its two
                ' heights: points with (bHeight 10, pHeight 15) and (12, 8) give MinHeight 8 and
                ' MaxHeight 15.
                If Not (sp.pHeight = -1000000000.0) And Not (sp.bHeight = -1000000000.0) Then
                  Dim dh1 As Double = Min(sp.bHeight, sp.pHeight)
                  Dim dh2 As Double = Max(sp.bHeight, sp.pHeight)
                  If dh1 < minHeight Then minHeight = dh1
                  If dh2 > maxHeight Then maxHeight = dh2
                End If
              Next
              ' If no point passed the test, the starting value is still in place and the limit is
              ' set to -1000000000.0, the same value checked for on the points; an empty list gets
              ' that value for both limits.
              If Not minHeight = 999999999 Then
                pPointProf.MinHeight = minHeight
              Else
                pPointProf.MinHeight = -1000000000.0
              End If
              If Not maxHeight = -999999999 Then
                pPointProf.MaxHeight = maxHeight
              Else
                pPointProf.MaxHeight = -1000000000.0
              End If
            Else
              pPointProf.MinHeight = -1000000000.0
              pPointProf.MaxHeight = -1000000000.0
            End If
            addNewProfile(pPointProf)
          End If
          Me.Refresh()
        Case Else
          Exit Sub
      End Select
    Catch ex As Exception
      itemName = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(96453)
      Dim bMsgBox As Boolean = False
      Call LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try
  End Sub

  ''' <summary>
  ''' Asks for a target layer and, if one is returned, opens the save dialog with that layer's name,
  ''' the current polyline and the names of entries whose pType matches resource 69383. The dialog
  ''' result is not used here.
  ''' </summary>
  Private Sub SaveToLayerClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles SaveProfileInLayerMenuItem.Click

    Try
      Dim pFCList As New List(Of ESRI.ArcGIS.Geometry.esriGeometryType)
      pFCList.Add(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint)
      pFCList.Add(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline)
      ' Only point and polyline geometry types are passed; when Nothing comes back, a message is
      ' shown instead of the dialog.
      Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer = ProfileGenerator.getLayerFromList(pFCList, True, False)
      If pFLayer IsNot Nothing Then
        Dim pForm As New frmETS_SaveInLayer(Me)
        pForm.LayerLabel.Text = pFLayer.Name
        For Each ldef In Me.cControl.colNames
          Select Case ldef.pType
            Case EmbeddedResources.GetString(69383)
              Dim idx As Integer = pForm.SurfaceComboBox.Items.Add(ldef.pName)
          End Select
        Next

        pForm.pPolyline = _currentPolyline
        Dim dlr As DialogResult = pForm.ShowDialog

      Else
        Dim xy1 As MsgBoxResult = MsgBox(EmbeddedResources.GetString(96490))
      End If
    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(96676)
      Dim bMsgBox As Boolean = False
      Dim bWrite As Boolean = LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try

  End Sub

  ''' <summary>
  ''' Opens the new-layer save dialog with the same surface list and polyline; this handler does
  ''' nothing with its result.
  ''' </summary>
  Private Sub SaveNewLayerClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles SaveProfileAsNewLayerMenuItem.Click

    Try
      Dim dSave As frmETS_SaveNewLayer = New frmETS_SaveNewLayer(Me)
      For Each ldef In Me.cControl.colNames
        Select Case ldef.pType
          Case EmbeddedResources.GetString(69383)
            Dim idx As Integer = dSave.SurfaceComboBox.Items.Add(ldef.pName)
        End Select
      Next
      dSave.pPolyline = _currentPolyline
      Dim dlr As DialogResult = dSave.ShowDialog
    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(96733)
      Dim bMsgBox As Boolean = False
      Dim bWrite As Boolean = LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try
  End Sub

  ''' <summary>
  ''' Shares its setup with ShowSaveDataForSurfaces: both open frmETS_SaveData with the surface
  ''' entries and the current polyline, differing only in the menu item and the log suffix.
  ''' </summary>
  Private Sub ShowSaveDataDialog(ByVal sender As Object, ByVal e As EventArgs) _
Handles ShowProfileDataMenuItem.Click
    Try
      Dim dSave As frmETS_SaveData = New frmETS_SaveData(Me)
      For Each ldef In Me.cControl.colNames
        Select Case ldef.pType
          Case EmbeddedResources.GetString(69383)
            Dim idx As Integer = dSave.SurfaceComboBox.Items.Add(ldef.pName)
        End Select
      Next

      dSave.pPolyline = _currentPolyline
      dSave.ShowDialog()
    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(96782)
      Dim bMsgBox As Boolean = False
      Call LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try
  End Sub

  ''' <summary>
  ''' Fills the statistics dialog's surface list with the same pType filter and hands it the
  ''' polyline; the dialog result is not used.
  ''' </summary>
  Private Sub ShowStatsClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles StatisticsMenuItem.Click
    Try
      Dim dStats As frmETS_Stats = New frmETS_Stats(Me)
      For Each ldef In Me.cControl.colNames
        Select Case ldef.pType
          Case EmbeddedResources.GetString(69383)
            Dim i As Integer = dStats.SurfaceComboBox.Items.Add(ldef.pName)
        End Select
      Next

      dStats.pPolyline = _currentPolyline
      Dim dlr As DialogResult = dStats.ShowDialog
    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(96849)
      Dim bMsgBox As Boolean = False
      Dim bWrite As Boolean = LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try
  End Sub

  ''' <summary>
  ''' Renders the chart control into a bitmap, crops it to the control pane's rectangle, and saves
  ''' it in the format matched to the chosen file extension.
  ''' </summary>
  Private Sub ExportImageClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles ExportChartImageMenuItem.Click

    Dim bmp As Bitmap = Nothing
    Try
      ' creates a bitmap and draws the panel into it
      ' define a rectangle in control coordinates ...
      Dim rect As New Rectangle
      ' ... and initialise it with the graphics object x,y & dimensions
      rect.X = CInt(cControl.controlPane.Rect.X)
      rect.Y = CInt(cControl.controlPane.Rect.Y)
      rect.Width = CInt(cControl.controlPane.Rect.Width)
      rect.Height = CInt(cControl.controlPane.Rect.Height)

      ' The full bitmap spans from the control origin to the pane's far corner, so the pane lies
      ' inside it. With a pane Rect of X 10, Y 20, width 300 and height 200, the control is drawn
      ' at 310 by 220, and the clone keeps the 300 by 200 region starting at (10, 20).
      Dim full As New Bitmap(rect.Right, rect.Bottom)
      cControl.DrawToBitmap(full, New Rectangle(0, 0, rect.Right, rect.Bottom))
      bmp = full.Clone(rect, full.PixelFormat)
      ' The uncropped bitmap is released at once; only the clone is kept, and Finally disposes it
      ' on every path, including the early exit for an unknown extension.
      full.Dispose()

      ' Bmp is only a starting value; the Select below either sets the format or leaves the
      ' handler.
      Dim imgFormat As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Bmp

      ExportFileDialog.Filter = EmbeddedResources.GetString(96902)

      If ExportFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
        Dim ext As String = New FileInfo(ExportFileDialog.FileName).Extension
        ' The extension is lower-cased before matching, so upper-case extensions match too; an
        ' unlisted extension shows a message naming it, and nothing is written.
        Select Case ext.ToLower
          Case EmbeddedResources.GetString(97254)
            imgFormat = System.Drawing.Imaging.ImageFormat.Bmp
          Case EmbeddedResources.GetString(97263)
            imgFormat = System.Drawing.Imaging.ImageFormat.Gif
          Case EmbeddedResources.GetString(97272)
            imgFormat = System.Drawing.Imaging.ImageFormat.Jpeg
          Case EmbeddedResources.GetString(97281)
            imgFormat = System.Drawing.Imaging.ImageFormat.Png
          Case EmbeddedResources.GetString(97290)
            imgFormat = System.Drawing.Imaging.ImageFormat.Tiff
          Case Else
            Dim xy As MsgBoxResult = MsgBox(EmbeddedResources.GetString(97299) & ext & EmbeddedResources.GetString(97338))
            Exit Sub
        End Select

        bmp.Save(ExportFileDialog.FileName, imgFormat)
        Dim xy1 As MsgBoxResult = MsgBox(EmbeddedResources.GetString(97407) & ExportFileDialog.FileName)
      End If
    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(97444)
      Dim bMsgBox As Boolean = False
      Dim bWrite As Boolean = LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)

    Finally
      If bmp IsNot Nothing Then bmp.Dispose()
    End Try
  End Sub

  ''' <summary>
  ''' Opens the chart options dialog after initChartProperties, at the same offset position, and
  ''' repaints the form only when it returns OK.
  ''' </summary>
  Private Sub ShowChartOptionsClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles ProfileSettingsMenu.Click

    Try
      'chart properties
      Dim dOptions As frmETS_Options = New frmETS_Options(Me)

      dOptions.initChartProperties()
      Dim pt As System.Drawing.Point
      pt = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)
      If pt.X < 0 Then pt.X = 0
      If pt.Y < 0 Then pt.Y = 0
      dOptions.Location = pt
      Dim dlr As DialogResult = dOptions.ShowDialog
      Select Case dlr
        Case Windows.Forms.DialogResult.OK
          Me.Refresh()
      End Select

    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(97487)
      Dim bMsgBox As Boolean = False
      LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try
  End Sub

  ''' <summary>
  ''' Same pattern for the LOS options: initProperties, then the offset position, then a repaint
  ''' only on OK.
  ''' </summary>
  Private Sub ShowLosOptionsClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles LosSettingsMenu.Click

    Try
      ' set the los options
      '********************
      Dim dOptions As frmETS_LosOptions = New frmETS_LosOptions(Me)
      dOptions.initProperties()
      Dim pt As System.Drawing.Point
      pt = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)
      If pt.X < 0 Then pt.X = 0
      If pt.Y < 0 Then pt.Y = 0
      dOptions.Location = pt
      Dim dlr As DialogResult = dOptions.ShowDialog
      Select Case dlr
        Case Windows.Forms.DialogResult.OK
          Me.Refresh()
        Case Else
          Exit Sub
      End Select

    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(97538)
      Dim bMsgBox As Boolean = False
      LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try
  End Sub

  ''' <summary>
  ''' Shows the polyline length and the current sample distance. When a different value is
  ''' confirmed, it is stored in the settings and the displayed profile is rebuilt.
  ''' </summary>
  Private Sub SampleDistanceClick(ByVal sender As Object, ByVal e As EventArgs) _
Handles SampleDistanceMenuItem.Click

    Try
      Dim dSample As frmETS_SampleDistance = New frmETS_SampleDistance
      dSample.LengthLabel.Text = _currentPolyline.Length.ToString(EmbeddedResources.GetString(69736))
      dSample.ValueTextBox.Text = AppSettingsModule.Settings.SampleDistance.ToString

      Dim pt As System.Drawing.Point
      pt = New System.Drawing.Point(Me.Location.X + 20, Me.Location.Y + 40)
      If pt.X < 0 Then pt.X = 0
      If pt.Y < 0 Then pt.Y = 0
      dSample.Location = pt
      If dSample.ShowDialog = Windows.Forms.DialogResult.OK Then
        ' The text converts implicitly to Double; non-numeric text throws and is logged, leaving
        ' the setting unchanged.
        Dim dUserNumber As Double = dSample.ValueTextBox.Text
        ' An unchanged value exits early, so the profile is not rebuilt.
        If dUserNumber = AppSettingsModule.Settings.SampleDistance Then Exit Sub
        AppSettingsModule.Settings.SampleDistance = dUserNumber
        ' Only the two profile types named by these resource strings are rebuilt; for any other
        ' _profileType the new distance is only stored.
        Select Case _profileType
          Case EmbeddedResources.GetString(71310) 'default profile
            newProfile(_currentPolyline)
          Case EmbeddedResources.GetString(70475) 'los profile
            newVisibilityProfile(_currentPolyline)
        End Select
      End If

    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(97581)
      Dim bMsgBox As Boolean = False
      Dim bWrite As Boolean = LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try

  End Sub

  ''' <summary>
  ''' Same setup as ShowSaveDataDialog, reached from the surface-export menu item; the dialog result
  ''' is not used.
  ''' </summary>
  Private Sub ShowSaveDataForSurfaces(ByVal sender As Object, ByVal e As EventArgs) _
Handles ExportSurfaceDataMenuItem.Click

    Try
      Dim dSave As frmETS_SaveData = New frmETS_SaveData(Me)
      For Each ldef In Me.cControl.colNames
        Select Case ldef.pType
          Case EmbeddedResources.GetString(69383)
            Dim idx As Integer = dSave.SurfaceComboBox.Items.Add(ldef.pName)
        End Select
      Next
      dSave.pPolyline = _currentPolyline
      Dim dlr As DialogResult = dSave.ShowDialog
    Catch ex As Exception
      Dim itemName As String = EmbeddedResources.GetString(3712) & ex.Message & ArcGisHelpers.ET_GetVerString()
      Dim sProc As String = Me.Name & EmbeddedResources.GetString(97630)
      Dim bMsgBox As Boolean = False
      Dim bWrite As Boolean = LogFile.ET_WriteLogEntry(itemName, sProc, bMsgBox)
    End Try
  End Sub

End Class
End Namespace
