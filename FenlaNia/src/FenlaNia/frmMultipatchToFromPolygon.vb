' Runs a wizard that converts between polygon and multipatch feature classes, or builds 3D polygon
' characteristics against a surface; the constructor's function string picks which one. The
' constructor fills a polygon layer list and, for the two surface-based modes, a TIN layer list,
' closing the form with a message when either list is unavailable. The user picks layers and an
' output feature class; the save dialog fills m_FCdetails, and FinishEnabled allows Finish only
' once every needed choice is made. Finish deletes the old output when replacing, tests the input
' and logs the start, then passes the input to a converter chosen by mode and surface type. It
' adds the result to the focus map and reports the outcome in a ResultLogForm before closing.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
Public Class frmMultipatchToFromPolygon
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Name:          FenlaNia_MultiPatchToFromPolygon
    'Parameters:    sFun
    'Description:   Allows user to create a Multipatch or polygon
    'Calls:         Multiple
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private m_FCdetails As ElevationTools.FCdetails
    ''' <summary>
    ''' Mode selector set once in the constructor and compared against gstrMULTIPATCHFROMPOLYGON,
    ''' gstrPOLYGONFROMMULTIPATCH and gstrPOLYGON3D everywhere. Any other value leaves both lists
    ''' empty and the title unchanged, makes the help handlers do nothing, and leaves pResultFC as
    ''' Nothing at Finish.
    ''' </summary>
    Private m_strFunction As String
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Constructor procedure
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New(ByVal sFun As String)

        ' Lets pending Windows messages be processed before the form's controls are built.
        Application.DoEvents()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must be stored before the mode branches below compare it; the help, selection and Finish
        ' handlers read it later as well.
        m_strFunction = sFun
        ' CreateMultipatchFromPolygon
        Dim pColl As Collection
        Dim index As Integer
        Dim bProjected As Boolean
        ' The flag starts False, so the warning below appears only when ET_GetProjectedFL sets it
        ' to True.
        bProjected = False

        ' This mode needs only the polygon list; the other two modes also fill the surface list
        ' from the TIN layers.
        If m_strFunction = gstrMULTIPATCHFROMPOLYGON Then
            'Polygon Select box
            pColl = LayerQueries.ET_GetProjectedFL("", bProjected)
            ' A Nothing collection and an empty one get the same message. Close followed by Exit
            ' Sub stops the constructor, so no list, title or help text is set up.
            If pColl Is Nothing Then
                MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                Close()
                Exit Sub
            Else
                If bProjected Then
                    MsgBox("Map is not projected, calculations will be done in geographic coordinate system.")
                End If
                If pColl.Count = 0 Then
                    MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                    Close()
                    Exit Sub
                Else
                    'Adding Feature Layers in the combobox
                    For index = 1 To pColl.Count
                        ' VB Collection items are 1-based, so the loop runs from 1 to Count
                        ' inclusive.
                        LayerComboBox.Items.Add(pColl.Item(index))
                    Next index
                    ' Only this mode changes the heading label; the other modes keep the
                    ' designer's text.
                    LayerHeadingLabel.Text = "Select Planar Polygon Layer:"

                    Me.Text = gstrMULTIPATCHFROMPOLYGON
                    MainWizard.HelpTitle = gstrMULTIPATCHFROMPOLYGON

                    DetailsPage.HelpText = "Final Result"
                End If
            End If

            'CreatePolygonFromMultiPatch
        ElseIf m_strFunction = gstrPOLYGONFROMMULTIPATCH Then

            'Polygon Select box
            pColl = LayerQueries.ET_GetProjectedFL("", bProjected)
            If pColl Is Nothing Then
                MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                Close()
                Exit Sub
            Else
                If bProjected Then
                    MsgBox("Map is not projected, calculations will be done in geographic coordinate system.")
                End If
                If pColl.Count = 0 Then
                    MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                    Close()
                    Exit Sub
                Else
                    'Adding Feature Layers in the combobox
                    For index = 1 To pColl.Count
                        LayerComboBox.Items.Add(pColl.Item(index))
                    Next index
                End If
            End If

            Dim count As Integer
            ' The count argument is filled by the call. A nonzero count shows gstrNoTINLayers but
            ' does not stop the form. For example, with count 2 and one layer in pColl, the
            ' message appears and the list still receives that one layer.
            pColl = LayerQueries.ET_GfenlaNiaLayers("TIN", False, count)
            If pColl Is Nothing Then
                MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                Close()
                Exit Sub
            Else
                If count > 0 Then
                    MsgBox(gstrNoTINLayers)
                End If
                If pColl.Count = 0 Then
                    MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                    Close()
                    Exit Sub
                Else
                    'Adding Surface Layers in the combobox
                    TinLayerComboBox.Items.Clear()
                    For index = 1 To pColl.Count
                        TinLayerComboBox.Items.Add(pColl.Item(index))
                    Next index

                    Me.Text = gstrPOLYGONFROMMULTIPATCH
                    MainWizard.HelpTitle = gstrPOLYGONFROMMULTIPATCH

                    DetailsPage.HelpText = "Final Result"
                End If
            End If

            'Polygon3DCentroid
        ElseIf m_strFunction = gstrPOLYGON3D Then

            'Polygon Select box
            pColl = LayerQueries.ET_GetProjectedFL("", bProjected)
            If pColl Is Nothing Then
                MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                Close()
                Exit Sub
            Else
                If bProjected Then
                    MsgBox("Map is not projected, calculations will be done in geographic coordinate system.")
                End If
                If pColl.Count = 0 Then
                    MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                    Close()
                    Exit Sub
                Else
                    'Adding Feature Layers in the combobox
                    For index = 1 To pColl.Count
                        LayerComboBox.Items.Add(pColl.Item(index))
                    Next index
                End If
            End If

            Dim count As Integer
            pColl = LayerQueries.ET_GfenlaNiaLayers("TIN", False, count)
            If pColl Is Nothing Then
                MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                Close()
                Exit Sub
            Else
                If count > 0 Then
                    MsgBox(gstrNoTINLayers)
                End If
                If pColl.Count = 0 Then
                    MsgBox(gstrNOSuitableFL, MsgBoxStyle.OkOnly, "")
                    Close()
                    Exit Sub
                Else
                    'Adding Surface Layers in the combobox
                    TinLayerComboBox.Items.Clear()
                    For index = 1 To pColl.Count
                        TinLayerComboBox.Items.Add(pColl.Item(index))
                    Next index

                    Me.Text = gstrPOLYGON3D
                    MainWizard.HelpTitle = gstrPOLYGON3D

                    DetailsPage.HelpText = "Final Result"
                End If
            End If
        End If
    End Sub

    Private Sub frmMultipatchToFromPolygon_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Name:          URL link to specific help topic
        'Parameters:    Keys, form handle
        'Description:   Launch Help Topic
        'Calls:         ET_ShowHelp
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                ' Each help topic is tied to one mode constant. F1 with an unknown mode opens
                ' nothing.
                If m_strFunction = gstrMULTIPATCHFROMPOLYGON Then HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "mc_multipatchfrompolygon.htm")
                If m_strFunction = gstrPOLYGONFROMMULTIPATCH Then HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "pp_polyfrommp.htm")
                If m_strFunction = gstrPOLYGON3D Then HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "pm_ptsto3dpoly.htm")
        End Select
    End Sub
    Private Sub MainWizard_HelpButtonClicked() Handles MainWizard.HelpClick
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Name:          URL link to specific help topic
        'Parameters:    
        'Description:   Launch Help Topic
        'Calls:         ET_ShowHelp
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If m_strFunction = gstrMULTIPATCHFROMPOLYGON Then HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "mc_multipatchfrompolygon.htm")
        If m_strFunction = gstrPOLYGONFROMMULTIPATCH Then HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "pp_polyfrommp.htm")
        If m_strFunction = gstrPOLYGON3D Then HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "pm_ptsto3dpoly.htm")
    End Sub
    Private Sub MainWizard_CancelButtonClicked() Handles MainWizard.CancelClick
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Name:          Wizard cancel button
        'Parameters:    none
        'Description:   popup Msgbox asking if you want to cancel
        'Calls:         Msgbox
        'Called by:     clickEvent of Cancel button
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim answer As Microsoft.VisualBasic.MsgBoxResult
        ' Only a Yes answer closes the wizard; No leaves every selection as it was.
        answer = MsgBox(gstrWizardCancelMsg, vbQuestion + vbYesNo, gstrWizardCancelTitle)
        If answer = vbYes Then
            Close()
        End If
    End Sub
    ''' <summary>
    ''' The handler is empty, so moving to another page runs no checks; all Finish gating is done in
    ''' FinishEnabled.
    ''' </summary>
    Private Sub MainWizard_OnMoveNext(ByVal NewPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' OnMoveNext Event would occur when user click the next button
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    End Sub
    Private Sub MainWizard_FinishButtonClick() Handles MainWizard.FinishClick
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Name:          FenlaNia_MultipachFromToPolygon
        'Calls:         Multiple
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pMap As ESRI.ArcGIS.Carto.IMap

        ' The result layer is added to the focus map of the current ArcMap document; pDoc and pMap
        ' are released in the Finally block.
        pApp = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        pDoc = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        pMap = pDoc.FocusMap

        Dim pResultFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim titleText As String
        Dim resultName As String
        Dim inputFLClass As String

        titleText = Me.Text
        inputFLClass = LayerComboBox.Text
        ' The output name comes from m_FCdetails, which the save dialog in cmdResultShape_Click
        ' fills. Finish is enabled only after txtResult holds that name.
        resultName = Me.m_FCdetails.fullName
        pResultFC = Nothing
        Dim pFLTesting As ResultLogForm = Nothing

        Try
            ' When the user chose to replace an existing class, it is deleted before any
            ' processing. If the delete fails, the error is shown in red, the result box is
            ' cleared and the wizard stays open.
            If Me.m_FCdetails.classReplace = True Then
                ' Try to delete the FC.
                If ElevationTools.ET_DeleteFC(Me.m_FCdetails.locationPath, Me.m_FCdetails.baseName, Me.m_FCdetails.locationCategory) Then
                Else 'delete was not successful
                    Me.MainWizard.labDescription.Text = gstrREPLACEERROR1 & Me.m_FCdetails.fullName & gstrREPLACEERROR2
                    Me.MainWizard.labDescription.ForeColor = System.Drawing.Color.Red
                    Me.txtResult.Text = ""
                    Exit Sub
                End If
            End If

            Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass

            pFeatureClass = Nothing

            Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            ' The layer is found by the text shown in the combo box. A missing layer or feature
            ' class exits quietly and leaves the form open.
            pFeatureLayer = LayerQueries.ET_getLayer(inputFLClass)
            If pFeatureLayer Is Nothing Then
                Exit Sub
            Else
                pFeatureClass = pFeatureLayer.FeatureClass
                If pFeatureClass Is Nothing Then Exit Sub
            End If

            Dim outMPFloc As String
            outMPFloc = String.Empty

            ' The form is created here, so the Finally block disposes it on every later exit,
            ' including exceptions. Exits before this line leave it Nothing.
            pFLTesting = New ResultLogForm
            pFLTesting.Text = titleText

            Dim bTestResult As Boolean
            ' On failure the test writes its message into outMPFloc. That message is shown in a
            ' dialog offset 20 pixels up and left of this form, and the wizard then closes without
            ' converting.
            bTestResult = LookupTables2.ET_TestProjectedFL(pFeatureClass, outMPFloc, Nothing)
            If bTestResult = False Then
                pFLTesting.ResultLabel.Text = outMPFloc

                pFLTesting.StartPosition = FormStartPosition.Manual
                pFLTesting.Left = Me.Left - 20
                pFLTesting.Top = Me.Top - 20
                ' Using Form length/Centering new form was better,
                ' but it should remain topleft corner of the caller form
                pFLTesting.Owner = Me.Owner
                Dim testForm As System.Windows.Forms.DialogResult

                testForm = pFLTesting.ShowDialog
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            Dim bReturn As Boolean
            Dim bildPolyExists As Boolean

            'Logging functionality
            Dim LogMessage As String
            Dim bAppend As Boolean

            LogMessage = gstrLogStart
            bAppend = True
            bReturn = LogFile.ET_WriteLogEntry(LogMessage, titleText, bAppend)
            ' The feature count is scaled by ET_ScaleCount with 100 and checked by
            ' ET_ValueLimitExceeding. A False result writes the process log entry and closes the
            ' wizard without running any converter or showing the result dialog.
            bReturn = LookupTables2.ET_ValueLimitExceeding(LookupTables2.ET_ScaleCount(100, pFeatureClass.FeatureCount(Nothing)))
            If bReturn = False Then
                bildPolyExists = ArcGisHelpers.Check_Bildpolygon(titleText)

                LogMessage = gstrLogProcess
                bAppend = True
                bReturn = LogFile.ET_WriteLogEntry(LogMessage, titleText, bAppend)
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            ' The mode chooses the converter. The two surface modes then branch on the surface
            ' layer type string, and each converter returns Nothing on failure with its message in
            ' outMPFloc.
            If m_strFunction = gstrMULTIPATCHFROMPOLYGON Then
                pResultFC = TinConverter.ETS_MultipatchToPolygons(pFeatureClass, resultName, outMPFloc)
            ElseIf m_strFunction = gstrPOLYGONFROMMULTIPATCH Then
                Dim strSurfLayerType As String

                Dim strLayerName As String
                strLayerName = TinLayerComboBox.Text

                strSurfLayerType = LayerQueries.FenlaNiaLayerType(strLayerName)

                ' The surface type strings must match what FenlaNiaLayerType returns. Any other
                ' value leaves pResultFC as Nothing, and the failure branch reports it.
                If strSurfLayerType = "ESRITin" Then
                    Dim pTinLayer As ESRI.ArcGIS.Carto.ITinLayer
                    pTinLayer = LayerQueries.ET_GetTinLayer(strLayerName)
                    If pTinLayer Is Nothing Then
                        Exit Sub
                    Else
                        Dim pTin As ESRI.ArcGIS.Geodatabase.ITin
                        ' The TIN dataset behind the layer goes straight to the converter together
                        ' with the polygon feature class.
                        pTin = pTinLayer.Dataset
                        pResultFC = TinVolumeCalculator.ETS_PolygonToMultipatchEsriTIN(pFeatureClass, pTin, resultName, outMPFloc)
                    End If
                ElseIf strSurfLayerType = "EdgeTypeTin" Then
                    ' An EdgeTypeTin surface is read as an ordinary feature layer, and its feature
                    ' class is what the converter receives.
                    Dim pSurfaceLayer As ESRI.ArcGIS.Carto.IFeatureLayer
                    pSurfaceLayer = LayerQueries.ET_getLayer(strLayerName)
                    If pSurfaceLayer Is Nothing Then
                        Exit Sub
                    Else
                        Dim pFeatureClass3D As ESRI.ArcGIS.Geodatabase.IFeatureClass
                        pFeatureClass3D = pSurfaceLayer.FeatureClass
                        pResultFC = TinVolumeCalculator.ETS_PolygonToMultipatchETTIN(pFeatureClass, pFeatureClass3D, resultName, outMPFloc)
                    End If
                End If
            ElseIf m_strFunction = gstrPOLYGON3D Then
                Dim strSurfLayerType As String

                Dim strLayerName As String
                strLayerName = TinLayerComboBox.Text

                strSurfLayerType = LayerQueries.FenlaNiaLayerType(strLayerName)

                ' The same two surface types are accepted here; any other type string leaves
                ' pResultFC as Nothing for the failure branch.
                If strSurfLayerType = "ESRITin" Then
                    Dim pTinLayer As ESRI.ArcGIS.Carto.ITinLayer
                    pTinLayer = LayerQueries.ET_GetTinLayer(strLayerName)
                    If pTinLayer Is Nothing Then
                        Exit Sub
                    Else
                        Dim pTin As ESRI.ArcGIS.Geodatabase.ITin
                        pTin = pTinLayer.Dataset
                        pResultFC = TinVolumeCalculator.ETS_Polygon3DCharsEsriTIN(pFeatureClass, pTin, resultName, outMPFloc)
                    End If
                ElseIf strSurfLayerType = "EdgeTypeTin" Then
                    Dim pSurfaceLayer As ESRI.ArcGIS.Carto.IFeatureLayer
                    pSurfaceLayer = LayerQueries.ET_getLayer(strLayerName)
                    If pSurfaceLayer Is Nothing Then
                        Exit Sub
                    Else
                        Dim pFeatureClass3D As ESRI.ArcGIS.Geodatabase.IFeatureClass
                        pFeatureClass3D = pSurfaceLayer.FeatureClass
                        pResultFC = TinVolumeCalculator.ETS_Polygon3DCharsETTin(pFeatureClass, pFeatureClass3D, resultName, outMPFloc)
                    End If
                End If
            End If

            ' On success the new class is added to the map as a layer. A completion entry is
            ' appended to the log, then the exit entry is written with append set to False, as on
            ' the failure path.
            If Not pResultFC Is Nothing Then
                LayerQueries.ET_AddLayerToMap(pResultFC, pMap)
                pFLTesting.ResultLabel.Text = gstrNEXTSTEP
                'Logfile
                LogMessage = gstrLogCompleted
                bAppend = True
                bReturn = LogFile.ET_WriteLogEntry(LogMessage, titleText, bAppend)
                LogMessage = gstrLogExit
                LogFile.ET_WriteLogEntry(LogMessage, "", False)
            Else
                ' An empty outMPFloc means the converter gave no reason, so the generic
                ' gstrOUTPUTFAILED text is shown. The failure log entry joins the version string,
                ' gstrLogFAILURE and that reason.
                If outMPFloc = String.Empty Then
                    pFLTesting.ResultLabel.Text = gstrOUTPUTFAILED
                Else
                    pFLTesting.ResultLabel.Text = outMPFloc
                End If
                'Logfile
                LogMessage = ArcGisHelpers.ET_GetVerString() & gstrLogFAILURE & outMPFloc
                bReturn = LogFile.ET_WriteLogEntry(LogMessage, titleText, True)
                LogMessage = gstrLogExit
                bReturn = LogFile.ET_WriteLogEntry(LogMessage, "", False)
            End If

            ' Unlike the test-failure dialog, this one is placed exactly at this form's top-left
            ' corner and owned by the same owner.
            pFLTesting.StartPosition = FormStartPosition.Manual
            pFLTesting.Left = Me.Left
            pFLTesting.Top = Me.Top
            ' Using Form length/Centering new form was better,
            ' but it should remain topleft corner of the caller form
            pFLTesting.Owner = Me.Owner
            pFLTesting.ShowDialog()
            Me.Close()
            Me.Finalize()
            Exit Sub
        Catch ex As Exception
            ' An exception is shown and logged with the version string, but Close is not called
            ' here, so the wizard stays open.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, titleText)
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & gstrLogFAILURE & ex.Message, titleText, True)
            LogFile.ET_WriteLogEntry(gstrLogExit, "", False)
        Finally
            ' Runs on every exit, including the Exit Sub paths, so the result form is disposed and
            ' the COM document and map references are released.
            If pFLTesting IsNot Nothing Then pFLTesting.Dispose()
            ArcGisHelpers.ET_ReleaseObject(pDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try
    End Sub
    ''' <summary>
    ''' Choosing a polygon layer reveals the output controls. The surface controls appear only in
    ''' the two modes that need a surface, then the Finish state is checked again.
    ''' </summary>
    Private Sub LayerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        LayerHintLabel.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        If m_strFunction <> gstrMULTIPATCHFROMPOLYGON Then
            TinLabel.Visible = True
            TinLayerComboBox.Visible = True
        End If
        FinishEnabled()
    End Sub
    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Name:          cmdResultShape_Click
        'Parameters:    none
        'Description:   On Click go launches ET_ShowSaveFeatureClassDialog
        'Calls:         FinishEnabled, ET_ShowSaveFeatureClassDialog
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If LayerComboBox.SelectedIndex >= 0 Then
            ' The save dialog is filtered to polygon feature classes and fills m_FCdetails. If it
            ' is cancelled, txtResult is cleared, and FinishEnabled then treats the output as
            ' missing.
            If ElevationTools.ET_ShowSaveFeatureClassDialog(gstrFILTER_ALLPOLYFEATURECLASS, m_FCdetails, Me) Then
                txtResult.Text = Me.m_FCdetails.fullName
            Else
                txtResult.Text = String.Empty
            End If
            FinishEnabled()
        Else
            MsgBox(gstrSELECTLAYER, MsgBoxStyle.OkOnly, "")
        End If
    End Sub

    ''' <summary>
    ''' Finish is enabled only when a polygon layer is selected, the output name is not empty, and,
    ''' except in the multipatch-from-polygon mode, a surface layer is selected. Each failed check
    ''' disables Finish on the current page and returns early.
    ''' </summary>
    Private Sub FinishEnabled()
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Name:          FinishEnabled
        'Parameters:    none
        'Description:   Controls the finish button
        'Calls:         NA
        'Called by:     multiple
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Select Case LayerComboBox.SelectedIndex
            ' The empty case lets any selection at 0 or above fall through to the next checks; -1
            ' means nothing is selected.
            Case Is >= 0
            Case Else
                Me.MainWizard.CurrentPage.FinishEnabled = False
                Exit Sub
        End Select
        Select Case Me.txtResult.Text
            Case String.Empty
                Me.MainWizard.CurrentPage.FinishEnabled = False
                Exit Sub
        End Select
        If m_strFunction = gstrMULTIPATCHFROMPOLYGON Then
            'No selection necessary
        Else
            If TinLayerComboBox.SelectedIndex < 0 Then
                Me.MainWizard.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
        End If
        Me.MainWizard.CurrentPage.FinishEnabled = True
    End Sub
    Private Sub TinLayerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TinLayerComboBox.SelectedIndexChanged
        ' Picking a surface layer can complete the last requirement, so the Finish state is
        ' checked again.
        FinishEnabled()
    End Sub
End Class
End Namespace
