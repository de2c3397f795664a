' A two-page wizard that snaps pour points from a point layer to a chosen raster and writes the
' result to a new feature class. The constructor fills the point-layer and raster combos and
' closes the dialog on load if either list comes back empty. The first page enables Next once a
' point layer and an output class are chosen; the second enables Finish once a raster is picked
' and the distance is numeric. ptoutFCDetails is filled when the output is chosen and read again
' on Finish. Finish validates the input, may delete an existing output, runs the snap, adds the
' result to the map and logs each stage.
#Region "Imports statements"

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports RasterTools

#End Region

Namespace FenlaNia
Public Class frmETG_SnapPourPoints

    ''' <summary>
    ''' Filled by ET_GetNewFeatureClassInfo in cmdResultShape_Click, then read in the Finish handler
    ''' for its name, its location and whether an existing class must be replaced first.
    ''' </summary>
    Private ptoutFCDetails As ElevationTools.FCdetails

    ''' <summary>
    ''' Builds the layer lists before the form is shown, so any early Exit Sub leaves a form that
    ''' still loads and must be closed from its Load event.
    ''' </summary>
    Public Sub New()
        Application.DoEvents()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Dim intCount As Integer
        Dim ptFeatureLayer As Collection = New Collection
        Dim ptProjected As Boolean = False

        ' ptProjected goes into the call and is read after it; True means some point layers were
        ' left out of the collection because they are not projected.
        ptFeatureLayer = LayerQueries.ET_GetProjectedFL("esriGeometryPoint", ptProjected)

        If ptFeatureLayer Is Nothing Then
            Dim msgvalue1 As MsgBoxResult = MsgBox("No point feature layers available", vbOKOnly, g_msgTitle)
            ' The constructor cannot close the form itself, so CloseOnLoad is attached to Load and
            ' runs once the user has dismissed the message.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If ptProjected Then
            Dim msgvalue2 As MsgBoxResult = MsgBox("All point feature layers need to be projected. One or more feature layers will not be available.  ", vbOKOnly, Nothing)
        End If

        Dim numlayers As Integer = ptFeatureLayer.Count
        If numlayers = 0 Then
            Dim msgvalue As MsgBoxResult = MsgBox("No point feature layers available", vbOKOnly, g_msgTitle)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' VB Collection items are 1-based, hence the loop from 1 to Count.
        For intCount = 1 To ptFeatureLayer.Count
            Me.cmbLay.Items.Add(ptFeatureLayer.Item(intCount))
        Next

        Dim RasterLayer As Collection = New Collection
        Dim Project_Raster_As_New As Integer = 0

        ' Project_Raster_As_New is filled by the call; any value above zero means some raster
        ' layers were left out pending projection.
        RasterLayer = LayerQueries.ETG_GetRasterLayers(True, Project_Raster_As_New)
        If RasterLayer Is Nothing Then
            Dim msgvalue As MsgBoxResult = MsgBox("No point feature layers available", vbOKOnly, g_msgTitle)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If Project_Raster_As_New > 0 Then
            Dim msgvalue_snap As MsgBoxResult = MsgBox("One or more raster layers need projection. One or more raster layers will" & vbNewLine & "not be listed in drop down list to provide base file name.", vbOKOnly, Title:=Nothing)
        End If

        If RasterLayer.Count = 0 Then
            Dim msgvalue As MsgBoxResult = MsgBox("No point feature layers available", vbOKOnly, g_msgTitle)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' Cleared before filling so that only the layers returned by this call are listed.
        cmbRasLay.Items.Clear()
        For intCount = 1 To RasterLayer.Count
            Dim itmidx As Integer = cmbRasLay.Items.Add(RasterLayer.Item(intCount))
        Next

        Me.Text = "Snap Pour Points"

        ' Both wizard pages show the same help text.
        PourWizard.HelpTitle = "Snap Pour Points"
        LayerPage.HelpText = "Select the input pour point layer and name the output feature class, then choose the snapping method."
        RasterPage.HelpText = LayerPage.HelpText

    End Sub

