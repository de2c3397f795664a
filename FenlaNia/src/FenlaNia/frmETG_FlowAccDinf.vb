' A wizard form that lets the user pick a D-infinity flow direction raster from the open map,
' optionally a second raster that must pass the D8 check together with a positive integer
' threshold, and a name and format for the output raster. The constructor fills the layer and
' format lists. Choosing a flow direction layer fills the second-raster list and reveals the
' output controls. FillButtons gates Next and CorrectNextEnable gates Finish. On Finish the inputs
' are validated again, a temporary work name is obtained and ModuleFlags2.ETG_GetFlowAccDinf
' produces the raster, which is added to the focus map before a result dialog reports the outcome
' and the wizard closes.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_FlowAccDinf

    Public Sub New()
        MyBase.New()

        ' Lets pending window messages be handled before the controls are built.
        System.Windows.Forms.Application.DoEvents()

        '-- Component initialization
        InitializeComponent()

        '-- Collect raster layers from the currently open map
        Dim col As New Collection : Dim cnt As Integer
        ' Returns a 1-based Collection of layer names; cnt is filled by reference and only drives
        ' the notice below.
        col = LayerQueries.ETG_GetRasterLayers(False, cnt, gcFLOWDIR)

        '-- No raster available?
        If col Is Nothing Then
            Dim Dummy As MsgBoxResult = MsgBox(gcNO_ELEV_GRID, , gcMSG_ERROR)
            ' Returning early from a constructor still yields a form, so the exit is deferred to
            ' the Load event through ToolHelpers.CloseOnLoad.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If cnt >= 1 Then
            ' This notice does not abort; setup continues when the collection has entries.
            Dim Dummy As MsgBoxResult = MsgBox(gcNO_FLOWDIR_GID)
        End If

        '-- Check if at least one dataset was found
        If (col.Count = 0) Then
            Dim Dummy As MsgBoxResult = MsgBox(gcNO_ELEV_GRID, , gcMSG_ERROR)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        Else
            '-- Put found rasters to combobox
            Dim i As Integer
            ' Collection indices start at 1, so the loop runs to Count inclusive.
            For i = 1 To col.Count
                Dim n As Integer = cmbLay.Items.Add(col.Item(i))
            Next i

        End If

        '---------------------------------------------------------------
        '-- Fill combobox for result file storage format
        '---------------------------------------------------------------
        cmbFormat.Items.Clear()
        Dim nPos As Integer
        ' The list order is IMG, GRID, BIL, and nothing is selected here, so cmbFormat.Text stays
        ' empty until the user or cmdResultShape_Click sets it.
        nPos = cmbFormat.Items.Add(gcIMG)
        nPos = cmbFormat.Items.Add(gcGRID)
        cmbFormat.Items.Add(gcBIL)

        Me.Text = gcLocHydFlowAccGI
        MainWizard.HelpTitle = gcLocHydFlowAccGI
        FirstPage.HelpText = gcFlowAccDinf
        ' Both wizard pages show the same help text.
        SecondPage.HelpText = FirstPage.HelpText
    End Sub

    '-----------------------------------------------------------------
    '- Check for F1 key --> help
    '-----------------------------------------------------------------
    Private Sub frmETG_FlowAccDinf_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim eventKeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case eventKeyCode
            Case System.Windows.Forms.Keys.F1
                ' F1 opens the same help topic as the wizard's Help button.
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, gcLocHydFlowAccGI)
        End Select
    End Sub

    '-----------------------------------------------------------------
    '-- User wants to quit form
    '-----------------------------------------------------------------
    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        Dim intAns As MsgBoxResult = MsgBox(gcMSG_CANCEL, MsgBoxStyle.Question + MsgBoxStyle.YesNo, gcMSG_ABORT)
        ' Only an explicit Yes closes the form; No leaves the wizard as it was.
        If intAns = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub


    '------------------------------------------------------------------------
    '-- Help button on wizard is clicked
    '------------------------------------------------------------------------
    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, gcLocHydFlowAccGI)
    End Sub

    '------------------------------------------------------------------------
    '-- User finishes the wizard: calculate the flow accumulation
    '------------------------------------------------------------------------
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        Dim strFlowDir As String, strResultLay As String
        Dim pOutRaster As ESRI.ArcGIS.Geodatabase.IRasterDataset2
        Dim strTempRaster As String
        Dim intThreshold As Integer
        Dim pTestFlowAcc As ESRI.ArcGIS.Carto.IRasterLayer
        Dim pFlowAccLayer As ESRI.ArcGIS.Carto.IRasterLayer
        Dim pFlowDirGrid As ESRI.ArcGIS.Geodatabase.IRasterDataset2
        Dim pD8FlowAccGrid As ESRI.ArcGIS.Geodatabase.IRasterDataset2
        Dim bExists As Boolean
        Dim strWork As String
        Dim pProgress As ResultLogForm

        '---------------------------------------------------------------
        '-- Get data from form
        '---------------------------------------------------------------
        '-- Get the current map
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        ' The focus map of the ArcMap document receives the result layer and is released in
        ' Finally.
        pDoc = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        pMap = pDoc.FocusMap

        ' The form caption is reused as the result dialog's title and as the log entry title.
        Dim strTitle As String = Me.Text

        strFlowDir = cmbLay.Text
        strResultLay = txtResult.Text

        Dim strPath As String = String.Empty
        Dim strName As String = String.Empty
        Dim strFormat As String = String.Empty
        ' The validation call fills strPath, strName, strFormat and bExists by reference; strName
        ' later becomes the layer name in the map.
        bExists = False
        ' Check if a path was specified by user
        strTempRaster = TempRasterManager.ETG_IsValidRasterName(strResultLay, strPath, strName, strFormat, bExists, True)

        Try
            ' Any return other than gcOK is itself the message to show, and the run stops before
            ' anything is computed.
            If strTempRaster <> gcOK Then
                MsgBox(strTempRaster)
                Exit Sub
            End If

            ' The layer is found again by its display text, and a missing layer or dataset ends
            ' the run without a message.
            pTestFlowAcc = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
            If pTestFlowAcc Is Nothing Then
                Exit Sub
            End If
            pFlowDirGrid = RasterOperations.ETG_RasterDatasetFromLayer(pTestFlowAcc)
            If pFlowDirGrid Is Nothing Then
                Exit Sub
            End If
            '-- Check if we really have the right datasets
            If Not GridHelpers.ETG_IsFlowDirDinf(pFlowDirGrid) Then
                MsgBox(cmbLay.Text & gcNOTADINFFLOW)
                Exit Sub
            End If
            ' Both are reset so that, with the D8 option off, Nothing is passed to the calculation
            ' and intThreshold keeps its default of 0.
            pFlowAccLayer = Nothing
            pD8FlowAccGrid = Nothing
            If UseD8CheckBox.Checked = True Then
                ' CInt throws on text it cannot convert, and the Catch below shows that as a
                ' message; CorrectNextEnable normally allows Finish only for a positive integer.
                intThreshold = CInt(ThresholdTextBox.Text)
                pFlowAccLayer = LayerQueries.ET_GetRasterLayer(cmbLay1.Text)
                ' If no layer matches cmbLay1.Text, the run goes on with pD8FlowAccGrid still
                ' Nothing while the threshold is still passed.
                If pFlowAccLayer Is Nothing = False Then
                    pD8FlowAccGrid = RasterOperations.ETG_RasterDatasetFromLayer(pFlowAccLayer)
                    If pD8FlowAccGrid Is Nothing Then
                        Exit Sub
                    End If
                    If GridHelpers.ETG_IsFlowDirD8(pD8FlowAccGrid) = False Then
                        Dim Dummy As MsgBoxResult = MsgBox(cmbLay1.Text & gcNOT_D8_FLOWACC)
                        Exit Sub
                    End If
                End If
            End If
            '-- Get temp name for grid intermediates
            strWork = String.Empty
            ' The result dialog is created before the temporary name is requested so that it can
            ' also report that failure.
            pProgress = New ResultLogForm
            pProgress.Text = strTitle
            ' ET_GetTempName fills strWork by reference; on failure strWork holds the text shown
            ' in ResultLabel.
            If Not LookupTables2.ET_GetTempName(strWork, Nothing) Then
                '-- Show progress form with the problem
                pProgress.ResultLabel.Text = strWork
                pProgress.StartPosition = FormStartPosition.Manual
                ' The failure dialog is placed 20 pixels up and left of the wizard.
                pProgress.Left = Me.Left - 20
                pProgress.Top = Me.Top - 20
                pProgress.Owner = Me.Owner
                pProgress.ShowDialog()
                pProgress.Dispose()
                Me.Close() : Me.Finalize() : Exit Sub
            End If

            ' The start of the tool run is logged before the calculation.
            LogFile.ET_WriteLogEntry(gcCalledETGTool, strTitle, True)

            '---------------------------------------------------------------
            '-- Calculate the flow accumulation
            '---------------------------------------------------------------
            pOutRaster = ModuleFlags2.ETG_GetFlowAccDinf(pFlowDirGrid, strResultLay, intThreshold, pD8FlowAccGrid, strWork)

            ' A Nothing result is the failure signal. The message is then strWork if it is not
            ' empty, otherwise gcProblem.
            If Not pOutRaster Is Nothing Then
                '-- Add file to current map
                TempRasterManager.ET_AddRasterLayerToMap(strName, pOutRaster, pMap)
                ' The output layer is added under strName, which came from the name validation
                ' above.
                pDoc = Nothing : pProgress.ResultLabel.Text = gcDone
                '-- Write out path to result data set
                LogFile.ET_WriteLogEntry(gcOUTPUT, strTitle, True)
                LogFile.ET_WriteLogEntry("", "", False)
            Else
                If strWork = String.Empty Then
                    '-- Inform user if process went wrong
                    pProgress.ResultLabel.Text = gcProblem
                Else
                    pProgress.ResultLabel.Text = strWork
                End If
                ' Error entries begin with the version string and gcERROR, then a tab and the
                ' strWork text.
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & gcERROR & vbTab & strWork, strTitle, True)
                LogFile.ET_WriteLogEntry("", "", False) 'print blank line
            End If

            '-- Reset UI
            pProgress.StartPosition = FormStartPosition.Manual
            ' The result dialog is placed exactly over the wizard, unlike the offset failure
            ' dialog above.
            pProgress.Left = Me.Left
            pProgress.Top = Me.Top
            pProgress.Owner = Me.Owner
            ' The dialog is modal and its result is not used; the wizard closes after it whether
            ' the run succeeded or not.
            Dim intRes As DialogResult = pProgress.ShowDialog()
            pProgress.Dispose()
            Me.Close() : Me.Finalize() : Exit Sub

        Catch excThrown As System.Exception
            ' An exception only shows its message, and the wizard stays open so the user can
            ' change inputs and retry.
            Dim DummyErr As MsgBoxResult = MsgBox(excThrown.Message, , gcMSG_ERROR)
        Finally
            ' Finally also runs on every Exit Sub inside the Try, so these releases happen on
            ' every path after the Try is entered.
            ArcGisHelpers.ET_ReleaseObject(pDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Sub

    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        Dim pFlowDirGrid As ESRI.ArcGIS.Geodatabase.IRasterDataset2
        Dim pFlowDirLayer As ESRI.ArcGIS.Carto.IRasterLayer
        Dim strTemp As String = cmbLay.Text
        ' An unresolved layer or dataset leaves the second list and the output controls unchanged.
        pFlowDirLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
        If pFlowDirLayer Is Nothing Then
            Exit Sub
        End If
        pFlowDirGrid = RasterOperations.ETG_RasterDatasetFromLayer(pFlowDirLayer)
        If pFlowDirGrid Is Nothing Then
            Exit Sub
        End If
        '-- Fill flow accumulation combo box
        cmbLay1.Items.Clear()
        cmbLay1.Text = String.Empty
        Dim pFlowAccCol As New Collection
        Dim intCntFlowAcc As Integer
        ' The same query as in the constructor is repeated, and the currently chosen flow
        ' direction name is left out so one raster cannot be picked for both inputs.
        pFlowAccCol = LayerQueries.ETG_GetRasterLayers(False, intCntFlowAcc, gcFLOWDIR)
        Dim i As Integer
        For i = 1 To pFlowAccCol.Count
            If cmbLay.Text <> CStr(pFlowAccCol.Item(i)) Then
                cmbLay1.Items.Add(pFlowAccCol.Item(i))
            End If
        Next i
        ' The output controls stay hidden until a flow direction layer has first resolved.
        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS1.Visible = True
        labS2.Visible = True
        cmbFormat.Visible = True
        Call FillButtons()
    End Sub

    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        Dim IsNew As Boolean : Dim strGridname As String
        Dim strName As String = String.Empty, strResult As String = String.Empty
        Dim strPath As String = String.Empty, strFormat As String = String.Empty

        ' An output name can only be chosen after an input is selected.
        If cmbLay.SelectedIndex < 0 Then
            Dim Dummy As MsgBoxResult = MsgBox(gcNO_INPUT_FLOWDIR, , gcMSG_ERROR)
            Exit Sub
        End If

        ' Retrieve path and name for new file
        strGridname = TempRasterManager.ETG_GetUserRasterName(gcCALC_SLOPE, strName, strPath, strFormat, IsNew, strResult, Me)

        '-- User clicked CANCEL or no grid specified?
        If strResult <> gcOK Then
            ' A cancelled dialog or an empty name clears the output field, and FillButtons then
            ' disables Next.
            txtResult.Text = String.Empty
        ElseIf strGridname = String.Empty Then
            txtResult.Text = String.Empty
        ElseIf strFormat = gcIMG Then
            ' For an IMG or BIL choice, the format list is cut down to that single entry, which
            ' fixes the format.
            txtResult.Text = strGridname
            cmbFormat.Items.Clear()
            Dim dummy As Integer = cmbFormat.Items.Add(gcIMG)
            cmbFormat.Text = gcIMG
        ElseIf strFormat = gcBIL Then
            txtResult.Text = strGridname
            cmbFormat.Items.Clear()
            Dim dummy As Integer = cmbFormat.Items.Add(gcBIL)
            cmbFormat.Text = gcBIL
        Else
            ' For any other format, all three entries come back. A name is then forced to IMG
            ' unless its last four characters contain ".img". For example, "C:\out\acc" has the
            ' tail "\acc", so it is changed to IMG, while "acc.img" is kept.
            cmbFormat.Items.Clear()
            cmbFormat.Items.Add(gcIMG)
            Dim dummy1 As Integer = cmbFormat.Items.Add(gcGRID)
            Dim dummy2 As Integer = cmbFormat.Items.Add(gcBIL)

            Dim strTemp As String = strGridname.Substring(Len(strGridname) - 4)
            If InStr(strTemp, ".img") = 0 Then
                Dim strFile As String
                strFile = TempRasterManager.ETG_ChangeRasterFormat(strGridname, gcIMG)
                txtResult.Text = strFile
                cmbFormat.Text = gcIMG
            Else
                cmbFormat.Text = strFormat
                txtResult.Text = strGridname
            End If
        End If
        ' Check if finish page can be enabled
        Call FillButtons()
    End Sub

    Private Sub cmbFormat_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Marking every keystroke handled blocks typing, so the format can only be picked from the
        ' list.
        eventArgs.Handled = True
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        ' The output name is rewritten to match the chosen format.
        txtResult.Text = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
    End Sub
    '-------------------------------------------------------------------------
    '-- Enable or disable next button
    '-------------------------------------------------------------------------
    Private Sub FillButtons()
        ' Next needs both a selected input layer and a non-empty output name; Finish is controlled
        ' on its own by CorrectNextEnable.
        If cmbLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        Else
            MainWizard.CurrentPage.NextEnabled = True
        End If
    End Sub

    Private Sub UseD8CheckBox_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UseD8CheckBox.CheckedChanged
        ' The threshold and second-raster controls are visible only while the option is checked.
        Select Case UseD8CheckBox.Checked
            Case False
                '-- Do not use D8 flow accumulation
                labS4.Visible = False
                labS5.Visible = False
                ThresholdTextBox.Visible = False
                cmbLay1.Visible = False
            Case True
                '-- Use D8 flow accumulation as input
                labS4.Visible = True
                labS5.Visible = True
                ThresholdTextBox.Visible = True
                cmbLay1.Visible = True
        End Select
        ' Toggling the option can change whether Finish is allowed.
        Call CorrectNextEnable()

    End Sub

    Private Sub cmbLay1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay1.SelectedIndexChanged
        Call CorrectNextEnable()
    End Sub

    Private Sub CorrectNextEnable()
        If UseD8CheckBox.Checked = True Then
            ' With the option on, Finish needs a numeric threshold within Integer range and above
            ' zero, plus a selected second raster; with it off, Finish is always enabled.
            If IsNumeric(ThresholdTextBox.Text) = False Then
                MainWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
            ' OrElse short-circuits, so CInt runs only after the range checks pass. For example,
            ' "3000000000" fails on the CDbl test without an overflow, "0" fails the last test,
            ' and "12.6" rounds to 13 and is accepted.
            If CDbl(ThresholdTextBox.Text) > Integer.MaxValue OrElse CDbl(ThresholdTextBox.Text) < Integer.MinValue OrElse CInt(ThresholdTextBox.Text) <= 0 Then
                MainWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
            If cmbLay1.SelectedIndex < 0 Then
                MainWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
            MainWizard.CurrentPage.FinishEnabled = True
        Else
            MainWizard.CurrentPage.FinishEnabled = True
        End If
    End Sub

    Private Sub ThresholdTextBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ThresholdTextBox.TextChanged
        ' Each edit of the threshold re-evaluates Finish.
        Call CorrectNextEnable()
    End Sub

    Private Sub ThresholdTextBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles ThresholdTextBox.KeyPress
        ' The helper's return value becomes Handled, so a True result discards the keystroke.
        eventArgs.Handled = ArcGisHelpers.ET_CheckInteger(CType(eventSender, System.Windows.Forms.TextBox), eventArgs.KeyChar, False)
    End Sub
End Class
End Namespace
