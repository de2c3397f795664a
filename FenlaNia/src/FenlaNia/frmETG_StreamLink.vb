' Runs a wizard that creates a stream link raster from a chosen D8 flow direction raster layer and
' a chosen stream raster layer, then adds the result to the focus map. The constructor fills the
' flow direction list, picking a flow direction layer fills the stream list and reveals the output
' controls, and the output name button sets the name and its format. LayerPage_HelpChanged runs
' after each of these choices and enables Finish only when a flow direction layer, a stream layer
' and an output name are all set. Finish checks the name, resolves both datasets, checks the D8
' raster, runs ETG_DoStreamLink, shows the outcome in a ResultLogForm and closes the wizard.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_StreamLink
    Inherits System.Windows.Forms.Form


    '*****************************************************************************************
    'frmETG_StreamLink
    '
    'Description: Determines output stream link values
    '-----------------------------------------------------------------------------------------

    Sub New()
        MyBase.New()

        System.Windows.Forms.Application.DoEvents()

        InitializeComponent()

        Dim iNumLayers As Integer
        Dim pRasterLayers As Collection
        Dim i As Integer

        pRasterLayers = New Collection

        ' The empty Collection made on the line above is replaced by the returned one, and
        ' iNumLayers is read right after this call.
        pRasterLayers = ETG_GetRasterLayers(False, iNumLayers, LayerAnnotation.pDIRD8)

        ' A Nothing result and an empty collection end the same way: an error message, then
        ' CloseOnLoad is hooked to Load so the form is handled once it loads rather than inside
        ' the constructor.
        If pRasterLayers Is Nothing Then
            MsgBox(LayerAnnotation.pMsg071, , cError)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        ElseIf iNumLayers >= 1 Then
            MsgBox(LayerAnnotation.pMsg870)
        End If


        'Check to see if any layers
        If pRasterLayers.Count = 0 Then
            MsgBox(LayerAnnotation.pMsg071, , cError)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' Visual Basic Collection items are numbered from 1, so the loop runs from 1 to Count
        ' inclusive.
        For i = 1 To pRasterLayers.Count
            LayerComboBox.Items.Add(pRasterLayers.Item(i))
        Next i

        ' The format list starts with GRID, IMG and TIF, and cmdResultshape_Click may later narrow
        ' it to one entry when the chosen name has a TIF or IMG extension.
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add(ResourcesString.strGRID)

        Dim pI1 As Integer
        Dim pI2 As Integer

        pI1 = cmbFormat.Items.Add(ResourcesString.strIMG)
        pI2 = cmbFormat.Items.Add(ResourcesString.strTIF)

        Me.Text = g_msgCreateStreamLinkTitle
        Me.MainWizard.HelpTitle = g_msgCreateStreamLinkTitle
        Me.LayerPage.HelpText = pStreamLinkHelp
    End Sub
    Private Sub frmETG_StreamLink_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            ' F1 opens the same help topic as the wizard's Help button.
            Case Keys.F1
                ET_ShowHelp(Me.Handle.ToInt32, "StreamLink_Interface.htm")
        End Select
    End Sub

    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        ET_ShowHelp(Me.Handle.ToInt32, "StreamLink_Interface.htm")
    End Sub
    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        Dim response As MsgBoxResult
        ' Cancel needs a Yes to close, and No leaves every choice on the page as it was.
        response = MsgBox(cCancel, MsgBoxStyle.Question + MsgBoxStyle.YesNo, cCancelTitle)

        Select Case response
            Case MsgBoxResult.No
                Exit Sub
            Case MsgBoxResult.Yes
                Call Me.Close()
                Exit Sub
        End Select
    End Sub

    Private Sub MainWizard_OnMoveNext(ByVal CurrentPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext

    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: name check, flow direction dataset, stream dataset, D8
    ''' check, progress setup, then the stream link run, and any failed step before the run ends the
    ''' handler with the wizard still open.
    ''' </summary>
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim bOverwrite As Boolean
        Dim pLayer As IRasterLayer
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pApp As IApplication

        pApp = MxApplication
        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap
        Dim sWizName As String = Me.Text
        Dim sOutDirectory As String
        Dim sOutRasterName As String
        Dim sInLayer As String
        Dim sResult As String
        Dim pStreamRaster As IRasterDataset2
        Dim pFlowdirD8 As IRasterDataset2
        Dim pRasterLayer As IRasterLayer

        sInLayer = LayerComboBox.Text
        sOutRasterName = txtResult.Text

        ' ETG_IsValidRasterName fills these three strings, and only sOutRasterFile is used later,
        ' as the layer name when the result is added to the map.
        Dim sOutRasterFullPath As String = String.Empty
        Dim sOutRasterFile As String = String.Empty
        Dim sOutRasterWorkspace As String = String.Empty
        bOverwrite = False
        sResult = ETG_IsValidRasterName(sOutRasterName, sOutRasterFullPath, sOutRasterFile, sOutRasterWorkspace, bOverwrite, True)

        Try
            ' ETG_VALID_RASTER is the only result that counts as a valid name. The same sentinel is
            ' checked against sValid in cmdResultshape_Click.
            If sResult <> ETG_VALID_RASTER Then
                MsgBox(sResult)
                Exit Sub
            End If

            ' A blank flow direction choice or one that does not resolve to a layer and dataset
            ' ends Finish with no message.
            If Len(Trim(LayerComboBox.Text)) > 0 Then
                pLayer = ET_GetRasterLayer(LayerComboBox.Text)
                If pLayer Is Nothing Then Exit Sub
                pFlowdirD8 = ETG_RasterDatasetFromLayer(pLayer)
                If pFlowdirD8 Is Nothing Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            ' The stream raster layer is resolved the same way, and it is also left silently when
            ' it is blank or does not resolve.
            If Len(Trim(cmbRasterLay.Text)) <= 0 Then
                Exit Sub
            Else
                pRasterLayer = ET_GetRasterLayer(cmbRasterLay.Text)
                If pRasterLayer Is Nothing Then Exit Sub

                'Get the selected stream raster ds
                pStreamRaster = ETG_RasterDatasetFromLayer(pRasterLayer)
                If pStreamRaster Is Nothing Then Exit Sub
            End If

            ' Finish goes on only when ETG_IsFlowDirD8 accepts the selected flow direction raster.
            ' Otherwise a message naming the flow direction layer is shown and the wizard stays
            ' open.
            If Not ETG_IsFlowDirD8(pFlowdirD8) Then
                Dim pMgsBoxRes As MsgBoxResult

                pMgsBoxRes = MsgBox(LayerComboBox.Text & g_msgInvalidFlowDir)
                Exit Sub
            End If

            ' frmProg is the dialog that reports either the setup failure or the final outcome.
            Dim frmProg As New ResultLogForm

            Dim tempDBF As String
            tempDBF = String.Empty

            frmProg.Text = sWizName
            ' When progress setup fails, tempDBF holds the text shown in frmProg, and the wizard
            ' closes without running the stream link step.
            If Not ET_Progress_Initialise_Form(tempDBF, Nothing) Then
                frmProg.ResultLabel.Text = tempDBF
                frmProg.StartPosition = FormStartPosition.Manual
                frmProg.Left = Me.Left - 20
                frmProg.Top = Me.Top - 20
                frmProg.Owner = Me.Owner

                Dim resInit As System.Windows.Forms.DialogResult
                resInit = frmProg.ShowDialog
                frmProg.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            Dim bRet As Boolean
            bRet = ET_WriteLogEntry(g_msgCreatingStreamLink, sWizName, True)

            Dim pStreamLinkR As IRasterDataset2
            pStreamLinkR = Nothing

            ' tempDBF is passed in as well, and on failure its text becomes both the result label
            ' and part of the log entry.
            pStreamLinkR = ETG_DoStreamLink(pFlowdirD8, pStreamRaster, sOutRasterName, tempDBF)

            If pStreamLinkR IsNot Nothing Then
                ' On success the new raster is added to the map under the name sOutRasterFile, and
                ' the log gets the completion entry followed by a blank entry.
                ET_AddRasterLayerToMap(sOutRasterFile, pStreamLinkR, pMap)
                frmProg.ResultLabel.Text = cComplete
                'Write final message to log file
                bRet = ET_WriteLogEntry(cComplete, sWizName, True)
                bRet = ET_WriteLogEntry(pBlankLogEntry, "", False)
            Else
                ' If tempDBF is empty, pFunctionFailed is shown as the generic failure text.
                If tempDBF = String.Empty Then
                    frmProg.ResultLabel.Text = pFunctionFailed
                Else
                    frmProg.ResultLabel.Text = tempDBF
                End If
                bRet = ET_WriteLogEntry(ET_GetVerString() & ResourcesString.strErrTerminatedWithErrors & tempDBF, sWizName, True)
                bRet = ET_WriteLogEntry(pBlankLogEntry, "", False)
            End If

            ' The result dialog opens modally at the wizard's own position with the same owner,
            ' and the wizard closes once it is dismissed.
            frmProg.StartPosition = FormStartPosition.Manual
            frmProg.Left = Me.Left
            frmProg.Top = Me.Top
            frmProg.Owner = Me.Owner

            Dim res As System.Windows.Forms.DialogResult
            res = frmProg.ShowDialog
            frmProg.Dispose()
            Me.Close()
            Me.Finalize()
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, , sWizName)
            Exit Sub
        Finally
            ET_ReleaseObject(CObj(pMxDoc))
            ET_ReleaseObject(CObj(pMap))
        End Try
    End Sub

    ''' <summary>
    ''' Picking a flow direction layer rebuilds the stream layer list and shows the output controls;
    ''' if the layer or its dataset cannot be resolved, the list and the controls are left
    ''' unchanged.
    ''' </summary>
    Private Sub LayerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        Dim pD8Raster As IRasterDataset2
        Dim pD8Layer As IRasterLayer
        Dim pCurrentLayer As String

        pCurrentLayer = LayerComboBox.Text
        pD8Layer = ET_GetRasterLayer(LayerComboBox.Text)
        If pD8Layer Is Nothing Then Exit Sub

        pD8Raster = ETG_RasterDatasetFromLayer(pD8Layer)

        If pD8Raster Is Nothing Then Exit Sub

        Dim i As Integer
        Dim iNumLayers As Integer
        Dim pRasterLayers As Collection

        ' Clearing the list also clears any earlier stream choice, so Finish stays disabled until
        ' a stream layer is picked again.
        cmbRasterLay.Items.Clear()
        cmbRasterLay.Text = String.Empty

        pRasterLayers = New Collection
        pRasterLayers = ETG_GetRasterLayers(False, iNumLayers, LayerAnnotation.pDIRD8)

        ' Layers whose name matches the flow direction choice are skipped; for example, with A, B
        ' and C listed and A chosen, the stream list holds B and C.
        For i = 1 To pRasterLayers.Count
            'Make sure that it can't be the same as the input layer _dd8
            If LayerComboBox.Text <> CStr(pRasterLayers.Item(i)) Then
                cmbRasterLay.Items.Add(pRasterLayers.Item(i))
            End If
        Next i

        RasterLayerLabel.Visible = True
        cmbRasterLay.Visible = True
        ResultLabel.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        FormatLabel.Visible = True
        cmbFormat.Visible = True

        Call LayerPage_HelpChanged()
    End Sub
    Private Sub cmbRasterLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRasterLay.SelectedIndexChanged
        Call LayerPage_HelpChanged()
    End Sub
    ''' <summary>
    ''' Lets the user choose the output raster name and then matches the format list to the
    ''' extension of that name.
    ''' </summary>
    Private Sub cmdResultshape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        Dim bOverwrite As Boolean
        Dim sTip As String
        Dim sWorkspacePath As String = String.Empty
        Dim sValid As String = String.Empty
        Dim sLayerName As String = String.Empty
        Dim sLayerExtension As String = String.Empty

        ' A flow direction layer must be chosen first, and without one no name dialog appears.
        If LayerComboBox.SelectedIndex < 0 Then
            MsgBox(pSelectFlowDirFirst, , cError)
            Exit Sub
        End If

        sTip = ETG_GetUserRasterName(LayerAnnotation.pSTREAMLINKS, sWorkspacePath, sLayerName, sLayerExtension, bOverwrite, sValid, Me)

        ' An invalid or empty result clears txtResult, and the LayerPage_HelpChanged call at the
        ' end then disables Finish.
        If sValid <> ETG_VALID_RASTER Then
            txtResult.Text = String.Empty
        ElseIf sTip = String.Empty Then
            txtResult.Text = String.Empty
        Else
            Select Case sLayerExtension
                Case ResourcesString.strTIF
                    txtResult.Text = sTip
                    ' A TIFF extension allows only the TIFF format. Likewise, IMAGINE Image
                    ' allows only IMAGINE Image.
                    cmbFormat.Items.Clear()
                    cmbFormat.Items.Add(ResourcesString.strTIF)
                    cmbFormat.Text = ResourcesString.strTIF
                Case ResourcesString.strIMG
                    txtResult.Text = sTip
                    cmbFormat.Items.Clear()
                    cmbFormat.Items.Add(ResourcesString.strIMG)
                    cmbFormat.Text = ResourcesString.strIMG
                ' With any other extension all three formats are offered again, and the last four
                ' characters of the name decide which one is selected.
                Case Else
                    'Probably came from shapefile
                    cmbFormat.Items.Clear()
                    'No options but to write to grid
                    'Force change of dropdown
                    Dim iidx As Integer
                    iidx = cmbFormat.Items.Add(ResourcesString.strGRID)
                    iidx = cmbFormat.Items.Add(ResourcesString.strIMG)
                    iidx = cmbFormat.Items.Add(ResourcesString.strTIF)

                    'Get last 4 characters
                    Dim bstr As String
                    ' This looks for an extension in the last 4 characters. For example,
                    ' "rivers.tif" gives ".tif", which has a dot, so it is kept. "rivers" gives
                    ' "vers", so it is converted to the GRID format.
                    bstr = VB.Right(sTip, 4)
                    If InStr(bstr, ".") = 0 Then
                        Dim sCheckName As String
                        ' A name with no dot is converted to GRID form, and GRID is selected to
                        ' match it.
                        sCheckName = ETG_ChangeRasterFormat(sTip, ResourcesString.strGRID)
                        txtResult.Text = sCheckName
                        cmbFormat.Text = ResourcesString.strGRID
                    Else
                        cmbFormat.Text = sLayerExtension
                        txtResult.Text = sTip
                    End If
            End Select
        End If

        Call LayerPage_HelpChanged()
    End Sub
    ''' <summary>
    ''' Each check that fails disables Finish and exits, so Finish is enabled only when all three
    ''' checks pass.
    ''' </summary>
    Private Sub LayerPage_HelpChanged()
        If LayerComboBox.SelectedIndex < 0 Then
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
        Else
            MainWizard.CurrentPage.FinishEnabled = True
        End If
    End Sub
    Private Sub cmbFormat_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Marking each key press as handled blocks typing, so the format can only be chosen from
        ' the list.
        e.Handled = True
    End Sub
    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        ' Changing the format rewrites the output name for that format, so txtResult and cmbFormat
        ' stay in step.
        txtResult.Text = ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
    End Sub
End Class 
End Namespace
