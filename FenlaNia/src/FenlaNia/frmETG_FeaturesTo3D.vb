' Builds a 3D copy of a feature layer by taking heights from a surface layer chosen in the table
' of contents, which may be a TIN, a flat feature layer or a raster. The constructor fills two
' combo boxes: input layers from ET_GetProjectedFL and surface layers from ET_GfenlaNiaLayers.
' Selection, output-name, sample-distance and vertices events all go through
' CheckEnablingConditions, which decides whether Finish is enabled. FinishClick checks the input,
' deletes a class being replaced, dispatches on the surface type, adds the result to the map and
' shows a result log. uiFC is the state shared between choosing the output name and finishing.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework

Imports ETAppCommon
Imports ETAppCommonAG
Imports FenlaNiaAppCommonAG
Imports FenlaNia.ETG_ExtensionModule
Imports FenlaNia.ETG_Module
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_FeaturesTo3D
    ''' <summary>
    ''' Output feature class details, filled by ET_GetOutFCname in cmdResult_Click; FinishClick
    ''' later reads fullName, classReplace, locationPath, baseName and locationCategory from it.
    ''' </summary>
    Dim uiFC As ElevationTools.FCdetails

    Public Sub New()

        'To keep form on top of ArcMap
        System.Windows.Forms.Application.DoEvents()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'load layers from TOC to layer comboboxes
        Dim lColl As New Collection
        Dim bNoPointFC As Boolean = False
        ' The result is Nothing or a Collection of layer names; bNoPointFC is read afterwards and,
        ' when True, only raises a notice, so the form still continues if the collection has
        ' entries.
        lColl = ET_GetProjectedFL(esriGeometryPoint, bNoPointFC)

        If lColl Is Nothing Then
            MsgBox(String_NoPointLayers & String_LayerMustBePoint, MsgBoxStyle.OkOnly, String_Caption)
            ' Returning from a constructor cannot stop the form being created, so a Load handler
            ' is attached to close it as soon as it loads.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Return
        End If
        If (bNoPointFC) Then
            Dim sDummy As MsgBoxResult
            sDummy = MsgBox(String_NoPointLayers)
        End If

        If lColl.Count = 0 Then
            MsgBox(String_NoPointLayers & String_LayerMustBePoint, MsgBoxStyle.OkOnly, String_Caption)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Return
        End If

        Dim j As Integer
        ' VB Collection indexes start at 1, so the loop runs from 1 to Count inclusive.
        For j = 1 To lColl.Count
            Call cmbLay.Items.Add(lColl.Item(j))
        Next j

        Dim sKind As Integer = 0
        ' lColl is reused for the surface layers; a positive sKind after the call only shows a
        ' warning and does not stop the form.
        lColl = ET_GfenlaNiaLayers(vbNullString, False, sKind)

        If (lColl Is Nothing) Then
            MsgBox(String_NoPointLayers & String_LayerMustBePoint, MsgBoxStyle.OkOnly, String_Caption)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Return
        End If

        If sKind > 0 Then
            MsgBox(String_ETSimpleSurfaceMustBeLoadedinTOC & vbCrLf & String_LayerMustBeImportData)
        End If

        Dim cnt As Integer = lColl.Count()

        If (cnt = 0) Then
            MsgBox(String_NoPointLayers & String_LayerMustBePoint, MsgBoxStyle.OkOnly, String_Caption)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Return
        End If

        ' Cleared before filling so only the surface names from this call are listed.
        Me.cmbTINLay.Items.Clear()
        For j = 1 To lColl.Count
            Call cmbTINLay.Items.Add(lColl.Item(j))
        Next j

        Text = String_FeaturesTo3D
        MainWizard.HelpTitle = String_FeaturesTo3D
        ShapePage.HelpText = String_FeaturesTo3DHelpText

    End Sub

    Private Sub frmETG_FeaturesTo3D_KeyDown(ByVal sender As Object, _
                                            ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                Call ET_ShowHelp(Me.Handle.ToInt32, String_FlatLayerImportHL)
        End Select
    End Sub

#Region "Control Events"

    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        ' Make selection of the SECOND combo box

        Dim pFLay As IFeatureLayer
        Dim pGeoDs As IGeoDataset
        Dim pSpRef As ISpatialReference
        Dim pFC As IFeatureClass
        ' The combo text is the layer name used for lookup; the layer's spatial reference supplies
        ' the units label shown beside the sample distance.
        pFLay = ET_getLayer(cmbLay.Text)

        pFC = pFLay.FeatureClass
        pGeoDs = CType(pFC, IGeoDataset)
        pSpRef = pGeoDs.SpatialReference

        UnitsLabel.Text = ET_GetCoordUnits(pSpRef)

        labS1.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        labTIN.Visible = True
        cmbTINLay.Visible = True

        ' Point input always takes heights at its points, so the vertices box is forced on and
        ' hidden; other shapes start unchecked so a sample distance can be entered. Setting
        ' Checked can raise CheckedChanged, which already reruns the enabling check before the
        ' explicit call below.
        Select Case pFC.ShapeType
            Case esriGeometryType.esriGeometryPoint
                VerticesCheckBox.Checked = True
                VerticesCheckBox.Visible = False
                SampleLabel.Visible = False
                UnitsLabel.Visible = False
            Case Else
                VerticesCheckBox.Checked = False
                VerticesCheckBox.Visible = True
                SampleLabel.Visible = True
                UnitsLabel.Visible = True
        End Select
        Call CheckEnablingConditions()
    End Sub

    Private Sub cmdResult_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles cmdResultShape.Click
        If cmbLay.SelectedIndex < 0 Then
            Dim s As MsgBoxResult
            s = MsgBox(String_FeatureLayerNotSelected, MsgBoxStyle.OkOnly, String_Caption)
            Return
        End If
        Dim sDummyDad As String = String_SaveIn
        ' On success uiFC is filled and its full name shown; on cancel or failure the text is
        ' cleared, which keeps Finish disabled.
        If (ET_GetOutFCname(sDummyDad, uiFC, Me)) Then
            txtResult.Text = uiFC.fullName
        Else
            txtResult.Text = ""
        End If
        Call CheckEnablingConditions()
    End Sub

    ''' <summary>
    ''' Finish is enabled only when an input layer, an output name and a surface are all chosen,
    ''' and, for a raster surface with vertices unchecked, the sample text is numeric. Example:
    ''' raster surface, vertices unchecked, sample "abc" leaves Finish off; changing it to "5" turns
    ''' it on. It also shows or hides the sample controls as a side effect.
    ''' </summary>
    Private Sub CheckEnablingConditions()

        If cmbLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If txtResult.Text = "" Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If cmbTINLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        Dim lTinLayName As String = cmbTINLay.Text
        Dim sTinLayType As String

        sTinLayType = FenlaNiaLayerType(lTinLayName)
        Select Case sTinLayType
            Case String_Raster
                ' With vertices checked no sample distance is used, so the sample controls are
                ' hidden and their text is not validated.
                If VerticesCheckBox.Checked = True Then 'Distinct vertices is checked
                    SampleTextBox.Visible = False
                    SampleLabel.Visible = False
                    UnitsLabel.Visible = False
                Else
                    SampleTextBox.Visible = True
                    SampleLabel.Visible = True
                    UnitsLabel.Visible = True
                    If Not IsNumeric(SampleTextBox.Text) Then
                        MainWizard.CurrentPage.FinishEnabled = False
                        Exit Sub
                    End If
                End If
            ' TIN and flat surfaces never use a sample distance, so those controls are hidden
            ' whatever the checkbox says.
            Case Else
                SampleTextBox.Visible = False
                SampleLabel.Visible = False
                UnitsLabel.Visible = False
        End Select


        MainWizard.CurrentPage.FinishEnabled = True

    End Sub

#End Region

#Region "WizardSpecifics"
    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        ' Only an explicit Yes closes the wizard; any other answer leaves it open with its inputs
        ' intact.
        Dim yesno As MsgBoxResult = MsgBox(String_NotFinish_Sure_to_stop, _
                                       vbYesNo + vbQuestion, _
                                       String_CaptionCancel)
        Select Case yesno
            Case vbYes
                Me.Close()
            Case Else
                ' do nothing
        End Select
    End Sub

    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        Call ET_ShowHelp(Me.Handle.ToInt32, String_FlatLayerImportHL)
    End Sub

    Private Sub MainWizard_OnMoveNext(ByVal Page As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
    End Sub

    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim pApp As IApplication = ElevationTools.MxApplication
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pFC3Dlayer As IFeatureClass = Nothing


        Dim sCurrentTask As String, sInputLayerName As String
        Dim sTinL As String, sSurfOutput As String, sFullOutput As String

        ' Control values are captured once, before any processing, and used for the rest of the
        ' run.
        sCurrentTask = Me.Text
        sInputLayerName = Me.cmbLay.Text
        sSurfOutput = Me.txtResult.Text
        sFullOutput = uiFC.fullName
        pFC3Dlayer = Nothing
        Try
            Dim pLyr As IFeatureLayer = ET_getLayer(sInputLayerName)
            If pLyr Is Nothing Then Exit Sub
            Dim pFC As IFeatureClass = pLyr.FeatureClass
            If (pFC Is Nothing) Then Exit Sub

            Dim sErrMessage As String = String.Empty
            Dim frmTRdone As New ResultLogForm
            frmTRdone.Text = sCurrentTask

            ' Null values in the input stop the run before anything is deleted or written; the
            ' message is shown in the result log, offset 20 pixels up and left, and the wizard
            ' closes.
            If Not (ET_CheckPointFCforNulls(pFC, sErrMessage, Nothing)) Then
                frmTRdone.ResultLabel.Text = sErrMessage
                frmTRdone.StartPosition = FormStartPosition.Manual
                frmTRdone.Left = Me.Left - 20
                frmTRdone.Top = Me.Top - 20
                frmTRdone.Owner = Me.Owner
                Dim bH As DialogResult = frmTRdone.ShowDialog
                frmTRdone.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If
            ' The existing class is deleted only after the input checks above, so an invalid input
            ' leaves it in place.
            If (uiFC.classReplace) Then 'Replace existing FC
                ' If the old class cannot be deleted, the description turns red and the output
                ' name is cleared, so Finish stays disabled until a new name is chosen.
                If Not (ElevationTools.ET_DeleteFC(uiFC.locationPath, uiFC.baseName, uiFC.locationCategory)) Then
                    MainWizard.labDescription.Text = String_FC & uiFC.fullName & String_exists
                    MainWizard.labDescription.ForeColor = Color.Red
                    Me.txtResult.Text = ""
                    Exit Sub
                End If
            End If
            Dim sAfterProc As Boolean = ET_WriteLogEntry(String_Started, sCurrentTask, True) 'Start Log

            ' The size estimate comes from ET_TotalGridSize(100, feature count); if it is not
            ' approved, editing events are disabled, the cancellation is logged after the start
            ' entry and the form closes without output.
            If Not ET_ApproveExtentSizeRunTime(ET_TotalGridSize(100, pFC.FeatureCount(Nothing))) Then
                Dim bEvents As Boolean = ET_DisableEditingEvents(sCurrentTask)
                sAfterProc = ET_WriteLogEntry(String_ProcessCancelled, sCurrentTask, True)
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If


            sTinL = cmbTINLay.Text
            Dim sLyrType As String = FenlaNiaLayerType(sTinL)
            Dim bUseVerticesX As Boolean = Me.VerticesCheckBox.Checked

            ' Dispatch on the surface type string; a type matching no case leaves pFC3Dlayer as
            ' Nothing, so the failure branch below reports it.
            Select Case sLyrType

                Case String_TIN
                    Dim pTIND As ITinLayer = ET_GetTinLayer(sTinL)
                    If pTIND Is Nothing Then Exit Sub

                    Dim pTIN As ITin = pTIND.Dataset
                    ' TIN and flat branches write to uiFC.fullName and pass the vertices flag; the
                    ' raster branch instead passes the text box value and a sample distance.
                    pFC3Dlayer = ET_CreateSurfaceFromFeaturesTIN(pFC, pTIN, sFullOutput, bUseVerticesX, sErrMessage)

                Case String_FLAT

                    Dim pFlay As IFeatureLayer = ET_getLayer(sTinL)
                    If pFlay Is Nothing Then Exit Sub
                    Dim pFC2 As IFeatureClass = pFlay.FeatureClass

                    pFC3Dlayer = ET_CreateSurfaceFromFeaturesFLAT(pFC, pFC2, sFullOutput, bUseVerticesX, sErrMessage)

                Case String_Raster

                    Dim pRLayer As IRasterLayer = ET_GetRasterLayer(sTinL)
                    If pRLayer Is Nothing Then Exit Sub

                    Dim pRDS As IRasterDataset2 = ETG_RasterDatasetFromLayer(pRLayer)
                    If pRDS Is Nothing Then Exit Sub

                    Dim dSample As Double = 0D
                    ' dSample stays 0 when vertices are used; otherwise the text is parsed, e.g.
                    ' "2.5" gives 2.5, and CheckEnablingConditions has already required IsNumeric
                    ' before Finish could be clicked.
                    If Not bUseVerticesX Then dSample = CDbl(Me.SampleTextBox.Text)
                    pFC3Dlayer = ET_CreateSurfaceFromFeaturesRaster(pFC, pRDS, sSurfOutput, dSample, sErrMessage)

            End Select

            ' A created class is added to the map and logged as completed, followed by a boundary
            ' line that closes the log block.
            If (pFC3Dlayer IsNot Nothing) Then

                Call ET_AddLayerToMap(pFC3Dlayer, pMap)
                frmTRdone.ResultLabel.Text = String_Done

                sAfterProc = ET_WriteLogEntry(String_Completed, sCurrentTask, True)
                sAfterProc = ET_WriteLogEntry(String_BoundaryException, "", False)

            Else

                ' Falls back to a generic message when the creator returned no error text; the log
                ' line joins the version string and the message with Tab2.
                If (sErrMessage = String.Empty) Then
                    frmTRdone.ResultLabel.Text = String_CouldNotComplete
                Else
                    frmTRdone.ResultLabel.Text = sErrMessage
                End If

                Dim sLogLine As String = ET_GetVerString() & Tab2 & sErrMessage
                Call ET_WriteLogEntry(sLogLine, sCurrentTask, True)
                sAfterProc = ET_WriteLogEntry(String_BoundaryException, "", False)
            End If

            ' The result dialog opens modally at the wizard's own position; the wizard closes only
            ' after it is dismissed.
            frmTRdone.StartPosition = FormStartPosition.Manual
            frmTRdone.Left = Me.Left
            frmTRdone.Top = Me.Top
            frmTRdone.Owner = Me.Owner
            Dim b As DialogResult = frmTRdone.ShowDialog
            frmTRdone.Dispose()
            Me.Close()
            Me.Finalize()

        Catch ex As Exception
            ' An exception only shows its message; the wizard stays open so the user can change
            ' inputs and retry.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, String_Caption)
        Finally
            ' Finally runs on every path, including the early Exit Sub lines inside Try, so the
            ' document and map references are always released.
            ET_ReleaseObject(pMxDoc)
            ET_ReleaseObject(pMap)
        End Try

    End Sub

#End Region

#Region "Input Events"
    ''' <summary>
    ''' Any change of surface, sample text or vertices option reruns the enabling check, since each
    ''' can change which controls are shown and whether Finish is allowed.
    ''' </summary>
    Private Sub cmbTINLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTINLay.SelectedIndexChanged
        Call CheckEnablingConditions()
    End Sub

    Private Sub SampleTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SampleTextBox.KeyPress
        ' Setting Handled to True discards the keystroke, so only characters IsNotNumberInput
        ' accepts reach the sample box.
        e.Handled = IsNotNumberInput(CType(sender, TextBox), e.KeyChar, False)
    End Sub

    Private Sub SampleTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SampleTextBox.TextChanged
        Call CheckEnablingConditions()
    End Sub

    Private Sub VerticesCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VerticesCheckBox.CheckedChanged
        Call CheckEnablingConditions()
    End Sub

#End Region

End Class
End Namespace
