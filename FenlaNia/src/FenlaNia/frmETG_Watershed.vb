' A two-page wizard dialog that builds a watershed raster from a D8 flow-direction raster layer
' chosen on the first page, with an optional feature layer and numeric field chosen on the second,
' and adds the result to the focus map. The constructor fills the layer and format lists from
' LayerQueries. Choosing a raster reveals the output controls, and wizard1_ChkResultMissINMain
' gates Next on having both a raster and an output name. wizard2_ChkSetFinishAllowed gates Finish
' on the second page. MainWizard_FinishClick validates the name, rechecks the raster, runs
' LookupTables2 and ModuleFlags2, shows a ResultLogForm and closes the dialog.
Option Explicit On

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_Watershed

    ''' <summary>
    ''' If no raster layer is found, ToolHelpers.CloseOnLoad is attached to Load and the constructor
    ''' returns early. The feature list, format list and captions are then left unfilled.
    ''' </summary>
    Sub New()
        MyBase.New()

        Dim i As Integer
        Dim bExtsdVisible As Boolean

        ' Pending window messages are pumped before the designer controls are created.
        Application.DoEvents()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Dim lLayerCount As Integer

        Dim cLayers As Collection
        cLayers = New Collection

        ' lLayerCount is filled by reference, separately from the returned collection, and is only
        ' used for the notice below.
        cLayers = LayerQueries.ETG_GetRasterLayers(False, lLayerCount, "Flow Direction (D8)")

        If cLayers Is Nothing Then
            Dim R = MsgBox("ET_GeoWaterNoLayers", MsgBoxStyle.OkOnly, "ET_GeoWaterTxt_Title")
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' A count of one or more only shows a notice. Loading still goes on.
        If lLayerCount >= 1 Then
            Dim A = MsgBox("ET_GeoAnalyst3DOneRaster", MsgBoxStyle.OkOnly, Nothing)
        End If

        ' An empty collection is handled the same way as Nothing: the notice is shown, CloseOnLoad
        ' is attached and the constructor returns early.
        If cLayers.Count = 0 Then
            Dim R = MsgBox("ET_GeoWaterNoLayers", MsgBoxStyle.OkOnly, "ET_GeoWaterTxt_Title")
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub

        Else
            ' VB Collection items are 1-based, so the loop runs from 1 to Count inclusive.
            For i = 1 To cLayers.Count
                cmbLay.Items.Add(cLayers.Item(i))
            Next

        End If


        Dim cPourPointLayers As Collection
        cPourPointLayers = New Collection


        ' The flag is reset because ET_GetProjectedFL sets it by reference. True only adds a
        ' notice; the returned layers are still listed.
        bExtsdVisible = False
        cPourPointLayers = LayerQueries.ET_GetProjectedFL("Poly", bExtsdVisible)

        ' Nothing leaves cmbLay1 empty, which is allowed because the feature layer is optional at
        ' Finish.
        If Not cPourPointLayers Is Nothing Then

            If bExtsdVisible = True Then

                Dim R = MsgBox("ET_WaterNoPolyLayers", MsgBoxStyle.OkOnly, Nothing)
            End If

            If cPourPointLayers.Count > 0 Then
                For i = 1 To cPourPointLayers.Count
                    cmbLay1.Items.Add(cPourPointLayers.Item(i))
                Next
            End If

        End If
        ''UI defaults
        Me.cmbFormat.Items.Clear()
        ' These are the defaults. cmdResultShape_Click can narrow the list to one entry once an
        ' output name is picked.
        cmbFormat.Items.Add("ET_GP_GRID")
        cmbFormat.Items.Add("ET_GP_IMAGINE")
        cmbFormat.Items.Add("ET_GP_TIFF")

        Me.Text = "ETG_Watershed"
        Me.MainWizard.HelpTitle = "ETG_Watershed"
        Me.RasterPage.HelpText = "ETG_WatershedW1Help"
        ' Both wizard pages share one help text.
        Me.FeaturePage.HelpText = Me.RasterPage.HelpText

    End Sub

    ''' <summary>
    ''' F1 opens the same help as the wizard's Help button.
    ''' </summary>
    Private Sub frmETG_Watershed_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Select Case e.KeyCode
            Case Keys.F1
                ''Application Help
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "ET_GeoHelpFileVar")
        End Select
    End Sub


    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "ET_GeoHelpFileVar")
    End Sub

    ''' <summary>
    ''' Answering No to the confirmation leaves the dialog open with its entries intact.
    ''' </summary>
    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        Dim R As MsgBoxResult
        R = MsgBox("ET_CancelClick", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "ET_CancelCaption")
        If R = vbYes Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' When the page passed in is FeaturePage, the Finish state is recomputed from the current
    ''' feature-layer and field selection.
    ''' </summary>
    Private Sub MainWizard_OnMoveNext(ByVal Page As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        If Page Is FeaturePage Then
            wizard2_ChkSetFinishAllowed()
        End If


    End Sub

    ''' <summary>
    ''' The steps run in this order: validate the output name, resolve and D8-check the raster,
    ''' resolve the optional feature class, run the module check, then create the raster. Each early
    ''' Exit Sub inside the Try still runs the Finally block.
    ''' </summary>
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        pApp = CType(ElevationTools.MxApplication, IApplication)
        pMxDoc = CType(pApp.Document, IMxDocument)
        pMap = pMxDoc.FocusMap

        Dim sCaption, sInputPP, sInputFD As String
        sCaption = Me.Text
        sInputFD = cmbLay.Text
        sInputPP = cmbLay1.Text

        Dim sOutput As String
        sOutput = txtResult.Text

        Dim sOutputDir, sOutputName, sNewOutputName As String
        sOutputDir = String.Empty
        sOutputName = String.Empty
        sNewOutputName = String.Empty
        Dim bIsnotValid As Boolean
        bIsnotValid = False

        Dim sCheck As String
        sCheck = sOutput


        Dim pWSFDInputRasterDS2 As IRasterDataset2
        Dim pWSPPInputFC As IFeatureClass
        Dim sSnapPPField As String
        Dim sNewFDOutput As String
        Dim pInFeatureExtension As IFeatureLayer
        Dim pRasterResultLayer As IRasterLayer

        ' Runs before the Try, so an exception here is not caught below. Any result other than
        ' ETG_VALID_RASTER is shown to the user as the message. sOutputName is filled by reference
        ' and later used as the new layer's name.
        sCheck = TempRasterManager.ETG_IsValidRasterName(sCheck, sOutputDir, sOutputName, sNewOutputName, bIsnotValid, True)
        Try
            If sCheck <> ETG_VALID_RASTER Then
                Dim R = MsgBox(sCheck, MsgBoxStyle.OkOnly)
                Exit Sub
            End If


            ' An empty raster selection ends Finish silently, without a message.
            If Len(Trim(cmbLay.Text)) <= 0 Then Exit Sub

            'openFDRDS2
            pRasterResultLayer = LayerQueries.ET_GetRasterLayer(sInputFD)
            If pRasterResultLayer Is Nothing Then Exit Sub

            pWSFDInputRasterDS2 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterResultLayer)
            If pWSFDInputRasterDS2 Is Nothing Then Exit Sub

            ' A non-D8 raster is rejected; the message joins the layer name with the message key.
            If Not GridHelpers.ETG_IsFlowDirD8(pWSFDInputRasterDS2) Then
                MsgBox(cmbLay.Text & "ET_GeoSurfSpatialWaterNotD8")
                Exit Sub

            End If

            ' The feature class stays Nothing when no feature layer is named, and Nothing is then
            ' passed to the creation call.
            pWSPPInputFC = Nothing
            'openPPFC
            If sInputPP <> String.Empty Then
                pInFeatureExtension = LayerQueries.ET_getLayer(sInputPP)
                If pInFeatureExtension Is Nothing Then Exit Sub
                pWSPPInputFC = pInFeatureExtension.FeatureClass
                If pWSPPInputFC Is Nothing Then Exit Sub
            End If

            ' The field name is read even when no feature layer is set. In that case FieldList has
            ' been cleared and hidden.
            sSnapPPField = FieldList.Text


            ' sNewFDOutput is filled by reference by both the module check and the creation call,
            ' and holds their message text. It starts empty so that an empty value after a failed
            ' creation selects the generic failure text.
            sNewFDOutput = String.Empty

            Dim frmResult As New ResultLogForm
            frmResult.Text = sCaption


            ' When the check returns False, its message is shown in the result form, offset 20
            ' pixels up and left of the dialog. The dialog then closes without creating anything.
            If Not LookupTables2.ETG_GP_WatershedModule(sNewFDOutput, Nothing) Then

                frmResult.ResultLabel.Text = sNewFDOutput
                frmResult.StartPosition = FormStartPosition.Manual
                frmResult.Left = Me.Left - 20
                frmResult.Top = Me.Top - 20
                frmResult.Owner = Owner
                Dim Rst As DialogResult
                Rst = frmResult.ShowDialog()
                frmResult.Dispose()

                Me.Close()
                Me.Finalize()
                Exit Sub

            End If


            LogFile.ET_WriteLogEntry("Fill($3)", sCaption, True)

            Dim pNewBasinRasterDS As IRasterDataset2

            ' The output path typed by the user, the feature class and the field all go to
            ' creation. sOutputName from the validation step is used only as the new layer's name.
            pNewBasinRasterDS = ModuleFlags2.ETG_GP_CreateFlowDirectionLayer(pWSFDInputRasterDS2, sOutput, pWSPPInputFC, sSnapPPField, sNewFDOutput)

            ' A Nothing dataset is the failure signal. sNewFDOutput then carries any reason.
            If Not pNewBasinRasterDS Is Nothing Then ''success
                TempRasterManager.ET_AddRasterLayerToMap(sOutputName, pNewBasinRasterDS, pMap)

                frmResult.ResultLabel.Text = "ET_Success"

                LogFile.ET_WriteLogEntry("Creating Watershed Basin", sCaption, True)
                LogFile.ET_WriteLogEntry("Sucess", "", False)

            Else
                If sNewFDOutput <> String.Empty Then
                    frmResult.ResultLabel.Text = sNewFDOutput

                Else

                    frmResult.ResultLabel.Text = "ETG_WSP_Failed"
                End If


                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "ET_Failed" & sNewFDOutput, sCaption, True)
                LogFile.ET_WriteLogEntry("Sucess", "", False)


            End If

            ' Success and failure share this exit: a modal result form at the dialog's top-left
            ' corner, with the same owner, followed by closing the dialog.
            frmResult.StartPosition = FormStartPosition.Manual
            frmResult.Left = Me.Left
            frmResult.Top = Me.Top
            frmResult.Owner = Owner
            Dim pETResult As DialogResult
            pETResult = frmResult.ShowDialog()
            frmResult.Dispose()

            Me.Close()
            Me.Finalize()
            Exit Sub


        Catch ex As Exception
            ' Any exception ends the run with a message and a log entry. Close is skipped,
            ' so the form stays open.
            LogFile.ET_WriteLogEntry("ET_Failed" & ex.Message, sCaption, True)
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, sCaption)
            Exit Sub ''error bail

        Finally


            ' The document and map are released on every path through the Try, including its early
            ' exits and the Catch.
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)


        End Try



    End Sub


    ''' <summary>
    ''' Output controls appear only when the chosen name resolves to a raster dataset. Otherwise the
    ''' handler returns and visibility and Next are left unchanged.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        ''result file enable
        Dim pRasterResultLayer As IRasterLayer

        Dim pInputRasterDS As IRasterDataset2

        Dim sOutName As String = cmbLay.Text
        pRasterResultLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
        If pRasterResultLayer Is Nothing Then Exit Sub

        pInputRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pRasterResultLayer)
        If pInputRasterDS Is Nothing Then Exit Sub

        labS2.Visible = True
        cmbLay1.Visible = True
        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS1.Visible = True

        labS4.Visible = True
        cmbFormat.Visible = True

        wizard1_ChkResultMissINMain()
    End Sub


    ''' <summary>
    ''' sInputName is filled by reference and acts as a status. Only "TXT_SUCCESS" keeps a name.
    ''' GRID or IMAGINE output locks the format list to that one entry; any other format restores
    ''' all three choices.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        Dim sResultName, sInputName, sResultPath, sResultWorkspace, _
                    sResultFormat As String
        Dim bIsValid As Boolean = Nothing
        sInputName = String.Empty
        sResultPath = String.Empty
        sResultWorkspace = String.Empty
        sResultFormat = String.Empty
        sResultName = String.Empty
        If cmbLay.SelectedIndex < 0 Then
            MsgBox("ET_GeoSurfSpatialMissingLayer", MsgBoxStyle.OkOnly, "ET_GeoWaterTxt_Title")
            Exit Sub
        End If

        sResultName = TempRasterManager.ETG_GetUserRasterName("ET_GP_Outputresultraster", sResultPath, sResultWorkspace, sResultFormat, bIsValid, sInputName, Me)
        ' A cancelled or failed pick clears the output name, so Next is disabled below.
        If sInputName <> "TXT_SUCCESS" Then
            txtResult.Text = String.Empty

        ElseIf sResultName = String.Empty Then
            txtResult.Text = String.Empty

        ElseIf sResultFormat = "ET_GP_GRID" Then
            ' The name is set before the format. If setting cmbFormat.Text raises
            ' cmbFormat_SelectedIndexChanged, the conversion then works on the new name.
            txtResult.Text = sResultName
            cmbFormat.Items.Clear()
            cmbFormat.Items.Add("ET_GP_GRID")
            cmbFormat.Text = "ET_GP_GRID"

        ElseIf sResultFormat = "ET_GP_IMAGINE" Then
            txtResult.Text = sResultName
            cmbFormat.Items.Clear()
            cmbFormat.Items.Add("ET_GP_IMAGINE")
            cmbFormat.Text = "ET_GP_IMAGINE"

        Else

            cmbFormat.Items.Clear()
            cmbFormat.Items.Add("ET_GP_GRID")
            cmbFormat.Items.Add("ET_GP_IMAGINE")
            cmbFormat.Items.Add("ET_GP_TIFF")

            Dim sNameCheck As String
            ' Only the last four characters are checked; a shorter name is checked whole. A
            ' matching suffix is switched to GRID format.
            sNameCheck = Strings.Right(sResultName, 4)
            If InStr(sNameCheck, "ET_GP_TIFFSuffix", CompareMethod.Binary) <> 0 Then
                Dim strOutputName As String
                strOutputName = TempRasterManager.ETG_ChangeRasterFormat(sResultName, "ET_GP_GRID")
                txtResult.Text = strOutputName
                cmbFormat.Text = "ET_GP_GRID"
            Else
                ' Here the format is set first, so any conversion by the change handler applies to
                ' the old text before the name is overwritten.
                cmbFormat.Text = sResultFormat

                txtResult.Text = sResultName
            End If


        End If

        ' Next is recomputed after every path, including the cleared ones.
        wizard1_ChkResultMissINMain()


    End Sub

    ''' <summary>
    ''' Typed keys are swallowed, so the format can change only by picking a list item, which always
    ''' goes through the rename handler.
    ''' </summary>
    Private Sub cmbFormat_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        e.Handled = True
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        Dim strOutputName As String
        ' Changing the format rewrites the output name for the new format. For example, choosing
        ' GRID reformats the current text through ETG_ChangeRasterFormat.
        strOutputName = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
        txtResult.Text = strOutputName
    End Sub

    ''' <summary>
    ''' Next is enabled only when a raster is selected and the output name is non-empty. For
    ''' example, a raster chosen with an empty name keeps Next disabled.
    ''' </summary>
    Private Sub wizard1_ChkResultMissINMain()
        If cmbLay.SelectedIndex < 0 Then
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        If txtResult.Text = String.Empty Then
            Me.MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        Else
            Me.MainWizard.CurrentPage.NextEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Deselecting the feature layer hides and empties the field list. Selecting one reloads the
    ''' numeric fields. Finish is recomputed either way.
    ''' </summary>
    Private Sub cmbLay1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay1.SelectedIndexChanged

        If cmbLay1.SelectedIndex < 0 Then
            labS3.Visible = False
            FieldList.Visible = False
            FieldList.Items.Clear()

            wizard2_ChkSetFinishAllowed()
            Exit Sub
        End If
        labS3.Visible = True
        FieldList.Visible = True

        Call UpdatelstFields(cmbLay1.Text)

        wizard2_ChkSetFinishAllowed()

    End Sub

    Private Sub FieldList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FieldList.SelectedIndexChanged
        wizard2_ChkSetFinishAllowed()
    End Sub

    ''' <summary>
    ''' Clearing the text resets the field list the same way a deselection does, since an empty text
    ''' may not change SelectedIndex.
    ''' </summary>
    Private Sub cmbLay1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay1.TextChanged
        If cmbLay1.Text = String.Empty Then
            labS3.Visible = False
            FieldList.Visible = False
            FieldList.Items.Clear()

            wizard2_ChkSetFinishAllowed()
        End If

    End Sub

    ''' <summary>
    ''' With no feature layer, Finish is allowed because that input is optional. With a layer but no
    ''' field picked, Finish is blocked. For example, choosing a layer, whose field list starts
    ''' unselected, disables Finish until a field is clicked.
    ''' </summary>
    Private Sub wizard2_ChkSetFinishAllowed()

        If cmbLay1.SelectedIndex < 0 Then
            Me.MainWizard.CurrentPage.FinishEnabled = True
            Exit Sub
        End If

        If FieldList.SelectedIndex < 0 Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        Else
            Me.MainWizard.CurrentPage.FinishEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' The layer name must resolve to a feature layer with a feature class, because neither is
    ''' checked for Nothing here.
    ''' </summary>
    Private Sub UpdatelstFields(ByVal sLayer As String)

        Dim pInFields As IFields
        Dim pInFeatureLayer As IFeatureLayer
        Dim pInFeatureClass As IFeatureClass
        Dim pOutField As IField = Nothing
        Dim i As Integer

        pInFeatureLayer = LayerQueries.ET_getLayer(sLayer)

        pInFeatureClass = pInFeatureLayer.FeatureClass

        pInFields = pInFeatureClass.Fields


        Me.FieldList.Items.Clear()
        ' Field indexes run from 0 to FieldCount - 1.
        For i = 0 To pInFields.FieldCount - 1

            pOutField = pInFields.Field(i)

            ' Only small-integer, integer, single and double fields are listed. String, OID,
            ' geometry and all other types are left out.
            Select Case pOutField.Type()
                Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger, _
                    esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble

                    Me.FieldList.Items.Add(pOutField.Name)

            End Select

        Next

    End Sub

End Class

End Namespace
