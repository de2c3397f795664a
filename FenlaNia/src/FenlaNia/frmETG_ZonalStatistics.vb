' Drives a wizard dialog that takes a projected point, multipoint or breakline feature layer, a
' raster layer, an output feature class and a field prefix, then builds that feature class with
' ModuleFlags.ETG_Calculate and adds it to the focus map. The constructor fills both combo boxes.
' Selection handlers reveal the remaining controls and call finish2Enable, which enables Finish
' only once all three choices exist. Finish checks the input and writes log entries before the
' calculation, then shows a modal ResultLogForm and closes the dialog.
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_ZonalStatistics

    ''' <summary>
    ''' Output feature class details: full name, location path, base name, location category and
    ''' replace flag. cmdResultShape_Click fills them through ElevationTools.ET_Data, and
    ''' Wizard1_FinishClick reads them.
    ''' </summary>
    Private m_pFCDetails As ElevationTools.FCdetails

    Public Sub New()

        'Process Windows Messages
        Application.DoEvents()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Dim success As Boolean
        success = False
        Dim colSurfaces As New Collection
        ' ET_GetProjectedFL sets success to True when some layers were left out, which only
        ' triggers a warning below. Nothing and an empty collection both abort the setup.
        colSurfaces = LayerQueries.ET_GetProjectedFL(ET_Constants.FLMultipointPointBreakline, success)

        If colSurfaces Is Nothing Then
            Dim msgval As MsgBoxResult
            msgval = MsgBox("Cannot load a multipoint or a point layer with a specified projection.", MsgBoxStyle.OkOnly, "Surface Toolbox")
            ' On failure the constructor registers ToolHelpers.CloseOnLoad for the Load event and
            ' stops filling the combo boxes.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If success = True Then
            Dim msgval2 As MsgBoxResult
            msgval2 = MsgBox("Some multipoint or point layers cannot be loaded since they are represented only as individual layers referring to multiple files and have a specified projection. Please remove these layers from the map in order to make them available for selection.", MsgBoxStyle.OkOnly, Nothing)
        End If

        If colSurfaces.Count = 0 Then
            MsgBox("Cannot load a multipoint or a point layer with a specified projection.", MsgBoxStyle.OkOnly, "Surface Toolbox")
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        Dim i As Integer
        ' Collection is 1-based, so the loop runs from 1 to Count.
        For i = 1 To colSurfaces.Count
            Call cmbLay.Items.Add(colSurfaces.Item(i))
        Next i

        'Populate input dataset combo box
        Dim success2 As Integer
        success2 = 0
        ' colSurfaces is reused for the raster layers. success2 is an Integer, and any value above
        ' zero only produces a warning.
        colSurfaces = LayerQueries.ET_GfenlaNiaLayers(ET_Constants.URLSurfaceDataset, False, success2)
        If colSurfaces Is Nothing Then
            Dim msgval3 As MsgBoxResult
            msgval3 = MsgBox("Cannot load a multipoint or a point layer with a specified projection.", MsgBoxStyle.OkOnly, "Surface Toolbox")
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If success2 > 0 Then
            MsgBox("Some raster layers cannot be open since they are represented in different ways. Please remove these layers from the map in order to make them available for selection.", MsgBoxStyle.OkOnly, Nothing)
        End If

        If colSurfaces.Count = 0 Then
            Dim msgval5 As MsgBoxResult
            msgval5 = MsgBox("Cannot load a multipoint or a point layer with a specified projection.", MsgBoxStyle.OkOnly, "Surface Toolbox")
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        cmbRasterLay.Items.Clear()
        For i = 1 To colSurfaces.Count
            Call cmbRasterLay.Items.Add(colSurfaces.Item(i))
        Next i


        ' These titles and help text are set only when both combo boxes were filled, because each
        ' early Exit Sub above skips them.
        Me.Text = "Zonal statistics"
        MainWizard.HelpTitle = "Zonal statistics"
        ResultPage.HelpText = "Please use the buttons from the dialog to set the input parameters or user the help within the respective combo box to get more information on how to use the dialog."

    End Sub

    Private Sub frmETG_ZonalStatistics_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim KeyCode As Keys = e.KeyCode

        Select Case KeyCode

            Case Keys.F1

                ' The help topic is addressed by prefixing "#" to HIDZonalStatistics, the same as
                ' in Wizard1_HelpClick.
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "#" & ET_Constants.HIDZonalStatistics)

        End Select

    End Sub

    Private Sub Wizard1_HelpClick() Handles MainWizard.HelpClick

        Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "#" & ET_Constants.HIDZonalStatistics)

    End Sub

    Private Sub Wizard1_CancelClick() Handles MainWizard.CancelClick

        Dim msgAns As MsgBoxResult
        ' Cancel asks for confirmation. Answering No leaves the dialog open with its selections
        ' intact.
        msgAns = MsgBox(ET_Constants.c_strDialogClose, MsgBoxStyle.Question + MsgBoxStyle.YesNo, ET_Constants.c_strDialogCancel)
        If msgAns = MsgBoxResult.No Then Exit Sub

        Call Me.Close()

    End Sub

    Private Sub Wizard1_OnMoveNext(ByVal Page As ETwizard.WizardPage) Handles MainWizard.OnMoveNext

    End Sub

    Private Sub Wizard1_FinishClick() Handles MainWizard.FinishClick

        'Get the document, focus map and application
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        pApp = ElevationTools.MxApplication

        'Get document and focus map
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        pMxDoc = pApp.Document
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        pMap = pMxDoc.FocusMap

        'Declare and assign variables
        Dim sFormCaption As String
        sFormCaption = Me.Text
        Dim sInputLay As String
        sInputLay = Me.cmbLay.Text
        Dim sRasterDatasetName As String
        ' This holds the output feature class full name chosen in cmdResultShape_Click, and it is
        ' passed to ETG_Calculate as its third argument.
        sRasterDatasetName = m_pFCDetails.fullName

        'Create new FC 
        Dim pOutputFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        pOutputFC = Nothing

        Try

            'Get the surface layer and get enough information to create a data access model
            Dim pInputFL As ESRI.ArcGIS.Carto.IFeatureLayer = LayerQueries.ET_getLayer(sInputLay)
            ' A missing layer, feature class or raster dataset ends Finish without any message,
            ' but the Finally block still runs.
            If pInputFL Is Nothing Then Exit Sub
            Dim pInpFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = pInputFL.FeatureClass
            If pInpFC Is Nothing Then Exit Sub

            'Get the raster layer
            Dim tmpRaster As String = cmbRasterLay.Text
            Dim pRasterLayer As ESRI.ArcGIS.Carto.IRasterLayer = LayerQueries.ET_GetRasterLayer(tmpRaster)
            If pRasterLayer Is Nothing Then Exit Sub
            Dim pRasterDS As ESRI.ArcGIS.Geodatabase.IRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
            If pRasterDS Is Nothing Then Exit Sub

            'Delete existing output fc
            If m_pFCDetails.classReplace Then
                Dim bSucc1 As Boolean
                bSucc1 = ElevationTools.ET_DeleteFC(m_pFCDetails.locationPath, m_pFCDetails.baseName, m_pFCDetails.locationCategory)
                If bSucc1 = False Then
                    MainWizard.labDescription.Text = "Objects from the existing " & m_pFCDetails.fullName & " feature class are selected. However these objects cannot be removed since the old feature class is open in ArcMap. Remove the feature class from the map and delete it from disk before running this tool."
                    MainWizard.labDescription.ForeColor = Color.Red
                    txtResult.Text = ""
                    Exit Sub
                End If
            End If

            Dim strErr As String = String.Empty

            'Create status form and specify appearance properties
            Dim statForm As ResultLogForm = New ResultLogForm
            statForm.Text = sFormCaption

            'Check the input feature class
            If LookupTables2.ETG_InputCheck(pInpFC, strErr, Nothing) = False Then

                statForm.ResultLabel.Text = strErr
                statForm.StartPosition = FormStartPosition.Manual
                statForm.Left = Me.Left - 20
                statForm.Top = Me.Top - 20
                statForm.Owner = Me.Owner
                Dim dlgAns As DialogResult
                dlgAns = statForm.ShowDialog
                statForm.Dispose()
                Call Me.Close()
                MyBase.Finalize()
                Exit Sub
            End If

            'Write first entry in log file
            LogFile.ET_WriteLogEntry(ET_Constants.c_strLogfileCreatedBy, sFormCaption, True)

            'Do basic input check and write log entry
            If LookupTables2.ETG_Input(LookupTables2.ETG_Percent(100, pInpFC.FeatureCount(Nothing))) = False Then
                Dim s As Boolean = ArcGisHelpers.ETG_SubTitle(sFormCaption)
                LogFile.ET_WriteLogEntry(ET_Constants.c_strLogfileEnd, sFormCaption, True)
                Me.Close()
                MyBase.Finalize()
                Exit Sub
            End If

            'Create the output feature class
            Dim sPrefix As String = PrefixTextBox.Text
            ' ETG_Calculate returns Nothing on failure and may leave an explanation in strErr.
            pOutputFC = ModuleFlags.ETG_Calculate(pInpFC, pRasterDS, sRasterDatasetName, sPrefix, strErr)

            If Not (pOutputFC Is Nothing) Then

                'Add the feature class to the map
                LayerQueries.ET_AddLayerToMap(pOutputFC, pMap)

                'Show message that finished ok
                statForm.ResultLabel.Text = ET_Constants.c_strDialogSuccess
                LogFile.ET_WriteLogEntry(ET_Constants.c_strLogfileSuccess, sFormCaption, True)
                LogFile.ET_WriteLogEntry(ET_Constants.c_strInsertBlankLine, "", False)

            Else

                ' An empty strErr gets a generic message, so the result form never shows a blank
                ' label.
                If strErr = String.Empty Then
                    statForm.ResultLabel.Text = "The output feature class could not be created."
                Else
                    statForm.ResultLabel.Text = strErr
                End If

                ' The failure log line is the version string, the c_blanc2 separator and strErr,
                ' followed by a blank line.
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ET_Constants.c_blanc2 & strErr, sFormCaption, True)
                LogFile.ET_WriteLogEntry(ET_Constants.c_strInsertBlankLine, "", False)
            End If

            ' Success and failure share this path. The result form opens modally at the dialog's
            ' own position, and the dialog closes once it is dismissed.
            statForm.StartPosition = FormStartPosition.Manual
            statForm.Left = Me.Left
            statForm.Top = Me.Top
            statForm.Owner = Me.Owner
            Dim msgAns As DialogResult
            msgAns = statForm.ShowDialog
            statForm.Dispose()
            Call Me.Close()
            MyBase.Finalize()
            Exit Sub

        Catch ex As Exception
            ' Exceptions are reported in a message box titled with the form caption. The dialog is
            ' not closed in that case.
            LogFile.ET_WriteLogEntry(ET_Constants.c_strLogfileEnd, sFormCaption, True)
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, sFormCaption)
        Finally
            ' Finally runs on every exit from the Try, including each Exit Sub, so these
            ' references are always released. The Catch reports any exception in a message box and
            ' writes an end entry in the log.
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Sub

    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged

        ' Choosing an input layer reveals the output, raster and prefix controls, which stay
        ' hidden until then.
        Me.labS1.Visible = True
        Me.txtResult.Visible = True
        Me.cmdResultShape.Visible = True
        Me.labTIN.Visible = True
        Me.cmbRasterLay.Visible = True
        Me.PrefixTextBox.Visible = True
        Me.PrefixLabel.Visible = True
        Call finish2Enable()

    End Sub

    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click

        'Make sure that data are selected
        Dim nIndex As Integer
        nIndex = cmbLay.SelectedIndex
        ' The output can only be chosen after an input layer is selected. Without one, a prompt is
        ' shown and m_pFCDetails is left untouched.
        If nIndex < 0 Then
            Dim msgval As MsgBoxResult
            msgval = MsgBox("Please select an input data set.", MsgBoxStyle.OkOnly, "Surface Toolbox")
            Exit Sub
        End If

        ' ET_Data receives m_pFCDetails and this form. Only when it returns True does txtResult
        ' show the full name; otherwise the text is emptied, which disables Finish.
        If ElevationTools.ET_Data(ET_Constants.appETG_Zonal, m_pFCDetails, Me) = True Then
            txtResult.Text = m_pFCDetails.fullName
        Else
            txtResult.Text = String.Empty
        End If

        Call finish2Enable()
    End Sub

    ''' <summary>
    ''' Finish is enabled only when an input layer is selected, txtResult is not empty and a raster
    ''' layer is selected. For example, with input index 0, an output name entered and raster index
    ''' -1, Finish stays disabled.
    ''' </summary>
    Private Sub finish2Enable()

        'Get current indexes
        Dim nIndex As Integer
        nIndex = cmbLay.SelectedIndex

        If nIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
        ElseIf txtResult.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
        ElseIf cmbRasterLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
        Else
            MainWizard.CurrentPage.FinishEnabled = True
        End If

    End Sub


    Private Sub cmbRasterLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRasterLay.SelectedIndexChanged
        ' Changing the raster layer re-evaluates the Finish state, just as the other two inputs
        ' do.
        finish2Enable()
    End Sub
End Class
End Namespace
