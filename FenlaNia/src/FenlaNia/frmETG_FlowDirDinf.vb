' Runs a wizard form that picks a raster layer from the ArcMap document, chooses an output raster
' name and format, and produces a flow direction raster from the chosen layer. The constructor
' fills the layer and format lists. Choosing a layer shows the output controls. The browse button
' and the format list keep the output name's format in step with the list, and ck_txtResult_text
' enables Finish once both a layer and a name exist. Finish validates the name and runs
' LookupTables2.ET_CalculateFlowDirDinf before ModuleFlags2.AppFlowDirectionDinf. It then adds the
' result to the focus map, writes log entries and shows the outcome in a ResultLogForm.
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessor
Imports RasterTools
Namespace FenlaNia
Public Class frmETG_FlowDirDinf


#Region "Windows Code"
    Public Sub New()
        MyBase.New()

        Application.DoEvents()

        '此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        '在 InitializeComponent() 调用之后添加任何初始化

        Dim count As Integer
        ' The empty Collection created here is replaced at once by the one ETG_GetRasterLayers
        ' returns, and count is filled by that call.
        Dim Layers As New Collection
        'Check that there is at least one raster layer to work with
        Layers = LayerQueries.ETG_GetRasterLayers(False, count, "")

        ' A Nothing result means there is nothing to work on. Closing is handed to
        ' ToolHelpers.CloseOnLoad on the Load event rather than done inside the constructor, and
        ' the rest of the setup is skipped.
        If Layers Is Nothing Then
            Dim SResponse As MsgBoxResult
            SResponse = MsgBox("There are no raster layers in the ArcMap document. Create a raster layer first to calculate a DEM.", MsgBoxStyle.OkOnly, ResourcesString.strCapError)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If (count >= 1) Then
            MsgBox("There are several raster layers in the ArcMap document. Choose one to calculate the direction.")
        End If

        ' An empty collection is treated the same as a Nothing one.
        If Layers.Count = 0 Then
            Dim SResponse As MsgBoxResult
            SResponse = MsgBox("There are no raster layers in the ArcMap document. Create a raster layer first to calculate a DEM.", MsgBoxStyle.OkOnly, ResourcesString.strCapError)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        Dim l As Integer
        Dim i As Integer
        ' Visual Basic Collection items are indexed from 1, so the loop runs from 1 to Count.
        For i = 1 To Layers.Count
            l = LayerComboBox.Items.Add(Layers.Item(i))
        Next i

        'Add formats to combo
        cmbFormat.Items.Clear()
        Dim s1 As Integer
        Dim s2 As Integer
        Dim s3 As Integer
        ' The three formats are always listed in the order GRID, IMG, TIF; cmdResultShape_Click
        ' rebuilds this same list when the browsed name has no fixed format.
        s1 = cmbFormat.Items.Add(ResourcesString.strGRID)
        s2 = cmbFormat.Items.Add(ResourcesString.strIMG)
        s3 = cmbFormat.Items.Add(ResourcesString.strTIF)

        '####Help Summarize part
        Me.Text = ResourcesString.strFlowDirDinfTitle
        WizardControl.HelpTitle = ResourcesString.strFlowDirDinfTitle
        WizardPageControl.HelpText = ResourcesString.strHelpTextETG_GenerateFlowDirDinf
    End Sub

