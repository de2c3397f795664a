' Drives a wizard that turns a chosen polygon Z layer from the active map into a TIN and adds it
' to the focus map. The constructor fills the layer combo box. The Browse handler stores the
' chosen output in the class-level wsResult, wsDesc and wsName fields, and EnableFinish allows
' Finish only once a layer is selected and an output is shown. The Finish handler reads those
' fields, checks the output directory, resolves a schema name, checks the feature sample and
' builds the TIN. It then writes log entries, shows the outcome in a ResultLogForm and closes the
' wizard.
Imports System.IO
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ETSCommonApp
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_PolygonZToESRITinWizard

#Region "Class level Private Variables "
    'TIN related global
    Dim wsFC As FCdetails 'Unused - tin properties record
    ''' <summary>
    ''' Filled by ET_BrowseEditTin; its wsName member is both the directory tested for read-only
    ''' status and the destination passed to Tin_CreateFeatureToTin.
    ''' </summary>
    Dim wsResult As FWdetails
    Dim wsDesc As String
    ''' <summary>
    ''' Set by the same browse call and used as the display name of the TIN layer added to the map.
    ''' </summary>
    Dim wsName As String
    Dim wsDoStats As String

#End Region

#Region "Wizard constructor "

    Sub New()
        MyBase.New()
        Application.DoEvents()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Establish  no. layers available

        Dim lyrPoly As New Collection

        ' A Nothing result and an empty collection are both treated as having no usable layers.
        lyrPoly = ET_GfenlaNiaLayers(FENLANIATYPES.SUF_ZPOLYGON, False, 0)

        ' check none
        If lyrPoly Is Nothing Then
            Dim resp As MsgBoxResult
            resp = MsgBox(ET_ErrorCodes.ET_ER_LAYNONE, , ET_WIZARDTITLE)
            ' The form is still being constructed, so ToolHelpers.CloseOnLoad is attached to the
            ' Load event instead; the early exit leaves the combo box empty.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub

        End If

        Dim NL As Integer = lyrPoly.Count

        If NL = 0 Then
            Dim resp As MsgBoxResult
            resp = MsgBox(ET_ErrorCodes.ET_ER_LAYNONE, , ET_WIZARDTITLE)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        Dim i As Integer
        ' Visual Basic Collection items are indexed from 1, so the loop runs from 1 to Count.
        For i = 1 To lyrPoly.Count
            LayerComboBox.Items.Add(lyrPoly.Item(i))
        Next

        Me.FirstPage.HelpText = "This Wizard will convert your selected polygon Z layer into an ESRI TIN layer."


    End Sub
#End Region

#Region "Main wizard form events"
    'wizard event handlers
    'handler for free standing wizard help 
    Private Sub WizardForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1
                'listen for a f1 keypress 
                ET_ShowHelp(Handle.ToInt32, "HID_ZPolyToESRITinWizard_webHelp.htm")
        End Select
    End Sub
    Private Sub SetupWizard_HelpClick() Handles SetupWizard.HelpClick
        'Attach a help file to the wizard
        ET_ShowHelp(Handle.ToInt32, "HID_ZPolyToESRITinWizard_webHelp.htm")
    End Sub
    Private Sub SetupWizard_CancelClick() Handles SetupWizard.CancelClick
        Dim resp As MsgBoxResult
        ' The wizard closes only if the user answers Yes.
        resp = MsgBox(ET_ErrorCodes.ET_ER_WIZARDEXIT, MsgBoxStyle.Question + MsgBoxStyle.YesNo, ET_WIZARDTITLE)
        If resp = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub
    Private Sub SetupWizard_OnMoveNext(ByVal NextPage As ETwizard.WizardPage) Handles SetupWizard.OnMoveNext

    End Sub
    Private Sub SetupWizard_FinishClick() Handles SetupWizard.FinishClick
        Dim wsDirWs As DirectoryInfo
        Dim frmTin As ResultLogForm
        Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
        Dim pDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        Dim pActMap As IMap = pDoc.FocusMap

        Dim pPolyZLyr As IFeatureLayer
        Dim pPolyZfc As IFeatureClass ' input polygon shape file

        Dim TinOutput As ITin
        Dim wsTitle As String = Me.Text
        Dim wsTinOut As String
        Dim wsPolyZFC As String
        Dim resp As Boolean

        wsPolyZFC = LayerComboBox.Text
        pPolyZLyr = ET_GetLayer(wsPolyZFC)
        pPolyZfc = pPolyZLyr.FeatureClass

        ' The read-only test runs only when the directory already exists; a missing directory goes
        ' on to TIN creation.
        wsDirWs = My.Computer.FileSystem.GetDirectoryInfo(wsResult.wsName)
        If wsDirWs.Exists Then
            If (wsDirWs.Attributes And FileAttributes.ReadOnly) <> 0 Then
                MsgBox(ET_ERROR_CODES.ET_ER_READONLY, MsgBoxStyle.Critical, ET_WIZARDTITLE)
                Exit Sub
            End If
        End If

        wsTinOut = String.Empty

        frmTin = New ResultLogForm
        frmTin.Text = wsTitle

        ' ET_GetSchemaName fills wsTinOut. On a False return, that text is shown as the result and
        ' the wizard closes without writing any log entry.
        If ET_GetSchemaName(pPolyZfc, wsTinOut, Nothing) = False Then
            frmTin.ResultLabel.Text = wsTinOut
            With frmTin
                .StartPosition = FormStartPosition.Manual
                ' This dialog is offset 20 pixels up and left of the wizard, while the success
                ' path aligns it exactly with the wizard.
                .Left = Me.Left - 20
                .Top = Me.Top - 20
                .Owner = Owner
                Dim resp2 As DialogResult = .ShowDialog
                .Dispose()
            End With

            Me.Close()
            Me.Finalize()
            Exit Sub

        End If

        resp = ET_WriteLogEntry(ET_STATTPROCLogMsg, wsTitle, True)

        ' FeatureCount(Nothing) counts every feature in the class. If the derived sample size
        ' fails validation, the tool is reset, a blank-layer entry is logged and the wizard closes
        ' without building anything.
        If Not ET_Valid_Sample(ET_CalcSampleSize(100, pPolyZfc.FeatureCount(Nothing))) Then

            Dim bReset As Boolean = ET_ResetTool(wsTitle)
            resp = ET_WriteLogEntry(ET_ERR_BLANKLAYER, wsTitle, True)

            Me.Close()
            Me.Finalize()

            Exit Sub
        End If
        Try
            Dim pTinLayer As ILayer

            ' A Nothing result means failure; wsTinOut then carries any reason the creation call
            ' supplied.
            TinOutput = Tin_CreateFeatureToTin(pPolyZfc, wsResult.wsName, wsTinOut)

            If Not TinOutput Is Nothing Then
                'if the user wants to add layer to map then add
                Dim pNewTinLayer As ITinLayer
                ' The new TinLayer wraps the returned dataset and takes the name chosen in the
                ' browse dialog before it is added to the focus map.
                pNewTinLayer = New TinLayer
                pNewTinLayer.Dataset = TinOutput
                pTinLayer = pNewTinLayer
                pTinLayer.Name = wsName
                pActMap.AddLayer(CType(pNewTinLayer, ILayer))

                frmTin.ResultLabel.Text = ET_TOOLCOMPLETE

                resp = ET_WriteLogEntry(ET_MSG_TINCREATE, wsTitle, True)
                resp = ET_WriteLogEntry(ET_StatBatchHeaderLogMsg, "", False)
            Else

                ' If wsTinOut is empty, the result label falls back to the generic no-points
                ' message.
                If wsTinOut = String.Empty Then
                    frmTin.ResultLabel.Text = ET_ER_NO_POINTS
                Else
                    frmTin.ResultLabel.Text = wsTinOut
                End If

                ' The failure entry joins the version string, the no-points text and any detail
                ' held in wsTinOut.
                resp = ET_WriteLogEntry(ET_GetVerString() & ET_ER_NO_POINTS & wsTinOut, wsTitle, True)
                ET_WriteLogEntry(ET_StatBatchHeaderLogMsg, "", False)
            End If

            With frmTin
                .StartPosition = FormStartPosition.Manual

                .Left = Me.Left
                .Top = Me.Top
                .Owner = Owner
                Dim resp2 As DialogResult = .ShowDialog
                .Dispose()
            End With
            Me.Close()
            Me.Finalize()
        Finally

            ' These COM references are released whether TIN creation succeeds or throws; with no
            ' Catch block, any exception still reaches the caller.
            ET_ReleaseObject(pDoc)
            ET_ReleaseObject(pActMap)

        End Try

    End Sub
#End Region

#Region "Main form control event handlers"
    ''' <summary>
    ''' Choosing a layer reveals the output controls and re-checks whether Finish can be enabled.
    ''' </summary>
    Private Sub LayerComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        StepOneLabel.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        EnableFinish()
    End Sub
    'Result Browse button click event handler
    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        ' Browsing is refused until a layer is chosen.
        If LayerComboBox.SelectedIndex < 0 Then
            Dim resp As MsgBoxResult
            resp = MsgBox(ET_ER_NELAYERS, MsgBoxStyle.OkOnly, ET_WIZARDTITLE)
            Exit Sub
        End If

        Dim wsDefDir As String = ET_WIZARD_TSO_MSG
        ' A cancelled or failed browse clears the text box, which keeps Finish disabled.
        If ET_BrowseEditTin(wsDefDir, wsResult, wsDesc, wsName, Me) = True Then
            txtResult.Text = wsResult.wsName
        Else
            txtResult.Text = String.Empty
        End If

        EnableFinish()
    End Sub
#End Region

#Region "Wizard routines"


    ''' <summary>
    ''' Finish is enabled only when a layer is selected and the output text box is non-empty; if
    ''' either is missing, Finish is disabled on the current page.
    ''' </summary>
    Private Sub EnableFinish()
        If LayerComboBox.SelectedIndex < 0 Then
            SetupWizard.CurrentPage.FinishEnabled = False ' Disable it.
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            SetupWizard.CurrentPage.FinishEnabled = False ' Disable it.
            Exit Sub
        End If
        SetupWizard.CurrentPage.FinishEnabled = True
    End Sub


#End Region

End Class

End Namespace
