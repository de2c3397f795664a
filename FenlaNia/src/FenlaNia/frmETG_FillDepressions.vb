' Builds a wizard that fills depressions in a raster layer chosen from the map and writes the
' result as a new raster dataset. The constructor fills the layer list and the output format list,
' and closes the form on load when no usable raster layer exists. Choosing a layer reveals the
' output controls, the browse button and the format list set the output name, and CheckEnabling
' allows Finish only once a layer and an output name both exist. Finish checks the name, prepares
' a scratch workspace, runs ETG_FillHydroDEM, adds any result to the focus map, logs the outcome
' and shows it in a ResultLogForm before closing.
Imports System.Windows.Forms
Imports ETSCommonApp
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_FillDepressions
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        ' Processes pending window messages before the form's controls are built.
        Application.DoEvents()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.

        Dim count As Integer
        Dim countcaches As Integer
        Dim layers As New Collection
        ' countcaches is read after this call and only triggers a warning when it is below one.
        layers = LayerQueries.ETG_GetRasterLayers(False, countcaches, modCommonErrorTexts.c_ErrNoInputRaster)
        ' A Nothing result and an empty collection both end construction, and closing is deferred
        ' to the Load event through CloseOnLoad after the message has been shown.
        If layers Is Nothing Then
            Dim Resulttmp0 As MsgBoxResult = MsgBox(modCommonErrorTexts.c_ErrNoValidInputLayer, MsgBoxStyle.OkOnly, modCommonErrorTexts.c_ToolName)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        If countcaches < 1 Then
            Dim Resulttmp1 As MsgBoxResult = MsgBox(modCommonErrorTexts.c_ErrNoRasterCache, MsgBoxStyle.OkOnly, Nothing)
        End If
        If layers.Count = 0 Then
            Dim Resulttmp2 As MsgBoxResult = MsgBox(modCommonErrorTexts.c_ErrNoValidInputLayer, MsgBoxStyle.OkOnly, modCommonErrorTexts.c_ToolName)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        ' Collection is 1-based, so the loop runs from 1 to Count, and each item goes into cmbLay
        ' as it is; its text is later resolved by ET_GetRasterLayer.
        For count = 1 To layers.Count
            Dim Index As Integer = Me.cmbLay.Items.Add(layers(count))
        Next count
        ' These three entries are the same list that cmdResultShape_Click restores when the chosen
        ' output type is neither GDB nor GRID.
        Me.cmbFormat.Items.Clear()
        Dim indexGDB As Integer = Me.cmbFormat.Items.Add(modErrorTexts.c_ErrGDB)
        Dim indexGRID As Integer = Me.cmbFormat.Items.Add(modErrorTexts.c_ErrGRID)
        Dim indexIMG As Integer = Me.cmbFormat.Items.Add(modErrorTexts.c_ErrIMG)
        Me.Text = c_FillDepressionsName

        MainWizard.HelpTitle = c_FillDepressionsName
        SelectionPage.HelpText = c_FillDepressionsHelp

    End Sub 'New

    ''' <summary>
    ''' F1 opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub frmETG_FillDepressions_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        If KeyCode = System.Windows.Forms.Keys.F1 Then
            HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, c_FillDepressionsHelpWithShape)
        End If
    End Sub 'frmETG_FillDepressions_KeyDown

    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, c_FillDepressionsHelpWithShape)
    End Sub 'MainWizard_HelpClick

    ''' <summary>
    ''' The wizard closes only after the user answers Yes; No keeps it open with its inputs intact.
    ''' </summary>
    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        Dim result As MsgBoxResult = MsgBox(modCommonErrorTexts.c_ErrCancel, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, modCommonErrorTexts.c_WarnTitle)
        If result = MsgBoxResult.Yes Then
            Me.Close()
            Exit Sub
        End If
    End Sub 'MainWizard_CancelClick

    ''' <summary>
    ''' Runs the fill in a fixed order: validate the output name, resolve the selected layer to a
    ''' raster dataset, create a scratch workspace, then call ETG_FillHydroDEM. Every path that gets
    ''' past the workspace step ends in the modal result dialog and then closes the wizard.
    ''' </summary>
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
        Dim pDocument As IMxDocument = pApp.Document
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        pMap = pDocument.FocusMap()
        Dim progresscaption As String = Me.Text
        Dim selectedLayerName As String
        Dim outputRasterName As String
        Dim outputRasterName2 As String
        Dim raslayername As String = String.Empty
        Dim layerpath As String = String.Empty
        Dim layerName As String = String.Empty
        selectedLayerName = Me.cmbLay.Text
        outputRasterName = Me.txtResult.Text
        ' If the validator changes its first argument, only outputRasterName2 changes, and
        ' outputRasterName keeps the typed text for ETG_FillHydroDEM. The layerpath filled by this
        ' call is what ET_AddRasterLayerToMap receives on success.
        outputRasterName2 = outputRasterName
        Dim isgrid As Boolean = False
        Dim resultname As String = TempRasterManager.ETG_IsValidRasterName(outputRasterName2, raslayername, layerpath, layerName, isgrid, True)
        Try
            ' Any result other than c_OK is itself the message shown, and the wizard stays open so
            ' a new name can be entered.
            If resultname <> c_OK Then
                Dim Resulttmp3 As MsgBoxResult = MsgBox(resultname, MsgBoxStyle.OkOnly, Nothing) : Exit Sub
            End If

            Dim pRasterLayer As IRasterLayer = LayerQueries.ET_GetRasterLayer(Me.cmbLay.Text)
            ' When either lookup gives Nothing, the handler returns silently with the wizard still
            ' open, and Finally still releases the map references.
            If pRasterLayer Is Nothing Then Exit Sub
            Dim inputRasterdataset As IRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
            If inputRasterdataset Is Nothing Then Exit Sub

            Dim errorProtocol As String = String.Empty
            Dim frmOut As New ResultLogForm
            frmOut.Text = progresscaption
            ' If the workspace cannot be created, errorProtocol is shown in a result dialog offset
            ' 20 pixels up and to the left of the wizard, and the wizard closes without running
            ' the fill.
            Dim fGDBworkspace As Boolean = LookupTables2.ET_CreateScratchWorkspace(errorProtocol, Nothing)
            If fGDBworkspace = False Then
                frmOut.ResultLabel.Text = errorProtocol
                frmOut.StartPosition = FormStartPosition.Manual
                frmOut.Left = Me.Left - 20
                frmOut.Top = Me.Top - 20
                frmOut.Owner = Me.Owner
                frmOut.ShowDialog()
                frmOut.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            ' The log gets a processing entry first. Success adds a success entry and an end line,
            ' while failure adds the version string, failure text and errorProtocol, then an end
            ' line.
            Dim errlog0 As String = c_Log_Processing
            Call LogFile.ET_WriteLogEntry(errlog0, progresscaption, True)

            ' A Nothing result counts as failure, and errorProtocol is read afterwards for the
            ' reason.
            Dim outputRaster As IRasterDataset2 = ModuleFlags2.ETG_FillHydroDEM(inputRasterdataset, outputRasterName, errorProtocol)

            If outputRaster IsNot Nothing Then
                Call TempRasterManager.ET_AddRasterLayerToMap(layerpath, outputRaster, pMap)
                pDocument = Nothing
                frmOut.ResultLabel.Text = "The output raster was successfully extended to fill its depressions!"
                errlog0 = c_Log_Success
                Call LogFile.ET_WriteLogEntry(errlog0, progresscaption, True)
                errlog0 = c_Log_EndLine
                Dim errlogtmp As String = ""
                Call LogFile.ET_WriteLogEntry(errlog0, errlogtmp, False)

            Else
                ' An empty errorProtocol falls back to c_ErrNoOutput on screen, while the failure
                ' log entry still appends the empty protocol.
                If errorProtocol <> String.Empty Then
                    frmOut.ResultLabel.Text = errorProtocol
                Else
                    frmOut.ResultLabel.Text = c_ErrNoOutput
                End If
                errlog0 = ArcGisHelpers.ET_GetVerString() & c_Log_Failure & errorProtocol
                Call LogFile.ET_WriteLogEntry(errlog0, progresscaption, True)
                errlog0 = c_Log_EndLine
                Dim errlogtmp As String = ""
                Call LogFile.ET_WriteLogEntry(errlog0, errlogtmp, False)
            End If

            ' This dialog sits exactly over the wizard and shares the wizard's owner. Because
            ' ShowDialog is modal, the wizard closes only after the user dismisses it.
            frmOut.StartPosition = FormStartPosition.Manual
            frmOut.Left = Me.Left
            frmOut.Top = Me.Top
            frmOut.Owner = Me.Owner
            Dim showform1 As DialogResult = frmOut.ShowDialog
            frmOut.Dispose()
            Me.Close()
            Me.Finalize()

        Catch ex As Exception
            ' An exception shows its message and leaves the wizard open. Finally releases the
            ' document and map references on every path, including the early Exit Sub statements
            ' inside Try.
            Dim Resulttmp5 As MsgBoxResult = MsgBox(ex.Message, MsgBoxStyle.OkOnly, modErrorTexts.c_ErrTitle)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pDocument)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try
    End Sub 'MainWizard_FinishClick

    ''' <summary>
    ''' The output controls stay hidden until a layer is picked, and Finish still waits for an
    ''' output name.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        Me.cmdResultShape.Visible = True
        Me.txtResult.Visible = True
        Me.labS1.Visible = True
        Me.labS4.Visible = True
        Me.cmbFormat.Visible = True
        Call CheckEnabling()
    End Sub 'cmbLay_SelectedIndexChanged

    ''' <summary>
    ''' A layer must be selected before browsing. The type returned by ETG_GetUserRasterName drives
    ''' the format list: GDB or GRID narrows it to one "Rasterdataset" entry, and any other type
    ''' restores the three formats and applies the extension rule. A cancelled or failed choice
    ''' clears txtResult.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        Dim selectedfullname As String
        Dim selectedname As String = String.Empty
        Dim selectedpath As String = String.Empty
        Dim selectedtype As String = String.Empty
        Dim isgrid As Boolean
        Dim resultname As String
        resultname = String.Empty
        Dim SelfIndex As Integer = Me.cmbLay.SelectedIndex

        If SelfIndex < 0 Then
            Dim Resulttmp4 As MsgBoxResult = MsgBox("Please select a valid grid first!", MsgBoxStyle.OkOnly, modErrorTexts.c_ErrTitle) : Exit Sub
        Else
            selectedfullname = TempRasterManager.ETG_GetUserRasterName(".newoutput", selectedpath, selectedname, selectedtype, isgrid, resultname, Me)
            If resultname <> c_OK Then
                Me.txtResult.Text = String.Empty : Exit Sub
            Else
                If selectedfullname = String.Empty Then
                    Me.txtResult.Text = String.Empty : Exit Sub
                Else
                    If selectedtype = modErrorTexts.c_ErrGDB Then
                        Me.txtResult.Text = selectedfullname
                        Me.cmbFormat.Items.Clear()
                        Dim Index As Integer = Me.cmbFormat.Items.Add(modErrorTexts.c_ErrGDB & " Rasterdataset")
                        ' Setting Text to an item's text selects that item, which raises
                        ' cmbFormat_SelectedIndexChanged and passes txtResult through
                        ' ETG_ChangeRasterFormat with this entry's text.
                        Me.cmbFormat.Text = modErrorTexts.c_ErrGDB & " Rasterdataset"
                    Else
                        If selectedtype = modErrorTexts.c_ErrGRID Then
                            Me.txtResult.Text = selectedfullname
                            Me.cmbFormat.Items.Clear()
                            Me.cmbFormat.Items.Add(modErrorTexts.c_ErrGRID & " Rasterdataset")
                            Me.cmbFormat.Text = modErrorTexts.c_ErrGRID & " Rasterdataset"
                        Else
                            Me.cmbFormat.Items.Clear()
                            Dim indexGDB As Integer = Me.cmbFormat.Items.Add(modErrorTexts.c_ErrGDB)
                            Dim indexGRID As Integer = Me.cmbFormat.Items.Add(modErrorTexts.c_ErrGRID)
                            Dim indexIMG As Integer = Me.cmbFormat.Items.Add(modErrorTexts.c_ErrIMG)
                            ' Only the last four characters are checked, and the match ignores
                            ' case. "dem.img" or "dem.IMG" keeps its name and IMG format;
                            ' "dem.tif" is renamed through ETG_ChangeRasterFormat to the GDB
                            ' format.
                            Dim sext As String = selectedfullname.Substring(Len(selectedfullname) - 4)
                            ' InStr returns 0 when "img" is not among the last four characters.
                            Dim pos As Integer = InStr(sext, "img", CompareMethod.Text)
                            If pos = 0 Then
                                ' txtResult is set first so that the selection change raised by
                                ' the next line converts the already renamed value.
                                Me.txtResult.Text = TempRasterManager.ETG_ChangeRasterFormat(selectedfullname, modErrorTexts.c_ErrGDB)
                                Me.cmbFormat.Text = modErrorTexts.c_ErrGDB
                            Else
                                Me.cmbFormat.Text = selectedtype
                                Me.txtResult.Text = selectedfullname
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Finish is re-evaluated with the new output name.
        Call CheckEnabling()
    End Sub 'cmdResultShape_Click

    ''' <summary>
    ''' Enables Finish only when a layer is selected and txtResult is not empty. The name itself is
    ''' validated later, in MainWizard_FinishClick.
    ''' </summary>
    Private Sub CheckEnabling()
        Dim SelfIndex As Integer = Me.cmbLay.SelectedIndex
        If SelfIndex < 0 Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If Me.txtResult.Text = String.Empty Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
        Else
            Me.MainWizard.CurrentPage.FinishEnabled = True
        End If
    End Sub 'CheckEnabling

    Private Sub cmbFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        ' Runs on each selection change, including those raised by Text assignments in
        ' cmdResultShape_Click, and rewrites txtResult for the chosen format.
        Me.txtResult.Text = TempRasterManager.ETG_ChangeRasterFormat(Me.txtResult.Text, Me.cmbFormat.Text)
    End Sub 'cmbFormat_SelectedIndexChanged

    Private Sub cmbFormat_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Marking every key press as handled stops typed characters reaching the combo box, so a
        ' format can only be picked from the list.
        e.Handled = True
    End Sub 'cmbFormat_KeyPress

End Class
End Namespace
