' Drives a wizard that builds a distance, allocation or direction raster from a projected point
' layer, with the mode fixed by the string passed to the constructor and kept in sFunc. The
' constructor fills the layer and format lists and sets captions and help for the mode. Choosing a
' layer fills the integer field list and a default cell size, and choosing an output name fixes
' the format list. Check gates Next and CheckWizard0 gates Finish; Finish validates the name,
' opens a log, calls the matching ETGet_ routine, adds the raster to the focus map and shows the
' log dialog before closing.
Imports RasterTools

Namespace FenlaNia
#Region "Class: frmETG_RasterDistance"
Public Class frmETG_RasterDistance
  Dim pFCInfo As ElevationTools.FCdetails
  ''' <summary>
  ''' Mode string, one of "Distance", "Allocation" or "Direction"; the constructor, help handlers
  ''' and Finish all branch on it, and any other value matches none of their cases.
  ''' </summary>
  Dim sFunc As String

#Region "Class: frmETG_RasterDistance | Sub: New"
  Public Sub New(ByVal sFun As String)
    MyBase.New()
    Application.DoEvents()
    InitializeComponent()
    sFunc = sFun
    ' Get the projected point layers
    Dim lCount As Integer
    Dim pEnumDSName As Collection
    Dim bResult As Boolean
    pEnumDSName = New Collection
    ' ET_GetProjectedFL returns the candidate layer names and reports through bResult; a False
    ' result only shows a message, and setup carries on with whatever collection came back.
    pEnumDSName = ET_GetProjectedFL("Select Point Layer", bResult)
    If Not bResult Then
      Dim r As MsgBoxResult = MsgBox(LRS(172705), vbOKOnly)
    End If
    ' Closing is attached to the Load event, so the form shuts as soon as it is loaded instead of
    ' from inside the constructor.
    If pEnumDSName Is Nothing Then
      MsgBox(LRS(109736), vbOKOnly, LRS(137))
      AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
      Exit Sub
    End If
    If pEnumDSName.Count = 0 Then
      MsgBox(LRS(109736), vbOKOnly, LRS(137))
      AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
      Exit Sub
    End If
    ' VB Collection items are numbered from 1, so a two-layer list is read as items 1 and 2.
    For lCount = 1 To pEnumDSName.Count
      LayerComboBox.Items.Add(pEnumDSName.Item(lCount))
    Next
    cmbFormat.Items.Clear()
    ' cmdResult_Click rebuilds these same three entries when the chosen path matches neither
    ' special case, and uses the first one as the fallback format for names without an extension.
    Dim l As Integer = cmbFormat.Items.Add(LRS(67400))
    l = cmbFormat.Items.Add(LRS(112151))
    l = cmbFormat.Items.Add(LRS(112160))

    ' Only Distance shows the sort-field prompt, and CheckWizard0 requires a field only in that
    ' mode.
    Select Case sFunc
      Case "Distance"
        Me.Text = LRS(159007)
        MainWizard.HelpTitle = LRS(159007)
        OutputPage.HelpText = LRS(194429)
        FieldPromptLabel.Visible = True
        FieldComboBox.Visible = True
      Case "Allocation"
        Me.Text = LRS(33189)
        MainWizard.HelpTitle = LRS(33189)
        OutputPage.HelpText = LRS(194709)
        FieldPromptLabel.Visible = False
        FieldComboBox.Visible = False
      Case "Direction"
        Me.Text = LRS(33686)
        MainWizard.HelpTitle = LRS(33686)
        OutputPage.HelpText = LRS(195171)
        FieldPromptLabel.Visible = False
        FieldComboBox.Visible = False
    End Select
    ' Both pages share the help text chosen for the mode.
    ParametersPage.HelpText = OutputPage.HelpText
  End Sub
