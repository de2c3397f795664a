' Lets the user pick one of the profiles held by the main profile form, shows its points in a
' grid, and writes them to a new feature class, either as separate Z points or as one Z polyline,
' which is then added to the focus map. Choosing a profile fills the grid from the public
' pPolyline field and records the height range. Choosing an output fills vResultFC. Save becomes
' available only once both are present. Saving reads coordinates and heights back from the grid
' rather than from the profile, so the grid is what gets written.
Imports FenlaNia.ZalsaZo.Profile
Imports RasterTools

Namespace FenlaNia
Public Class frmETS_SaveNewLayer
    Private appForm As frmETS_Profile   'Reference to the main form with the profiles

    Public pPolyline As ESRI.ArcGIS.Geometry.IPolyline  'Polyline that define the surface
    ''' <summary>
    ''' Filled by ET_SelectResultFC in cmdResultShape_Click; its fullName, baseName, location fields
    ''' and classReplace flag drive creation, deletion and the final message.
    ''' </summary>
    Private vResultFC As ElevationTools.FCdetails
    ''' <summary>
    ''' Height range of the profile currently in the grid, recomputed on every combo change and
    ''' passed on when the output class is created.
    ''' </summary>
    Private minHeight As Double, maxHeight As Double

#Region "Windows Form check, resize, and control"

    ''' <summary>
    ''' Point Z is the default output type, and Save stays disabled until validButtons sees both a
    ''' profile and a result name.
    ''' </summary>
    Public Sub New(ByRef mainForm As FenlaNia.frmETS_Profile)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Try
            appForm = mainForm
            PointZOption.Checked = True
            SaveButton.Enabled = False
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(EmbeddedResources.ETS_MSG_UnexpectedError + ex.Message + ArcGisHelpers.ET_GetVerString(), Name + ".New", False)
        End Try
    End Sub

#End Region

#Region "User interface controls"

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try
            ' Delete previously existent Feature Class.
            If vResultFC.classReplace Then
                If ElevationTools.ET_DeleteFC(vResultFC.locationPath, vResultFC.baseName, vResultFC.locationCategory) = False Then
                    txtResult.Text = ""
                    Exit Sub
                End If
            End If
            initSavePolyline()
            ' Reached only if initSavePolyline returns normally; because it rethrows, a failed
            ' write is logged here and the dialog remains open.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(EmbeddedResources.ETS_MSG_UnexpectedError + ex.Message + ArcGisHelpers.ET_GetVerString(), Name + ".btnSave_Click", False)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The profile is looked up by the combo text in the main form's collection, and pPolyline must
    ''' already be set or the fill fails and is only logged.
    ''' </summary>
    Private Sub cmbSurface_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SurfaceComboBox.TextChanged
        Try
            Dim i As Integer
            Dim vPoint As ESRI.ArcGIS.Geometry.IPoint
            Dim vName As String = SurfaceComboBox.Text
            Dim profIterator As FenlaNia.ZalsaZo.profPoint
            Dim vProf As FenlaNia.ZalsaZo.Profile = appForm.cControl.ColProfiles.Item(vName)

            vPoint = New ESRI.ArcGIS.Geometry.PointClass

            ' Cleared first so the grid holds only the selected profile's points.
            SurfaceGrid.Rows.Clear()
            '-- Count points and populate grid with the project polyline
            i = 0
            For Each profIterator In vProf.pointList
                Dim newRow As Integer
                Dim row As DataGridViewRow
                ' Station is treated as a distance along pPolyline (asRatio False, no extension),
                ' so each row's X and Y are the curve position at that distance.
                pPolyline.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, profIterator.Station, False, vPoint)
                newRow = SurfaceGrid.Rows.Add
                row = SurfaceGrid.Rows(newRow)
                row.Cells(ColX.Name).Value = vPoint.X
                row.Cells(ColY.Name).Value = vPoint.Y
                row.Cells(ColStation.Name).Value = profIterator.Station
                row.Cells(ColHeight.Name).Value = profIterator.Height
                ' The first row seeds both bounds. For example, heights 12, 8, 15 give min 12 and
                ' max 12, then min 8, then max 15.
                If i = 0 Then
                    minHeight = profIterator.Height
                    maxHeight = profIterator.Height
                Else
                    If profIterator.Height < minHeight Then
                        minHeight = profIterator.Height
                    End If
                    If profIterator.Height > maxHeight Then
                        maxHeight = profIterator.Height
                    End If
                End If
                i = i + 1
            Next
            ' Re-evaluated after every fill, since the profile text may now be empty or set.
            validButtons()
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(EmbeddedResources.ETS_MSG_UnexpectedError + ex.Message + ArcGisHelpers.ET_GetVerString(), Name + ".cmbSurface_TextChanged", False)
        End Try
    End Sub

#End Region

