' A wizard form that lets the user pick a TIN surface layer, choose an output feature class, and
' enter an azimuth and an altitude, then converts the TIN to a polygon feature class and adds it
' to the focus map. The constructor fills the layer list, and choosing a layer reveals the output
' controls. The output browse stores its result in m_resultfcDetails, which Finish later reads for
' the output name and the replace decision. EnableNext and EnableFinish gate the wizard buttons
' from the current control values. Finish optionally deletes an existing class, checks that the
' tool is available, runs the conversion, logs the outcome, shows a ResultLogForm and closes the
' wizard.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports RasterTools
Namespace FenlaNia
Public Class frmETG_EsriTinToPolygonZWizard

    ''' <summary>
    ''' Filled by the output browse and read only at Finish for fullName, classReplace,
    ''' locationPath, baseName and locationCategory, so Finish depends on a browse that returned
    ''' True.
    ''' </summary>
    Private m_resultfcDetails As ElevationTools.FCdetails
    Private m_sdfcDetails As ElevationTools.FCdetails

    Public Sub New()
        System.Windows.Forms.Application.DoEvents()
        InitializeComponent()
        ''''''''''''''''''''''''''''''''''''''
        'Populate the combo box with the surface layers
        Dim i As Integer
        Dim pColl As New Collection

        ' Each item goes into cmbLay as it is, and Finish later passes cmbLay.Text to
        ' ET_GetTinLayer, so the items must work as layer names for that lookup.
        pColl = LayerQueries.ET_GfenlaNiaLayers(EmbeddedResources.GetString(73132), False, 0)

        ' A missing collection and an empty one get the same message, and closing is left to the
        ' Load event via CloseOnLoad. Exit Sub also skips setting the page help text.
        If pColl Is Nothing Then
            MsgBox(EmbeddedResources.GetString(109736), MsgBoxStyle.OkOnly, EmbeddedResources.GetString(137))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If pColl.Count = 0 Then
            MsgBox(EmbeddedResources.GetString(109736), MsgBoxStyle.OkOnly, EmbeddedResources.GetString(137))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' A VB Collection is 1-based, so the loop runs from 1 to Count inclusive.
        For i = 1 To pColl.Count
            cmbLay.Items.Add(pColl.Item(i))
        Next

        FirstPage.HelpText = EmbeddedResources.GetString(170079)
        SecondPage.HelpText = FirstPage.HelpText
    End Sub

    Private Sub frmETG_EsriTinToPolygonZWizard_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                ' Shows the same help topic as the wizard's Help button.
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, EmbeddedResources.GetString(169819))
        End Select
    End Sub

    Private Sub WizardControl_HelpClick() Handles WizardControl.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, EmbeddedResources.GetString(169819))
    End Sub

    Private Sub WizardControl_CancelClick() Handles WizardControl.CancelClick
        ' Answering No leaves the wizard open with every entry kept.
        If MsgBox(EmbeddedResources.GetString(78523), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, EmbeddedResources.GetString(78608)) = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    Private Sub WizardControl_OnMoveNext(ByVal page As ETwizard.WizardPage) Handles WizardControl.OnMoveNext
        ' EnableFinish sets FinishEnabled on whichever page is current when this event fires.
        If page Is SecondPage Then
            EnableFinish()
        End If
    End Sub

#Region "Buttons, Textboxes and comboboxes"
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        '######################################################################################################################
        Dim path As String

        ' Without a layer, the browse does not run and txtResult keeps its old text.
        If cmbLay.SelectedIndex < 0 Then
            MsgBox(EmbeddedResources.GetString(111995), MsgBoxStyle.OkOnly, EmbeddedResources.GetString(137))
            Exit Sub
        End If
        path = EmbeddedResources.GetString(104414)
        ' On True, the box shows the chosen full name; on False, it is cleared, which keeps Next
        ' disabled.
        If ElevationTools.GetFeatureDataSet_2(path, m_resultfcDetails, Me) = True Then
            txtResult.Text = m_resultfcDetails.fullName
        Else
            txtResult.Text = String.Empty
        End If

        EnableNext()

    End Sub

    ''' <summary>
    ''' Next needs both a selected layer and a non-empty output path. This runs after each browse
    ''' and each layer change.
    ''' </summary>
    Private Sub EnableNext()
        If cmbLay.SelectedIndex < 0 Then
            WizardControl.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        If txtResult.Text = String.Empty Then
            WizardControl.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        WizardControl.CurrentPage.NextEnabled = True

    End Sub

    Private Sub txtAltitude_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AltitudeTextBox.KeyPress
        ' CheckKey judges each keystroke, and returning True sets Handled so the character is
        ' dropped.
        e.Handled = ArcGisHelpers.CheckKey(CType(sender, TextBox), e.KeyChar, False)
    End Sub

    Private Sub txtAltitude_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AltitudeTextBox.TextChanged
        ' Rechecking on every edit makes the Finish button follow the text live, as does the
        ' azimuth box below.
        EnableFinish()
    End Sub

    Private Sub txtAzimuth_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles AzimuthTextBox.KeyPress
        e.Handled = ArcGisHelpers.CheckKey(CType(sender, TextBox), e.KeyChar, False)
    End Sub

    Private Sub txtAzimuth_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AzimuthTextBox.TextChanged
        EnableFinish()
    End Sub

    Private Sub EnableFinish()
        'Enable the Finish button only when a tin layer is selected and the parameters are defined 
        If cmbLay.SelectedIndex < 0 Then
            WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        ' Empty text, or text that is no number yet (a lone sign or separator), keeps Finish off;
        ' the text is parsed only at Finish.
        If Not IsNumeric(AzimuthTextBox.Text) Or Not IsNumeric(AltitudeTextBox.Text) Then
            WizardControl.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        WizardControl.CurrentPage.FinishEnabled = True
    End Sub

#End Region

    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        '######################################################################################################################
        'show the Output location and enable the Next button when the layer is selected
        labS1.Visible = True
        ' These controls are shown only once a layer exists to convert.
        txtResult.Visible = True
        cmdResultShape.Visible = True
        EnableNext()
    End Sub

    Private Sub Wizard1_FinishClick() Handles WizardControl.FinishClick
        '######################################################################################################################

        Dim tinName, dname, resultgridname As String
        Dim pFClass As IFeatureClass
        Dim tinlayer As ITinLayer
        Dim pTin As ITin
        Dim pDataset As IDataset
        Dim pGeoDataset As IGeoDataset
        Dim SDspatialReference As ISpatialReference
        Dim sTitle As String
        Dim pForm As ResultLogForm
        Dim pApp As IApplication
        Dim pDoc As IMxDocument
        Dim pMap As IMap


        pApp = ElevationTools.MxApplication
        pDoc = pApp.Document
        ' The focus map is taken now because the result layer is added to it after the conversion.
        pMap = pDoc.FocusMap

        sTitle = Me.Text
        tinName = cmbLay.Text
        tinlayer = LayerQueries.ET_GetTinLayer(tinName)
        ' A layer removed from the map since the list was filled gives Nothing here, so the wizard
        ' stays open with a red message and a cleared output box.
        If tinlayer Is Nothing Then
            WizardControl.labDescription.Text = EmbeddedResources.GetString(169858) & tinName & EmbeddedResources.GetString(169889)
            WizardControl.labDescription.ForeColor = Color.Red
            txtResult.Text = ""
            Exit Sub
        Else
            ' The same TIN object is used as ITin, IDataset and IGeoDataset. Only its browse name
            ' and spatial reference are passed to the conversion.
            pTin = tinlayer.Dataset
            pDataset = pTin
            dname = pDataset.BrowseName
            pGeoDataset = pTin
            SDspatialReference = pGeoDataset.SpatialReference
        End If

        Dim azimuth As Double
        ' Parsed with the current culture, e.g. the default "315" becomes 315.0. Both are parsed
        ' before an existing class is deleted, so text that is no number leaves it in place.
        azimuth = Convert.ToDouble(AzimuthTextBox.Text)

        Dim altitude As Double
        altitude = Convert.ToDouble(AltitudeTextBox.Text)

        '####################################################################################################################
        'Delete the existing feature class if it is to be replaced
        resultgridname = m_resultfcDetails.fullName
        ' Deletion happens before the tool check below, so the old class is already gone when that
        ' check runs.
        If m_resultfcDetails.classReplace Then
            'delete the feature class    
            If Not ElevationTools.ET_DeleteFC(m_resultfcDetails.locationPath, m_resultfcDetails.baseName, m_resultfcDetails.locationCategory) Then
                WizardControl.labDescription.Text = EmbeddedResources.GetString(120742) & m_resultfcDetails.fullName & EmbeddedResources.GetString(169889)
                WizardControl.labDescription.ForeColor = Color.Red
                txtResult.Text = ""
                Exit Sub
            End If


        End If

        '####################################################################################################################
        'get tool data
        Dim pErrStr As String
        ' Starts empty and gathers error text from CheckToolAvailable and CreateTinToPolygon,
        ' which the code reads afterward.
        pErrStr = String.Empty

        '####################################################################################################################
        'get tool data
        pForm = New ResultLogForm
        pForm.Text = sTitle

        ' If the tool is unavailable, the result form shows the error, offset 20 pixels up and
        ' left of the wizard, and the wizard then closes without converting.
        If Not LookupTables2.CheckToolAvailable(pErrStr, Nothing) Then
            pForm.ResultLabel.Text = pErrStr
            pForm.StartPosition = FormStartPosition.Manual
            pForm.Left = Me.Left - 20
            pForm.Top = Me.Top - 20
            pForm.Owner = Me.Owner
            pForm.ShowDialog()
            pForm.Dispose()
            Me.Close()
            Me.Finalize()
            Exit Sub
        End If

        LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), sTitle, True)

        ' The TIN is passed by browse name together with its spatial reference, the output full
        ' name, and the two parsed angles.
        pFClass = ConversionFlags.CreateTinToPolygon(dname, SDspatialReference, resultgridname, azimuth, altitude, pErrStr)

        If Not pFClass Is Nothing Then
            ' On success, the new class is added as a layer to the focus map captured earlier, and
            ' two log entries close the run.
            LayerQueries.ET_AddLayerToMap(pFClass, pMap)
            pForm.ResultLabel.Text = "Model ran successfully"
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67427), sTitle, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67444), "", False)
        Else
            'LogErrorMessage
            If pErrStr = String.Empty Then
                pForm.ResultLabel.Text = "Model ran successfully"
            Else
                pForm.ResultLabel.Text = pErrStr
            End If
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67533) & pErrStr, sTitle, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(67444), "", False)
        End If

        ' The result form opens modally over the wizard and belongs to the wizard's owner, so it
        ' is not tied to the wizard that closes next.
        pForm.StartPosition = FormStartPosition.Manual
        pForm.Left = Me.Left
        pForm.Top = Me.Top
        pForm.Owner = Me.Owner
        pForm.ShowDialog()
        pForm.Dispose()

        ' The wizard closes only after the user dismisses the result form.
        Me.Close()
        Me.Finalize()

        ' The COM references to the document and map are released after the form closes.
        ArcGisHelpers.ET_ReleaseObject(pDoc)
        ArcGisHelpers.ET_ReleaseObject(pMap)

    End Sub

End Class
End Namespace
