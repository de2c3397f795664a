' Wizard dialog that takes a stream raster layer and a D8 flow direction raster layer from the
' map, runs ModuleFlags2.ETG_RasterDatasetsToFeatures to build stream features and optional node
' features, and adds the results to the focus map. The constructor fills cmbLay with raster layer
' names. Choosing a stream raster refills cmbRasterLay and reveals the remaining controls. The
' browse buttons fill pFCSelected and pNodeSelected, which FinishClick reads later. ETG_setFinish
' re-evaluates the Finish button after every change, so Finish runs only once a stream raster, a
' flow raster and a result path are all set.
#Region "Imports"
Imports FenlaNia.modETGlobals
Imports RasterTools

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.CatalogUI


#End Region
Namespace FenlaNia
Public Class frmETG_StreamRasterToFeatures

#Region "Private Variables"
    ''' <summary>
    ''' Output stream feature class chosen through cmdResultShape; FinishClick reads its fullName
    ''' and classReplace, and deletes the existing class first when classReplace is True.
    ''' </summary>
    Private pFCSelected As ElevationTools.FCdetails
    ''' <summary>
    ''' Node feature class chosen through cmdNode; FinishClick deletes it first when its
    ''' classReplace is True, just as for the stream output.
    ''' </summary>
    Private pNodeSelected As ElevationTools.FCdetails

#End Region
#Region "Form Constructor"
    Public Sub New()
        Dim iLayer As Integer
        Application.DoEvents()
        '
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'get layers to combo control
        Dim nRasters As Integer
        Dim pColLayers As New Collection
        ' The call fills both pColLayers and nRasters. A Nothing collection means there is nothing
        ' to offer, and since the form cannot be cancelled from its constructor, CloseOnLoad is
        ' attached to Load so the form closes as soon as it appears.
        pColLayers = LayerQueries.ETG_GetRasterLayers(False, nRasters, ETtxt(146813))  'no double checks
        If pColLayers Is Nothing Then     'if no applicable layers exit
            MsgBox("There are no selected raster layers in the Table of contents.", , ETtxt(137))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If nRasters >= 1 Then
            Dim dresult As MsgBoxResult = MsgBox("There are multiple raster layers selected in the Table of Contents - Only one will be used for this command.")
        End If
        '
        '
        Dim nLayers As Integer
        nLayers = pColLayers.Count
        ' A collection that exists but holds no items gets the same treatment as a Nothing one.
        If nLayers = 0 Then
            Dim dresult1 As MsgBoxResult = MsgBox("There are no selected raster layers in the Table of contents.", , ETtxt(137))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        '
        For iLayer = 1 To pColLayers.Count
            ' Items are layer names; later code compares them with CStr and looks layers up again
            ' by name.
            Dim nIndex As Integer = Me.cmbLay.Items.Add(pColLayers.Item(iLayer))
        Next
        '
        Me.Text = ETtxt(46624)  'write dialog title
        Me.MainWizard.HelpTitle = ETtxt(46624)
        Me.MainPage.HelpText = ETtxt(46675)
        '
    End Sub

#End Region

