' Runs a D8 flow accumulation on a flow-direction raster layer chosen from the map and adds the
' result to the focus map as a new layer. The constructor fills the layer and format combos.
' Picking a layer shows the output controls. The browse button and the format combo keep txtResult
' and cmbFormat consistent, and SetWizard1NextButton enables Finish only once both a layer and an
' output name exist. On Finish the handler validates the output name, checks the input is D8 flow
' direction, logs, computes, reports in a ResultLogForm and closes the wizard.
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_FlowAccD8

   Public Sub New()
      MyBase.New()

      System.Windows.Forms.Application.DoEvents()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      Dim lErr As Integer
      ' This empty collection is replaced by the query result below, which can be Nothing as well
      ' as empty.
      Dim colLayers As Collection = New Collection

      'get a collection of valid raster layers
      colLayers = LayerQueries.ETG_GetRasterLayers(False, lErr, "Flowdirection")

      'error condition?
      If colLayers Is Nothing Then
         Dim iRet As MsgBoxResult = MsgBox("NoRasterLayerInMap", MsgBoxStyle.OkOnly, "Error")
         ' A constructor cannot cancel the form's creation, so the response is deferred to the
         ' Load event and the constructor returns with the combos unfilled.
         AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
         Exit Sub
      End If

      ' A positive lErr only raises a warning; the layers that were returned are still listed.
      If lErr >= 1 Then
         MsgBox("TooMany")
      End If

      'are there any valid layers?
      If colLayers.Count = 0 Then
         Dim iRet As MsgBoxResult = MsgBox("NoRasterLayerInMap", MsgBoxStyle.OkOnly, "Error")
         AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
         Exit Sub
      End If

      Dim i As Integer
      ' VB Collection indices are 1-based, hence 1 To Count.
      For i = 1 To colLayers.Count
         Me.cmbLay.Items.Add(colLayers.Item(i))
      Next i

      'Populate raster formats
      Me.cmbFormat.Items.Clear()
      Dim iList As Integer
      ' This default three-entry list is the same one cmdResultShape_Click restores for names
      ' other than img or Undefined.
      iList = Me.cmbFormat.Items.Add("TIFF")
      iList = Me.cmbFormat.Items.Add("GRID")
      iList = Me.cmbFormat.Items.Add("img")


      'Set the form's caption
      Me.Text = "Flow Accumulation (D8)"

      MainWizard.HelpTitle = "Flow Accumulation (D8)"

      FirstPage.HelpText = "FlowAccD8_HelpText"

   End Sub