#End Region

  ''' <summary>
  ''' F1 opens the same mode-specific topic as the wizard Help button; an unrecognised mode does
  ''' nothing.
  ''' </summary>
  Private Sub frmETG_RasterDistance_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    Select Case e.KeyCode
      Case Windows.Forms.Keys.F1
        Select Case sFunc
          Case "Distance"
            ET_ShowHelp(Me.Handle.ToInt32, "IDH_GRIDDISTANCE_GRID_DISTANCE.htm")

          Case "Allocation"
            ET_ShowHelp(Me.Handle.ToInt32, "IDH_GRIDDISTANCE_GRID_ALLOCATION.htm")

          Case "Direction"
            ET_ShowHelp(Me.Handle.ToInt32, "IDH_GRIDDISTANCE_GRID_DIRECTION.htm")
        End Select
    End Select
  End Sub

#Region "Class: frmETG_RasterDistance | Sub:  Wizard1_HelpClick"
  Private Sub Wizard1_HelpClick() Handles MainWizard.HelpClick
    Select Case sFunc
      Case "Distance"
        ET_ShowHelp(Me.Handle.ToInt32, "IDH_GRIDDISTANCE_GRID_DISTANCE.htm")
      Case "Allocation"
        ET_ShowHelp(Me.Handle.ToInt32, "IDH_GRIDDISTANCE_GRID_ALLOCATION.htm")
      Case "Direction"
        ET_ShowHelp(Me.Handle.ToInt32, "IDH_GRIDDISTANCE_GRID_DIRECTION.htm")
    End Select
  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub:  Wizard1_CancelClick"
  Private Sub Wizard1_CancelClick() Handles MainWizard.CancelClick
    ' The form closes only on Yes; No leaves every entry intact.
    Dim result As MsgBoxResult = MsgBox(LRS(78523), MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(78608))
    If result = vbYes Then Me.Close()
  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub:  Wizard1_OnMoveNext"
  Private Sub Wizard1_OnMoveNext(ByVal newPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
    ' Finish state is recomputed on every page move, from the current cell size and field
    ' selection.
    Call CheckWizard0()
  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub:  Wizard1_FinishClick"
  Private Sub Wizard1_FinishClick() Handles MainWizard.FinishClick
    Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
    Dim pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
    Dim pMap As ESRI.ArcGIS.Carto.IMap = pDoc.FocusMap
    Try
      Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
      Dim bUseSelection As Boolean
      Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
      Dim lResult As Boolean
      Dim pRDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2

      Dim sTitle As String = Me.Text
      Dim sLayStr As String = LayerComboBox.Text
      ' Get Grid file name
      Dim sGridName As String = txtResult.Text
      Dim dCellSize As Double = Convert.ToDouble(CellSizeTextBox.Text)
      Dim sPrefix, sShortName, sPath As String
      sPrefix = String.Empty
      sShortName = String.Empty
      sPath = String.Empty
      bUseSelection = False

      ' ETG_IsValidRasterName fills sPrefix, sShortName and sPath from the name; any return other
      ' than the LRS(51280) string is shown as the reason, and Finish stops with the form still
      ' open.
      Dim sValid As String = ETG_IsValidRasterName(sGridName, sPrefix, sShortName, sPath, bUseSelection, True)
      If sValid <> LRS(51280) Then
        Dim r As MsgBoxResult = MsgBox(sValid, vbOKOnly)
        Exit Sub
      End If


      ' A missing layer or feature class ends Finish silently, before any log is opened.
      pFLayer = ET_getLayer(sLayStr)
      If (pFLayer Is Nothing) Then
        Exit Sub
      End If
      pFClass = pFLayer.FeatureClass
      If (pFClass Is Nothing) Then
        Exit Sub
      End If

      Dim sLogFile As String = String.Empty  'Add Log file
      Dim pDlg As New ResultLogForm()
      pDlg.Text = sTitle
      ' When no log file can be created, the dialog shows whatever ET_CreateLogFile put in
      ' sLogFile, placed 20 pixels up and left of the form, and the wizard closes without running
      ' the tool.
      lResult = ET_CreateLogFile(sLogFile, Nothing)
      If Not lResult Then
        pDlg.ResultLabel.Text = sLogFile
        pDlg.StartPosition = FormStartPosition.Manual
        pDlg.Left = Me.Left - 20
        pDlg.Top = Me.Top - 20
        pDlg.Owner = Me.Owner
        Dim Result As DialogResult = pDlg.ShowDialog()
        pDlg.Dispose()
        Me.Close()
        Me.Finalize()
        Exit Sub
      End If

      lResult = ET_WriteLogEntry(LRS(50647), sTitle, True)

      pRDS = Nothing
      ' CheckWizard0 enables Finish in Distance mode only after a field is picked, so
      ' SelectedIndex is at least 0 when it is read here.
      Select Case sFunc
        Case "Distance"
          Dim sSortField As String = FieldComboBox.Items(FieldComboBox.SelectedIndex).ToString
          pRDS = ETGet_GridDistance(pFClass, sGridName, dCellSize, sSortField, sLogFile)
        Case "Allocation"
          pRDS = ETGet_GridAllocation(pFClass, sGridName, dCellSize, sLogFile)
        Case "Direction"
          pRDS = ETGet_GridDirection(pFClass, sGridName, dCellSize, sLogFile)
      End Select
      ' A Nothing dataset means the tool produced no raster; the success branch adds the raster
      ' under sShortName, the name returned by ETG_IsValidRasterName.
      If Not (pRDS Is Nothing) Then
        Call ET_AddRasterLayerToMap(sShortName, pRDS, pMap)
        ' Direction output is looked up again as a layer by that short name so the aspect class
        ' breaks can be applied, then the contents and view are refreshed; if the lookup finds
        ' nothing the raster keeps its default symbology.
        If sFunc = "Direction" Then
          Dim pRasLay As ESRI.ArcGIS.Carto.IRasterLayer
          pRasLay = ET_GetRasterLayer(sShortName)
          If (pRasLay Is Nothing) Then
          Else
            Call ETG_GetClassBreaksRasterAspect(pRasLay)
            pDoc.UpdateContents()
            pDoc.ActiveView.Refresh()
          End If
        End If
        pDlg.ResultLabel.Text = LRS(110451)
        lResult = ET_WriteLogEntry(LRS(67427), sTitle, True)
        lResult = ET_WriteLogEntry(LRS(67444), "", False)
      Else
        ' With no log path, the dialog falls back to a fixed message rather than an empty label.
        If sLogFile = String.Empty Then
          pDlg.ResultLabel.Text = LRS(111773)
        Else
          pDlg.ResultLabel.Text = sLogFile
        End If
        lResult = ET_WriteLogEntry(ET_GetVerString() & LRS(50695) & sLogFile, sTitle, True)
        lResult = ET_WriteLogEntry(LRS(67444), "", False)
      End If

      ' Show the Log File Display.
      pDlg.StartPosition = FormStartPosition.Manual
      ' The result dialog opens at the form's own position under the form's owner, and the wizard
      ' closes once it is dismissed.
      pDlg.Left = Me.Left
      pDlg.Top = Me.Top
      pDlg.Owner = Me.Owner
      Dim resultDlg As DialogResult = pDlg.ShowDialog()
      pDlg.Dispose()
      Me.Close()
      Me.Finalize()
    Catch ex As Exception
      MsgBox(ex.Message, vbOKOnly, LRS(137))
    Finally
      ' Only the document and map references are released, on success and failure alike.
      ET_ReleaseObject(pDoc)
      ET_ReleaseObject(pMap)
    End Try


  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub:  cmbLayer_SelectedIndexChanged"
  Private Sub cmbLayer_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
    Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
    ' The layer text comes from the list built in the constructor; the coordinate units of its
    ' spatial reference label the cell size.
    pFLayer = ET_getLayer(LayerComboBox.Text)
    Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = pFLayer.FeatureClass
    Dim pGo As ESRI.ArcGIS.Geodatabase.IGeoDataset = CType(pFC, ESRI.ArcGIS.Geodatabase.IGeoDataset)
    Dim pSR As ESRI.ArcGIS.Geometry.ISpatialReference = pGo.SpatialReference
    UnitsLabel.Text = ET_GetCoordUnits(pSR)
    ' The output controls stay hidden until a layer is chosen.
    cmdResultShape.Visible = True
    txtResult.Visible = True
    ResultLabel.Visible = True
    FormatLabel.Visible = True
    cmbFormat.Visible = True
    ' PopulateFields also resets the cell size, which re-runs CheckWizard0 through TextChanged.
    Call PopulateFields(LayerComboBox.Text)
    Call Check()
  End Sub

#End Region

#Region "Class: frmETG_RasterDistance | cmdResult_Click "
  Private Sub cmdResult_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
    Dim bfile As Boolean
    Dim sLayerName As String
    Dim sFilename As String
    Dim sShortName As String
    Dim sPath As String
    Dim sPrefix As String = String.Empty
    sLayerName = String.Empty
    sShortName = String.Empty
    sPath = String.Empty

    ' An output name is asked for only after a layer is selected, so Check can later see both.
    If LayerComboBox.SelectedIndex < 0 Then
      MsgBox(LRS(111995), vbOKOnly, LRS(137))
      Exit Sub
    End If

    ' Get a raster file name
    sFilename = ETG_GetUserRasterName(LRS(51194), sPrefix, sShortName, sPath, bfile, sLayerName, Me)

    ' Make sure user selects a file
    If sLayerName <> LRS(51280) Then
      ' ETG_GetUserRasterName reports through sLayerName; anything but the LRS(51280) string, or
      ' an empty file name below, clears the output so Check disables Next.
      txtResult.Text = String.Empty
      Call Check()
      Exit Sub
    End If

    ' Make sure file name is valid
    If sFilename = String.Empty Then
      txtResult.Text = String.Empty
      Call Check()
      Exit Sub
    End If

    ' Make sure it is a grid format
    If sPath = LRS(112083) Then
      ' A path matching either special resource string allows a single format, which is listed
      ' alone and selected, and the chosen name is kept as is.
      txtResult.Text = sFilename
      cmbFormat.Items.Clear()
      Dim l As Integer = cmbFormat.Items.Add(LRS(112094))
      cmbFormat.Text = LRS(112094)


    ElseIf sPath = LRS(112117) Then
      txtResult.Text = sFilename
      cmbFormat.Items.Clear()
      cmbFormat.Items.Add(LRS(112128))
      cmbFormat.Text = LRS(112128)
    Else
      cmbFormat.Items.Clear()
      Dim l As Integer = cmbFormat.Items.Add(LRS(67400))
      cmbFormat.Items.Add(LRS(112151))
      cmbFormat.Items.Add(LRS(112160))
      ' A dot counts as an extension only within the last four characters: "C:\out\dist" has none,
      ' so the first format is applied to the name, while "C:\out\dist.tif" is kept as typed and
      ' the format box shows the sPath value.
      Dim sRight As String = Strings.Right(sFilename, 4)
      Dim pos As Integer = InStr(sRight, ".")
      If pos = 0 Then
        txtResult.Text = ETG_ChangeRasterFormat(sFilename, LRS(67400))
        cmbFormat.Text = LRS(67400)
      Else
        ' If assigning Text selects a list item, cmbFormat_SelectedIndexChanged rewrites
        ' txtResult; txtResult is set after it here, so the chosen name is what remains.
        cmbFormat.Text = sPath
        txtResult.Text = sFilename
      End If
    End If
    Call Check()
  End Sub
#End Region

#Region "Check: This routine checks to see if enough information is there to go on."

  '--------------------------------------------------------------------------
  'Check - This subroutine checks to see if enough information is there
  '--------------------------------------------------------------------------
  Private Sub Check()

    ' Next on the layer page needs both a selected layer and an output name.
    If LayerComboBox.SelectedIndex < 0 Then
      MainWizard.CurrentPage.NextEnabled = False
      Exit Sub
    End If

    If txtResult.Text = String.Empty Then
      MainWizard.CurrentPage.NextEnabled = False
      Exit Sub
    End If

    ' If they made it here, then enable the NEXT button
    MainWizard.CurrentPage.NextEnabled = True

  End Sub

#End Region

#Region "Class: frmETG_RasterDistance | Sub:  txtCellSize_KeyPress"
  Private Sub txtCellSize_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles CellSizeTextBox.KeyPress
    Dim KeyAscii As Char = eventArgs.KeyChar
    eventArgs.Handled = ET_KeyPressEventHandler(DirectCast(eventSender, TextBox), KeyAscii, False)

  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub:  txtCellSize_TextChanged"
  Private Sub txtCellSize_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CellSizeTextBox.TextChanged
    Call CheckWizard0()
  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub:  FieldComboBox_SelectedIndexChanged"
  Private Sub FieldComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FieldComboBox.SelectedIndexChanged
    Call CheckWizard0()
  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub:  CheckWizard0"
  Private Sub CheckWizard0()
    If CellSizeTextBox.Text = String.Empty Then
      MainWizard.CurrentPage.FinishEnabled = False
      Exit Sub
    End If
    ' Zero and text that does not read as a number are rejected here; which characters can reach
    ' the box is decided by ET_KeyPressEventHandler.
    Dim dCellSize As Double
    If Not Double.TryParse(CellSizeTextBox.Text, dCellSize) OrElse dCellSize = 0 Then
      MainWizard.CurrentPage.FinishEnabled = False
      Exit Sub
    End If
    ' A sort field is required only in Distance mode, matching the prompt the constructor shows.
    If sFunc = "Distance" Then
      If FieldComboBox.SelectedIndex < 0 Then
        MainWizard.CurrentPage.FinishEnabled = False
        Exit Sub
      End If
    End If
    MainWizard.CurrentPage.FinishEnabled = True
  End Sub
#End Region

#Region "PopulateFields is used to display the Table fields for the sort field"

  Private Sub PopulateFields(ByVal sLayerName As String)
    Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer
    Dim pField As ESRI.ArcGIS.Geodatabase.IField = Nothing
    Dim nIds As Integer
    pFLayer = ET_getLayer(sLayerName)
    Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = pFLayer.FeatureClass
    Dim pFields As ESRI.ArcGIS.Geodatabase.IFields = pFClass.Fields
    Dim nFields As Integer = pFields.FieldCount
    ' Cleanup out previous info in combo boxes
    FieldComboBox.Items.Clear()

    For nIds = 0 To nFields - 1
      pField = pFields.Field(nIds)
      ' esriFieldType orders SmallInteger and Integer before Single, so only short and long
      ' integer fields are offered as sort fields.
      If pField.Type < ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle Then
        FieldComboBox.Items.Add(pField.Name)
      End If
    Next
    ' Every layer change overwrites the cell size with ETG_GetDefaultCellSize for that feature
    ' class, discarding any value typed earlier.
    CellSizeTextBox.Text = ETG_GetDefaultCellSize(pFClass).ToString()
  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub:  txtSortField_KeyPress"
  ''' <summary>
  ''' Swallowing every key limits cmbFormat's text to its list entries and to what the code assigns.
  ''' </summary>
  Private Sub txtSortField_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
    ' Indicates whether the keypress has been processed.
    ' Sets to True to suppress the control's KeyPress event
    eventArgs.Handled = True
  End Sub
#End Region

#Region "Class: frmETG_RasterDistance | Sub: cmbFormat_SelectedIndexChanged"
  Private Sub cmbFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
    ' Each format pick rewrites the output name through ETG_ChangeRasterFormat, so the format box
    ' and file name stay in step.
    txtResult.Text = ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)

  End Sub
#End Region

End Class
#End Region

End Namespace
