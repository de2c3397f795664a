Option Strict Off
Option Explicit On

#Region "Imports statements"
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports RasterTools
#End Region


#Region "frmETG_Invert "
Namespace FenlaNia
Partial Public Class frmETG_Invert


#Region "Form_Load event "
  Sub New()
    MyBase.New()
    Dim numLayers As Integer

    'This call is required by the Windows Form Designer.
    System.Windows.Forms.Application.DoEvents()

    InitializeComponent()

    Dim rasTable As New Collection 'Table for the raster layers in the combo
    ' The returned collection replaces the empty one created above. Nothing means no layers could
    ' be listed at all.
    rasTable = ETG_GetRasterLayers(False, numLayers)
    If rasTable Is Nothing Then
      Dim r As MsgBoxResult
      r = MsgBox(ET95, MsgBoxStyle.OkOnly, cMessageTitle) 'There is no layer of this type
      AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
      Exit Sub
    End If

    ' This only warns; the empty-collection check below decides whether the form closes.
    If numLayers < 1 Then
      Dim r As MsgBoxResult
      r = MsgBox(cUnsupportedRastersMsg, , )                    'This layer type is not currently supported in ArcGIS
    End If

    If (rasTable.Count = 0) Then
      Dim r As MsgBoxResult
      r = MsgBox(ET95, MsgBoxStyle.OkOnly, cMessageTitle) 'There is no layer of this type
      AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
      Exit Sub
    End If

    Dim C As Integer
    ' Collection items are 1-based.
    For C = 1 To rasTable.Count
      cmbLay.Items.Add(rasTable(C))
    Next C

    'Load combo for raster format selection
    cmbFormat.Items.Clear()
    Dim it_Renamed As Integer
    it_Renamed = cmbFormat.Items.Add(ResourcesString.strGRID) 'GRID
    it_Renamed = cmbFormat.Items.Add(ResourcesString.strIMG) 'IMAGINE Image
    it_Renamed = cmbFormat.Items.Add(ResourcesString.strTIF) 'TIFF

    Me.Text = cInvertValuesTitle     'Invert shape values

    'Load help captions
    MainWizard.HelpTitle = cInvertValuesTitle

    SettingsPage.HelpText = cInvertValuesHelp    'Help on the Invert Values tool

  End Sub
  Private Sub frmETG_Invert_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    Dim KeyCode As Short = eventArgs.KeyCode
    Select Case KeyCode
      Case System.Windows.Forms.Keys.F1
        ' F1 reaches this handler even when a child control has focus, because KeyPreview is True.
        Call ET_ShowHelp(Me.Handle.ToInt32, ET_Help_File)
    End Select
  End Sub

#End Region

