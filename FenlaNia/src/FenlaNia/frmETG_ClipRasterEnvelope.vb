' Clips a raster layer of the ArcMap document to a rectangle typed or loaded into four extent
' boxes, and writes the result as a new raster. The constructor fills the layer lists and seeds
' the boxes from the map view through FillExtentValues. Picking an extent layer reloads the boxes
' from that layer. ClipEnvelope runs on each box edit and on moving to the next page, and only it
' turns Finish on. cmdResultShape_Click sets the output path and format, and the finish handler
' re-reads the boxes, calls ModuleFlags.ClipRaster, adds the output to the focus map and reports
' in a ResultLogForm.
#Region "Imports"
Imports System.ComponentModel
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports RasterTools
#End Region

Namespace FenlaNia
Public Class frmETG_ClipRasterEnvelope
    ''' <summary>
    ''' Spatial reference of the extent source last read by FillExtentValues. ClipEnvelope rejects
    ''' it while it is Nothing, geographic or unknown.
    ''' </summary>
    Private m_SpatRef As ISpatialReference

    ''' <summary>
    ''' True while FillExtentValues writes the four extent boxes.
    ''' </summary>
    Private m_FillingExtent As Boolean

#Region "Form Load / Close"
    ''' <summary>
    ''' Fills both layer lists and seeds the extent and format controls. When no raster layer is
    ''' found, it exits early, so the spatial reference, extent boxes, format list and titles are
    ''' never set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        System.Windows.Forms.Application.DoEvents()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Dim i As Integer

        Dim cols As New Collection
        Dim retCount As Integer
        Dim bHasAllFeatureLayers As Boolean


        ' Projected feature layers go only into the extent list. The flag comes back False when
        ' some feature layers were left out.
        cols = LayerQueries.ET_GetProjectedFL(STR_GroupLayerName, bHasAllFeatureLayers)
        If cols IsNot Nothing Then
            If Not bHasAllFeatureLayers Then
                ' This is only a warning: the layers that were returned are still listed.
                Dim resD As MsgBoxResult = MsgBox(STR_NotProjectedWarn, MsgBoxStyle.OkOnly)
            End If

            ' VB Collection items are 1-based, so the loop runs from 1 to Count.
            For i = 1 To cols.Count
                cmbLayExtent.Items.Add(cols.Item(i))
            Next
        End If

        cols = LayerQueries.ETG_GetRasterLayers(False, retCount, STR_GroupLayerName)
        If cols Is Nothing Then
            Dim res As MsgBoxResult = MsgBox(STR_NoRelevantLayersFound, MsgBoxStyle.OkOnly, STR_ETGeowizards)
            ' A form cannot close inside its constructor, so ToolHelpers.CloseOnLoad is attached
            ' to Load and runs once the form loads.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        ' A count below one only shows a message. Loading still goes on unless the collection
        ' itself is empty.
        If (retCount < 1) Then
            Dim res As MsgBoxResult = MsgBox(STR_Specify1MaskLayer, MsgBoxStyle.OkOnly)
        End If

        If (cols.Count = 0) Then
            Dim res As MsgBoxResult = MsgBox(STR_NoRelevantLayersFound, MsgBoxStyle.OkOnly, STR_ETGeowizards)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If (cols.Count > 0) Then
            For i = 1 To cols.Count
                ' Raster layers feed both lists: the input must be a raster, while the extent may
                ' come from a raster or a projected feature layer.
                cmbLayExtent.Items.Add(cols.Item(i))
                cmbLay.Items.Add(cols.Item(i))
            Next
        End If

        ' This placeholder is what FillExtentValues falls back to when the map has no spatial
        ' reference. ClipEnvelope rejects it, so Finish stays off until a projected source is
        ' read.
        m_SpatRef = New UnknownCoordinateSystemClass
        ' cmbLayExtent has no text yet, so the boxes take the map's view extent.
        Call FillExtentValues()

        cmbFormat.Items.Clear()
        Dim idx As Integer
        ' All three formats are offered by default. cmdResultShape_Click may narrow the list to
        ' one.
        idx = cmbFormat.Items.Add(STR_ESRIGRID)
        idx = cmbFormat.Items.Add(STR_TIFF)
        idx = cmbFormat.Items.Add(STR_IMAGINE)

        Me.Text = STR_ClipbyEnvelope
        MainWizard.HelpTitle = STR_ClipbyEnvelope
        LayerPage.HelpText = STR_GeneralConversionInput
        ExtentPage.HelpText = LayerPage.HelpText

    End Sub
    Private Sub frmETG_ClipRasterEnvelope_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, STR_HelpTopic_ETG_ClipRasterEnvelope)
        End Select
    End Sub
    Private Sub Wizard1_HelpClick() Handles MainWizard.HelpClick

        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, STR_HelpTopic_ETG_ClipRasterEnvelope)
    End Sub
    Private Sub Wizard1_CancelClick() Handles MainWizard.CancelClick
        Dim res As MsgBoxResult = MsgBox(STR_CloseTheDialog, MsgBoxStyle.YesNo + MsgBoxStyle.Question, STR_CloseTitle)

        If res = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub
    Private Sub Wizard1_OnMoveNext(ByVal nextPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        ' Re-validates before the next page, so its Finish state matches the current box values.
        Call ClipEnvelope()
    End Sub
    Private Sub wizard1_FinishClick() Handles MainWizard.FinishClick

            Dim success As Boolean
            Dim sInputRaster As String

            Dim app As IApplication = ElevationTools.MxApplication
            Dim mxdoc As IMxDocument = app.Document
            Dim map As IMap = mxdoc.FocusMap
            Dim outputPath As String
            Dim sLayerName As String

            Dim frmName As String
            frmName = Me.Text

            sLayerName = cmbLay.Text
            outputPath = txtResult.Text

            Dim outRaster As String
            Dim outPath As String
            outPath = String.Empty
            outRaster = String.Empty
            sInputRaster = String.Empty
            success = False

            ' The result is STR_TRUE when the folder and raster name are valid, and error text
            ' otherwise. outRaster later names the added layer.
            Dim sError As String = TempRasterManager.ETG_IsValidRasterName(outputPath, outPath, outRaster, sInputRaster, success, True)

            Try

                If sError <> STR_TRUE Then   ' check, if foldername and rastername is valid

                    MsgBox(sError)
                    Exit Try
                Else  'root folder and rastername are valid

                    Dim InputRasLyr As IRasterLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)

                    If InputRasLyr Is Nothing Then Exit Try
                    Dim inputDs As IRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(InputRasLyr)
                    If inputDs Is Nothing Then Exit Try

                    Dim Xmin As Double
                    Dim Xmax As Double
                    Dim Ymin As Double
                    Dim Ymax As Double

                    ' Implicit string-to-Double conversion. Non-numeric text throws, and the Catch
                    ' logs and shows the error.
                    Xmin = _txtXmin.Text
                    Xmax = _txtXmax.Text
                    Ymin = _txtYmin.Text
                    Ymax = _txtYmax.Text

                    ' The same rule ClipEnvelope applies. For example, Xmin 500 and Xmax 200 are
                    ' rejected, nothing is clipped and the wizard stays open.
                    If Xmax <= Xmin Or Ymax <= Ymin Then
                        Dim res As MsgBoxResult = MsgBox(STR_EnvelopeValues1, MsgBoxStyle.OkOnly)

                    Else


                        Dim outEnv As IEnvelope

                        outEnv = New EnvelopeClass
                        ' PutCoords takes xmin, ymin, xmax, ymax. No spatial reference is assigned
                        ' to this envelope.
                        outEnv.PutCoords(Xmin, Ymin, Xmax, Ymax)

                        Dim myError As String = String.Empty

                        Dim frmResult As ResultLogForm = New ResultLogForm
                        frmResult.Text = frmName

                        ' When prerequisites fail, the error is shown in the result form, offset
                        ' 20 pixels up and left, and the wizard closes without clipping.
                        If Not LookupTables2.ET_CheckPrerequisites(myError, Nothing) Then
                            frmResult.ResultLabel.Text = myError
                            frmResult.StartPosition = FormStartPosition.Manual
                            frmResult.Left = Me.Left - 20
                            frmResult.Top = Me.Top - 20
                            frmResult.Owner = Me.Owner
                            frmResult.ShowDialog()
                            frmResult.Dispose()

                            Call Me.Close()
                            MyBase.Finalize()
                            Exit Try
                        End If

                        Call LogFile.ET_WriteLogEntry(STR_LogStarted, frmName, True)

                        ' Returns the output dataset, or Nothing with the reason written into
                        ' myError.
                        Dim outputRasterDS As IRasterDataset2 = ModuleFlags.ClipRaster(inputDs, outputPath, outEnv, myError)

                        If outputRasterDS IsNot Nothing Then
                            TempRasterManager.ET_AddRasterLayerToMap(outRaster, outputRasterDS, map)
                            frmResult.ResultLabel.Text = STR_Completed
                            Call LogFile.ET_WriteLogEntry(STR_LogCompleted, frmName, True)
                            Call LogFile.ET_WriteLogEntry(STR_ProcessedLayer, "", False)
                        Else
                            ' STR_NOK is the fallback text when ClipRaster gave no message.
                            If myError = String.Empty Then
                                frmResult.ResultLabel.Text = STR_NOK
                            Else
                                frmResult.ResultLabel.Text = myError
                            End If
                            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + STR_ErrorHeader + myError, frmName, True)
                            Call LogFile.ET_WriteLogEntry(STR_ProcessedLayer, "", False)
                        End If


                        ' The result form opens modally at the wizard's own position, and the
                        ' wizard closes after it on both success and failure.
                        frmResult.StartPosition = FormStartPosition.Manual
                        frmResult.Left = Me.Left
                        frmResult.Top = Me.Top
                        frmResult.Owner = Me.Owner
                        frmResult.ShowDialog()
                        frmResult.Dispose()

                        Call Me.Close()
                        MyBase.Finalize()

                    End If
                End If

            Catch ex As Exception
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + STR_ErrorHeader + ex.Message, frmName, True)
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, STR_ETGeowizards)
            Finally
                ' This runs on every exit path, including each Exit Try above and any exception
                ' handled by the Catch.
                ArcGisHelpers.ET_ReleaseObject(mxdoc)
                ArcGisHelpers.ET_ReleaseObject(map)
            End Try

    End Sub

#End Region

#Region "Private Sub"

    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdResultShape.Click

        Dim outputPath As String
        Dim outName As String
        Dim sFormat As String
        sFormat = String.Empty
        outName = String.Empty

        Dim inTil As String
        Dim sInputRaster As String
        inTil = String.Empty
        sInputRaster = String.Empty

        Dim success As Boolean = False
        Dim selFormatIndex As Integer


        'Get output file from the user
        selFormatIndex = cmbLay.SelectedIndex

        ' SelectedIndex is -1 when no input layer is chosen. Only then does the message show and
        ' the output prompt get skipped.
        If selFormatIndex >= 0 Then
        Else
            Dim res As MsgBoxResult = MsgBox(STR_PleaseSelectLayer1, MsgBoxStyle.OkOnly, STR_ETGeowizards)
            Exit Sub
        End If

        ' sInputRaster receives a status. A path is accepted only when that status is STR_TRUE and
        ' the path is non-empty.
        outputPath = TempRasterManager.ETG_GetUserRasterName(STR_SelectOutputRaster, inTil, sFormat, outName, success, sInputRaster, Me)

        'Result
        If sInputRaster <> STR_TRUE Then
            txtResult.Text = String.Empty
        ElseIf outputPath = String.Empty Then
            txtResult.Text = String.Empty
        Else
            ' outName carries a format tag. The grid and TIFF tags lock the format list to that
            ' single entry.
            Select Case outName
                Case STR_TAG_RASTER_GRID
                    txtResult.Text = outputPath
                    cmbFormat.Items.Clear()
                    Dim index As Integer = cmbFormat.Items.Add(STR_FormatGRID)
                    ' Setting Text to a listed item selects it, which can raise
                    ' cmbFormat_SelectedIndexChanged. txtResult is set first, so any rewrite acts
                    ' on the new path.
                    cmbFormat.Text = STR_FormatGRID
                Case STR_TAG_FORMAT_TIFF
                    txtResult.Text = outputPath
                    cmbFormat.Items.Clear()
                    Dim index As Integer = cmbFormat.Items.Add(STR_FormatTIFF)
                    cmbFormat.Text = STR_FormatTIFF
                Case Else
                    cmbFormat.Items.Clear()
                    Dim idx As Integer
                    idx = cmbFormat.Items.Add(STR_ESRIGRID)
                    cmbFormat.Items.Add(STR_TIFF)
                    idx = cmbFormat.Items.Add(STR_IMAGINE)

                    Dim outStr As String
                    ' Takes the last four characters. For example, a path ending "dem.img" gives
                    ' ".img", and InStr returns a 1-based position, or 0 when STR_POINT_EXTENTION
                    ' is absent.
                    outStr = outputPath.Substring(Len(outputPath) - 4)

                    Dim pos1 As Integer = InStr(outStr, STR_POINT_EXTENTION, CompareMethod.Binary)
                    ' Without that marker, the path is converted to an ESRI grid path and the grid
                    ' format is selected.
                    If pos1 = 0 Then
                        Dim newFormatP As String
                        newFormatP = TempRasterManager.ETG_ChangeRasterFormat(outputPath, STR_ESRIGRID)
                        txtResult.Text = newFormatP
                        cmbFormat.Text = STR_ESRIGRID
                    Else
                        ' Here the format is set before the path. Any rewrite by the change
                        ' handler hits the old text and is then overwritten by outputPath.
                        cmbFormat.Text = outName
                        txtResult.Text = outputPath
                    End If
            End Select
        End If
        CheckCompletion()

    End Sub
    ''' <summary>
    ''' Turns Finish off when no input layer is selected, and otherwise sets Next from whether an
    ''' output path exists. Turning Finish on is left to ClipEnvelope.
    ''' </summary>
    Private Sub CheckCompletion()
        If cmbLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
        Else : If txtResult.Text = String.Empty Then
                MainWizard.CurrentPage.NextEnabled = False
            Else
                MainWizard.CurrentPage.NextEnabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only validates, clipping nothing. Every failed check disables Finish, and Finish is enabled
    ''' only when all checks pass.
    ''' </summary>
    Private Sub ClipEnvelope()

        Dim booGF As Boolean = False

        Dim Xmin As Double
        Dim Xmax As Double
        Dim Ymin As Double
        Dim Ymax As Double


        ' Or evaluates all four IsNumeric calls. Any non-numeric box disables Finish silently,
        ' without a message.
        booGF = Not IsNumeric(_txtXmin.Text) Or Not IsNumeric(_txtXmax.Text) Or Not IsNumeric(_txtYmin.Text) Or Not IsNumeric(_txtYmax.Text)

        If booGF = True Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        Else

            Xmin = _txtXmin.Text
            Xmax = _txtXmax.Text
            Ymin = _txtYmin.Text
            Ymax = _txtYmax.Text

            ' Equal bounds fail too. For example, Ymin 10 and Ymax 10 would give a zero-height
            ' envelope.
            If Xmax <= Xmin Or Ymax <= Ymin Then
                Dim res As MsgBoxResult = MsgBox(STR_EnvelopeValues1, MsgBoxStyle.OkOnly)
                MainWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
        End If

        If (m_SpatRef Is Nothing) Then
            Dim re As MsgBoxResult = MsgBox(STR_SpatRef, MsgBoxStyle.OkOnly)
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        ' Geographic and unknown systems are refused, so the bounds must be in a coordinate system
        ' of neither kind, such as a projected one.
        If (TypeOf m_SpatRef Is IGeographicCoordinateSystem) Or
          (TypeOf m_SpatRef Is IUnknownCoordinateSystem) Then

            Dim re As MsgBoxResult = MsgBox(STR_SpatRefNOK, MsgBoxStyle.OkOnly)
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        MainWizard.CurrentPage.FinishEnabled = True


    End Sub


    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFormat.SelectedIndexChanged
        ' Changing the format rewrites the output path to match.
        txtResult.Text = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
    End Sub
    Private Sub cmbFormat_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Every keystroke is swallowed, so the format can only be picked from the list.
        e.Handled = True

    End Sub

#End Region

#Region "Functions and Subs"
    ''' <summary>
    ''' Loads the four boxes and m_SpatRef from the map view when no extent layer is named,
    ''' otherwise from the named layer. Any exception is swallowed by the empty Catch.
    ''' </summary>
    Private Sub FillExtentValues()

        Dim extentEnv As IEnvelope
        Dim ft As IFeatureLayer
        Dim spatialDS As IGeoDataset = Nothing
        Dim spatRef As ISpatialReference
        Dim raster As IRaster = Nothing


        Dim app As IApplication = ElevationTools.MxApplication
        Dim mxdoc As IMxDocument = app.Document
        Dim map As IMap = mxdoc.FocusMap
        Dim activeView As IActiveView = mxdoc.FocusMap

        Dim rasterLayer As IRasterLayer

        Try

            If (Len(Trim(cmbLayExtent.Text)) = 0) Then
                spatRef = map.SpatialReference
                ' With no map spatial reference, the stored one, initially unknown, is kept.
                If spatRef Is Nothing Then
                    spatRef = m_SpatRef
                Else
                    m_SpatRef = spatRef
                End If

                extentEnv = activeView.Extent
                extentEnv.SpatialReference = spatRef

            Else


                ' Only polygon feature layers and raster layers are read. Both are used through
                ' their IGeoDataset extent and spatial reference.
                If LayerQueries.ET_GetLayerType(Trim(cmbLayExtent.Text)) = STR_GeometricLayerPolygon Then
                    ft = LayerQueries.ET_getLayer(cmbLayExtent.Text)
                    ' Exit Sub inside Try leaves the boxes as they were.
                    If ft Is Nothing Then Exit Sub
                    spatialDS = ft

                ElseIf LayerQueries.ET_GetLayerType(Trim(cmbLayExtent.Text)) = TAG_RASTER_LAYER Then
                    rasterLayer = LayerQueries.ET_GetRasterLayer(cmbLayExtent.Text)
                    If rasterLayer Is Nothing Then Exit Sub

                    spatialDS = rasterLayer
                End If

                spatRef = spatialDS.SpatialReference
                extentEnv = spatialDS.Extent
                extentEnv.SpatialReference = spatRef

            End If

            ' An empty extent leaves the boxes untouched. On the map path, m_SpatRef was already
            ' updated above.
            If extentEnv.IsEmpty Then Exit Sub

            m_SpatRef = spatRef


            ' Validation on TextChanged is held back while the four boxes are written, and
            ' ClipEnvelope runs once against the complete new extent afterwards.
            m_FillingExtent = True
            ' LowerLeft supplies the minimum coordinates and UpperRight the maximum.
            _txtXmin.Text = extentEnv.LowerLeft.X.ToString
            _txtXmax.Text = extentEnv.UpperRight.X.ToString
            _txtYmin.Text = extentEnv.LowerLeft.Y.ToString
            _txtYmax.Text = extentEnv.UpperRight.Y.ToString
            m_FillingExtent = False
            Call ClipEnvelope()

        Catch ex As Exception


        Finally


        End Try


    End Sub


#End Region


    Private Sub cmbLayExtent_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbLayExtent.SelectedIndexChanged
        Call FillExtentValues()
    End Sub


    Private Sub txtYmin_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _txtYmin.KeyPress, _txtYmax.KeyPress, _txtXmin.KeyPress, _txtXmax.KeyPress
        Dim txtBox As TextBox = CType(sender, TextBox)
        ' The helper's result decides whether the keystroke is discarded.
        e.Handled = ArcGisHelpers.ET_PReventDoublePoint(txtBox, e.KeyChar, True)
    End Sub
    Private Sub txtYmin_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _txtYmin.TextChanged, _txtYmax.TextChanged, _txtXmin.TextChanged, _txtXmax.TextChanged
        ' Skipped while FillExtentValues writes the boxes, so partly written extents are never
        ' validated.
        If m_FillingExtent Then Exit Sub
        Call ClipEnvelope()
    End Sub

    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged

    End Sub
End Class
End Namespace
