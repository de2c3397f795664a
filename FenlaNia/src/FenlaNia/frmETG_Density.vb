' Collects the inputs for a density raster and runs it from a two-page wizard form. The
' constructor fills the layer, format and output-unit combo boxes. Picking a layer fills the
' numeric field list and writes default cell size and cutoff values, and picking an output name
' sets the raster format. CheckPg1 gates Next on the first page and check_pg2 gates Finish on the
' second; the change handlers re-run both. On Finish the values go to ETG_Densities, the raster is
' added to the focus map, log entries are written, and a modal result form is shown before the
' wizard closes.
Namespace FenlaNia
Public Class frmETG_Density
    Private myCells As RasterTools.ElevationTools.FCdetails

    ''' <summary>
    ''' Builds the first page's choices. When the layer query returns Nothing or an empty
    ''' collection, it shows a message, hooks CloseOnLoad to the Load event and returns early, so
    ''' the format and unit lists stay empty and the form is closed from Load rather than from the
    ''' constructor.
    ''' </summary>
    Public Sub New()

        'Populate the Combobox with raster layers
        System.Windows.Forms.Application.DoEvents()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim cCount As Integer
        Dim cStart As Integer

        'Populate the combo boxes on the input dialog
        Dim Layers As New Collection
        Dim NoRasterLayers As Boolean
        Layers = RasterTools.LayerQueries.ET_GetProjectedFL(ET_Den_LayerFilter, NoRasterLayers)
        ' The flag only triggers a message here; execution still falls through to the Nothing and
        ' empty-count checks below.
        If NoRasterLayers = True Then
            MsgBox("Error accessing layer list.")
        End If
        If Layers Is Nothing Then
            Dim Response As MsgBoxResult
            Response = MsgBox(ET_ErrMsg_18, , ET_ErrMsg_DLGTitle)
            AddHandler Me.Load, AddressOf RasterTools.ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        cCount = Layers.Count
        If cCount = 0 Then
            Dim Response As MsgBoxResult
            Response = MsgBox(ET_ErrMsg_18, , ET_ErrMsg_DLGTitle)
            AddHandler Me.Load, AddressOf RasterTools.ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' VB Collection indexes start at 1, so the loop runs from 1 to Count inclusive.
        For cStart = 1 To Layers.Count
            Me.cmbLay.Items.Add(Layers.Item(cStart))
        Next cStart

        'Populate the combo box on the parameters dialog
        Me.cmbFormat.Items.Clear()
        Me.cmbFormat.Items.Add(ET_ERDAS)
        Me.cmbFormat.Items.Add(ET_Grid)
        Me.cmbFormat.Items.Add(ET_IMG)

        'Add the output units to the combo box
        Me.OutUnitCombo.Items.Clear()
        Me.OutUnitCombo.Items.Add(ET_Cells)
        Me.OutUnitCombo.Items.Add(ET_SqMile)
        Me.OutUnitCombo.Items.Add(ET_Acres)
        Me.OutUnitCombo.Items.Add(ET_SqFeet)
        Me.OutUnitCombo.Items.Add(ET_SqMeters)
        Me.OutUnitCombo.Items.Add(ET_SqYard)
        Me.OutUnitCombo.Items.Add(ET_SqKilo)
        Me.OutUnitCombo.Items.Add(ET_Hectares)
        Me.OutUnitCombo.Items.Add(ET_SqCent)
        Me.OutUnitCombo.Items.Add(ET_SqInch)
        ' Cells is the default unit; populateFields may later force it back to cells and disable
        ' the list when the layer's units allow no area conversion.
        Me.OutUnitCombo.Text = ET_Cells
        labS3.Visible = True
        FieldsList.Visible = True
        Me.Text = ET_Den_Code
        WizardControl.HelpTitle = ET_Den_Code
        FirstPage.HelpText = ET_Den_Input
        ' Both pages share the same help text.
        SecondPage.HelpText = FirstPage.HelpText

    End Sub

    'Event handler to show help when pressing the F1 key
    Private Sub frmETG_Density_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                ' The window handle is passed so the help viewer is tied to this form.
                RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ET_HELP)
        End Select
    End Sub

    Private Sub cmdHelp_Click() Handles WizardControl.HelpClick
        RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ET_HELP)
    End Sub

    Private Sub cmdCancel_Click() Handles WizardControl.CancelClick
        Dim Response As MsgBoxResult
        ' Only a Yes answer closes the wizard; No leaves every entry in place.
        Response = MsgBox(MsgCancel, MsgBoxStyle.Question + MsgBoxStyle.YesNo, ET_MsgCancel1)
        If Response = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' Runs check_pg2 when moving to the second page, so Finish reflects the cell size and cutoff
    ''' defaults that populateFields has already written.
    ''' </summary>
    Private Sub Wizard1_OnMoveNext(ByVal pOldPage As ETwizard.WizardPage) Handles WizardControl.OnMoveNext
        check_pg2()
    End Sub

    ''' <summary>
    ''' Reads every wizard value, validates the output name and checks for a user abort. It then
    ''' runs the density calculation, adds the result to the map, writes start, outcome and end log
    ''' entries, shows the result form and closes the wizard.
    ''' </summary>
    Private Sub Wizard1_FinishClick() Handles WizardControl.FinishClick
        Dim AddToMap As Boolean

        Dim application As ESRI.ArcGIS.Framework.IApplication
        application = RasterTools.ElevationTools.MxApplication
        Dim mapDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        mapDoc = application.Document
        Dim tdapMap As ESRI.ArcGIS.Carto.IMap
        tdapMap = mapDoc.FocusMap

        Dim sAPPName As String
        Dim sSAName As String
        Dim sOutput As String
        Dim cutoff As Double
        Dim cellsize As Double

        sAPPName = Text
        sSAName = cmbLay.Text
        sOutput = txtResult.Text
        ' check_pg2 enables Finish only when both boxes parse as positive doubles, so these
        ' conversions expect valid numbers.
        cellsize = Convert.ToDouble(CellSizeBox.Text)
        cutoff = Convert.ToDouble(CutoffBox.Text)

        Dim rasterName As String
        'Initialize some variables used in checking the output file input parameter.
        Dim inText As String = String.Empty
        Dim ext As String = String.Empty
        Dim path As String = String.Empty
        Dim valError As Boolean = False
        'Get the file parameters.
        'Validate the Input raster name
        AddToMap = True
        ' Returns ET_Success or a message text. path, passed in here, is later given to
        ' ET_AddRasterLayerToMap when the raster is added to the map.
        rasterName = RasterTools.TempRasterManager.ETG_IsValidRasterName(sOutput, inText, path, ext, valError, AddToMap)

        ' Any exception ends the run with a message. The Finally block still releases mapDoc and
        ' tdapMap, including after the early Exit Sub returns.
        Try
            If rasterName <> ET_Success Then
                Dim Response As MsgBoxResult
                Response = MsgBox(rasterName)
                Exit Sub
            End If

            Dim theLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            theLayer = RasterTools.LayerQueries.ET_getLayer(sSAName)
            If theLayer Is Nothing Then Exit Sub

            Dim theFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            theFClass = theLayer.FeatureClass
            If theFClass Is Nothing Then Exit Sub

            Dim fieldname As String
            ' check_pg2 keeps Finish disabled while no field is selected, so SelectedIndex is at
            ' least 0 here.
            fieldname = Me.FieldsList.Items(Me.FieldsList.SelectedIndex).ToString
            Dim outCoords As String
            outCoords = Me.OutUnitCombo.Text


            Dim theGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            theGeoDataset = theFClass
            Dim SpRef As ESRI.ArcGIS.Geometry.ISpatialReference
            SpRef = theGeoDataset.SpatialReference
            Dim Factor_1 As Double
            ' The returned factor is inverted before use, and zero maps to 1 so nothing is divided
            ' by zero. For example, a factor of 4 becomes 0.25, and 0 becomes 1, which leaves
            ' values unscaled.
            Factor_1 = RasterTools.ArcGisHelpers.ET_ConvertAreaUnits(SpRef, outCoords)
            If Factor_1 <> 0 Then
                Factor_1 = 1 / Factor_1
            Else
                Factor_1 = 1
            End If

            Dim Msg As String
            Msg = String.Empty
            Dim frmResult As New RasterTools.ResultLogForm
            frmResult.Text = sAPPName
            Dim proceed As Boolean
            ' A False result means the run stops. The message ET_UserAbort filled in is shown in
            ' the result form, offset 20 pixels up and left of the wizard, and the wizard closes
            ' without computing anything.
            proceed = RasterTools.LookupTables2.ET_UserAbort(Msg, Nothing)
            If proceed = False Then
                frmResult.ResultLabel.Text = Msg

                frmResult.StartPosition = FormStartPosition.Manual
                frmResult.Left = Me.Left - 20
                frmResult.Top = Me.Top - 20
                frmResult.Owner = Me.Owner
                'Showing the new form modally with the class object as its owner will make
                'both the wizard dialog and the new form behave as a "Form Set"
                ' This way the wizard form acts as a parent form for our new form.
                Dim resp As System.Windows.Forms.DialogResult
                resp = frmResult.ShowDialog()
                frmResult.Dispose()

                Me.Close()
                ' Dispose of this form.
                Me.Finalize()
                Exit Sub
            End If

            'Write to Log file
            Dim sEntry As String
            sEntry = ET_starttime
            AddToMap = True
            Dim Success As Boolean
            ' Records the start entry before the calculation so the log brackets the run.
            Success = RasterTools.LogFile.ET_WriteLogEntry(sEntry, sAPPName, AddToMap)

            ' A Nothing result marks failure, and Msg may then carry the reason filled in by the
            ' call.
            Dim sGRF As ESRI.ArcGIS.Geodatabase.IRasterDataset2 = RasterTools.ModuleFlags.ETG_Densities(theFClass, sOutput, fieldname, cellsize, cutoff, Factor_1, Msg)

            Dim sFormat As String
            ' On success, the raster is added to the focus map, then a success entry and an
            ' end-time entry are logged; the end entry is written with an empty name and AddToMap
            ' False.
            If sGRF IsNot Nothing Then
                RasterTools.TempRasterManager.ET_AddRasterLayerToMap(path, sGRF, tdapMap)
                frmResult.ResultLabel.Text = ET_sucessMsg
                'Write to Log file
                sEntry = MsgSuccess
                AddToMap = True
                RasterTools.LogFile.ET_WriteLogEntry(sEntry, sAPPName, AddToMap)
                'Write to Log file
                sEntry = ET_endtime
                sFormat = ""
                AddToMap = False
                Success = RasterTools.LogFile.ET_WriteLogEntry(sEntry, sFormat, AddToMap)
            Else
                ' On failure, the label shows Msg when one was filled in and the generic failure
                ' text otherwise. The log gets the version string joined to Msg, followed by the
                ' end-time entry.
                If Msg = String.Empty Then
                    frmResult.ResultLabel.Text = ET_UnSuccessful
                Else
                    frmResult.ResultLabel.Text = Msg
                End If
                'Write to Log file
                sFormat = RasterTools.ArcGisHelpers.ET_GetVerString() & " - " & Msg
                AddToMap = True
                RasterTools.LogFile.ET_WriteLogEntry(sFormat, sAPPName, AddToMap)
                sFormat = ET_endtime
                sEntry = ""
                AddToMap = False
                RasterTools.LogFile.ET_WriteLogEntry(sFormat, sEntry, AddToMap)
            End If
            ' Unlike the abort path, the result form opens exactly over the wizard and shares its
            ' owner.
            frmResult.StartPosition = FormStartPosition.Manual
            frmResult.Left = Me.Left
            frmResult.Top = Me.Top
            frmResult.Owner = Me.Owner
            'Showing the new form modally with the class object as its owner will make
            'both the wizard dialog and the new form behave as a "Form Set"
            ' This way the wizard form acts as a parent form for our new form.
            Dim Response2 As System.Windows.Forms.DialogResult
            Response2 = frmResult.ShowDialog()
            frmResult.Dispose()

            Me.Close()
            ' Dispose of this form.
            Me.Finalize()
            Exit Sub
        Catch ex As Exception
            MsgBox(ex.Message, , ET_ErrMsg_DLGTitle)
            Exit Sub
        Finally
            Dim releaseObj As Object = mapDoc
            RasterTools.ArcGisHelpers.ET_ReleaseObject(releaseObj)
            releaseObj = tdapMap
            RasterTools.ArcGisHelpers.ET_ReleaseObject(releaseObj)
        End Try
    End Sub


    ''' <summary>
    ''' Shows the selected layer's coordinate units and reveals the output controls. It then refills
    ''' the field list and defaults through populateFields and rechecks whether Next may be enabled.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        Dim theLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        theLayer = RasterTools.LayerQueries.ET_getLayer(cmbLay.Text)
        Dim theGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim theFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        theFClass = theLayer.FeatureClass
        theGeoDataset = theFClass
        Dim SpRef As ESRI.ArcGIS.Geometry.ISpatialReference
        SpRef = theGeoDataset.SpatialReference
        UnitsLabel.Text = RasterTools.ArcGisHelpers.ET_GetCoordUnits(SpRef)

        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS1.Visible = True
        labS4.Visible = True
        cmbFormat.Visible = True

        populateFields(cmbLay.Text)
        'Check the page to see if the next button should be enabled
        CheckPg1()
    End Sub

    ''' <summary>
    ''' Lets the user choose the output raster name and sets the format list to match its type. An
    ''' unsuccessful dialog or an empty name clears the output box, which makes CheckPg1 disable
    ''' Next.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        Dim FileName As String
        Dim curLayerName As String = String.Empty
        Dim workingdir As String = String.Empty
        Dim fileLoc As String = String.Empty
        Dim layType As String = String.Empty
        Dim LayerOut As Boolean
        Try
            'Check to make sure an ouput file is selected.
            If Me.cmbLay.SelectedIndex < 0 Then
                Dim Response As MsgBoxResult
                Response = MsgBox(ET_ERRMsg_17, , ET_ErrMsg_DLGTitle)
                Exit Sub
            End If

            'Get the file parameters from the saveas dialog window.
            FileName = RasterTools.TempRasterManager.ETG_GetUserRasterName(ET_GridLayer, curLayerName, fileLoc, layType, LayerOut, workingdir, Me)
            'Set the text in the output textbox to the raster layer's filename
            If workingdir <> ET_Success Then
                txtResult.Text = String.Empty
            ElseIf FileName = String.Empty Then
                txtResult.Text = String.Empty
            ElseIf layType = ET_GridType Then
                txtResult.Text = FileName
                Me.cmbFormat.Items.Clear()
                Dim itmIndex As Integer = Me.cmbFormat.Items.Add(ET_GridFormat)
                Me.cmbFormat.Text = ET_GridFormat
            ElseIf layType = ET_IMGType Then
                txtResult.Text = FileName
                Me.cmbFormat.Items.Clear()
                Dim itmIndex As Integer = Me.cmbFormat.Items.Add(ET_IMGFormat)
                Me.cmbFormat.Text = ET_IMGFormat
            Else
                Me.cmbFormat.Items.Clear()
                Me.cmbFormat.Items.Add(ET_ERDAS)
                Me.cmbFormat.Items.Add(ET_Grid)
                Me.cmbFormat.Items.Add(ET_IMG)
                Dim curExt As String = FileName.Substring(Len(FileName) - 4)
                Dim chkExt As Integer = InStr(curExt, ".")
                If chkExt = 0 Then
                    txtResult.Text = RasterTools.TempRasterManager.ETG_ChangeRasterFormat(FileName, ET_ERDAS)
                    Me.cmbFormat.Text = ET_ERDAS
                Else
                    Me.cmbFormat.Text = layType
                    txtResult.Text = FileName
                End If
            End If
            'Check the page to see if the next button should be enabled.
            CheckPg1()
        Catch ex As Exception
            MsgBox(ex.Message, , ET_ErrMsg_DLGTitle)
        End Try

    End Sub

    ''' <summary>
    ''' Next is enabled only when an input layer is selected and an output name is filled in.
    ''' </summary>
    Private Sub CheckPg1()
        'Make sure a layer has been selected before letting the user go to the next page.
        If cmbLay.SelectedIndex < 0 Then
            WizardControl.CurrentPage.NextEnabled = False
        ElseIf txtResult.Text = String.Empty Then
            WizardControl.CurrentPage.NextEnabled = False
        Else
            WizardControl.CurrentPage.NextEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shared by both numeric boxes; NumberFilter decides which keystrokes to suppress.
    ''' </summary>
    Private Sub txtCellSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CellSizeBox.KeyPress, CutoffBox.KeyPress
        e.Handled = RasterTools.ArcGisHelpers.NumberFilter(CType(sender, System.Windows.Forms.TextBox), e.KeyChar, False)
    End Sub

    Private Sub txtCellSize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CellSizeBox.TextChanged, CutoffBox.TextChanged
        'Check the page to see if the next button needs to be enabled.
        check_pg2()
    End Sub

    Private Sub lstFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FieldsList.SelectedIndexChanged
        'Check the page to see if the next button needs to be enabled.
        check_pg2()
    End Sub
    ''' <summary>
    ''' Finish is enabled only when cell size and cutoff both parse as doubles greater than zero and
    ''' a field is selected. For example, "0" or "abc" in either box disables it, while "30" and
    ''' "200" with a field selected enable it.
    ''' </summary>
    Private Sub check_pg2()
        If CellSizeBox.Text = String.Empty Then
            WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        Else
            Dim cellVal As Double
            If Not Double.TryParse(CellSizeBox.Text, cellVal) OrElse cellVal <= 0 Then
                WizardControl.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
        End If
        Dim cutVal As Double
        If CutoffBox.Text = String.Empty Then
            WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        ElseIf Not Double.TryParse(CutoffBox.Text, cutVal) OrElse cutVal <= 0 Then
            WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If FieldsList.SelectedIndex < 0 Then
            WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        Else
            WizardControl.CurrentPage.FinishEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Fills the field list and sets the unit labels, default cell size, default cutoff and whether
    ''' the output-unit list is enabled for the named layer.
    ''' </summary>
    Private Sub populateFields(ByVal theLayerName As String)
        'Populate the fields combo box with the name of the input feature
        Dim theLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        theLayer = RasterTools.LayerQueries.ET_getLayer(theLayerName)

        Dim theFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        theFClass = theLayer.FeatureClass

        Dim theFields As ESRI.ArcGIS.Geodatabase.IFields
        Dim theField As ESRI.ArcGIS.Geodatabase.IField
        theFields = theFClass.Fields

        Me.FieldsList.Items.Clear()

        Dim theNewField As Integer
        For theNewField = 0 To theFields.FieldCount - 1
            theField = theFields.Field(theNewField)
            ' In the esriFieldType enumeration the values up to Double are SmallInteger, Integer,
            ' Single and Double, so only numeric fields are listed.
            If theField.Type <= ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble Then
                Me.FieldsList.Items.Add(theField.Name)
            End If
        Next

        'Get the diagonal dimension of the input feature layer
        Dim theGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        theGeoDataset = theFClass
        Dim theEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        theEnvelope = theGeoDataset.Extent
        Dim SpRef As ESRI.ArcGIS.Geometry.ISpatialReference
        SpRef = theGeoDataset.SpatialReference
        Dim coords As String
        coords = RasterTools.ArcGisHelpers.ET_GetCoordUnits(SpRef)
        UnitsLabel.Text = coords
        UnitsLabel2Field.Text = coords
        Me.CellSizeBox.Text = RasterTools.GridHelpers.ETG_GetDefaultCellSize(theFClass).ToString

        ' The default cutoff is the shorter extent side divided by 30, rounded by CInt. For
        ' example, a 9000 by 6000 extent gives 200. A shorter side under 15 rounds to 0, which
        ' check_pg2 rejects, so Finish stays off until a value is typed.
        Dim distance As Double
        If theEnvelope.Width > theEnvelope.Height Then
            distance = theEnvelope.Height / 30
        Else
            distance = theEnvelope.Width / 30
        End If
        Me.CutoffBox.Text = CInt(distance).ToString

        ' The uppercased units text is searched for the acre and foot words. If neither appears,
        ' the output is fixed to cells and the unit list is disabled.
        If InStr(1, UCase(coords), ET_AcreUnitWord, CompareMethod.Binary) > 0 Then
            OutUnitCombo.Enabled = True
        Else
            If InStr(1, UCase(coords), ET_FootUnitWord, CompareMethod.Binary) <= 0 Then
                OutUnitCombo.Text = ET_Cells
                OutUnitCombo.Enabled = False
            Else
                OutUnitCombo.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blocks typing so the format can only be picked from the list.
    ''' </summary>
    Private Sub cmdResultShape_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Any format change rewrites the output name to suit the chosen format.
    ''' </summary>
    Private Sub cmbLMF_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        Dim returnName As String
        returnName = RasterTools.TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
        txtResult.Text = returnName
    End Sub

    ''' <summary>
    ''' Blocks typing so the output unit can only be picked from the list.
    ''' </summary>
    Private Sub cmbOutUnit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles OutUnitCombo.KeyPress
        e.Handled = True
    End Sub

End Class
End Namespace