#Region "Wizard click events "
  Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
    Call ET_ShowHelp(Me.Handle.ToInt32, ET_Help_File)
  End Sub
  Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
    Dim rspToQuit As MsgBoxResult
    rspToQuit = MsgBox(ET506, MsgBoxStyle.Question + MsgBoxStyle.YesNo, cCancelTitle)
    If rspToQuit = MsgBoxResult.Yes Then Me.Close()
  End Sub
  Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick

    Dim pMxDoc As IMxDocument
    Dim pMap As IMap
    Dim pApp As IApplication

    Dim mTitle As String

    pApp = ElevationTools.MxApplication
    pMxDoc = pApp.Document
    pMap = pMxDoc.FocusMap
    mTitle = Me.Text

    'INPUT PARAMETERS
    Dim inLayer As String
    Dim resultGrid As String

    'OUTPUT PARAMETERS
    Dim outWs As String = String.Empty
    Dim gridName As String = String.Empty
    Dim outWsType As String = String.Empty

    Dim bOverwriteLayer As Boolean
    bOverwriteLayer = False

    inLayer = cmbLay.Text 'get the parameter values from the interface
    resultGrid = txtResult.Text

    Dim sMsg As String
    Dim tmpName As String

    ' Validation fills outWs, gridName, outWsType and bOverwriteLayer by reference. The returned
    ' string equals ET393 only when the name is valid and writable.
    sMsg = ETG_IsValidRasterName(resultGrid, outWs, gridName, outWsType, bOverwriteLayer, True)

    Dim geoDs As IRasterDataset2
    Dim rasLayer As IRasterLayer
    Dim outputGrid As IRasterDataset2

    Try
      ' Only ET393 continues; any other returned text is itself the message shown to the user.
      Select Case sMsg
        'Result is returned in the outputs: "sMsg" is the result of the validation process
        Case ET393 'Valid name and it has write permissions
        Case Else
          Dim strdumm As MsgBoxResult = MsgBox(sMsg, MsgBoxStyle.OkOnly, Nothing)
          Exit Sub
      End Select

      rasLayer = ET_GetRasterLayer(cmbLay.Text)
      If rasLayer Is Nothing Then Exit Sub

      geoDs = ETG_RasterDatasetFromLayer(rasLayer)
      If geoDs Is Nothing Then Exit Sub

      tmpName = String.Empty

      Dim nFrm As New ResultLogForm
      nFrm.Text = mTitle
      ' When no temporary name can be made, tmpName carries the text shown in the result dialog,
      ' and the wizard closes without running.
      If ET_GetTmpName(tmpName, Nothing) = False Then
        nFrm.ResultLabel.Text = tmpName
        nFrm.StartPosition = FormStartPosition.Manual
        nFrm.Left = Me.Left - 20
        nFrm.Top = Me.Top - 20
        nFrm.Owner = Me.Owner
        Call nFrm.ShowDialog()
        nFrm.Dispose()
        Me.Close()
        Me.Finalize()
        Exit Sub
      End If
      ' The start entry is logged before the negation, so it is recorded even when no output grid
      ' is produced.
      Call ET_WriteLogEntry("AE_007", mTitle, True)
      outputGrid = ET_NegateRaster(geoDs, resultGrid, tmpName)

      If Not outputGrid Is Nothing Then 'Add the layer to the TOC
        ' The layer is added under gridName from validation, not under the full resultGrid path.
        Call ET_AddRasterLayerToMap(gridName, outputGrid, pMap)
        nFrm.ResultLabel.Text = ET406
        Call ET_WriteLogEntry("AE_009", mTitle, True)
        Call ET_WriteLogEntry("AE_010", "", False)
      Else
        ' An empty tmpName means no error text came back, so the generic ET704a message is shown
        ' instead.
        If tmpName = String.Empty Then
          nFrm.ResultLabel.Text = ET704a
        Else
          nFrm.ResultLabel.Text = tmpName
        End If
        Call ET_WriteLogEntry(ET_GetVerString() & ETExceptionString & tmpName, mTitle, True)
        Call ET_WriteLogEntry("AE_010", "", False)
      End If

      nFrm.StartPosition = FormStartPosition.Manual
      nFrm.Left = Me.Left
      nFrm.Top = Me.Top
      nFrm.Owner = Me.Owner
      Call nFrm.ShowDialog()
      nFrm.Dispose()
      Me.Close()
      Me.Finalize()

      Exit Sub

    Catch ex As Exception
      Call ET_WriteLogEntry(ET_GetVerString() & ETExceptionString & ex.Message, mTitle, True)
      Dim rErr As MsgBoxResult = MsgBox(ex.Message, MsgBoxStyle.OkOnly, mTitle)
      Exit Sub
    Finally
      ' This runs on every exit, including the early Exit Sub paths.
      ET_ReleaseObject(pMxDoc)
      ET_ReleaseObject(pMap)
    End Try

  End Sub
#End Region

#Region "ComboBox change events "
  Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
    ' The output controls stay hidden until a layer is chosen.
    cmdResultShape.Visible = True
    txtResult.Visible = True

    labS1.Visible = True
    labS4.Visible = True
    cmbFormat.Visible = True

    ValidatePageInverse()

  End Sub

#End Region

