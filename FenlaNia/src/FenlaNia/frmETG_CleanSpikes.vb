' Runs a spike-cleaning wizard. The user picks one of the layers returned by
' LayerQueries.ET_GetZFeatureLayers, enters a tolerance and a no-data value, and chooses an output
' feature class. Finish then passes these to ZValueProcessing.ETS_CleanSpikes. Every input change
' calls VerifyInterface, which enables Finish only when all inputs are usable. The fc field
' carries the chosen output from the file dialog to the Finish handler.
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.System
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ETSCommonApp
Imports RasterTools
Namespace FenlaNia
Public Class frmETG_CleanSpikes

    ''' <summary>
    ''' Filled only by ElevationTools.ET_GetFileName in cmdResultShape_Click. Finish can only be
    ''' enabled once txtResult holds that name, so the fields read at Finish have been set.
    ''' </summary>
    Private fc As ElevationTools.FCdetails

    Public Sub New()

        ' allows processing to come to foreground and in front of splash screen
        System.Windows.Forms.Application.DoEvents()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.

        'Check to see if any raster dataset are available
        Dim Idex As Integer
        Dim LayersList As New Collection

        LayersList = LayerQueries.ET_GetZFeatureLayers(ET_CSID_LAYER_NODE_SURFACES, False)

        ' Both a Nothing result and an empty list show the same message. Closing is deferred to
        ' the Load event through ToolHelpers.CloseOnLoad, and Exit Sub leaves the combo box empty
        ' and the help text unset.
        If LayersList Is Nothing Then
            Dim Response As MsgBoxResult = MsgBox(CleanSpikesMessages.CMSG_NEED_RASTER_DATA, MsgBoxStyle.OkOnly, CleanSpikesMessages.CMSG_CLEANSPIKES_TITLE)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If LayersList.Count = 0 Then
            Dim Response As MsgBoxResult = MsgBox(CleanSpikesMessages.CMSG_NEED_RASTER_DATA, MsgBoxStyle.OkOnly, CleanSpikesMessages.CMSG_CLEANSPIKES_TITLE)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' A VB Collection is 1-based, so the loop runs from 1 to Count.
        For Idex = 1 To LayersList.Count
            cmbLay.Items.Add(LayersList.Item(Idex))
        Next

        DetailsPage.HelpText = c_CleanSpikesHelp

    End Sub
    Private Sub frmETG_CleanSpikes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            Case Keys.F1
                ' Opens the same help topic as the wizard's Help button.
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETHelpFile & ">ETaG_surface.chm::/ETaG_surface/ETaG_Remove_spikes_from_surface_tool.htm")
        End Select
    End Sub
    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETHelpFile & ">ETaG_surface.chm::/ETaG_surface/ETaG_Remove_spikes_from_surface_tool.htm")

    End Sub
    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick

        Dim Response As MsgBoxResult = MsgBox(CleanSpikesMessages.CMSG_CANCEL_PROCESSING, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, CleanSpikesMessages.CMSG_CANCEL_PROCESSING_TITLE)
        ' Only Yes closes the wizard; No leaves all inputs as they were.
        If Response = MsgBoxResult.Yes Then Me.Close() : Exit Sub

    End Sub
    Private Sub MainWizard_OnMoveNext(ByVal page As ETwizard.WizardPage) Handles MainWizard.OnMoveNext

    End Sub
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pFLayer As IFeatureLayer
        Dim pFeatClass As IFeatureClass

        Dim CleanFC As IFeatureClass
        pApp = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)


        pMxDoc = pApp.Document
        pMap = pMxDoc.FocusMap

        Dim Tittle As String = Me.Text
        Dim strLayerName As String = cmbLay.Text
        Dim sngNodata As Double
        ' VerifyInterface only requires this box to be non-empty, so text such as "-" reaches here
        ' and falls back to -1000000000.
        If IsNumeric(NoDataText.Text) Then
            sngNodata = CDbl(NoDataText.Text)
        Else
            sngNodata = -1000000000
        End If
        ' CDbl cannot fail here because Finish is enabled only after VerifyInterface confirmed
        ' IsNumeric on this text.
        Dim sngSlope As Object = CDbl(ToleranceText.Text)
        Dim YesSlope As Boolean = PercentOption.Checked
        Dim cmsg As String
        Dim strOutName As String = fc.fullName
        With fc
            'Check for existing shapefile and delete if needed
            If .classReplace = True Then
                If ElevationTools.ET_DeleteFC(fc.locationPath, fc.baseName, fc.locationCategory) = False Then
                    MainWizard.labDescription.Text = CMSG_CANNOT_DELETE_FC_FIRST & " " & fc.fullName & CMSG_VERIFY_NOT_IN_MAP
                    MainWizard.labDescription.ForeColor = Color.Red
                    txtResult.Text = ""
                    Exit Sub
                End If
            End If
        End With
        ' The layer is looked up by the combo box text, which came from the same list that filled
        ' the combo box.
        pFLayer = LayerQueries.ET_getLayer(strLayerName)
        pFeatClass = pFLayer.FeatureClass
        Dim stdFiles As String = String.Empty
        Dim locForm As New ResultLogForm

        locForm.Text = Tittle
        ' On a False result, stdFiles holds the message shown in the log form. That form is offset
        ' 20 pixels up and left of the wizard, and the wizard then closes without processing.
        If Not LookupTables2.ETS_IsDatasetInTOC(pFeatClass, stdFiles, Nothing) Then

            locForm.ResultLabel.Text = stdFiles
            locForm.StartPosition = FormStartPosition.Manual

            locForm.Left = Me.Left - 20
            locForm.Top = Me.Top - 20
            locForm.Owner = Owner

            Dim InfoResponse As System.Windows.Forms.DialogResult
            InfoResponse = locForm.ShowDialog
            locForm.Dispose()
            Me.Close() : Me.Finalize() : Exit Sub
        End If

        LogFile.ET_WriteLogEntry(cFILE, Tittle, True)
        ' Passes 100 and the input's feature count to the testing-option check. If this is not
        ' accepted, the run is reported and logged as cancelled, and the wizard closes.
        If LookupTables2.ET_TestingAccepted(LookupTables2.ET_TestingOptionOn(100, pFeatClass.FeatureCount(Nothing))) = False Then
            ArcGisHelpers.ET_ReportCancelled(Tittle)
            LogFile.ET_WriteLogEntry(cInterruptProcessSIgnored, Tittle, True)
            Me.Close() : Me.Finalize() : Exit Sub

        End If

        ' A Nothing result means failure. stdFiles is not passed to this call, so it still holds
        ' whatever the dataset check left. When that is empty, the generic error message is shown
        ' instead.
        CleanFC = ZValueProcessing.ETS_CleanSpikes(pFeatClass, strOutName, sngSlope, YesSlope, sngNodata)
        If Not CleanFC Is Nothing Then
            LayerQueries.ET_AddLayerToMap(CleanFC, pMap)
            locForm.ResultLabel.Text = CMSG_PROCESSING_COMPLETED
            LogFile.ET_WriteLogEntry(CMSG_PROCESSING_COMPLETED, Tittle, True)
            LogFile.ET_WriteLogEntry(cAlreadyOnMapNowCanAddLayer, "", False)
        Else
            If stdFiles = String.Empty Then
                locForm.ResultLabel.Text = CMSG_AN_ERROR_OCCURRED
            Else
                locForm.ResultLabel.Text = stdFiles
            End If

            cmsg = ArcGisHelpers.ET_GetVerString & cLogError & stdFiles
            LogFile.ET_WriteLogEntry(cmsg, Tittle, True)
            LogFile.ET_WriteLogEntry(cAlreadyOnMapNowCanAddLayer, "", False)

        End If
        ' The result dialog opens exactly over the wizard. The wizard closes once the dialog is
        ' dismissed, whether processing succeeded or failed.
        locForm.StartPosition = FormStartPosition.Manual
        locForm.Left = Me.Left
        locForm.Top = Me.Top
        locForm.Owner = Owner

        Dim Response As System.Windows.Forms.DialogResult
        Response = locForm.ShowDialog
        locForm.Dispose()
        Me.Close() : Me.Finalize()

        ' The COM references to the document and map are released only after the wizard has
        ' closed.
        ArcGisHelpers.ET_ReleaseObject(pMxDoc)
        ArcGisHelpers.ET_ReleaseObject(pMap)
    End Sub
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        ' The remaining inputs stay hidden until a layer is chosen.
        SlopeGroup.Visible = True
        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS2.Visible = True
        NoDataText.Visible = True
        labS3.Visible = True
        VerifyInterface()
    End Sub
    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click

        ' The output dialog is refused until a layer is chosen.
        If cmbLay.SelectedIndex < 0 Then
            Dim Response As MsgBoxResult = MsgBox(CleanSpikesMessages.CMSG_YOU_NEED_A_LAYER, MsgBoxStyle.OkOnly, CleanSpikesMessages.CMSG_CLEANSPIKES_TITLE)
            Exit Sub
        End If

        ' A cancelled or failed dialog clears txtResult, which disables Finish through
        ' VerifyInterface.
        If ElevationTools.ET_GetFileName(cFC, fc, Me) Then
            txtResult.Text = fc.fullName
        Else
            txtResult.Text = String.Empty
        End If
        VerifyInterface()
    End Sub
    ''' <summary>
    ''' One handler serves both text boxes, so editing either one rechecks the Finish button.
    ''' </summary>
    Private Sub NoDataText_TextChanged(sender As Object, e As EventArgs) Handles NoDataText.TextChanged, ToleranceText.TextChanged
        VerifyInterface()
    End Sub
    Private Sub NoDataText_KeyPress(sender As Object, e As KeyPressEventArgs) Handles NoDataText.KeyPress, ToleranceText.KeyPress
        ' Setting Handled to the result of NumericCheck drops any keystroke it rejects.
        e.Handled = ArcGisHelpers.NumericCheck(CType(sender, TextBox), e.KeyChar, False)
    End Sub
    ''' <summary>
    ''' The checks run in order, and the first one that fails disables Finish. The tolerance must be
    ''' numeric, while the no-data text only has to be non-empty. For example, a tolerance of "abc"
    ''' disables Finish, but a no-data value of "-" still enables it.
    ''' </summary>
    Private Sub VerifyInterface()

        If cmbLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If NoDataText.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If Not IsNumeric(ToleranceText.Text) Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        MainWizard.CurrentPage.FinishEnabled = True
    End Sub

End Class
End Namespace
