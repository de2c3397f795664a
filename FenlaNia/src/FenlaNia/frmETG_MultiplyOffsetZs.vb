' Wizard form that runs a Z-value multiply on a Z-aware feature layer chosen from the current map
' and adds the resulting feature class to that map. The constructor fills the layer list and uses
' the mode string it is given to set the captions, help text and help page. The same string is
' passed on to ZValueProcessing.ETS_MultiplyOffsetZs. The shared file field is filled when the
' user picks an output path and is read again at Finish. CheckFinishButtonEnabled keeps Finish
' disabled until a layer, an output path and a numeric offset are all present. Finish may delete
' an existing output, checks the input, runs the tool, writes log entries, shows a result dialog
' and then closes the form.
Namespace FenlaNia
Public Class frmETG_MultiplyOffsetZs

#Region "Class level variable declarations"

    ''' <summary>
    ''' Holds the output feature class details returned by ETS_GetOutputFC in cmdResultShape_Click.
    ''' Finish reads fullName, classReplace and the location fields from it. Finish is only enabled
    ''' while txtResult is non-empty, and this code sets txtResult only from file.fullName.
    ''' </summary>
    Dim file As RasterTools.ElevationTools.FCdetails
    ''' <summary>
    ''' Mode string passed to the constructor. It is compared with localized resource strings, so
    ''' the caller must pass exactly the text for Multiply_Area_Zs or Multiply_Offset_Zs. If it
    ''' matches neither, the labels keep their designer values and F1 and Help do nothing.
    ''' </summary>
    Dim m_MultiplyType As String


#End Region