#Region "Function calls "
  Private Sub cmdOutfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
    Dim accept As Boolean
    Dim outWorkspace As String
    Dim grdPath As String
    Dim name_Renamed As String
    Dim userPath As String
    Dim userWorkspace As String

    userPath = String.Empty
    grdPath = String.Empty
    userWorkspace = String.Empty
    outWorkspace = String.Empty
    Dim layerIndex As Integer
    layerIndex = cmbLay.SelectedIndex

    If layerIndex < 0 Then
      Dim r As MsgBoxResult
      r = MsgBox(ET9, MsgBoxStyle.OkOnly, cMessageTitle)   'There is no layer of that type!
      Exit Sub
    End If

    name_Renamed = ETG_GetUserRasterName(cInvertSaveTitle, userPath, userWorkspace, outWorkspace, accept, grdPath, Me) 'Save file
    ' grdPath returns the workspace status. Any value other than ET393 clears the result name so
    ' Finish stays disabled.
    If grdPath <> ET393 Then    'the workspace has an error
      txtResult.Text = ""
      ValidatePageInverse()
      Exit Sub
    End If
    If name_Renamed = String.Empty Then
      txtResult.Text = ""
      ValidatePageInverse()
      Exit Sub
    End If

    ' Grid and FGDB_GRID workspaces allow only one format, so the list is reduced to that single entry.
    If outWorkspace = ResourcesString.strGRID Then 'Output is a Grid File
      txtResult.Text = name_Renamed
      cmbFormat.Items.Clear()
      Dim itm As Integer = cmbFormat.Items.Add(ResourcesString.strGRID)
      cmbFormat.Text = ResourcesString.strGRID
    ElseIf outWorkspace = g_oMsg.FORMAT_FG Then
      txtResult.Text = name_Renamed
      cmbFormat.Items.Clear()
      Dim itm As Integer = cmbFormat.Items.Add(g_oMsg.FORMAT_FG)
      cmbFormat.Text = g_oMsg.FORMAT_FG
    Else
      cmbFormat.Items.Clear()
      Dim it_Renamed As Integer
      it_Renamed = cmbFormat.Items.Add(ResourcesString.strGRID) 'GRID
      it_Renamed = cmbFormat.Items.Add(ResourcesString.strIMG) 'IMAGINE Image
      it_Renamed = cmbFormat.Items.Add(ResourcesString.strTIF) 'TIFF
      Dim strResultType As String
      ' Takes the last four characters to look for an extension. "dem.tif" gives ".tif" and keeps
      ' the name, while "mydem" gives "ydem" and is converted to GRID. A name shorter than four
      ' characters is examined whole.
      strResultType = Strings.Right(name_Renamed, 4)
      If InStr(strResultType, ".") = 0 Then
        Dim outName As String
        outName = ETG_ChangeRasterFormat(name_Renamed, ResourcesString.strGRID)
        txtResult.Text = outName
        cmbFormat.Text = ResourcesString.strGRID 'GRID
      Else
        cmbFormat.Text = outWorkspace
        txtResult.Text = name_Renamed
      End If
    End If

    ValidatePageInverse()
  End Sub

  ''' <summary>
  ''' Finish needs both a selected layer and a non-empty output name.
  ''' </summary>
  Private Sub ValidatePageInverse()
    If cmbLay.SelectedIndex < 0 Then
      MainWizard.CurrentPage.FinishEnabled = False
      Exit Sub
    End If

    If txtResult.Text = String.Empty Then
      MainWizard.CurrentPage.FinishEnabled = False
      Exit Sub
    End If
    MainWizard.CurrentPage.FinishEnabled = True
  End Sub

  Private Sub cmbFormat_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
    ' Typing is discarded, so the format can only change by picking from the list.
    eventArgs.Handled = True
  End Sub

  Private Sub cmbFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
    Dim outName As String
    ' Rewrites the output name's extension to match the chosen format.
    outName = ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
    txtResult.Text = outName

  End Sub
#End Region

End Class
End Namespace
#End Region
