' A two-page wizard form that samples a chosen raster layer at the features of a chosen feature
' layer and writes the result to a new raster, which is then added to the focus map. The
' constructor fills the feature-layer, raster-layer and format combos, and closes the form on load
' when a required layer list is missing or empty. On page 1, CheckPage1 enables Next only once a
' feature layer, a raster layer and an output name are set. Picking a feature layer loads its
' value fields for page 2, where CheckSecondpage enables Finish. The Finish handler validates the
' output name, resolves the inputs, runs ModuleFlags.Sample2Raster, shows a ResultLogForm and
' closes.
Imports VB = Microsoft.VisualBasic
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_RasterVolumePg


    ''' <summary>
    ''' When a required layer list is missing or empty, this shows a message, registers
    ''' ToolHelpers.CloseOnLoad for the Load event and returns at once. Any combos after that point
    ''' are then left unfilled.
    ''' </summary>
    Sub New()
        MyBase.New()

        System.Windows.Forms.Application.DoEvents()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        '---Load combos ---
        Dim myLayers As Collection = New Collection
        Dim i, iCount As Integer

        Dim bHasProjection As Boolean
        ' If bHasProjection comes back False, only a warning is shown and loading carries on.
        myLayers = LayerQueries.ET_GetProjectedFL(g_oLic.g_oLicenses, bHasProjection)
        If bHasProjection = False Then
            Dim rep As VB.MsgBoxResult = MsgBox(g_oMsg.NoProjectedFeatureLayers)
        End If

        ' A Nothing collection and an empty one get the same message and the same close-on-load
        ' handling.
        If myLayers Is Nothing Then
            Dim rep As VB.MsgBoxResult = MsgBox(g_oMsg.NoFeatureLayersinMap, , g_oMsg.ReflectionPoint)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        Else
            iCount = myLayers.Count
            If iCount = 0 Then
                Dim rep As VB.MsgBoxResult = MsgBox(g_oMsg.NoFeatureLayersinMap, , g_oMsg.ReflectionPoint)
                AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                Exit Sub
            End If
            ' Microsoft.VisualBasic.Collection is 1-based, so the loop runs from 1 to Count.
            For i = 1 To myLayers.Count
                cmbLay.Items.Add(myLayers(i))
            Next
            '''''GRID-25
            Dim iRLyCount As Integer

            ' myLayers is reused for the raster query. iRLyCount is checked apart from the
            ' collection: a value below 1 only warns, while an empty collection closes the form.
            myLayers = LayerQueries.ETG_GetRasterLayers(True, iRLyCount, g_oMsg.RASTER_LAYER_FILTER)
            If myLayers Is Nothing Then
                Dim rep As VB.MsgBoxResult = MsgBox(g_oMsg.NoFeatureLayersinMap, , g_oMsg.ReflectionPoint)
                AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                Exit Sub
            End If

            If iRLyCount < 1 Then
                Dim rep As VB.MsgBoxResult = MsgBox(g_oMsg.NoRasterLayerVal, , Nothing)
            End If

            If myLayers.Count = 0 Then
                Dim rep As VB.MsgBoxResult = MsgBox(g_oMsg.NoFeatureLayersinMap, , g_oMsg.ReflectionPoint)
                AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                Exit Sub
            End If

            For i = 1 To myLayers.Count

                cmbRasterLay.Items.Add(myLayers(i))
            Next i
        End If

        ' The format list starts with all three choices. cmdResultShape_Click later narrows it to
        ' a single entry when the picked output type is Grid or ASCII.
        cmbFormat.Items.Clear()
        '''''GRID-25
        cmbFormat.Items.Add(g_oMsg.FORMAT_GRID)
        cmbFormat.Items.Add(g_oMsg.FORMAT_ASCII)
        cmbFormat.Items.Add(g_oMsg.FORMAT_FG)

        '---------Define context-sensitive help for this form-----

        Me.Text = g_oMsg.SAMPLE_TO_RASTER
        ' Both wizard pages share the same help text, so CheckSecondpage shows the same
        ' description on page 2.
        Me.Wizard.HelpTitle = g_oMsg.SAMPLE_TO_RASTER
        Me.WizardPage1.HelpText = g_oMsg.RASTER_VOLUME_HELP
        Me.WizardPage2.HelpText = Me.WizardPage1.HelpText

        '===========================================

    End Sub

    Private Sub frmETG_RasterVolumePg_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                'Do the Windows Help 
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, g_oMsg.HLP)
        End Select
    End Sub
    Private Sub Wizard1Help_HelpClick() Handles Wizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, g_oMsg.HLP)
    End Sub
    ''' <summary>
    ''' Cancel asks for confirmation first; answering No leaves the wizard open with its inputs
    ''' intact.
    ''' </summary>
    Private Sub Wizard1Cancel_CancelClick() Handles Wizard.CancelClick
        Dim rep As VB.MsgBoxResult = MsgBox(g_oMsg.DoYouWantToExitThisWizard, MsgBoxStyle.Question + MsgBoxStyle.YesNo, g_oMsg.QuestionTitle)
        If rep = MsgBoxResult.Yes Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Page 2 is rechecked when moving on from it. Page 1's Next button is gated by CheckPage1
    ''' instead.
    ''' </summary>
    Private Sub Wizard1_OnMoveNext(CurrentPage As ETwizard.WizardPage) Handles Wizard.OnMoveNext
        If CurrentPage Is WizardPage2 Then
            CheckSecondpage()
        End If
    End Sub

    ''' <summary>
    ''' The early Exit Sub returns inside the Try below leave the wizard open without a message.
    ''' Only an invalid output name reports its reason.
    ''' </summary>
    Private Sub Wizard1FINISH_FinishClick() Handles Wizard.FinishClick

        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = ElevationTools.MxApplication
        Dim pMxDoc As IMxDocument
        pMxDoc = pApp.Document
        Dim pMap As IMap
        pMap = pMxDoc.FocusMap()

        Dim sTitle As String
        Dim sLayer, sresultPath As String
        Dim sValField As String
        Dim FeatLayer As IFeatureLayer
        Dim FeatClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        sTitle = Me.Text

        sLayer = cmbLay.Text
        sresultPath = txtResult.Text
        ' The value field is read from the item at SelectedIndex rather than from the combo text.
        sValField = FieldComboBox.Items(FieldComboBox.SelectedIndex).ToString

        Dim sWorkSpace As String = String.Empty
        Dim sName As String = String.Empty
        Dim sResult As String = String.Empty
        Dim bWrite As Boolean = False
        Dim svar As String

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''Start: GRID-25
        svar = TempRasterManager.ETG_IsValidRasterName(sresultPath, sWorkSpace, sName, sResult, bWrite, True)

        Try

            ' Only the g_oMsg.OK status continues. Any other status string is itself the message
            ' shown before the handler returns.
            Select Case svar
                Case g_oMsg.OK 'Is OK
                Case Else
                    Dim rep As VB.MsgBoxResult = MsgBox(svar)
                    Exit Sub
            End Select
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''End: GRID-25

            '---Get Feature Layers---
            'Get it from the layer name
            FeatLayer = LayerQueries.ET_getLayer(sLayer)
            If FeatLayer Is Nothing Then Exit Sub

            '---Get the Feature Class---
            FeatClass = FeatLayer.FeatureClass
            If FeatClass Is Nothing Then Exit Sub

            Dim RasterDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2
            ' A blank raster combo ends the handler without processing.
            If Len(Trim(cmbRasterLay.Text)) > 0 Then
                Dim pRasterLyr As ESRI.ArcGIS.Carto.IRasterLayer = LayerQueries.ET_GetRasterLayer(cmbRasterLay.Text)
                If pRasterLyr Is Nothing Then Exit Sub

                RasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLyr)
                If RasterDS Is Nothing Then Exit Sub
            Else
                Exit Sub
            End If

            Dim sMsg As String = String.Empty
            '---Set the shape file to be saved to---
            Dim frmRes As New ResultLogForm
            frmRes.Text = sTitle
            ' When ETG_GetDirectory returns False, sMsg holds its reason. The result form shows
            ' that reason 20 pixels up and left of the wizard, and then the wizard closes.
            If LookupTables2.ETG_GetDirectory(sMsg, Nothing) = False Then
                frmRes.ResultLabel.Text = sMsg
                frmRes.StartPosition = FormStartPosition.Manual
                frmRes.Left = Me.Left - 20
                frmRes.Top = Me.Top - 20
                frmRes.Owner = Me.Owner
                Dim di As System.Windows.Forms.DialogResult = frmRes.ShowDialog()
                frmRes.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If


            ' The start entry is logged only after every input has been resolved, so the early
            ' returns above leave no log entry.
            LogFile.ET_WriteLogEntry(g_oMsg.START_PROCESSING, sTitle, True)

            'Do the work here...

            'Call volume class to do the work 
            Dim ResultRaster As ESRI.ArcGIS.Geodatabase.IRasterDataset2 = ModuleFlags.Sample2Raster(FeatClass, RasterDS, sresultPath, sValField, sMsg)
            If ResultRaster Is Nothing = False Then
                'Display it
                TempRasterManager.ET_AddRasterLayerToMap(sName, ResultRaster, pMap)
                frmRes.ResultLabel.Text = g_oMsg.END_PROCESSING_MSG
                Call LogFile.ET_WriteLogEntry(g_oMsg.END_PROCESSING, sTitle, True)
                Call LogFile.ET_WriteLogEntry(g_oMsg.START_WRITING_TO_LOG, "", False)
            Else
                ' If the failure left sMsg empty, NO_EXTRACTED_RASTER is shown instead. The log
                ' entry always carries the version string followed by sMsg.
                If sMsg = String.Empty Then
                    frmRes.ResultLabel.Text = g_oMsg.NO_EXTRACTED_RASTER
                Else
                    frmRes.ResultLabel.Text = sMsg
                End If
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & g_oMsg.SPACE4 & sMsg, sTitle, True)
                Call LogFile.ET_WriteLogEntry(g_oMsg.START_WRITING_TO_LOG, "", False)
            End If

            ' On both success and failure, the result form opens modally at the wizard's position
            ' with the wizard's owner, and the wizard closes after it is dismissed.
            frmRes.StartPosition = FormStartPosition.Manual
            frmRes.Left = Me.Left
            frmRes.Top = Me.Top
            frmRes.Owner = Me.Owner
            Dim dReponse As System.Windows.Forms.DialogResult = frmRes.ShowDialog()
            frmRes.Dispose()
            Me.Close()
            Me.Finalize()

        Catch ex As Exception
            ' Exceptions are shown in a message box titled with the form text and logged with the
            ' version string. The wizard stays open so the inputs can be changed.
            Dim rep As VB.MsgBoxResult = MsgBox(ex.Message, , sTitle)
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & g_oMsg.SPACE4 & ex.Message, sTitle, True)
        Finally
            'Serious cleanup required
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Sub

    ''' <summary>
    ''' Choosing a feature layer reveals the rest of page 1, reloads the page-2 field list for that
    ''' layer and rechecks Next.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged

        Dim myFeatLayer As ESRI.ArcGIS.Carto.IFeatureLayer = LayerQueries.ET_getLayer(cmbLay.Text)

        Dim obj As ESRI.ArcGIS.Geodatabase.IFeatureClass = myFeatLayer.FeatureClass
        Dim ds As ESRI.ArcGIS.Geodatabase.IGeoDataset = CType(obj, ESRI.ArcGIS.Geodatabase.IGeoDataset)
        Dim spatialRef As ESRI.ArcGIS.Geometry.ISpatialReference = ds.SpatialReference

        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS1.Visible = True
        labS2.Visible = True
        labS4.Visible = True
        cmbRasterLay.Visible = True
        cmbFormat.Visible = True

        Me.LoadVolumeField(cmbLay.Text)

        Call CheckPage1()

    End Sub

    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        '---------------------------------------
        'Get da shapefile name
        '---------------------------------------

        Dim sWorkSpace As String = String.Empty
        Dim sName As String = String.Empty
        Dim bStdTable As Boolean
        Dim sDatatype As String = String.Empty
        Dim sFullResultName As String
        Dim sResult As String = String.Empty

        If cmbLay.SelectedIndex < 0 Then
            Dim rep As VB.MsgBoxResult = MsgBox(g_oMsg.FeatLNotExit, , g_oMsg.ReflectionPoint)
            Exit Sub
        End If

        ' ETG_GetUserRasterName returns the full output name and fills sDatatype and sResult. Any
        ' sResult other than OK clears txtResult, which keeps Next disabled.
        sFullResultName = TempRasterManager.ETG_GetUserRasterName(g_oMsg.ENTER_NEW_RASTER, sWorkSpace, sName, sDatatype, bStdTable, sResult, Me)

        If sResult <> g_oMsg.OK Then
            txtResult.Text = String.Empty
        Else
            Select Case sFullResultName
                Case Is = String.Empty 'Nothing
                    txtResult.Text = String.Empty
                Case Else
                    ' Grid and ASCII choices lock the format combo to a single matching entry. Any
                    ' other type restores all three formats.
                    Select Case sDatatype
                        Case "Grid" ''' GRID-25
                            txtResult.Text = sFullResultName
                            cmbFormat.Items.Clear()
                            cmbFormat.Items.Add(g_oMsg.FORMAT_GRID_ONLY)
                            cmbFormat.Text = g_oMsg.FORMAT_GRID_ONLY
                            '''''GRID-25
                        Case "ASCII"
                            txtResult.Text = sFullResultName
                            cmbFormat.Items.Clear()
                            Dim i As Integer = cmbFormat.Items.Add(g_oMsg.FORMAT_ASCII_ONLY)
                            cmbFormat.Text = g_oMsg.FORMAT_ASCII_ONLY
                        Case Else
                            cmbFormat.Items.Clear()
                            Dim i As Integer = cmbFormat.Items.Add(g_oMsg.FORMAT_GRID)
                            i = cmbFormat.Items.Add(g_oMsg.FORMAT_ASCII)
                            cmbFormat.Items.Add(g_oMsg.FORMAT_FG)

                            ' The last four characters decide whether an extension is present. For
                            ' example, "C:\out\dem.tif" gives ".tif", so the name and type are
                            ' kept. "C:\out\dem" gives "\dem" with no dot, so the name is
                            ' converted to grid format.
                            Dim sLastExt As String = Strings.Right(sFullResultName, 4)

                            If InStr(sLastExt, ".") = 0 Then 'Validate Dataset type
                                'build raster name
                                txtResult.Text = TempRasterManager.ETG_ChangeRasterFormat(sFullResultName, g_oMsg.FORMAT_GRID)
                                cmbFormat.Text = g_oMsg.FORMAT_GRID
                            Else
                                cmbFormat.Text = sDatatype
                                txtResult.Text = sFullResultName
                            End If
                    End Select
            End Select
        End If
        Call CheckPage1()
    End Sub

    ''' <summary>
    ''' This acts on Wizard.CurrentPage, so it only matters while page 1 is showing. Next stays off
    ''' until all three inputs are set.
    ''' </summary>
    Private Sub CheckPage1()
        If cmbLay.SelectedIndex < 0 Then
            Me.Wizard.CurrentPage.NextEnabled = False
            Exit Sub
        ElseIf cmbRasterLay.SelectedIndex < 0 Then
            Me.Wizard.CurrentPage.NextEnabled = False
            Exit Sub
        ElseIf txtResult.Text = String.Empty Then
            Me.Wizard.CurrentPage.NextEnabled = False
            Exit Sub
        Else
            Me.Wizard.CurrentPage.NextEnabled = True
        End If
    End Sub

    Private Sub cmbFLD_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FieldComboBox.SelectedIndexChanged
        CheckSecondpage()
    End Sub
    ''' <summary>
    ''' Finish is enabled whenever the field text is non-empty. This also resets the description
    ''' label to the page help text in the normal text colour.
    ''' </summary>
    Private Sub CheckSecondpage()

        If FieldComboBox.Text = String.Empty Then
            Me.Wizard.CurrentPage.FinishEnabled = False
        Else
            Wizard.labDescription.Text = Wizard.CurrentPage.HelpText
            Wizard.labDescription.ForeColor = System.Drawing.SystemColors.ControlText
            Me.Wizard.CurrentPage.FinishEnabled = True
        End If

    End Sub