#Region "Save polyline"

    ' Save Polylines
    Private Sub initSavePolyline()
        Dim vApp As ESRI.ArcGIS.Framework.IApplication
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        Dim pSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim polyPoints As ESRI.ArcGIS.Geometry.IPointCollection = Nothing

        ' An empty profile name writes nothing, yet the Save handler still closes the form with
        ' OK.
        If Len(Trim(SurfaceComboBox.Text)) = 0 Then
            Exit Sub
        End If

        vApp = ElevationTools.MxApplication
        pMxDoc = CType(vApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        pMap = pMxDoc.FocusMap
        ' The focus map's spatial reference is assigned to each written point in point mode.
        pSpatialRef = pMap.SpatialReference

        Try
            Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
            Dim pPolyline As ESRI.ArcGIS.Geometry.IPolyline
            Dim pZAware As ESRI.ArcGIS.Geometry.IZAware
            Dim eFeatureType As String 'esriGeometryType
            Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pFeatBuff As ESRI.ArcGIS.Geodatabase.IFeatureBuffer
            Dim pFeatCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
            Dim layerTitle As String
            Dim iHeight As Integer
            Dim pRow As DataGridViewRow
            Dim StationIndex As Integer

            'Create the output layer and object to save the information
            If (PointZOption.Checked = True) Then
                eFeatureType = EmbeddedResources.ETS_GT_POINT
            Else
                eFeatureType = EmbeddedResources.ETS_GT_POLYLINE
            End If

            ' The class is created with the height range gathered while the grid was filled.
            pFClass = ProfileGenerator.ETS_CreateExportFClass(vResultFC.fullName, eFeatureType, minHeight, maxHeight)

            'Setup the fields needed to add the objects to the layer
            StationIndex = pFClass.FindField(EmbeddedResources.ETS_F_STATION)
            ' A buffered insert cursor holds features until Flush, which is why Flush precedes the
            ' release below.
            pFeatCursor = pFClass.Insert(True)
            pFeatBuff = pFClass.CreateFeatureBuffer
            ' In polyline mode every grid row becomes a vertex of one collection instead of its
            ' own feature.
            If eFeatureType = EmbeddedResources.ETS_GT_POLYLINE Then
                polyPoints = New ESRI.ArcGIS.Geometry.Polyline
            End If

            'If required, save points
            For iHeight = 0 To SurfaceGrid.Rows.Count - 1
                pRow = SurfaceGrid.Rows(iHeight)
                pPoint = New ESRI.ArcGIS.Geometry.Point
                ' X and Y come from the grid cells; Z comes from the height column converted to
                ' Double.
                pPoint.PutCoords(pRow.Cells(ColX.Name).Value, pRow.Cells(ColY.Name).Value)
                pPoint.Z = CDbl(pRow.Cells(ColHeight.Name).Value)
                If eFeatureType = EmbeddedResources.ETS_GT_POLYLINE Then
                    polyPoints.AddPoint(pPoint)
                Else   'Add points to FeatureClass
                    ' In point mode each point is made Z aware, given the map's spatial reference,
                    ' and inserted at once through the single reused feature buffer.
                    pZAware = pPoint
                    pZAware.ZAware = True
                    pPoint.SpatialReference = pMap.SpatialReference
                    pPoint.Project(pSpatialRef)
                    pFeatBuff.Shape = pPoint

                    If StationIndex <> -1 Then pFeatBuff.Value(StationIndex) = pRow.Cells(ColStation.Name).Value.ToString
                    pFeatCursor.InsertFeature(pFeatBuff)
                End If
            Next

            'Only save it is it is not point
            If eFeatureType = EmbeddedResources.ETS_GT_POLYLINE Then
                ' The collected vertices, in grid row order, become one Z-aware polyline inserted
                ' as a single feature.
                pPolyline = polyPoints
                pZAware = pPolyline
                pZAware.ZAware = True
                pFeatBuff.Shape = pPolyline
                Dim vOID As Object = pFeatCursor.InsertFeature(pFeatBuff)
            End If

            ' Only used in the confirmation message.
            If eFeatureType = EmbeddedResources.ETS_GT_POINT Then
                layerTitle = EmbeddedResources.ETS_POINT_LAYER
            Else
                layerTitle = eFeatureType
            End If

            ' Writes the buffered features before the cursor is released.
            pFeatCursor.Flush()
            ArcGisHelpers.ET_ReleaseObject(pFeatCursor)

            ' Add layer to ArcMap.
            LayerQueries.ET_AddLayerToMap(pFClass, pMap)
            MsgBox(EmbeddedResources.ETS_MSG_NewLayerAdded + layerTitle + EmbeddedResources.ETS_MSG_051_Added.ToString + vResultFC.baseName)

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(EmbeddedResources.ETS_MSG_UnexpectedError + ex.Message + ArcGisHelpers.ET_GetVerString(), Name + ".InsertPoints", False)
            ' Rethrown so btnSave_Click does not set OK and close after a failed write.
            Throw
        Finally
            pMxDoc = Nothing
            pMap = Nothing
            pSpatialRef = Nothing
        End Try

    End Sub

#End Region

#Region "Result layer Handling"

    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        Try
            Dim sCaption As String
            sCaption = EmbeddedResources.ETS_T_SAVERESULTAS
            ' ET_SelectResultFC fills vResultFC by reference. On cancel, the result text is
            ' cleared so Save becomes disabled.
            If ElevationTools.ET_SelectResultFC(sCaption, vResultFC, Me) Then
                txtResult.Text = vResultFC.fullName
            Else
                txtResult.Text = String.Empty
            End If
            validButtons()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Save is enabled only when both the profile combo and the result box have text, and disabled
    ''' otherwise.
    ''' </summary>
    Private Sub validButtons()
        Try
            SaveButton.Enabled = False
            If SurfaceComboBox.Text <> String.Empty Then
                If txtResult.Text <> String.Empty Then
                    SaveButton.Enabled = True
                End If
            End If
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(EmbeddedResources.ETS_MSG_UnexpectedError + ex.Message + ArcGisHelpers.ET_GetVerString(), Name + ".validButtons", False)
        End Try
    End Sub

#End Region

End Class
End Namespace