#Region "  MANAGED KEYDOWN "
   ''' <summary>
   ''' F1 opens the same "FlowAccD8" help topic as the wizard's Help button.
   ''' </summary>
   Private Sub frmETG_FlowAccD8_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

      Select Case e.KeyCode

         Case Keys.F1
            Dim iRet As Integer = HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "FlowAccD8")

      End Select


   End Sub
#End Region

   Private Sub Wizard1_HelpClick() Handles MainWizard.HelpClick

      Dim iRet As Integer = HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "FlowAccD8")

   End Sub
   Private Sub Wizard1_CancelClick() Handles MainWizard.CancelClick

      Dim Response As MsgBoxResult

      ' Only a Yes answer closes the form; No leaves the wizard as it was.
      Response = MsgBox("WizardCancellationText", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "WizardCancellationTitle")

      If (Response = MsgBoxResult.Yes) Then

         Me.Close()

      End If

   End Sub
   Private Sub Wizard1_FinishClick() Handles MainWizard.FinishClick
      Dim pApp As ESRI.ArcGIS.Framework.IApplication
      Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
      Dim pMap As ESRI.ArcGIS.Carto.IMap
      Dim sMsg As String
      Dim pLayer As ESRI.ArcGIS.Carto.IRasterLayer
      Dim sThemeTitle As String
      Dim pInRasterDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2
      Dim pOutRasterDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2
      Dim sResult As String
      Dim sInName As String
      Dim sOutPath As String
      Dim sOutName As String
      Dim bHasHash As Boolean
      Dim sFormat As String = String.Empty
      Dim sSource As String
      Dim sCaption As String
      Dim bTempName As Boolean

      Try

         'get the various object we need
         pApp = ElevationTools.MxApplication
         pMxDoc = pApp.Document
         pMap = pMxDoc.FocusMap

         ' The form caption becomes the result dialog's title and the caption of every log entry.
         sCaption = Me.Text

         sThemeTitle = cmbLay.Text
         sSource = txtResult.Text

         sInName = String.Empty
         sOutPath = String.Empty
         sOutName = String.Empty
         bHasHash = False

         'Check for valid dataset name
         bTempName = True
         ' Returns ETG_VALID_RASTER or a message for the user. It also fills sOutPath and sOutName;
         ' sOutName later names the layer added to the map.
         sResult = TempRasterManager.ETG_IsValidRasterName(sSource, sOutPath, sOutName, sInName, bHasHash, bTempName)
         ' Any other return is a user message shown as is, and nothing is computed.
         If sResult <> ETG_VALID_RASTER Then
            Dim iRet As MsgBoxResult = MsgBox(sResult)
            Exit Sub
         End If


         'get the layer
         pLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
         If pLayer Is Nothing Then Exit Sub 'should be checked before, so this is a failsafe

         'get the raster dataset of the layer
         pInRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pLayer)
         If pInRasterDS Is Nothing Then Exit Sub

         'is it a flow dir d8
         If GridHelpers.ETG_IsFlowDirD8(pInRasterDS) = False Then
            ' sSource is overwritten only on this failing path, to name the rejected dataset in
            ' the message.
            sSource = pInRasterDS.CompleteName
            Dim iRet As MsgBoxResult = MsgBox(sSource & "NoFlowDirLayer")
            Exit Sub
         End If

         ' sFormat starts empty, and its value afterwards is shown as the result text or error
         ' detail.
         sFormat = String.Empty

         ' One dialog is created here so that the early-exit path and both compute outcomes report
         ' through the same object.
         Dim cFormat As New ResultLogForm
         cFormat.Text = sCaption

         ' When this returns False, the dialog shows sFormat offset 20 pixels up and left of the
         ' wizard, and the tool closes without logging or computing.
         If LookupTables2.ahx(sFormat, Nothing) = False Then

            Dim iRet As Integer

            cFormat.ResultLabel.Text = sFormat

            With cFormat
               .StartPosition = FormStartPosition.Manual
               .Left = Me.Left - 20
               .Top = Me.Top - 20
               .Owner = Me.Owner
            End With
            iRet = cFormat.ShowDialog()
            cFormat.Dispose()

            Me.Close()
            Me.Finalize()
            Exit Sub

         End If

         'log file usage
         sMsg = "WriteLog"
         ' Only the first entry of a run passes True; the "LogSplit" separator entries pass False.
         Dim bIsNewEntry As Boolean = True
         LogFile.ET_WriteLogEntry(sMsg, sCaption, bIsNewEntry)


         ' Receives the validated output text in sSource. A Nothing result with an empty sFormat
         ' reports "Failed"; with sFormat set, that text is both shown and appended to the logged
         ' error.
         pOutRasterDS = ModuleFlags2.AppFlowAccumulationD8(pInRasterDS, sSource, sFormat)
         If pOutRasterDS Is Nothing Then
            'something went wrong, show and log the reason
            If sFormat = String.Empty Then
               cFormat.ResultLabel.Text = "Failed"
            Else
               cFormat.ResultLabel.Text = sFormat
            End If
            ' The logged error is the version string, then "Error", then any detail left in
            ' sFormat.
            sMsg = ArcGisHelpers.ET_GetVerString() & "Error" & sFormat
            LogFile.ET_WriteLogEntry(sMsg, sCaption, bIsNewEntry)
            sMsg = "LogSplit"
            LogFile.ET_WriteLogEntry(sMsg, "", False)
         Else
            'add the layer to the map without legend
            Call TempRasterManager.ET_AddRasterLayerToMap(sOutName, pOutRasterDS, pMap)

            'write result to log file
            cFormat.ResultLabel.Text = "Finished"
            sMsg = "Completion"
            Dim iRet As Boolean = LogFile.ET_WriteLogEntry(sMsg, sCaption, bIsNewEntry)
            sMsg = "LogSplit"
            LogFile.ET_WriteLogEntry(sMsg, "", False)

         End If

         ' Unlike the early exit, the dialog is aligned exactly with the wizard, and it is shown
         ' modally on both success and failure before the wizard closes.
         With cFormat
            .StartPosition = FormStartPosition.Manual
            .Left = Me.Left
            .Top = Me.Top
            .Owner = Me.Owner
         End With
         cFormat.ShowDialog()
         cFormat.Dispose()

         'close this form and release the focus map
         Me.Close()
         Me.Finalize()

      Catch ex As Exception
         ' Exceptions anywhere in the run end up as a message box, and the Finally block below
         ' still executes.
         MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error")

      Finally

         ' Exit Sub inside Try still runs this Finally, so both references are released on every
         ' early return.
         ArcGisHelpers.ET_ReleaseObject(pMxDoc)
         ArcGisHelpers.ET_ReleaseObject(pMap)
      End Try
   End Sub

#Region "Managed locale changes in comboboxes and textbox"


   ''' <summary>
   ''' Choosing a layer makes the output name, browse and format controls visible, then re-evaluates
   ''' Finish.
   ''' </summary>
   Private Sub cmbLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged

      'activate the link to the output raster
      Me.cmdResultShape.Visible = True
      Me.txtResult.Visible = True
      Me.labS1.Visible = True
      Me.labS4.Visible = True
      Me.cmbFormat.Visible = True

      'set state of next button
      SetWizard1NextButton()

   End Sub
   Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click

      Dim bDummy As Boolean
      Dim sResult As String
      Dim sPath As String
      Dim sLayer As String
      Dim sFormat As String
      Dim sName As String

      'get the name of the output raster
      sPath = String.Empty
      sFormat = String.Empty
      sLayer = String.Empty
      sName = String.Empty
      ' Browsing is refused until an input layer is chosen.
      If cmbLay.SelectedIndex < 0 Then
         MsgBox("CombNotSelected", MsgBoxStyle.OkOnly, "Error")
         Exit Sub
      End If
      ' sResult holds the chosen path. sFormat carries a status, of which only "Valid" is
      ' accepted, and sName carries a format name.
      sResult = TempRasterManager.ETG_GetUserRasterName("StartSave", sPath, sLayer, sName, bDummy, sFormat, Me)

      If sFormat <> "Valid" Then
         txtResult.Text = String.Empty
      Else

         If sResult = String.Empty Then
            txtResult.Text = String.Empty
         Else
            If sName = "img" Then
               ' txtResult is set before cmbFormat.Text, because selecting a format raises
               ' cmbFormat_SelectedIndexChanged, which rewrites txtResult for that format.
               txtResult.Text = sResult
               Me.cmbFormat.Items.Clear()
               Dim iList As Integer
               iList = Me.cmbFormat.Items.Add("img")
               cmbFormat.Text = "img"
            ElseIf sName = "Undefined" Then
               txtResult.Text = sResult
               ' img and Undefined outputs limit the combo to that single entry, so the user
               ' cannot switch to another format.
               Me.cmbFormat.Items.Clear()
               Dim iList As Integer
               iList = Me.cmbFormat.Items.Add("Undefined")
               cmbFormat.Text = "Undefined"
            Else
               Dim sExt As String
               Me.cmbFormat.Items.Clear()
               Dim iList As Integer
               iList = Me.cmbFormat.Items.Add("TIFF")
               iList = Me.cmbFormat.Items.Add("GRID")
               iList = Me.cmbFormat.Items.Add("img")
               ' Takes the last four characters of the path, e.g. ".tif" from "C:\out\acc.tif".
               sExt = sResult.Substring(Len(sResult) - 4)
               ' Without a match the path is converted to TIFF form and TIFF selected. Otherwise
               ' the combo is set first and txtResult is assigned last, so the returned path
               ' survives the change handler.
               If InStr(sExt, "DotTif") = 0 Then
                  txtResult.Text = TempRasterManager.ETG_ChangeRasterFormat(sResult, "TIFF")
                  cmbFormat.Text = "TIFF"
               Else
                  cmbFormat.Text = sName
                  txtResult.Text = sResult
               End If
            End If
         End If
      End If

      'set state of next button
      SetWizard1NextButton()

   End Sub
   ''' <summary>
   ''' Finish is enabled only with a selected layer and a non-empty output name. Format changes do
   ''' not call this, because they never empty txtResult unless ETG_ChangeRasterFormat returns
   ''' empty.
   ''' </summary>
   Private Sub SetWizard1NextButton()

      'check for selected layer and valid entry in Output data layer name
      If cmbLay.SelectedIndex < 0 Then
         MainWizard.CurrentPage.FinishEnabled = False
      ElseIf txtResult.Text = String.Empty Then
         MainWizard.CurrentPage.FinishEnabled = False
      Else
         MainWizard.CurrentPage.FinishEnabled = True
      End If

   End Sub
#End Region

   Private Sub cmbFormat_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
      ' Because typing is blocked, the format can only change by selecting an item, which keeps
      ' cmbFormat.Text one of the listed entries.
      e.Handled = True 'so that the form does not respond to the keypress

   End Sub

   Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
      Dim sFileName As String
      ' The output path is rewritten for the selected format. This runs both for user picks and
      ' for the code that sets cmbFormat.Text in cmdResultShape_Click.
      sFileName = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
      txtResult.Text = sFileName
   End Sub
End Class
End Namespace