#Region "Private Subs and Functions"
    ''' <summary>
    ''' Only fields whose esriFieldType value is below 4 are listed as candidate value fields.
    ''' </summary>
    Private Sub LoadVolumeField(ByVal sFeatureLayerName As String)
        '==================================================
        'procedure that loads the Field names 
        'into the volume field combobox
        'Input: Feature Layer Name
        '==================================================

        Dim myFeatLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim myParField As ESRI.ArcGIS.Geodatabase.IField
        Dim myFeatClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim myFields As ESRI.ArcGIS.Geodatabase.IFields
        Dim i As Integer


        myParField = Nothing


        '---Get the Volume Layer
        myFeatLayer = LayerQueries.ET_getLayer(sFeatureLayerName)

        ' The layer name comes from cmbLay, which was filled from the same layer query that
        ' ET_getLayer searches.
        myFeatClass = myFeatLayer.FeatureClass
        myFields = myFeatClass.Fields

        ' The list is cleared first, so switching feature layers never leaves fields from the
        ' previous layer.
        Me.FieldComboBox.Items.Clear()

        'Enumerate Fields
        For i = 0 To myFields.FieldCount - 1
            myParField = myFields.Field(i)

            If myParField.Type < 4 Then
                FieldComboBox.Items.Add(myParField.Name)
            End If
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Setting Handled to True discards typed characters, so the format can only change through
    ''' list selection.
    ''' </summary>
    Private Sub frmETG_RasterVolumePg_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        e.Handled = True
    End Sub


    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        ' Each format selection rewrites the output name through ETG_ChangeRasterFormat, keeping
        ' txtResult in step with the chosen format.
        txtResult.Text = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
    End Sub

    Private Sub cmbRasterLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRasterLay.SelectedIndexChanged
        ' Selecting a raster layer can complete page 1, so Next is rechecked here.
        Call CheckPage1()
    End Sub
End Class
End Namespace
