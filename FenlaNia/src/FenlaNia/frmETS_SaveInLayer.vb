' A dialog that lists the points of a chosen surface profile in a grid and writes them into the
' ArcMap layer currently being edited. The caller hands over its profile form in the constructor
' and must set pPolyline before a surface is picked. Picking a surface fills the grid with map X
' and Y at each station along pPolyline, plus the station and the height. Saving reads the grid
' back inside one edit operation. It writes either one Z-aware polyline or one point feature per
' row, depending on the layer's geometry.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports RasterTools

Namespace FenlaNia
Public Class frmETS_SaveInLayer

    ''' <summary>
    ''' Source of the profiles: cControl.ColProfiles is looked up by the surface combo text.
    ''' </summary>
    Private CallerForm As frmETS_Profile
    ''' <summary>
    ''' Stations in the grid are measured along this line, so it must be set before the surface
    ''' combo text changes; otherwise QueryPoint fails and the error is only logged.
    ''' </summary>
    Public pPolyline As IPolyline

    Public Sub New(ByRef mainForm As frmETS_Profile)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Try
            CallerForm = mainForm
        Catch ex As Exception

            Dim sMsg As String = sERROR + ex.Message + ArcGisHelpers.ET_GetVerString()
            Dim sSource As String = Me.Name + ".New"
            LogFile.ET_WriteLogEntry(sMsg, sSource, False)
        End Try

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try
            ' Errors inside SzalsaZoToLayer are logged there, and an empty selection, no edit
            ' session or no current layer just returns, so the dialog still closes with OK when
            ' nothing was saved.
            SzalsaZoToLayer()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Dim sMsg As String = sERROR + ex.Message + ArcGisHelpers.ET_GetVerString()
            Dim sSource As String = Me.Name + ".btnOK_Click"
            LogFile.ET_WriteLogEntry(sMsg, sSource, False)
        End Try
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from scratch on every text change, one row per profile point in list
    ''' order.
    ''' </summary>
    Private Sub cmbSurface_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SurfaceComboBox.TextChanged
        Try
            Dim sSurfaceName As String = SurfaceComboBox.Text
            Dim curProfile As ZalsaZo.Profile = CallerForm.cControl.ColProfiles.Item(sSurfaceName)
            ' One point object is refilled by each QueryPoint; only its Double X and Y are stored
            ' in the cells, so reusing it across rows is harmless.
            Dim point As IPoint = New Point

            SurfaceGrid.Rows.Clear()

            For Each prPoint As ZalsaZo.profPoint In curProfile.pointList
                pPolyline.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, prPoint.Station, _
                                     False, point)
                Dim rowIdx As Integer = SurfaceGrid.Rows.Add()
                Dim dgvRow As DataGridViewRow = SurfaceGrid.Rows(rowIdx)
                dgvRow.Cells(ColumnX.Name).Value = point.X
                dgvRow.Cells(ColumnY.Name).Value = point.Y
                dgvRow.Cells(ColumnStation.Name).Value = prPoint.Station
                dgvRow.Cells(ColumnHeight.Name).Value = prPoint.Height

            Next prPoint

        Catch ex As Exception
            Dim sMsg As String = sERROR + ex.Message + ArcGisHelpers.ET_GetVerString()
            Dim sSource As String = Me.Name + ".cmbSurface_TextChanged"
            LogFile.ET_WriteLogEntry(sMsg, sSource, False)
        End Try
    End Sub

    Private Sub SzalsaZoToLayer()
        ' A blank or whitespace-only surface name leaves without touching ArcMap, so there is
        ' nothing to save.
        If Len(Trim(SurfaceComboBox.Text)) = 0 Then
            Exit Sub
        End If

        Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
        Dim pDoc As IMxDocument = pApp.Document
        Dim pMap As IMap = pDoc.FocusMap
        Dim ipSpatial As ISpatialReference
        Dim pPointCollection As IPointCollection = Nothing
        Dim pEdOpen As IEditor = Nothing
        Try
            Dim pID As UID = New UID
            pID.Value = "esriEditor.Editor"
            Dim pEd As IEditor = pApp.FindExtensionByCLSID(pID)
            ' Outside an edit session nothing is written and no message is shown.
            If pEd.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                Dim pEdLayer As IEditLayers = pEd
                Dim pFeatureLayer As IFeatureLayer = pEdLayer.CurrentLayer
                If pFeatureLayer Is Nothing Then
                    Exit Sub
                End If

                Dim pGeoDataset As IGeoDataset = CType(pFeatureLayer, IGeoDataset)
                ipSpatial = pGeoDataset.SpatialReference
                Dim pFeatC As IFeatureClass = pFeatureLayer.FeatureClass

                ' FindField gives -1 when the layer has no ST field, and then the station is
                ' simply not stored.
                Dim stField As Integer = pFeatC.FindField("ST")
                Dim sGeom As String = ArcGisHelpers.ET_GetShapeType(pFeatC)

                ' A buffered insert cursor: features reach the class only at Flush.
                Dim pFeatCur As IFeatureCursor = pFeatC.Insert(True)
                ' One buffer is reused for every feature, with its Shape and ST value overwritten
                ' before each insert.
                Dim pFeatBuf As IFeatureBuffer = pFeatC.CreateFeatureBuffer

                'create list to hold the invalid areas of the new features
                Dim pInvalidArea As IInvalidArea = New InvalidArea
                'associate the display to the invalid area
                pInvalidArea.Display = pEd.Display

                ' pEdOpen marks an open operation so the Catch can abort it; it is cleared right
                ' after StopOperation so a later error cannot abort a finished operation.
                pEd.StartOperation()
                pEdOpen = pEd

                'create polyline if necessary
                If sGeom = sPOLYLINE Then
                    pPointCollection = New Polyline
                End If

                For nLine As Integer = 0 To SurfaceGrid.Rows.Count - 1
                    Dim pDgvRow As DataGridViewRow = SurfaceGrid.Rows(nLine)
                    Dim pPoint As IPoint = New Point
                    ' Cell values are Objects and are converted implicitly to Double here.
                    pPoint.PutCoords(pDgvRow.Cells(ColumnX.Name).Value, pDgvRow.Cells(ColumnY.Name).Value)
                    pPoint.Z = pDgvRow.Cells(ColumnHeight.Name).Value
                    'If line
                    If sGeom = sPOLYLINE Then
                        pPointCollection.AddPoint(pPoint)
                        ' For polylines, rows only add vertices, in grid order; the single feature
                        ' is inserted after the loop.
                        Continue For
                    Else

                        Dim pZaware As IZAware = pPoint
                        pZaware.ZAware = True

                        pInvalidArea.Add(pPoint.Envelope)
                        ' Grid coordinates are tagged with the map's spatial reference and then
                        ' projected into the layer's, so the stored shape matches the feature
                        ' class.
                        pPoint.SpatialReference = pMap.SpatialReference
                        pPoint.Project(ipSpatial)
                        pFeatBuf.Shape = pPoint
                        If stField <> -1 Then
                            pFeatBuf.Value(stField) = pDgvRow.Cells(ColumnStation.Name).Value.ToString
                        End If
                        Dim pFeatId As Object = pFeatCur.InsertFeature(pFeatBuf)
                    End If
                Next

                ' Three grid rows give one polyline with three vertices, while for a point layer
                ' the same rows give three separate features.
                If sGeom = sPOLYLINE Then
                    Dim pNewPolyline As IPolyline = pPointCollection
                    Dim pZaware As IZAware = pNewPolyline
                    pZaware.ZAware = True

                    pInvalidArea.Add(pNewPolyline.Envelope)
                    pNewPolyline.SpatialReference = pMap.SpatialReference
                    pNewPolyline.Project(ipSpatial)
                    pFeatBuf.Shape = pNewPolyline
                    Dim pFeatId As Object = pFeatCur.InsertFeature(pFeatBuf)
                End If
                ' Flushing before the cursor is released and before StopOperation keeps the
                ' buffered inserts inside the "Add profile" operation.
                pFeatCur.Flush()
                ArcGisHelpers.ET_ReleaseObject(CObj(pFeatCur))
                pEd.StopOperation("Add profile")
                pEdOpen = Nothing

                ' Only the envelopes of the new geometries are redrawn, not the whole display.
                pInvalidArea.Invalidate(ESRI.ArcGIS.Carto.esriScreenCache.esriAllScreenCaches)

                Dim sLayer As String
                If sGeom = sPOLYLINE Then
                    sLayer = "Polyline"
                Else
                    sLayer = sGeom

                End If
                ' The message names the geometry type reported by ET_GetShapeType and the target
                ' layer.
                MsgBox(sGeom & " feature added to layer: " & pFeatureLayer.Name)

            End If

        Catch ex As Exception
            Dim sMsg As String = sERROR + ex.Message + ArcGisHelpers.ET_GetVerString()
            Dim sSource As String = Me.Name + ".AddPoints"
            LogFile.ET_WriteLogEntry(sMsg, sSource, False)
            ' Undoes any inserts already made in the open operation, so a failure part way through
            ' the rows leaves no partial profile.
            If pEdOpen IsNot Nothing Then
                pEdOpen.AbortOperation()
            End If
        Finally
            pDoc = Nothing
            pMap = Nothing
        End Try
    End Sub


End Class
End Namespace