#Region "Dialog Events"

    ''' <summary>
    ''' F1 opens the same help document as the wizard's Help button.
    ''' </summary>
    Private Sub frmETG_SnapPourPoints_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode
        ' NoteKeyDown is not raised when the user presses Enter in a single-line TextBox
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, helpFilePath & "\" & etgSnapPourPointsDocName)
        End Select

    End Sub

    Private Sub PourWizard_HelpClick() Handles PourWizard.HelpClick

        'Help for the Snap Pour Points dialog.
        Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, helpFilePath & "\" & etgSnapPourPointsDocName)

    End Sub

    ''' <summary>
    ''' Closing needs a Yes answer; No leaves the wizard on its current page with its entries
    ''' intact.
    ''' </summary>
    Private Sub PourWizard_CancelClick() Handles PourWizard.CancelClick

        Dim msgvalue As MsgBoxResult = MsgBox("Cancel Snap Pour Points process?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Cancel Snap Pour")
        If msgvalue = vbYes Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Recomputes Finish when the page given by the move is RasterPage, so values already on that
    ''' page take effect without editing them again.
    ''' </summary>
    Private Sub PourWizard_OnMoveNext(ByVal Page As ETwizard.WizardPage) Handles PourWizard.OnMoveNext
        If Page Is RasterPage Then
            Call SetFinishButtonStatus()
        End If
    End Sub

    ''' <summary>
    ''' Each early Exit Sub inside the Try leaves the dialog open without a message; pMxDoc and pMap
    ''' are released in Finally on every path, including the exceptions caught below.
    ''' </summary>
    Private Sub PourWizard_FinishClick() Handles PourWizard.FinishClick

        Dim pMxApplication As IApplication = CType(ElevationTools.MxApplication, IApplication)
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument = CType(pMxApplication.Document, IMxDocument)
        pMap = pMxDoc.FocusMap

        'Get User Entered Information
        Dim SnapPourPoint As ESRI.ArcGIS.Geodatabase.IFeatureClass
        ' InputClass holds the dialog title, which serves as the tool name in log entries and as
        ' the result form's caption.
        Dim InputClass As String = Me.Text
        Dim OutputName As String
        ' Holds the selected input point layer's name, which is used to look up the feature layer
        ' below.
        Dim OutputClass As String = cmbLay.Text
        OutputName = txtResult.Text

        SnapPourPoint = Nothing

        Try

            Dim searchDistance As Double
            Dim resultsForm As ResultLogForm
            Dim InFeatureclass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim InFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer = LayerQueries.ET_getLayer(OutputClass)

            If InFeatureLayer Is Nothing Then Exit Sub

            InFeatureclass = InFeatureLayer.FeatureClass

            If InFeatureclass Is Nothing Then Exit Sub

            Dim FlowdirRaster As ESRI.ArcGIS.Geodatabase.IRasterDataset2
            Dim flowDirRasLayer As ESRI.ArcGIS.Carto.IRasterLayer
            Dim sRasFullName As String
            Dim inpfileName As String = String.Empty

            resultsForm = New ResultLogForm()
            resultsForm.Text = InputClass
            ' When validation fails, the text left in inpfileName becomes the result message, the
            ' result form opens 20 pixels up and left of this dialog, and the wizard closes.
            If Not LookupTables2.ET_ValidateFeatureClass(InFeatureclass, inpfileName, Nothing) Then
                resultsForm.ResultLabel.Text = inpfileName
                resultsForm.StartPosition = FormStartPosition.Manual
                resultsForm.Left = Me.Left - 20
                resultsForm.Top = Me.Top - 20
                resultsForm.Owner = Me.Owner
                resultsForm.ShowDialog()
                resultsForm.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            Dim method As String
            Dim layFileSurfaceType As String
            Dim vartext As String
            vartext = "Process started"
            LogFile.ET_WriteLogEntry(vartext, InputClass, True)
            ' The warning is built from a threshold of 100 and the class's feature count;
            ' declining logs the cancellation and closes the wizard before any output is touched.
            If Not LookupTables2.ET_ConfirmContinue(LookupTables2.ET_FeatureCountWarning(100, InFeatureclass.FeatureCount(Nothing))) Then
                ArcGisHelpers.ET_ShowCancelled(InputClass)
                vartext = "Process cancelled"
                LogFile.ET_WriteLogEntry(vartext, InputClass, True)
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            'Get Selection of the Raster Surface (FlowDir or FlowAcc)
            sRasFullName = cmbRasLay.Text

            layFileSurfaceType = LayerQueries.FenlaNiaLayerType(sRasFullName)

            flowDirRasLayer = LayerQueries.ET_GetRasterLayer(sRasFullName)

            If flowDirRasLayer Is Nothing Then Exit Sub
            FlowdirRaster = RasterOperations.ETG_RasterDatasetFromLayer(flowDirRasLayer)

            If FlowdirRaster Is Nothing Then Exit Sub
            ' Finish is enabled only when this text passes IsNumeric, so CDbl normally succeeds;
            ' if it throws, the Catch logs the error and the dialog stays open.
            searchDistance = CDbl(DistanceTextBox.Text)

            'access method
            method = String.Empty

            ' Maps the checked option to the method keyword passed to the snap call; if none is
            ' checked, the handler exits without a message.
            If Me.StreamOption.Checked Then
                method = "BASED_ON_FD"
            ElseIf Me.ElevationOption.Checked Then
                method = "BASED_ON_SLOPE"
            ElseIf Me.AccumulationOption.Checked Then
                method = "BASED_ON_ACC"
            Else
                Exit Sub
            End If

            ' A replace chosen in the output dialog deletes the existing class once the inputs
            ' are checked. If that fails, the run stops and the output name is cleared, so Next
            ' stays off until a new output is chosen.
            If ptoutFCDetails.classReplace Then
                If ElevationTools.ET_DeleteFC(ptoutFCDetails.locationPath, ptoutFCDetails.baseName, ptoutFCDetails.locationCategory) = False Then
                    PourWizard.labDescription.Text = "There was an error deleting the query feature class " & ptoutFCDetails.fullName & ". "
                    PourWizard.labDescription.ForeColor = Color.Red
                    txtResult.Text = ""
                    Exit Sub
                End If
            End If

            'Call the Esri SnapPourPoint function here
            SnapPourPoint = ModuleFlags2.ETG_SnapPourPoints(InFeatureclass, FlowdirRaster, OutputName, method, searchDistance, inpfileName)

            If Not SnapPourPoint Is Nothing Then

                ' The new class is added to the focus map before the completion message is set.
                LayerQueries.ET_AddLayerToMap(SnapPourPoint, pMap)
                resultsForm.ResultLabel.Text = "Process completed."
                vartext = "SnapPourPoints"
                LogFile.ET_WriteLogEntry(vartext, InputClass, True)
                vartext = "Output Results"
                LogFile.ET_WriteLogEntry(vartext, "", False)

            Else

                ' If inpfileName is empty the generic message is shown; either way the log entry
                ' joins the version string and inpfileName with a dot.
                If inpfileName = String.Empty Then
                    resultsForm.ResultLabel.Text = "There was a problem creating the snap pour point dataset."
                Else
                    resultsForm.ResultLabel.Text = inpfileName
                End If
                vartext = ArcGisHelpers.ET_GetVerString() & "." & inpfileName
                LogFile.ET_WriteLogEntry(vartext, InputClass, True)
                vartext = "Output Results"
                LogFile.ET_WriteLogEntry(vartext, "", False)

            End If

            ' Unlike the validation-failure path, the result form opens at this dialog's own
            ' position.
            resultsForm.StartPosition = FormStartPosition.Manual
            resultsForm.Left = Me.Left
            resultsForm.Top = Me.Top
            resultsForm.Owner = Me.Owner
            resultsForm.ShowDialog()
            resultsForm.Dispose()
            Me.Close()
            Me.Finalize()
            Exit Sub

        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message, InputClass, True)
            Dim msgvalueErr As MsgBoxResult = MsgBox(ex.Message, vbOKOnly, g_msgTitle)
            Exit Sub
        Finally
            ' COM references obtained at the start are released here whether the run succeeded,
            ' exited early or threw.
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)

        End Try

    End Sub

    ''' <summary>
    ''' Shows the coordinate units of the chosen layer's spatial reference, reveals the output and
    ''' option controls, then rechecks Next.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged

        'Set the Output Coordinate System to the Input Point Layer Coordinate System
        Dim pPtFL As ESRI.ArcGIS.Carto.IFeatureLayer = LayerQueries.ET_getLayer(cmbLay.Text)
        Dim pGdSet As IGeoDataset = CType(pPtFL.FeatureClass, IGeoDataset)
        Dim pSPR As ESRI.ArcGIS.Geometry.ISpatialReference = pGdSet.SpatialReference

        Me.CoordUnitsLabel.Text = ArcGisHelpers.ET_GetCoordUnits(pSPR)

        Me.labS1.Visible = True
        Me.txtResult.Visible = True
        Me.cmdResultShape.Visible = True

        'show the options frame
        Me.OptionGroup.Visible = True

        SetO2FinishButtonStatus()

    End Sub

    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click

        ' An output class cannot be chosen until a point layer is selected.
        If cmbLay.SelectedIndex < 0 Then
            Dim msgvalue1 As MsgBoxResult = MsgBox("First select the input pour point feature layer, then specify the output Feature Class.", , g_msgTitle)
            Exit Sub
        End If

        ' When the output dialog succeeds, ptoutFCDetails holds the chosen class and its full name
        ' is shown; otherwise the box is emptied, which turns Next off.
        If ElevationTools.ET_GetNewFeatureClassInfo("Snap Surface Raster", ptoutFCDetails, Me) Then
            txtResult.Text = ptoutFCDetails.fullName
        Else
            txtResult.Text = String.Empty
        End If

        SetO2FinishButtonStatus()

    End Sub

    ''' <summary>
    ''' Each option changes the raster prompt to match its method and blanks the raster combo text,
    ''' so the raster is chosen with the method in view.
    ''' </summary>
    Private Sub OptStrLayer_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles StreamOption.CheckedChanged

        If StreamOption.Checked Then
            labRaster.Text = "Input flow direction New Raster"
            cmbRasLay.Text = String.Empty
        End If

    End Sub

    Private Sub OptResampLayer_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ElevationOption.CheckedChanged

        If ElevationOption.Checked Then
            labRaster.Text = "Elevation raster"
            cmbRasLay.Text = String.Empty
        End If

    End Sub

    Private Sub OptAccumFrDirLayer_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AccumulationOption.CheckedChanged

        If AccumulationOption.Checked Then
            labRaster.Text = "Flow accumulation raster"
            cmbRasLay.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Gates Next on the first page: it requires a selected point layer and a non-empty output
    ''' name, and each failed check turns Next off and returns.
    ''' </summary>
    Private Sub SetO2FinishButtonStatus()

        'If no point layer in combo box selected, don't allow to go to next page
        If Me.cmbLay.SelectedIndex < 0 Then
            Me.PourWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        'If no output name specified, don't allow to go to next page
        If Me.txtResult.Text = String.Empty Then
            Me.PourWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        Me.PourWizard.CurrentPage.NextEnabled = True
    End Sub

    Private Sub cmbRasLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRasLay.SelectedIndexChanged
        SetFinishButtonStatus()
    End Sub

    Private Sub txtDistance_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles DistanceTextBox.KeyPress
        Dim txtNum As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.TextBox)

        ' ET_TestNumericKey's result goes into e.Handled, so a True result suppresses the
        ' keystroke before it reaches the box.
        e.Handled = ArcGisHelpers.ET_TestNumericKey(txtNum, e.KeyChar, False)
    End Sub

    Private Sub txtDistance_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DistanceTextBox.TextChanged

        ' Each edit rechecks Finish, so clearing or breaking the distance turns it off at once.
        SetFinishButtonStatus()

    End Sub

    ''' <summary>
    ''' Finish needs a raster selection and a distance that is non-empty and numeric; for example
    ''' "12.5" turns Finish on, while "" or "abc" turns it off.
    ''' </summary>
    Private Sub SetFinishButtonStatus()

        If cmbRasLay.SelectedIndex < 0 Then
            PourWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If DistanceTextBox.Text = String.Empty Then
            PourWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If IsNumeric(DistanceTextBox.Text) = False Then
            PourWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        PourWizard.CurrentPage.FinishEnabled = True

    End Sub

#End Region

End Class
End Namespace
