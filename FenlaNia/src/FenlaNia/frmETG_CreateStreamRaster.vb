' Builds a stream raster from a raster layer of the focus map, using an accumulation threshold
' typed by the user. The constructor fills the layer and format lists, or closes the form as soon
' as it loads when no raster layer is found. The layer, output-name and threshold handlers show
' the remaining controls and call FinishEnable, which gates the Finish button. The format combo
' rewrites the output name. Finish checks the name, turns the layer into a dataset, parses the
' threshold, gets a working name from ET_GetFileNameNoDlg, calls
' ModuleFlags2.ETG_CreateStreamRaster, adds the result to the map, logs the outcome and shows
' ResultLogForm before closing.
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_CreateStreamRaster

#Region "Member Variables"
    Dim m_Framework As ElevationTools.FCdetails
#End Region

    Sub New()

        System.Windows.Forms.Application.DoEvents()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Dim MsgBoxResult As Microsoft.VisualBasic.MsgBoxResult
        Dim nLayers As Integer
        Dim dictRasterLayers As Collection

        nLayers = 0
        dictRasterLayers = New Collection

        ' nLayers is read after this call. A positive value only shows a notice and the form still
        ' opens. A Nothing result or an empty collection shows the same message and ends setup.
        dictRasterLayers = LayerQueries.ETG_GetRasterLayers(True, nLayers, rstMsgs.GetMsg(50059))
        If (dictRasterLayers Is Nothing) Then
            MsgBoxResult = MsgBox(rstMsgs.GetMsg(109736), MsgBoxStyle.OkOnly, rstMsgs.GetMsg(137))
            ' Closing is deferred to the Load event, so the form shuts as soon as it appears and
            ' the rest of the setup is skipped.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If (0 < nLayers) Then
            MsgBoxResult = MsgBox(rstMsgs.GetMsg(109795))
        End If

        If (0 = dictRasterLayers.Count) Then
            MsgBoxResult = MsgBox(rstMsgs.GetMsg(109736), MsgBoxStyle.OkOnly, rstMsgs.GetMsg(137))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        Dim I As Integer

        ' A VB Collection is 1-based, so the loop runs from 1 to Count.
        For I = 1 To dictRasterLayers.Count
            cmbLay.Items.Add(dictRasterLayers.Item(I))
        Next I

        ' The same three formats are restored by the fallback branch of SharedCmdResultShapeClick.
        ' The first entry, message 67400, is the format applied to names that do not end in .img.
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add(rstMsgs.GetMsg(67400))
        Dim ReturnValue As Integer
        ReturnValue = cmbFormat.Items.Add(rstMsgs.GetMsg(112151))
        cmbFormat.Items.Add(rstMsgs.GetMsg(112160))

        Text = rstMsgs.GetMsg(45496)

        'Set up the text for the message bar help
        MainWizard.HelpTitle = rstMsgs.GetMsg(45496)
        DetailsPage.HelpText = rstMsgs.GetMsg(45537)

    End Sub

    ''' <summary>
    ''' F1 opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub frmETG_CreateStreamRaster_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, HelpFileIndex.FenlaNia)
        End Select
    End Sub

    Private Sub SharedHelpClick() Handles MainWizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, HelpFileIndex.FenlaNia)
    End Sub

    Private Sub SharedCancelClick() Handles MainWizard.CancelClick
        Dim MsgBoxResult As Microsoft.VisualBasic.MsgBoxResult
        ' Only a Yes answer closes the wizard; No leaves all entries in place.
        MsgBoxResult = MsgBox(rstMsgs.GetMsg(78523), MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, rstMsgs.GetMsg(78608))

        If MsgBoxResult = MsgBoxResult.Yes Then
            Close()
        End If
    End Sub

    Private Sub SharedFinishClick() Handles MainWizard.FinishClick
        Dim MsgBoxResult As Microsoft.VisualBasic.MsgBoxResult

        Dim pAppROT As ESRI.ArcGIS.Framework.IApplication

        ' pMxDoc and pMap are released in the Finally block on every exit path, including the
        ' early Exit Subs inside the Try.
        pAppROT = ElevationTools.MxApplication

        ' Dimension Document as IMxDocument
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument

        pMxDoc = pAppROT.Document
        ' Dimension the Map object
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        ' Set it from the FocusMap
        pMap = pMxDoc.FocusMap

        Dim sCaption As String
        sCaption = Me.Text

        Dim sInName, sDest As String
        Dim sLayer As String
        Dim sResult, sResFormat, sResFile As String
        sLayer = cmbLay.Text
        sResult = txtResult.Text
        sResFormat = String.Empty
        sResFile = String.Empty
        sDest = String.Empty

        Dim bSuccess As Boolean
        bSuccess = False

        Dim sStatus As String
        Dim sValidateName As String

        sValidateName = sResult
        ' Besides the status string, this call fills sDest, sResFile and sResFormat. sResFile is
        ' the name later used to add the layer to the map. Any status other than message 51280 is
        ' shown as an error, and the wizard stays open.
        sStatus = TempRasterManager.ETG_IsValidRasterName(sValidateName, sDest, sResFile, sResFormat, bSuccess, True)
        Try
            If (sStatus <> rstMsgs.GetMsg(51280)) Then
                MsgBoxResult = MsgBox(sStatus)
                Exit Sub
            End If

            Dim pInRasLayer As ESRI.ArcGIS.Carto.IRasterLayer
            ' The layer is found by the text shown in the combo. If no layer matches, or it has no
            ' dataset, Finish returns silently and the wizard stays open.
            pInRasLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
            If pInRasLayer Is Nothing Then Exit Sub

            Dim pInRasDs As ESRI.ArcGIS.Geodatabase.IRasterDataset2
            pInRasDs = RasterOperations.ETG_RasterDatasetFromLayer(pInRasLayer)
            If pInRasDs Is Nothing Then Exit Sub

            ' Variables for the tool parameters
            Dim accumulationThreshold As Double

            ' The KeyPress handler limits typed input to integer keys, and FinishEnable blocks an
            ' empty box. A pasted value that is not a number is refused here.
            If Not Double.TryParse(ThresholdTextBox.Text, accumulationThreshold) Then
                MsgBoxResult = MsgBox(ThresholdLabel.Text, MsgBoxStyle.OkOnly, sCaption)
                ThresholdTextBox.Focus()
                Exit Sub
            End If

            sInName = String.Empty

            ' The result form is created before the name lookup, so it can report either the
            ' lookup failure or the final outcome.
            Dim pMsgfrm As New ResultLogForm

            pMsgfrm.Text = sCaption

            ' When the lookup returns False, sInName holds the text shown in the result form. The
            ' wizard then closes without creating anything.
            If (Not LookupTables2.ET_GetFileNameNoDlg(sInName, Nothing)) Then
                pMsgfrm.ResultLabel.Text = sInName

                pMsgfrm.StartPosition = FormStartPosition.Manual
                ' The result form opens 20 pixels up and to the left of the wizard.
                pMsgfrm.Left = Me.Left - 20
                pMsgfrm.Top = Me.Top - 20
                pMsgfrm.Owner = Me.Owner
                pMsgfrm.ShowDialog()
                pMsgfrm.Dispose()

                Me.Close()
                Me.Finalize()

                Exit Sub
            End If

            Call LogFile.ET_WriteLogEntry(rstMsgs.GetMsg(50647), sCaption, True)

            Dim pNewRasDs As ESRI.ArcGIS.Geodatabase.IRasterDataset2
            pNewRasDs = Nothing
            ' On failure, sInName supplies the reported text. If it is empty, the generic message
            ' 111773 is shown instead.
            pNewRasDs = ModuleFlags2.ETG_CreateStreamRaster(pInRasDs, sResult, accumulationThreshold, sInName)

            If Not pNewRasDs Is Nothing Then
                Call TempRasterManager.ET_AddRasterLayerToMap(sResFile, pNewRasDs, pMap)

                pMsgfrm.ResultLabel.Text = rstMsgs.GetMsg(110451)
                Call LogFile.ET_WriteLogEntry(rstMsgs.GetMsg(67427), sCaption, True)
                Call LogFile.ET_WriteLogEntry(rstMsgs.GetMsg(67444), "", False)
            Else
                If sInName = String.Empty Then
                    pMsgfrm.ResultLabel.Text = rstMsgs.GetMsg(111773)
                Else
                    pMsgfrm.ResultLabel.Text = sInName
                End If
                ' The failure log entry starts with the version string, followed by the failure
                ' message and sInName.
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & rstMsgs.GetMsg(50695) & sInName, sCaption, True)
                Call LogFile.ET_WriteLogEntry(rstMsgs.GetMsg(67444), "", False)
            End If

            pMsgfrm.StartPosition = FormStartPosition.Manual
            pMsgfrm.Left = Me.Left
            pMsgfrm.Top = Me.Top
            pMsgfrm.Owner = Me.Owner
            Dim ReturnValue As System.Windows.Forms.DialogResult
            ReturnValue = pMsgfrm.ShowDialog()
            pMsgfrm.Dispose()

            ' The wizard closes after the result form is dismissed, on both the success and the
            ' failure path.
            Me.Close()
            Me.Finalize()
            Exit Sub
        Catch ex As Exception
            ' Any exception is logged under the wizard caption and shown to the user, and the
            ' wizard remains open.
            Call LogFile.ET_WriteLogEntry(ex.Message, sCaption, True)
            MsgBoxResult = MsgBox(ex.Message, MsgBoxStyle.OkOnly, sCaption)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing a layer shows the output and threshold controls, then rechecks whether Finish may
    ''' be enabled.
    ''' </summary>
    Private Sub SharedCmbLayClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS1.Visible = True
        labS4.Visible = True

        cmbFormat.Visible = True
        ThresholdLabel.Visible = True
        ThresholdTextBox.Visible = True

        FinishEnable()
    End Sub

    Private Sub SharedCmdResultShapeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        Dim MsgBoxResult As Microsoft.VisualBasic.MsgBoxResult
        Dim bOutputlimitExceeded As Boolean
        Dim Str As String
        Dim resultPath As String
        Dim sFormat As String
        Dim pubPath As String
        Dim path As String
        Dim sDriver As String
        ' Set up the name string
        path = String.Empty
        resultPath = String.Empty
        sDriver = String.Empty
        pubPath = String.Empty
        ' An output name can only be chosen after a layer is selected.
        If cmbLay.SelectedIndex < 0 Then
            MsgBoxResult = MsgBox(rstMsgs.GetMsg(111995), MsgBoxStyle.OkOnly, rstMsgs.GetMsg(137))
            Exit Sub
        End If

        ' The returned string is the chosen name. resultPath carries a status that is tested
        ' against the same acceptance message, 51280, used by Finish. sDriver names the chosen
        ' output driver.
        Str = TempRasterManager.ETG_GetUserRasterName(rstMsgs.GetMsg(112046), path, pubPath, sDriver, bOutputlimitExceeded, resultPath, Me)

        If resultPath <> rstMsgs.GetMsg(51280) Then
            txtResult.Text = String.Empty
        ElseIf Str = String.Empty Then
            txtResult.Text = String.Empty
        ElseIf (sDriver = rstMsgs.GetMsg(112083)) Then
            txtResult.Text = Str
            cmbFormat.Items.Clear()
            Dim ReturnValue As Integer
            ReturnValue = cmbFormat.Items.Add(rstMsgs.GetMsg(112094))
            cmbFormat.Text = rstMsgs.GetMsg(112094)
        ElseIf (sDriver = rstMsgs.GetMsg(112117)) Then
            txtResult.Text = Str
            cmbFormat.Items.Clear()
            Dim retvalue As Integer
            retvalue = cmbFormat.Items.Add(rstMsgs.GetMsg(112128))
            cmbFormat.Text = rstMsgs.GetMsg(112128)
        Else
            ' For any other driver, the three-entry list is restored before the extension is
            ' checked.
            cmbFormat.Items.Clear()
            cmbFormat.Items.Add(rstMsgs.GetMsg(67400))
            Dim ReturnValue As Integer
            ReturnValue = cmbFormat.Items.Add(rstMsgs.GetMsg(112151))
            Dim retunValue As Integer
            retunValue = cmbFormat.Items.Add(rstMsgs.GetMsg(112160))

            Dim str1 As String
            ' Reads the last four characters, so "C:\out\dem.img" or "dem.IMG" keeps its name.
            ' Any other ending is rewritten to the first format below.
            str1 = Str.Substring(Len(Str) - 4)
            ' With CompareMethod.Text the match ignores case, and InStr returns 0 when ".img" is
            ' absent.
            If InStr(str1, ".img", CompareMethod.Text) = 0 Then
                Dim str2 As String
                str2 = TempRasterManager.ETG_ChangeRasterFormat(Str, rstMsgs.GetMsg(67400))
                txtResult.Text = str2
                cmbFormat.Text = rstMsgs.GetMsg(67400)
            Else
                cmbFormat.Text = sDriver
                txtResult.Text = Str
            End If
        End If

        FinishEnable()
    End Sub

    ''' <summary>
    ''' Finish is enabled only when a layer is selected, an output name is present and the threshold
    ''' box is not empty, checked in that order. Whether the threshold is numeric is checked later,
    ''' in Finish.
    ''' </summary>
    Private Sub FinishEnable()
        If (cmbLay.SelectedIndex < 0) Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Return
        End If
        If txtResult.Text = String.Empty Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Return
        End If
        If (ThresholdTextBox.Text = String.Empty) Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Return
        End If

        Me.MainWizard.CurrentPage.FinishEnabled = True
    End Sub

    Private Sub SharedtxtThreshholdKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles ThresholdTextBox.KeyPress
        Dim keyChar As Char = eventArgs.KeyChar
        Dim ctrlobj As System.Windows.Forms.TextBox
        ctrlobj = CType(eventSender, System.Windows.Forms.TextBox)

        ' Handled takes the helper's result; a True value discards the keystroke.
        eventArgs.Handled = ArcGisHelpers.ET_CheckInteger(ctrlobj, keyChar, False)

    End Sub

    Private Sub SharedcmbFormatKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress

        'delete keystroke
        eventArgs.Handled = True
    End Sub

    Private Sub SharedcmbFormatSelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        Dim oldName As String
        oldName = txtResult.Text
        Dim newName As String
        ' Each format change reapplies the chosen format to the current output name, so the name
        ' always follows the combo.
        newName = TempRasterManager.ETG_ChangeRasterFormat(oldName, cmbFormat.Text)
        txtResult.Text = newName
    End Sub

    Private Sub SharedTxtThreshholdTextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ThresholdTextBox.TextChanged
        ' Clearing the threshold disables Finish at once, and typing a value re-enables it if the
        ' other two conditions still hold.
        FinishEnable()
    End Sub

End Class
End Namespace