#Region "Private Members"

    '
    Private Sub Form_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                ' F1 opens the same help topic as the wizard's Help button.
                Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETtxt(180955))
        End Select
    End Sub

    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETtxt(180955))
    End Sub

    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        Dim dResult As MsgBoxResult
        ' Cancel asks for confirmation; answering No leaves the wizard open with its inputs
        ' unchanged.
        dResult = MsgBox(ETtxt(78523), CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), ETtxt(78608))
        If dResult = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    Private Sub MainWizard_OnMoveNext(ByVal _Wizard1_sender As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
    End Sub

    '
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        ' This routine executes the RasterDatasetsToFeatures GP tool
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        ' Both rasters are looked up again by their combo text. Any missing layer or dataset ends
        ' the routine without a message, before anything is deleted or written.
        Dim pApp As IApplication = ElevationTools.MxApplication

        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap

        Dim pRes As IFeatureClass = Nothing
        Dim sCom As String = Me.Text
        Dim sStreamRasterLayerName As String = cmbLay.Text
        Dim sNodesPath As String
        Dim sResultsPath As String = txtResult.Text
        ' These values are read before the Try block, so pFCSelected must already be filled by
        ' cmdResultShape. Finish is only enabled once txtResult is non-empty, and that happens
        ' only after ET_GetFCname succeeds.
        sNodesPath = pFCSelected.fullName
        Dim bOutputIsExisting As Boolean = pFCSelected.classReplace

        Try
            '
            'get selected stream raster layer
            If Len(Trim(cmbLay.Text)) <= 0 Then Exit Sub
            Dim pRasterLayer As IRasterLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
            If pRasterLayer Is Nothing Then Exit Sub
            '
            Dim pDemRasterDs2 As IRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
            If pDemRasterDs2 Is Nothing Then Exit Sub
            '
            'get selected flow direction raster layer
            If Len(Trim(cmbRasterLay.Text)) <= 0 Then Exit Sub
            Dim pFlowRasterLayer As IRasterLayer = LayerQueries.ET_GetRasterLayer(cmbRasterLay.Text)
            If pFlowRasterLayer Is Nothing Then Exit Sub
            '
            Dim pFlowRasterDs2 As IRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pFlowRasterLayer)
            If pFlowRasterDs2 Is Nothing Then Exit Sub
            '
            'check that flow dir filetype was D8
            If GridHelpers.ETG_IsFlowDirD8(pFlowRasterDs2) = False Then
                Dim dresult1 As MsgBoxResult = MsgBox(cmbRasterLay.Text & " is not a D8 flow direction grid.", , Nothing)
                Exit Sub
            End If
            'test result feature class
            If bOutputIsExisting = True Then
                ' The existing output is removed before the conversion runs. If deletion fails,
                ' for example because of a lock, the reason is shown in red in the wizard
                ' description and txtResult is cleared.
                If ElevationTools.ET_DeleteFC(pFCSelected.locationPath, pFCSelected.baseName, pFCSelected.locationCategory) = False Then
                    MainWizard.labDescription.Text = "Cannot delete existing points feature class: " & pFCSelected.fullName & "." & vbNewLine & "Locked?"
                    MainWizard.labDescription.ForeColor = Color.Red
                    txtResult.Text = ""
                    Exit Sub
                End If
            End If
            'test node feature class
            bOutputIsExisting = pNodeSelected.classReplace
            If bOutputIsExisting = True Then
                If ElevationTools.ET_DeleteFC(pNodeSelected.locationPath, pNodeSelected.baseName, pNodeSelected.locationCategory) = False Then
                    MainWizard.labDescription.Text = "Cannot delete existing points feature class: " & pNodeSelected.fullName & "." & vbNewLine & "Locked?"
                    MainWizard.labDescription.ForeColor = Color.Red
                    txtNode.Text = ""
                    Exit Sub
                End If
            End If

            Dim sStreamNodesPath As String = String.Empty
            ' An empty txtNode means no node output: the conversion receives an empty path, and no
            ' node layer is added afterwards.
            If txtNode.Text <> String.Empty Then sStreamNodesPath = txtNode.Text
            Dim sResultsName As String = String.Empty
            'set up a dialog form
            Dim pfrmInProgress As New ResultLogForm
            pfrmInProgress.Text = sCom
            ' When ETG_GetCalcValue returns False, the log form is shown with sResultsName as its
            ' label, and the wizard closes without logging a start entry or running the
            ' conversion.
            If LookupTables2.ETG_GetCalcValue(sResultsName, Nothing) = False Then
                'write text in label
                pfrmInProgress.ResultLabel.Text = sResultsName
                pfrmInProgress.StartPosition = FormStartPosition.Manual
                pfrmInProgress.Left = Me.Left - 20
                pfrmInProgress.Top = Me.Top - 20
                pfrmInProgress.Owner = Me.Owner
                'show in progress form
                Dim dResult As Windows.Forms.DialogResult = pfrmInProgress.ShowDialog()
                pfrmInProgress.Dispose()
                '
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If
            'Proceed with the command
            'write to logfile - start
            Call LogFile.ET_WriteLogEntry(ETtxt(50647), sCom, True)
            '   
            pRes = ModuleFlags2.ETG_RasterDatasetsToFeatures(pDemRasterDs2, pFlowRasterDs2, sResultsPath, sStreamNodesPath, sResultsName)
            If Not pRes Is Nothing Then
                Call LayerQueries.ET_AddLayerToMap(pRes, pMap)
                'check to see if we need to add the node features as well
                If sStreamNodesPath <> String.Empty Then
                    'add nodes to view
                    Dim pStreamLayer As IFeatureClass = FieldConverter.ET_GetFeatureClass(sStreamNodesPath)
                    If Not pStreamLayer Is Nothing Then
                        Call LayerQueries.ET_AddLayerToMap(pStreamLayer, pMap)
                    End If
                End If
                ' The same log form instance created above is reused to report the outcome, and it
                ' is disposed after being shown.
                pfrmInProgress.ResultLabel.Text = "OK"
                '
                Call LogFile.ET_WriteLogEntry("Command completed successfully", sCom, True)
                Call LogFile.ET_WriteLogEntry(ETtxt(67444), "", False)
            Else
                ' For example, a failure that leaves sResultsName empty shows "Null" in the label,
                ' while any other text is shown as is.
                If sResultsName = String.Empty Then
                    pfrmInProgress.ResultLabel.Text = "Null"
                Else
                    pfrmInProgress.ResultLabel.Text = sResultsName
                End If
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & ETtxt(50695) & sResultsName, sCom, True)
                Call LogFile.ET_WriteLogEntry(ETtxt(67444), "", False)
            End If
            'show result form
            pfrmInProgress.StartPosition = FormStartPosition.Manual
            pfrmInProgress.Left = Me.Left
            pfrmInProgress.Top = Me.Top
            pfrmInProgress.Owner = Me.Owner
            'show in progress form
            Dim dResult2 As Windows.Forms.DialogResult = pfrmInProgress.ShowDialog()
            pfrmInProgress.Dispose()
            '
            Me.Close()
            Me.Finalize()

            Exit Sub

        Catch ex As Exception
            Call LogFile.ET_WriteLogEntry(ex.Message, sCom, True)
            MsgBox(ex.Message, , sCom)
            Exit Sub
        Finally
            ' The Finally block runs on every exit from the Try, including the early Exit Sub
            ' statements, so both COM references are released on each path.
            Call ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            Call ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Sub
    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        Dim iLayer As Integer
        Dim sStreamRasterLayerName As String = cmbLay.Text
        ' The stream raster must resolve to a raster dataset before the flow direction choices are
        ' rebuilt; otherwise the handler leaves the form unchanged.
        Dim pStreamRasterLayer As IRasterLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
        If pStreamRasterLayer Is Nothing Then Exit Sub
        '
        Dim pStreamRasterDs2 As IRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pStreamRasterLayer)
        If pStreamRasterDs2 Is Nothing Then Exit Sub
        'look for flow direction grids
        Me.cmbRasterLay.Items.Clear()
        Me.cmbRasterLay.Text = String.Empty
        Dim nLayers As Integer
        Dim pColLayers As New Collection
        pColLayers = LayerQueries.ETG_GetRasterLayers(False, nLayers, ETtxt(146813))  'no double checks
        '
        For iLayer = 1 To pColLayers.Count   'add candidate flow direction layers
            'skip the selected stream raster
            If cmbLay.Text <> CStr(pColLayers.Item(iLayer)) Then Me.cmbRasterLay.Items.Add(pColLayers.Item(iLayer))
        Next iLayer
        '
        Me.StepLabel2.Visible = True
        Me.cmbRasterLay.Visible = True
        Me.StepLabel1.Visible = True
        Me.txtResult.Visible = True
        Me.cmdResultShape.Visible = True
        Me.StepLabel3.Visible = True
        Me.txtNode.Visible = True
        Me.cmdNode.Visible = True
        Call ETG_setFinish()
    End Sub
    '
    Private Sub cmdResultShape_click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        Dim nSel As Integer = Me.cmbLay.SelectedIndex
        ' A SelectedIndex of -1 means no stream raster has been chosen yet, so browsing for an
        ' output is refused.
        If nSel < 0 Then
            Dim dResult As MsgBoxResult = MsgBox("Flow direction layer must be explicitly selected in the Table of contents dropdown", , ETtxt(137))
            Exit Sub
        End If
        'get path
        If ElevationTools.ET_GetFCname(ETtxt(104414), pFCSelected, Me) = True Then
            Me.txtResult.Text = pFCSelected.fullName
        Else
            Me.txtResult.Text = String.Empty
        End If
        Call ETG_setFinish()
    End Sub
    Private Sub cmdNode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNode.Click
        'get path
        If ElevationTools.ET_GetFCname(ETtxt(104414), pNodeSelected, Me) = True Then
            Me.txtNode.Text = pNodeSelected.fullName
        Else
            Me.txtNode.Text = String.Empty
        End If
        Call ETG_setFinish()
    End Sub
    ''' <summary>
    ''' The checks run in order and the first one that fails disables Finish. The node path is never
    ''' checked, so it does not block Finish.
    ''' </summary>
    Private Sub ETG_setFinish()
        If cmbLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If cmbRasterLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        MainWizard.CurrentPage.FinishEnabled = True
    End Sub
    '
    Private Sub cmbRasterLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbRasterLay.SelectedIndexChanged
        ' Picking a flow raster can be the last missing input, so the Finish state is re-evaluated
        ' here.
        Call ETG_setFinish()
    End Sub
    '
#End Region
End Class
End Namespace