#End Region

    ''' <summary>
    ''' F1 opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub KeyEventHandler(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETG_ID_Temporal_pf_GenerateFlowDirDinf)
        End Select
    End Sub

    Private Sub WizardControl_HelpClick() Handles WizardControl.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETG_ID_Temporal_pf_GenerateFlowDirDinf)
    End Sub

    ''' <summary>
    ''' Cancelling asks for confirmation; answering No leaves the wizard open with its entries
    ''' intact.
    ''' </summary>
    Private Sub WizardControl_CancelClick() Handles WizardControl.CancelClick
        Dim SResponse As MsgBoxResult
        SResponse = MsgBox(ResourcesString.strETFormCancel, MsgBoxStyle.YesNo + MsgBoxStyle.Question, ResourcesString.strCapConfirm)
        If SResponse = MsgBoxResult.Yes Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' The name is validated first, then the lookup-table step runs, then the raster is computed.
    ''' The result or the error always ends in one ResultLogForm, after which the wizard closes
    ''' itself.
    ''' </summary>
    Private Sub WizardControl_FinishClick() Handles WizardControl.FinishClick
        Dim pApp As IApplication
        Dim bProceed As Boolean
        Dim pInRasterDS As IRasterDataset2
        Dim pInRLayer As IRasterLayer

        'Get the application object
        pApp = CType(ElevationTools.MxApplication, IApplication)

        'Get the active map
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        pMxDoc = pApp.Document
        Dim pMap As IMap
        pMap = pMxDoc.FocusMap


        Dim sWizardTitle As String
        sWizardTitle = Me.Text

        'Get parameters from form. Note that input names have been checked already
        Dim sInputRLayerName, sInputSurface As String
        Dim sRootName, sPath, sResultRLayerName, sResultName As String

        sInputRLayerName = LayerComboBox.Text
        sInputSurface = txtResult.Text

        'Get root name, path and layer name from the result name (output name)
        sRootName = String.Empty
        sPath = String.Empty
        sResultRLayerName = String.Empty
        bProceed = False

        'Get result name and path
        sResultName = sInputSurface

        'Validate raster name
        Dim sRes As String
        ' sResultRLayerName is emptied above and has no other assignment before it becomes the map
        ' layer name, so that name comes from what this validation call supplies.
        sRes = TempRasterManager.ETG_IsValidRasterName(sResultName, sRootName, sPath, sResultRLayerName, bProceed, True)

        Try
            ' Any reply other than strOK is shown as is and stops the run before the input layer
            ' is touched. The Finally block still releases the document and map.
            If sRes <> ResourcesString.strOK Then
                MsgBox(sRes)
                Exit Sub
            End If

            'Get the input Raster/Dataset
            pInRLayer = LayerQueries.ET_GetRasterLayer(LayerComboBox.Text)
            ' If the layer or its dataset cannot be found, nothing is reported and the wizard
            ' stays open.
            If Not pInRLayer Is Nothing Then
                pInRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pInRLayer)
                If Not pInRasterDS Is Nothing Then

                    Dim sError As String = String.Empty
                    Dim asuModal As New ResultLogForm

                    asuModal.Text = sWizardTitle

                    ' The raster step runs only if this call returns True. On failure its message
                    ' is shown in a dialog placed 20 pixels up and left of the wizard, and the
                    ' wizard then closes.
                    If LookupTables2.ET_CalculateFlowDirDinf(sError, Nothing) = False Then
                        asuModal.ResultLabel.Text = sError

                        'Set the form start position to manual and give it co-ordinates
                        asuModal.StartPosition = FormStartPosition.Manual
                        asuModal.Left = Me.Left - 20
                        asuModal.Top = Me.Top - 20
                        asuModal.Owner = Me.Owner
                        asuModal.ShowDialog()
                        asuModal.Dispose()
                        Me.Close()
                        Me.Finalize()
                        Exit Sub
                    End If

                    ' The log title entry is written only after the lookup-table step has
                    ' succeeded.
                    LogFile.ET_WriteLogEntry(ResourcesString.strLogTitle, sWizardTitle, True)
                    'Calculate the result raster and add it to the map
                    Dim pOutRasterDS As IRasterDataset2
                    ' A Nothing result counts as failure; sError is passed so the call can report
                    ' why.
                    pOutRasterDS = ModuleFlags2.AppFlowDirectionDinf(pInRasterDS, sInputSurface, sError)

                    If Not pOutRasterDS Is Nothing Then
                        Dim pRLayer As IRasterLayer
                        ' The new layer is added to the focus map under the name that came from
                        ' validation.
                        pRLayer = TempRasterManager.ET_AddRasterLayerToMap(sResultRLayerName, pOutRasterDS, pMap)

                        asuModal.ResultLabel.Text = ResourcesString.strFuncCompletedOK

                        LogFile.ET_WriteLogEntry(ResourcesString.strFuncCompletedOK, sWizardTitle, True)
                        LogFile.ET_WriteLogEntry("--------------------------------------------------------------------------------------------------", "", False)
                    Else
                        ' When the failed call left sError empty, a generic unknown-error text is
                        ' shown instead.
                        If sError <> String.Empty Then
                            asuModal.ResultLabel.Text = sError
                        Else
                            asuModal.ResultLabel.Text = ResourcesString.strErrorUnknown
                        End If

                        LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ResourcesString.strErrTerminatedWithErrors & sError, sWizardTitle, True)
                        LogFile.ET_WriteLogEntry("--------------------------------------------------------------------------------------------------", "", False)
                    End If

                    ' The dialog sits at the wizard's top-left corner and shares its owner.
                    ' ShowDialog blocks, so the wizard closes only after the user dismisses the
                    ' result.
                    asuModal.StartPosition = FormStartPosition.Manual
                    asuModal.Left = Me.Left
                    asuModal.Top = Me.Top
                    asuModal.Owner = Me.Owner
                    asuModal.ShowDialog()
                    asuModal.Dispose()
                    Me.Close()
                    Me.Finalize()
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged with the version string and shown, and the wizard stays open
            ' so the user can try again.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ResourcesString.strErrTerminatedWithErrors & ex.Message, sWizardTitle, True)
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, ResourcesString.strCapError)
        Finally
            'Clean memory
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Sub

    Private Sub LayerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        '==========================================================

        'Purpose:   Default result element. 
        'Inputs:    None
        'Returns:   Nothing.

        '==========================================================

        'Show the result controls
        cmdResultShape.Visible = True
        ' The output controls stay hidden until a layer is chosen. Finish is then rechecked
        ' because it needs both a layer and an output name.
        txtResult.Visible = True
        StepOneLabel.Visible = True
        StepFourLabel.Visible = True
        cmbFormat.Visible = True
        ck_txtResult_text()
    End Sub

    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        '==========================================================

        'Purpose:   Get an output raster name. 
        'Inputs:    None
        'Returns:   Nothing.

        '==========================================================
        Dim sFullResultName As String

        'Initialise variables
        sFullResultName = String.Empty

        ' An output name is only asked for once an input layer is selected.
        If LayerComboBox.SelectedIndex < 0 Then
            MsgBox("Select an input elevation layer first.", MsgBoxStyle.OkOnly, ResourcesString.strCapError)
            Exit Sub
        End If

        'Get raster name
        Dim sPath, sMsg, outName As String
        Dim bCancel As Boolean
        Dim outFormat As String

        sPath = ""
        sMsg = ""
        outName = ""
        outFormat = ""
        bCancel = False
        sFullResultName = TempRasterManager.ETG_GetUserRasterName(ResourcesString.strSelectOutputRaster, sPath, outName, outFormat, bCancel, sMsg, Me)

        ' The name is used only when the dialog reports strOK and returns a non-empty name;
        ' otherwise the output box is cleared.
        If sMsg = ResourcesString.strOK Then
            If sFullResultName <> String.Empty Then
                ' For an IMG or TIF choice the format list is cut down to that single format, so
                ' the user cannot switch formats afterwards.
                If outFormat = ResourcesString.strIMG Then
                    txtResult.Text = sFullResultName
                    cmbFormat.Items.Clear()
                    cmbFormat.Items.Add(ResourcesString.strIMG)
                    cmbFormat.Text = ResourcesString.strIMG
                ElseIf outFormat = ResourcesString.strTIF Then
                    txtResult.Text = sFullResultName
                    cmbFormat.Items.Clear()
                    cmbFormat.Items.Add(ResourcesString.strTIF)
                    cmbFormat.Text = ResourcesString.strTIF
                Else
                    cmbFormat.Items.Clear()
                    Dim s1 As Integer
                    Dim s2 As Integer
                    Dim s3 As Integer
                    s1 = cmbFormat.Items.Add(ResourcesString.strGRID)
                    s2 = cmbFormat.Items.Add(ResourcesString.strIMG)
                    s3 = cmbFormat.Items.Add(ResourcesString.strTIF)

                    Dim sext0 As String
                    ' Only the last four characters are checked for a dot. For example,
                    ' "C:\out\dem.img" ends in ".img" and keeps the chosen format, while
                    ' "C:\out\demfd" ends in "emfd" and is converted to GRID.
                    sext0 = sFullResultName.Substring(Len(sFullResultName) - 4)
                    If InStr(sext0, ".") = 0 Then
                        'No extension. Select grid
                        Dim sNewName As String
                        sNewName = TempRasterManager.ETG_ChangeRasterFormat(sFullResultName, ResourcesString.strGRID)
                        txtResult.Text = sNewName
                        cmbFormat.Text = ResourcesString.strGRID
                    Else
                        cmbFormat.Text = outFormat
                        txtResult.Text = sFullResultName
                    End If
                End If
            Else
                txtResult.Text = String.Empty
            End If
        Else
            txtResult.Text = String.Empty
        End If
        ' Finish is rechecked after every browse, including cancelled ones that cleared the name.
        ck_txtResult_text()
    End Sub

    ''' <summary>
    ''' Finish is enabled only when a layer is selected and the output name is non-empty.
    ''' </summary>
    Private Sub ck_txtResult_text()
        If LayerComboBox.SelectedIndex < 0 Then
            WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If txtResult.Text = String.Empty Then
            WizardControl.CurrentPage.FinishEnabled = False
        Else
            WizardControl.CurrentPage.FinishEnabled = True
        End If
    End Sub

    Private Sub cmbFormat_KeyPress(ByVal eventSender As Object, ByVal eventArgs As KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Swallowing every key press means the format can change only by picking an item from the
        ' list.
        eventArgs.Handled = True
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        '==========================================================

        'Purpose:   Changes format of the result raster
        'Inputs:    None
        'Returns:   Nothing.

        '==========================================================
        Dim sNewName As String
        ' The current output name is rewritten for each selection change. Because setting
        ' cmbFormat.Text to a listed item also selects it, callers that set txtResult before
        ' cmbFormat.Text have the new name reformatted to that format.
        sNewName = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
        txtResult.Text = sNewName
    End Sub
End Class
End Namespace