#Region "Constructor"

    ''' <summary>
    ''' DoEvents lets pending window messages run before the designer controls are built.
    ''' </summary>
    Public Sub New(ByVal sFun As String)

        System.Windows.Forms.Application.DoEvents()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_MultiplyType = sFun

        'Initialize labels and comboboxes
        Dim nCount As Integer
        Dim layers As New Collection
        'Add the names of the current Feature layer in TOC
        layers = RasterTools.LayerQueries.ET_GetZMFeatureLayers(ETSCommonApp.ET.modLayerProcess.ETG_PolygonLayer)
        ' A Nothing result and an empty collection are handled the same way. A constructor cannot
        ' cancel creation, so CloseOnLoad is hooked to Load to close the form as soon as it is
        ' shown. The combo box and labels stay unset.
        If layers Is Nothing Then
            MsgBox(ETSCommonApp.gResourceManager.GetString("No_Z_Aware_Layers_in_Current_Map"), , ETSCommonApp.gResourceManager.GetString("Multiply_Offset_Zs"))
            AddHandler Me.Load, AddressOf RasterTools.ToolHelpers.CloseOnLoad
            Exit Sub 'No Z-aware layer in the map
        Else
            If layers.Count = 0 Then ' No 3D feature layers available
                MsgBox(ETSCommonApp.gResourceManager.GetString("No_Z_Aware_Layers_in_Current_Map"), , ETSCommonApp.gResourceManager.GetString("Multiply_Offset_Zs"))
                AddHandler Me.Load, AddressOf RasterTools.ToolHelpers.CloseOnLoad
                Exit Sub
            End If
        End If

        ' A VB Collection is 1-based, so the loop runs from 1 through Count inclusive.
        For nCount = 1 To layers.Count
            Me.cmbLay.Items.Add(layers(nCount))
        Next

        ' The area mode and the offset mode differ only in the offset label, the window title and
        ' the help text. The window title is later reused as the log and dialog caption.
        If m_MultiplyType = ETSCommonApp.gResourceManager.GetString("Multiply_Area_Zs") Then
            'The following labels will change according to the new tool selected
            Me.labOffset.Text = ETSCommonApp.gResourceManager.GetString("Area_Offset")
            Me.Text = ETSCommonApp.gResourceManager.GetString("Multiply_Area_Zs")

            'The following help screen labels will change according to the new tool selected
            Me.MainWizard.HelpTitle = ETSCommonApp.gResourceManager.GetString("Multiply_Area_Zs")
            Me.FirstPage.HelpText = ETSCommonApp.gResourceManager.GetString("This_tool_will_multiply_the_Z_values_of_z_aware_polylines_or_polygons_by_the_giv")
        ElseIf m_MultiplyType = ETSCommonApp.gResourceManager.GetString("Multiply_Offset_Zs") Then
            Me.labOffset.Text = ETSCommonApp.gResourceManager.GetString("Offset")
            Me.Text = ETSCommonApp.gResourceManager.GetString("Multiply_Offset_Zs")

            Me.MainWizard.HelpTitle = ETSCommonApp.gResourceManager.GetString("Multiply_Offset_Zs")
            Me.FirstPage.HelpText = ETSCommonApp.gResourceManager.GetString("This_tool_will_multiply_the_Z_values_by_the_given_offset_value")
        End If
    End Sub

#End Region

#Region "Form Event Procedures"

    ''' <summary>
    ''' F1 opens the same mode-specific help page as the wizard's Help button.
    ''' </summary>
    Private Sub frmETG_MultiplyOffsetZs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                If (m_MultiplyType = ETSCommonApp.gResourceManager.GetString("Multiply_Area_Zs")) Then
                    RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETSCommonApp.gResourceManager.GetString("HLP_MultiplyAreaZs_htm"))

                ElseIf (m_MultiplyType = ETSCommonApp.gResourceManager.GetString("Multiply_Offset_Zs")) Then
                    RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETSCommonApp.gResourceManager.GetString("HLP_MultiplyOffsetZs_htm"))

                End If

        End Select
    End Sub

    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        If (m_MultiplyType = ETSCommonApp.gResourceManager.GetString("Multiply_Area_Zs")) Then
            RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETSCommonApp.gResourceManager.GetString("HLP_MultiplyAreaZs_htm"))

        ElseIf (m_MultiplyType = ETSCommonApp.gResourceManager.GetString("Multiply_Offset_Zs")) Then
            RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETSCommonApp.gResourceManager.GetString("HLP_MultiplyOffsetZs_htm"))

        End If

    End Sub

    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        Dim reply As MsgBoxResult

        ' Cancel closes the form only after a Yes answer; No leaves the wizard open as it was.
        reply = MsgBox(ETSCommonApp.gResourceManager.GetString("Close_Message__do_you_wish_to_close_ETS_G_"), _
                    MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ETSCommonApp.gResourceManager.GetString("Close_Enhanced_Terrain_Surfacing_Generalization_"))
        If reply = MsgBoxResult.Yes Then
            Me.Close()
        End If

    End Sub

    Private Sub MainWizard_OnMoveNext(ByVal SelectedPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        'Run code every time the user moves forward through the wizard
        'None necessary

    End Sub

    ''' <summary>
    ''' Finish collects the inputs before the Try block, so a failing layer lookup there is not
    ''' handled by the Catch below.
    ''' </summary>
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim filter_fc As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim filter_layer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pMap As ESRI.ArcGIS.Carto.IMap

        '========== get the value to variable from form ===========
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = CType(RasterTools.ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)

        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        pMxDoc = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        pMap = pMxDoc.FocusMap 'current map view in TOC

        ' The form title set by the constructor serves as the process name for log entries and
        ' dialog captions.
        Dim sape As String = Me.Text    ' Short application process entry 
        Dim offset_inFC As String = Me.cmbLay.Text
        filter_layer = RasterTools.LayerQueries.ET_getLayer(offset_inFC)
        filter_fc = filter_layer.FeatureClass
        Dim outputLayer As String = file.fullName
        Dim outputLyr As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        '==========================================================
        Try

            'if the output layer exists in the map, then need to remove it first
            '-------------------------------------------------

            If file.classReplace Then
                ' When the chosen output is marked for replacement, the existing class is deleted
                ' first. On failure the wizard shows a red message and clears the output path, and
                ' nothing is processed.
                Dim removedFC As Boolean
                removedFC = RasterTools.ElevationTools.ET_DeleteFC(file.locationPath, file.baseName, file.locationCategory)
                If removedFC = False Then
                    Me.MainWizard.labDescription.Text = ETSCommonApp.gResourceManager.GetString("Unable_to_remove__") & file.fullName & ETSCommonApp.gResourceManager.GetString("FenlaNia_was_unable_to_delete_the_feature_class_Be_sure_to_close_all_tables_and_m")
                    Me.MainWizard.labDescription.ForeColor = System.Drawing.Color.Red
                    Me.txtResult.Text = ""

                    Exit Sub
                End If
            End If

            '-------------------------------------------------
            'get parameter from the form interface
            '-------------------------------------------------
            Dim noffset As Double
            ' CheckFinishButtonEnabled has already required IsNumeric. If CDbl still fails, the
            ' Catch below logs the error and the form stays open.
            noffset = CDbl(Me.OffsetTextBox.Text)

            '--------------------------------------------------------
            '-----------------Open wait to process----------------
            Dim dw As RasterTools.ResultLogForm
            Dim sMess As String = String.Empty
            Dim DialogRst As System.Windows.Forms.DialogResult
            dw = New RasterTools.ResultLogForm
            dw.Text = sape
            ' If ET_CheckforDisplay returns False, its message in sMess is shown in the result
            ' dialog and the form closes without running the tool. That dialog is placed 20 pixels
            ' up and left of the wizard.
            Dim bshow As Boolean = RasterTools.LookupTables2.ET_CheckforDisplay(filter_fc, sMess, Nothing)
            If bshow = False Then
                dw.ResultLabel.Text = sMess

                dw.StartPosition = FormStartPosition.Manual
                dw.Left = Me.Left - 20
                dw.Top = Me.Top - 20
                dw.Owner = Me.Owner

                DialogRst = dw.ShowDialog()
                dw.Dispose()
                Me.Close()
                Finalize() 'Force it to call the Class Finalize method.
                Exit Sub
            End If

            '--------------------------------------------------------
            Dim numrec As Integer = filter_fc.FeatureCount(Nothing)
            Dim sMessage As String
            Dim bEscapePress As Boolean
            Dim blog As Boolean
            RasterTools.LogFile.ET_WriteLogEntry(ETSCommonApp.gResourceManager.GetString("Begin_Process_Message"), sape, True)
            ' When ET_CheckNumofFeature rejects the feature count, a "no items needed to process"
            ' entry is logged and the form closes. No result dialog is shown in this case.
            If RasterTools.LookupTables2.ET_CheckNumofFeature(numrec) = False Then

                bEscapePress = RasterTools.ArcGisHelpers.ET_GP_EscapeKeyPress(sape)
                sMessage = ETSCommonApp.gResourceManager.GetString("Process_Finished_Successfully___No_items_needed_to_process")
                blog = RasterTools.LogFile.ET_WriteLogEntry(sMessage, sape, True)
                dw.Dispose()

                Me.Close()
                Finalize() 'Force it to call the Class Finalize method.
                Exit Sub
            End If

            ' If things have gotten to here then it is time to run the tool. 
            outputLyr = RasterTools.ZValueProcessing.ETS_MultiplyOffsetZs(filter_fc, outputLayer, m_MultiplyType, noffset)
            '------------------------------------------------------------------------- 
            'If the feature class exists Show a message that it was successful and adds the Feature
            ' Class Name to the TOC. Close the form and write the completion message to the log file 
            If outputLyr IsNot Nothing Then

                ' A non-Nothing result is treated as success. The new class is added to the focus
                ' map, then a creation entry and a finish entry are logged.
                RasterTools.LayerQueries.ET_AddLayerToMap(outputLyr, pMap)
                dw.ResultLabel.Text = ETSCommonApp.gResourceManager.GetString("Process_Completed_Successfully")
                blog = RasterTools.LogFile.ET_WriteLogEntry(ETSCommonApp.gResourceManager.GetString("Feature_class_created___"), sape, True)
                RasterTools.LogFile.ET_WriteLogEntry(ETSCommonApp.gResourceManager.GetString("Finished__") & sape & ETSCommonApp.gResourceManager.GetString("______"), "", False)

            Else 'Else if there is a problem write the error message that was captured
                ' sMess can only hold text from the earlier ET_CheckforDisplay call. If it is
                ' empty, a generic partial-failure message is shown instead.
                If sMess = String.Empty Then
                    dw.ResultLabel.Text = ETSCommonApp.gResourceManager.GetString("Errors_encountered_during_this_process__Not_all_features_could_be_processed_")
                Else
                    dw.ResultLabel.Text = sMess
                End If
                blog = RasterTools.LogFile.ET_WriteLogEntry(RasterTools.ArcGisHelpers.ET_GetVerString() & ETSCommonApp.gResourceManager.GetString("________Error__") & sMess, sape, True)
                blog = RasterTools.LogFile.ET_WriteLogEntry(ETSCommonApp.gResourceManager.GetString("Finished__") & sape & ETSCommonApp.gResourceManager.GetString("______"), "", False)
            End If

            ' The result dialog opens at the wizard's own position and takes the wizard's owner.
            ' The wizard is closed as soon as the dialog is dismissed.
            dw.StartPosition = FormStartPosition.Manual
            dw.Left = Me.Left
            dw.Top = Me.Top
            dw.Owner = Me.Owner

            DialogRst = dw.ShowDialog()
            dw.Dispose()
            Me.Close()
            Finalize() 'Force it to call the Class Finalize method.

        Catch ex As System.Exception
            ' Any exception is logged and shown, and the form stays open so the user can change
            ' inputs and retry.
            RasterTools.LogFile.ET_WriteLogEntry(ex.Message, sape, True)
            MsgBox(ex.Message, , sape)

        Finally
            'freeing com object
            RasterTools.ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ' The Finally block also runs on every Exit Sub inside the Try. The document and map
            ' COM references are therefore released on each early close as well as on normal
            ' completion.
            RasterTools.ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try
    End Sub

#End Region

#Region "Interface Event Procedures"
    ''' <summary>
    ''' The output and offset controls stay hidden until a layer is selected.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        labS1.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        labOffset.Visible = True
        OffsetTextBox.Visible = True
        Call CheckFinishButtonEnabled()
    End Sub

    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        ' An output path is only requested once an input layer is chosen.
        If cmbLay.SelectedIndex < 0 Then
            Dim reply As MsgBoxResult
            reply = MsgBox(ETSCommonApp.gResourceManager.GetString("Select_an_input_layer_to_filter_"), , ETSCommonApp.gResourceManager.GetString("Enhanced_Terrain_Surfacing_Generalization_"))
            Exit Sub
        End If

        'get output full path
        If RasterTools.ElevationTools.ETS_GetOutputFC(ETSCommonApp.ET.m_strings.ET_WORKSPACE_FILTER_NAME, file, Me) = True Then
            txtResult.Text = file.fullName
        Else
            txtResult.Text = String.Empty
        End If

        CheckFinishButtonEnabled()
    End Sub
    ''' <summary>
    ''' Checks run in order, and the first missing input disables Finish. Example: layer selected,
    ''' path set, offset "abc" gives Finish disabled; changing the offset to "2.5" enables it.
    ''' </summary>
    Private Sub CheckFinishButtonEnabled()
        With Me.MainWizard
            If cmbLay.SelectedIndex < 0 Then
                .CurrentPage.FinishEnabled = False
                Exit Sub
            End If

            If txtResult.Text = String.Empty Then
                .CurrentPage.FinishEnabled = False
                Exit Sub
            End If

            If Not IsNumeric(OffsetTextBox.Text) Then
                .CurrentPage.FinishEnabled = False
                Exit Sub
            End If

            .CurrentPage.FinishEnabled = True
        End With
    End Sub

    ''' <summary>
    ''' Re-evaluated on each keystroke, so Finish follows whether the offset text is numeric.
    ''' </summary>
    Private Sub OffsetTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OffsetTextBox.TextChanged
        CheckFinishButtonEnabled()
    End Sub


#End Region

End Class
End Namespace
