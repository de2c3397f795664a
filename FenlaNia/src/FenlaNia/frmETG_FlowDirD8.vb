' Runs a flow-direction tool as a wizard. The constructor fills the input list with the map's
' raster layers and offers three output formats. Choosing a layer shows the output controls.
' cmdResultShape_Click asks for the output name and narrows the format list to fit it, and each
' format change rewrites the name to match. UpdateSetup turns Finish on only when both inputs are
' set. Finish checks the name, resolves the input dataset, runs ModuleFlags2.FlowDirectionD8, adds
' the result to the map, writes log entries and shows the outcome in a ResultLogForm.
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_FlowDirD8

  Public Sub New()
    Dim intIdx As Integer
    Dim intLayerCount As Integer

    Application.DoEvents()
    InitializeComponent()
    Dim colLayers As New Collection
    ' intLayerCount is filled by reference. A Nothing result and an empty collection lead to the
    ' same message, and in both cases the form is closed from its Load handler rather than inside
    ' the constructor.
    colLayers = LayerQueries.ETG_GetRasterLayers(False, intLayerCount, EmbeddedResources.aex(50059))
    If colLayers Is Nothing Then
      MsgBox(EmbeddedResources.aex(109736), MsgBoxStyle.OkOnly, "Information")
      AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
      Return
    End If
    ' A count below 1 only shows a message, and execution goes on to the empty-collection check.
    If intLayerCount < 1 Then
      MsgBox(EmbeddedResources.aex(109795), MsgBoxStyle.OkOnly)
    End If
    If colLayers.Count = 0 Then
      MsgBox(EmbeddedResources.aex(109736), MsgBoxStyle.OkOnly, "Information")
      AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
      Return
    End If
    ' A VB Collection is indexed from 1, so the loop runs from 1 to Count.
    For intIdx = 1 To colLayers.Count
      cmbLay.Items.Add(colLayers(intIdx))
    Next
    ' This is the full format list; cmdResultShape_Click may later narrow it to a single entry.
    cmbFormat.Items.Clear()
    cmbFormat.Items.Add("Grid")
    cmbFormat.Items.Add("FL3")
    cmbFormat.Items.Add("IMG")
    Me.Text = EmbeddedResources.aex(42249)
    SetupWizard.HelpTitle = EmbeddedResources.aex(42249)
    FlowWizardPage.HelpText = EmbeddedResources.aex(42284)
  End Sub

  ''' <summary>
  ''' F1 and the wizard's Help button open the same help topic.
  ''' </summary>
  Private Sub frmETG_FlowDirD8_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    Select Case e.KeyCode
      Case Windows.Forms.Keys.F1
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "FenlaNia.chm>10052")
    End Select
  End Sub

  Private Sub SetupWizard_HelpClick() Handles SetupWizard.HelpClick
    HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "FenlaNia.chm>10052")
  End Sub 'SetupWizard_HelpClick

  Private Sub cmdCancel_Click() Handles SetupWizard.CancelClick
    Dim intAnswer As Integer

    ' Only a Yes answer closes the form; No leaves the wizard open.
    intAnswer = MsgBox("Do you want to close the wizard ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Close Wizard")
    Select Case intAnswer
      Case MsgBoxResult.Yes
        Me.Close()
    End Select

  End Sub 'cmdCancel_Click

  ''' <summary>
  ''' The map references are taken before the Try block, so the Finally block releases pMxDoc and
  ''' pMap on every exit, including the early Returns inside Try.
  ''' </summary>
  Private Sub cmdFinish_Click() Handles SetupWizard.FinishClick
    Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Dim pApp As ESRI.ArcGIS.Framework.IApplication
    Dim pMap As ESRI.ArcGIS.Carto.IMap
    Dim strHostForm As String
    Dim strLayer As String
    Dim strResult As String
    Dim strShortName As String
    Dim strLongName As String
    Dim strLongPathName As String
    Dim bRasterExists As Boolean
    Dim strStatus As String
    Dim pRaster As ESRI.ArcGIS.Geodatabase.IRasterDataset2
    Dim pNewRasterDS2 As ESRI.ArcGIS.Geodatabase.IRasterDataset2
    Dim pRLayer As ESRI.ArcGIS.Carto.IRasterLayer
    Dim strStatusFile As String
    Dim frmWF As ResultLogForm
    Dim strText As String

    '
    ' get communication with ArcMap application
    '
    strHostForm = Me.Text
    pApp = ElevationTools.MxApplication
    pMxDoc = pApp.Document
    pMap = pMxDoc.FocusMap
    '
    ' check the parameter before creating the temporary FGDB Layer
    '
    strLayer = cmbLay.Text
    strResult = txtResult.Text
    strShortName = String.Empty
    strLongName = String.Empty
    strLongPathName = String.Empty
    bRasterExists = False
    ' Only ETG_VALID_RASTER passes; any other status is shown to the user as the reason
    ' the run stops.
    strStatus = TempRasterManager.ETG_IsValidRasterName(strResult, strLongName, strLongPathName, _
                             strShortName, bRasterExists, True)
    Try
      If strStatus <> ETG_VALID_RASTER Then
        MsgBox(strStatus)
        Return
      End If
      '
      ' check input raster data set
      '
      pRLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
      ' If the layer or its dataset can't be resolved, the method returns without any message.
      If pRLayer Is Nothing Then
        Return
      End If
      pRaster = RasterOperations.ETG_RasterDatasetFromLayer(pRLayer)
      If pRaster Is Nothing Then
        Return
      End If
      '
      ' attach status window
      '
      strStatusFile = String.Empty
      frmWF = New ResultLogForm
      frmWF.Text = strHostForm
      ' When this returns False, the text in strStatusFile is shown in the status form, placed 20
      ' pixels up and left of the wizard. The wizard then closes without running the tool.
      If LookupTables2.ahx(strStatusFile, Nothing) = False Then
        frmWF.ResultLabel.Text = strStatusFile
        frmWF.StartPosition = FormStartPosition.Manual
        frmWF.Left = Me.Left - 20
        frmWF.Top = Me.Top - 20
        frmWF.Owner = Me.Owner
        frmWF.ShowDialog()
        frmWF.Dispose()
        Me.Close()
        Me.Finalize()   ' This is to avoid memory access violation exception when closing ArcMap
        Return
      End If

      ' Log entry "3" with the form title marks the start of the run; entry "4" marks success.
      LogFile.ET_WriteLogEntry("3", strHostForm, True)

      ' strStatusFile is passed in and read afterwards as the failure text; if it is empty after a
      ' failure, a generic internal-error message is shown instead.
      pNewRasterDS2 = ModuleFlags2.FlowDirectionD8(pRaster, strResult, strStatusFile)

      If Not (pNewRasterDS2 Is Nothing) Then
        '
        ' add new raster layer to ArcMap
        '
        TempRasterManager.ET_AddRasterLayerToMap(strLongPathName, pNewRasterDS2, pMap)
        '
        ' update GUI status file
        ' 
        frmWF.ResultLabel.Text = "ETG_FlowDirD8 completed"
        strText = "4"
        LogFile.ET_WriteLogEntry(strText, strHostForm, True)
        '
        ' open log file
        '
        strText = "0"
        ' Entry "0" with an empty title and False is written after both success and failure.
        LogFile.ET_WriteLogEntry(strText, "", False)
      Else
        If strStatusFile = String.Empty Then
          frmWF.ResultLabel.Text = "Error: function ETG_FlowDirD8 failed - internal error"
        Else
          '
          ' copy status file to log file
          '
          frmWF.ResultLabel.Text = strStatusFile
        End If
        '
        ' open log file
        '
        strText = ArcGisHelpers.ET_GetVerString() & vbTab & "failed: " & strStatusFile
        LogFile.ET_WriteLogEntry(strText, strHostForm, True)
        strText = "0"
        LogFile.ET_WriteLogEntry(strText, "", False)
      End If
      ' The status form is shown modally at the wizard's own position, and the wizard closes once
      ' it is dismissed.
      frmWF.StartPosition = FormStartPosition.Manual
      frmWF.Left = Me.Left
      frmWF.Top = Me.Top
      frmWF.Owner = Me.Owner
      frmWF.ShowDialog()
      frmWF.Dispose()
      Me.Close()
      Me.Finalize()   ' This is to avoid memory access violation exception when closing ArcMap
      Return

    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.OkOnly, strHostForm)
      Return
    Finally
      ArcGisHelpers.ET_ReleaseObject(pMxDoc)
      ArcGisHelpers.ET_ReleaseObject(pMap)
    End Try
  End Sub 'cmdFinish_Click

  ''' <summary>
  ''' The output controls stay hidden until a layer is chosen.
  ''' </summary>
  Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
    '
    cmdResultShape.Visible = True
    txtResult.Visible = True
    labS1.Visible = True
    labS4.Visible = True
    cmbFormat.Visible = True
    '
    Call UpdateSetup()
  End Sub 'cmbLay_SelectedIndexChanged

  Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
    Dim strResult As String
    Dim bOverwrite As Boolean
    Dim strStatus As String
    Dim strTempLayer As String
    Dim strLayerFormat As String
    Dim strFilePath As String

    strTempLayer = String.Empty
    strFilePath = String.Empty
    strLayerFormat = String.Empty
    strStatus = String.Empty

    If cmbLay.SelectedIndex < 0 Then
      MsgBox("Please select input layer first", MsgBoxStyle.OkOnly, "Information")
      Return
    End If
    '
    '  get and check the output file
    strResult = TempRasterManager.ETG_GetUserRasterName("Output Raster Name", strTempLayer, strFilePath, _
                                       strLayerFormat, bOverwrite, strStatus, Me)
    ' A failed or empty pick clears the text box, which disables Finish through UpdateSetup. "File
    ' not found" locks the format to Grid, "FL3 layer" locks it to FL3, and any other result keeps
    ' all three formats.
    If strStatus <> "Success" Then
      txtResult.Text = String.Empty
    ElseIf strResult = String.Empty Then
      txtResult.Text = String.Empty
    ElseIf strLayerFormat = "File not found" Then
      txtResult.Text = strResult
      cmbFormat.Items.Clear()
      Dim idx2 As Integer = cmbFormat.Items.Add("Grid")
      cmbFormat.Text = "Grid"
    ElseIf strLayerFormat = "FL3 layer" Then
      txtResult.Text = strResult
      cmbFormat.Items.Clear()
      Dim idx3 As Integer = cmbFormat.Items.Add("FL3")
      cmbFormat.Text = "FL3"
    Else
      cmbFormat.Items.Clear()
      Dim idx1 As Integer = cmbFormat.Items.Add("Grid")
      Dim idx2 As Integer = cmbFormat.Items.Add("FL3")
      Dim idx3 As Integer = cmbFormat.Items.Add("IMG")
      ' Only the last four characters are checked for a dot, and Math.Max guards names shorter
      ' than four characters. For example, "C:\out\flow" gives the suffix "flow", which has no
      ' dot, so the name is converted to Grid. "C:\out\flow.img" gives ".img" and is kept with
      ' strLayerFormat.
      Dim strSuffix As String = strResult.Substring(Math.Max(0, Len(strResult) - 4))
      If InStr(strSuffix, ".") = 0 Then
        txtResult.Text = TempRasterManager.ETG_ChangeRasterFormat(strResult, "Grid")
        cmbFormat.Text = "Grid"
      Else
        cmbFormat.Text = strLayerFormat
        txtResult.Text = strResult
      End If
    End If
    '
    ' update status
    Call UpdateSetup()
  End Sub

  ''' <summary>
  ''' Finish needs both a selected input layer and a non-empty output name. This runs after a layer
  ''' change and after an output pick.
  ''' </summary>
  Private Sub UpdateSetup()

    If cmbLay.SelectedIndex < 0 Then
      SetupWizard.CurrentPage.FinishEnabled = False
      Return
    ElseIf txtResult.Text = String.Empty Then
      SetupWizard.CurrentPage.FinishEnabled = False
      Return
    End If
    SetupWizard.CurrentPage.FinishEnabled = True
    '
  End Sub

  Private Sub cmbFormat_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
    ' Swallowing every key press means the format can change only through list selection.
    e.Handled = True   ' Do not accept text input in cmbFormat
  End Sub

  Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
    Dim strResult As String

    ' Each format choice rewrites the current output name through ETG_ChangeRasterFormat, which
    ' keeps the text box in step with the combo box.
    strResult = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
    txtResult.Text = strResult

  End Sub

End Class
End Namespace
