' Wizard dialog that runs outlet extraction on a flow direction raster layer chosen from the
' current map and writes the result to a point feature class. The constructor fills the layer
' combobox. Picking a layer and choosing an output both call specificWizardFinishing, which
' enables Finish only when both are set. The output choice is kept in outputDetails until Finish
' reads it. Finish checks the raster, may delete an existing output, runs
' ModuleFlags2.ETG_ExtractOutlets, adds the result to the map, logs the run and shows the outcome
' in a ResultLogForm before closing.
Option Explicit On
Option Strict On


Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI

Imports ESRI.ArcGIS.Framework

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor

Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.DataSourcesFile

Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.AnalysisTools

Imports RasterTools

Namespace FenlaNia
Public Class frmETG_ExtractOutlets

    Public Sub New()

        System.Windows.Forms.Application.DoEvents()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Dim pColl As New Collection
        'get most probable layer
        Dim countdone As Integer
        ' countdone is read after this call. A value under 1 only raises a warning below, and the
        ' form still opens with whatever raster layers came back.
        pColl = LayerQueries.ETG_GetRasterLayers(False, countdone, "Flow direction grids")

        ' The form cannot close itself while it is still being built, so ToolHelpers.CloseOnLoad
        ' is hooked to Load and closes it once it appears.
        If pColl Is Nothing Then 'no grid in current map
            Dim mRet As MsgBoxResult
            mRet = MsgBox("No raster data layers available in current map", MsgBoxStyle.OkOnly, MyName)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        Else

            ' This is only a warning with no Exit Sub, so the user can still pick any listed
            ' raster, and Finish checks it later.
            If countdone < 1 Then
                Dim mRet As MsgBoxResult

                mRet = MsgBox("No flow direction grids available in current map", MsgBoxStyle.OkOnly)

            End If
            'populate the combobox
            If pColl.Count = 0 Then
                MsgBox("No raster data layers available in current map", MsgBoxStyle.OkOnly, MyName)
                AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                Exit Sub
            End If


            ' VB Collection indexes start at 1, so the loop runs from 1 to Count inclusive.
            For i As Integer = 1 To pColl.Count
                Me.LayerComboBox.Items.Add(pColl.Item(i))
            Next


        End If


        Me.Text = "Extract outlets"

        MainWizard.HelpTitle = "Extract outlets"
        ExtractPage.HelpText = "Specify a flow direction grid"

    End Sub


    ''' <summary>
    ''' F1 opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub frmETG_ExtractOutlets_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.F1 'Help
                Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "///Tools_Hydrology/Extract_outlets.htm")
        End Select

    End Sub

    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "///Tools_Hydrology/Extract_outlets.htm")
    End Sub

    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        Dim mRet As MsgBoxResult

        mRet = MsgBox("Do you want to close this form?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Close form")
        If mRet = MsgBoxResult.Yes Then
            'the form is closed in the CancelClick handler
            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' The work runs in order: input checks, optional delete of the old output, the replace check,
    ''' extraction, then the result dialog. Any failed check leaves the form open so the user can
    ''' change the inputs.
    ''' </summary>
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pApplication As ESRI.ArcGIS.Framework.IApplication
        Dim pMap As ESRI.ArcGIS.Carto.IMap

        'Start==================================================
        pApplication = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        pMxDoc = CType(pApplication.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        pMap = pMxDoc.FocusMap

        Dim prm As String = Me.Text
        Dim strLay As String = LayerComboBox.Text

        ' The output name comes from outputDetails, which only cmdResultShape_Click fills.
        Dim wizStr As String = outputDetails.fullName

        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass

        pFC = Nothing

        Try
            'Check input data-set
            Dim pRstLay As ESRI.ArcGIS.Carto.IRasterLayer = LayerQueries.ET_GetRasterLayer(LayerComboBox.Text)
            ' A layer name that no longer resolves ends the run silently.
            If pRstLay Is Nothing Then Exit Sub
            Dim pInRasDs As ESRI.ArcGIS.Geodatabase.IRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pRstLay)

            If pInRasDs Is Nothing Then Exit Sub

            ' The raster must pass at least one of the two checks, D8 or Dinf; if it fails both,
            ' the run stops with a message.
            If Not GridHelpers.ETG_IsFlowDirD8(pInRasDs) And Not GridHelpers.ETG_IsFlowDirDinf(pInRasDs) Then
                MsgBox(pInRasDs.CompleteName & " is not a flow direction grid")
                Exit Sub
            End If

            If outputDetails.classReplace Then
                ' The existing output is deleted only after the input has been checked, so an
                ' invalid raster leaves the old feature class in place.
                If ElevationTools.ET_DeleteFC(outputDetails.locationPath, outputDetails.baseName, outputDetails.locationCategory) = False Then
                    MainWizard.labDescription.Text = "Selected output feature class " & outputDetails.fullName & " exists, but cannot be deleted"
                    MainWizard.labDescription.ForeColor = Color.Red
                    txtResult.Text = ""
                    Exit Sub
                End If

            End If

            Dim pOutPocketOatFullName As String = String.Empty

            Dim pdsLayerForm As ResultLogForm
            pdsLayerForm = New ResultLogForm

            pdsLayerForm.Text = prm

            Dim exists As Boolean

            ' pOutPocketOatFullName starts empty and is passed in. If this returns False, the
            ' result form shows that string and the wizard closes without running the extraction.
            exists = LookupTables2.ETG_ReplaceGeodataset(pOutPocketOatFullName, Nothing)

            If exists = False Then
                pdsLayerForm.ResultLabel.Text = pOutPocketOatFullName
                pdsLayerForm.StartPosition = FormStartPosition.Manual
                pdsLayerForm.Left = Me.Left - 20
                pdsLayerForm.Top = Me.Top - 20
                pdsLayerForm.Owner = Me.Owner
                Dim pRes As DialogResult = pdsLayerForm.ShowDialog
                pdsLayerForm.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            LogFile.ET_WriteLogEntry("Info", prm, True)


            ' pOutPocketOatFullName is passed to the extraction too. When no feature class comes
            ' back, its text is used as the failure message.
            pFC = ModuleFlags2.ETG_ExtractOutlets(pInRasDs, wizStr, pOutPocketOatFullName)

            If pFC Is Nothing = False Then
                'display
                LayerQueries.ET_AddLayerToMap(pFC, pMap)

                pdsLayerForm.ResultLabel.Text = "Execution succeeded"

                LogFile.ET_WriteLogEntry("Outlets extracted", prm, True)
                LogFile.ET_WriteLogEntry("Added layer", "", False)

            Else
                ' An empty string gives a generic failure text. Any other text is shown as it
                ' stands and also goes into the log entry.
                Select Case pOutPocketOatFullName
                    Case String.Empty
                        pdsLayerForm.ResultLabel.Text = "Execution failed"
                    Case Else
                        pdsLayerForm.ResultLabel.Text = pOutPocketOatFullName
                End Select
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & vbTab & "ETG_ExtractOutlets: " & pOutPocketOatFullName, prm, True)
                LogFile.ET_WriteLogEntry("Added layer", "", False)

            End If

            ' The result form opens modally at the wizard's position. It is disposed once it
            ' closes, and then the wizard closes too.
            pdsLayerForm.StartPosition = FormStartPosition.Manual
            pdsLayerForm.Left = Me.Left
            pdsLayerForm.Top = Me.Top
            pdsLayerForm.Owner = Me.Owner
            Dim aRes As DialogResult = pdsLayerForm.ShowDialog
            pdsLayerForm.Dispose()
            Me.Close()
            Me.Finalize()

        Catch ex As Exception
            ' Any exception ends the run with a message. The Finally block still releases the COM
            ' references to the document and map.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, MyName)
            Exit Sub
        Finally
            ' Finally also runs on each Exit Sub inside the Try, so the early returns release
            ' these references as well.
            Call ArcGisHelpers.ET_ReleaseObject(CObj(pMxDoc))
            Call ArcGisHelpers.ET_ReleaseObject(CObj(pMap))

        End Try

    End Sub

    ''' <summary>
    ''' The output prompt, text box and button appear only once a layer is chosen, and Finish is
    ''' then rechecked.
    ''' </summary>
    Private Sub LayerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        PromptLabel.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        specificWizardFinishing()
    End Sub

    ''' <summary>
    ''' This is filled by cmdResultShape_Click and read by MainWizard_FinishClick for the output
    ''' path, name, category and the replace flag.
    ''' </summary>
    Dim outputDetails As ElevationTools.FCdetails


    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click

        ' An output can only be chosen after a raster is selected.
        If LayerComboBox.SelectedIndex < 0 Then
            Dim mRet As MsgBoxResult = MsgBox("Specify raster", MsgBoxStyle.OkOnly, MyName)
            Exit Sub
        End If

        ' If the call returns True, outputDetails holds the chosen output. Otherwise txtResult is
        ' cleared, and the check below then disables Finish.
        If ElevationTools.FC_Details_1("Extract_outlets___Outlat_point_feature_class", outputDetails, Me) = True Then
            txtResult.Text = outputDetails.fullName
        Else
            txtResult.Text = String.Empty
        End If

        specificWizardFinishing()

    End Sub

    ''' <summary>
    ''' Finish is enabled only when both a layer is selected and txtResult is not empty. Each event
    ''' that changes either value calls this method.
    ''' </summary>
    Private Sub specificWizardFinishing()


        If LayerComboBox.SelectedIndex < 0 Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If txtResult.Text = String.Empty Then
            Me.MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        Else
            Me.MainWizard.CurrentPage.FinishEnabled = True
        End If

    End Sub
End Class
End Namespace
