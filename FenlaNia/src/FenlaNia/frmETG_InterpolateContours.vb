' A wizard form that turns a surface layer from the current map into a new contour line feature
' class. The constructor uses the mode string to fill the layer combo. Picking a layer shows its
' coordinate units, and picking an output fills StartFC. ValidaNext gates the Next button and
' ValidaFinish gates the Finish button, and both are re-run by the control events. Finish runs a
' size pre-check and, if the output is being replaced, deletes the old dataset. It then calls
' InterpolateContoursFC, which picks a contour generator by layer type and adds the result to the
' map, and finally reports the outcome in a ResultLogForm.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_InterpolateContours


    ''' <summary>
    ''' Holds the output dataset chosen through cmdResultShape_Click. Finish reads its fullName, its
    ''' classReplace flag and its location fields to name the output and to delete an existing one.
    ''' </summary>
    Dim StartFC As FCDetails
    ''' <summary>
    ''' The mode string passed to the constructor. It decides which layers load into the combo and
    ''' which help label the F1 key and the Help button open.
    ''' </summary>
    Dim sFunction As String


    ''' <summary>
    ''' Only EMarsFunction and ETGeoWaterScratch are handled; any other sFun leaves colFC as the new
    ''' empty Collection, so the combo stays empty and the form still opens.
    ''' </summary>
    Public Sub New(ByVal sFun As String)    'sFun es Funktion o Scratch
        MyBase.New()

        ' Lets pending window messages be processed before the designer controls are built.
        System.Windows.Forms.Application.DoEvents()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim lFC As Integer
        Dim lFCIdx As Integer
        Dim colFC As New Collection

        sFunction = sFun
        Select Case sFunction
            Case EMarsFunction
                Me.Text = "Interpolate Contours"
                ContourWizard.HelpTitle = EMarsHelpLabel
                FirstPage.HelpText = "This feature performs Interpolate Contours based on the selected Raster Grid layer."
                ' lFC is passed in and then read below as a count. A count below 1 only warns; the
                ' empty-collection check after it is what closes the form, so with no layers the
                ' user can see two messages.
                colFC = LayerQueries.ETG_GetRasterLayers(True, lFC, "No Raster Grid Layers were found in the current Map!.")

                If colFC Is Nothing Then
                    Dim siNo3 As MsgBoxResult

                    siNo3 = MsgBox("No Surface Layers were found in the current Map!!!", MsgBoxStyle.OkOnly, "No Dataset Open!")
                    ' Close waits for Load, so the caller's ShowDialog gets a whole form. Exit Sub is
                    ' what stops the empty list from being filled.
                    AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                    Exit Sub
                End If

                If lFC < 1 Then
                    MsgBox("No Raster Grid Layers were found in the current Map!.")
                End If

                ' An empty collection takes the same close-on-load path as a Nothing result.
                If colFC.Count = 0 Then
                    Dim siNo3 As MsgBoxResult

                    siNo3 = MsgBox("No Surface Layers were found in the current Map!!!", MsgBoxStyle.OkOnly, "No Dataset Open!")
                    AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                    Exit Sub
                End If

            Case ETGeoWaterScratch
                Me.Text = "Interpolate Contours TIN"
                ContourWizard.HelpTitle = EMarsHelpLabel
                FirstPage.HelpText = "This feature performs Interpolate Contours based on the selected surface layer."
                colFC = LayerQueries.ET_GfenlaNiaLayers("ValuesSelPoint", False, 0)
                If colFC Is Nothing Then
                    MsgBox("No Surface Layers were found in the current Map!!!", MsgBoxStyle.OkOnly, "No Dataset Open!")
                    AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                    Exit Sub
                End If

                If colFC.Count = 0 Then
                    Dim siNo3 As MsgBoxResult
                    siNo3 = MsgBox("No Surface Layers were found in the current Map!!!", MsgBoxStyle.OkOnly, "No Dataset Open!")
                    AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                    Exit Sub

                End If
        End Select

        ' VB Collection indexes start at 1. cmbLay.Text later serves as the layer name for every
        ' LayerQueries lookup, so each item's display text must be the name those lookups accept.
        For lFCIdx = 1 To colFC.Count


            Me.cmbLay.Items.Add(colFC.Item(lFCIdx))

        Next

    End Sub

    ''' <summary>
    ''' F1 opens the help label that matches sFunction; in any other mode the key does nothing.
    ''' </summary>
    Private Sub frmInterpolateContours_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = e.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                Select Case sFunction
                    Case EMarsFunction
                        Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, EMarsHelpLabel)
                    Case ETGeoWaterScratch
                        Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, EMarsScratchLabel)
                End Select
        End Select
    End Sub


    ''' <summary>
    ''' Uses the same mapping from mode to help label as the F1 key.
    ''' </summary>
    Private Sub Wizard1_HelpClick() Handles ContourWizard.HelpClick
        Select Case sFunction
            Case EMarsFunction
                Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, EMarsHelpLabel)
            Case ETGeoWaterScratch
                Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, EMarsScratchLabel)


        End Select
    End Sub

    ''' <summary>
    ''' Asks for confirmation; answering No leaves the wizard open with its state intact.
    ''' </summary>
    Private Sub Wizard1_CancelClick() Handles ContourWizard.CancelClick
        Dim siNo As MsgBoxResult
        siNo = MsgBox("Are you sure you want to exit the Wizard?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Canceling Extension!")
        If siNo = MsgBoxResult.Yes Then
            Me.Close()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub Wizard1_OnMoveNext(ByVal NewPage As ETwizard.WizardPage) Handles ContourWizard.OnMoveNext

    End Sub

    ''' <summary>
    ''' Order matters here: the inputs are parsed, the size is pre-checked, the old output is
    ''' deleted, then the contours run. Any exception in the Try lands in the Catch, which
    ''' shows its message. That includes CShort overflow on a smoothing value above
    ''' 32767.
    ''' </summary>
    Private Sub Wizard1_FinishClick() Handles ContourWizard.FinishClick
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing

        ' Works on the focus map of the application's document; pMxDoc and pMap are released in
        ' the Finally block.
        Dim theApp As IApplication = ElevationTools.MxApplication
        pMxDoc = theApp.Document
        pMap = pMxDoc.FocusMap
        Dim pFC As IFeatureClass = Nothing
        Dim frm2 As ResultLogForm = Nothing
        Dim sTitle As String
        sTitle = Me.Text

        'Interpolate Contours
        Dim sRasterL As String
        Dim sFullOutputFC As String

        sRasterL = Me.cmbLay.Text
        sFullOutputFC = Me.StartFC.fullName

        Try
            Dim bResult As Boolean

            Dim dZBase As Double
            Dim dZInterval As Double
            Dim dSmooth As Short
            Dim bZ As Boolean


            ' When smoothing is unchecked, 0 is passed and the smoothing text box is ignored, even
            ' if it holds text.
            If Me.SmoothCheckBox.Checked Then
                dSmooth = CShort(Me.SmoothTextBox.Text)
            Else
                dSmooth = 0
            End If

            ' ValidaFinish only enables Finish when both values are numeric and the interval is
            ' above 0, so these conversions normally succeed here.
            dZBase = CDbl(Me.BaseTextBox.Text)
            dZInterval = CDbl(Me.IntervalTextBox.Text)
            bZ = Me.ZCheckBox.Checked

            Dim strProgressBar As String = String.Empty

            frm2 = New ResultLogForm
            frm2.Text = sTitle

            ' Each layer type gets a pre-check that also fills strProgressBar. For a TIN it uses
            ' the triangle count, for a feature layer the feature count, and for a raster no
            ' count. On False the message is shown in a result form placed 20 pixels up and left
            ' of the wizard, the wizard closes and no contours are made. A type matching no case
            ' skips the pre-check and leaves strProgressBar empty.
            Select Case LayerQueries.FenlaNiaLayerType(sRasterL)
                Case ETGeoWaterScratch
                    Dim pTinLayer As ITinLayer
                    Dim pTIN As ITin
                    pTinLayer = LayerQueries.ET_GetTinLayer(sRasterL)
                    ' A layer that can't be found ends Finish without a message; the Finally block
                    ' still releases the COM objects and disposes frm2.
                    If pTinLayer Is Nothing Then Return
                    pTIN = pTinLayer.Dataset
                    If Not LookupTables2.ET_CalculateProgrBarMultiParts(1000, pTIN.DataTriangleCount, strProgressBar, Nothing) Then
                        frm2.ResultLabel.Text = strProgressBar
                        frm2.StartPosition = FormStartPosition.Manual
                        frm2.Left = Me.Left - 20
                        frm2.Top = Me.Top - 20
                        frm2.Owner = Me.Owner
                        Dim res0 As DialogResult = frm2.ShowDialog()
                        Me.Close()
                        Me.Finalize()
                        Return
                    End If

                Case ETGeoWaterFunction
                    Dim pFeatL As IFeatureLayer
                    pFeatL = LayerQueries.ET_getLayer(sRasterL)
                    If pFeatL Is Nothing Then Return
                    Dim pFeatClass As IFeatureClass
                    pFeatClass = pFeatL.FeatureClass
                    If Not LookupTables2.ET_CalculateProgrBarMultiParts(1000, pFeatClass.FeatureCount(Nothing), strProgressBar, Nothing) Then
                        frm2.ResultLabel.Text = strProgressBar
                        frm2.StartPosition = FormStartPosition.Manual
                        frm2.Left = Me.Left - 20
                        frm2.Top = Me.Top - 20
                        frm2.Owner = Me.Owner
                        frm2.ShowDialog()
                        Me.Close()
                        Me.Finalize()
                        Return
                    End If

                Case ETGeoWaterRaster
                    If Not LookupTables2.ET_CalculateProgrBarSnglPartRaster(strProgressBar, Nothing) Then
                        frm2.ResultLabel.Text = strProgressBar
                        frm2.StartPosition = FormStartPosition.Manual
                        frm2.Left = Me.Left - 20
                        frm2.Top = Me.Top - 20
                        frm2.Owner = Me.Owner
                        Dim res0 As DialogResult = frm2.ShowDialog()
                        Me.Close()
                        Me.Finalize()
                        Return
                    End If
            End Select


            ' The existing output is deleted before generation. If deletion fails, the message
            ' appears in red on the wizard, which stays open so another output can be chosen; Exit
            ' Sub inside Try still runs Finally.
            If Me.StartFC.classReplace Then
                If Not ElevationTools.ET_DeleteFC(Me.StartFC.locationPath, Me.StartFC.baseName, Me.StartFC.locationCategory) Then
                    ContourWizard.labDescription.Text = "    The previous Dataset     " & Me.StartFC.fullName & "    could not be deleted."
                    ContourWizard.labDescription.ForeColor = Color.Red
                    Me.txtResult.Text = ""
                    Exit Sub
                End If
            End If

            ' Opens the log entry for this run before generation, so the entries below close it
            ' whichever way it ends.
            Call LogFile.ET_WriteLogEntry("", sTitle, True)
            ' InterpolateContoursFC turns its own errors into False rather than throwing, so a
            ' failed generation reaches the "did not finish" branch, not the Catch.
            bResult = Me.InterpolateContoursFC(sRasterL, sFullOutputFC, dZBase, dZInterval, bZ, dSmooth)


            If Not bResult Then
                frm2.ResultLabel.Text = "The operation did not finish correctly."
                Call LogFile.ET_WriteLogEntry("It did not finish correctly", sTitle, True)
                Call LogFile.ET_WriteLogEntry("This Operation Finished at:", "", False)
            Else
                ' Success with an empty strProgressBar, as when the layer type matched no
                ' pre-check case, is reported as finding no values.
                If strProgressBar = String.Empty Then
                    frm2.ResultLabel.Text = "No values could be found in the selected surface."
                Else
                    frm2.ResultLabel.Text = strProgressBar
                End If

                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "The operation finished correctly and the new FeatureLayer created:" & strProgressBar, sTitle, True)
                Call LogFile.ET_WriteLogEntry("This Operation Finished at:", "", False)
            End If

            ' The final result form opens at the wizard's own position, not offset, and the wizard
            ' closes only after it is dismissed.
            frm2.StartPosition = FormStartPosition.Manual
            frm2.Left = Me.Left
            frm2.Top = Me.Top
            frm2.Owner = Me.Owner
            Dim res As DialogResult = frm2.ShowDialog()

            Me.Close()
            Me.Finalize()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, sTitle)
        Finally
            ' Runs on every exit path, including the early Returns, so the document and map
            ' references are released and the result form is disposed once.
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
            If frm2 IsNot Nothing Then frm2.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Shows the output controls and puts the layer's coordinate units on both unit labels. If the
    ''' layer lookup fails, the labels are cleared and Next is not re-checked.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbLay.SelectedIndexChanged
        Me.labS1.Visible = True
        Me.txtResult.Visible = True
        Me.cmdResultShape.Visible = True

        Dim pGeodataset As IGeoDataset = Nothing
        Dim pSpatRef As ISpatialReference2

        Dim sFCur As String
        Dim sRasterLType As String

        sFCur = Me.cmbLay.Text
        sRasterLType = LayerQueries.FenlaNiaLayerType(Me.cmbLay.Text)
        Select Case sRasterLType
            Case ETGeoWaterScratch

                Dim pTinL As ITinLayer = LayerQueries.ET_GetTinLayer(sFCur)
                If pTinL Is Nothing Then
                    Me.BaseUnitsLabel.Text = ""
                    Me.IntervalUnitsLabel.Text = ""
                    Exit Sub
                End If

                ' Assigning the layer to an IGeoDataset relies on the layer object also
                ' implementing that interface. With Option Strict Off the cast is checked only at
                ' run time.
                pGeodataset = pTinL
            Case ETGeoWaterFunction
                Dim pFeatureLayer As IFeatureLayer = LayerQueries.ET_getLayer(sFCur)
                If pFeatureLayer Is Nothing Then
                    Me.BaseUnitsLabel.Text = ""
                    Me.IntervalUnitsLabel.Text = ""
                    Exit Sub
                End If

                pGeodataset = pFeatureLayer
            Case ETGeoWaterRaster
                Dim pRasterLayer As IRasterLayer
                pRasterLayer = LayerQueries.ET_GetRasterLayer(sFCur)

                If pRasterLayer Is Nothing Then
                    Me.BaseUnitsLabel.Text = ""
                    Me.IntervalUnitsLabel.Text = ""
                    Exit Sub
                End If

                pGeodataset = pRasterLayer
        End Select


        pSpatRef = pGeodataset.SpatialReference
        Me.BaseUnitsLabel.Text = ArcGisHelpers.ET_GetCoordUnits(pSpatRef)
        Me.IntervalUnitsLabel.Text = ArcGisHelpers.ET_GetCoordUnits(pSpatRef)
        ValidaNext()

    End Sub

    ''' <summary>
    ''' An output can only be chosen after a layer is selected. StartFC is passed to the output
    ''' picker and its fullName is shown on success; a False result clears txtResult, which disables
    ''' Next through ValidaNext.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdResultShape.Click

        If Me.cmbLay.SelectedIndex < 0 Then
            Dim siNo3 As MsgBoxResult
            siNo3 = MsgBox("Error - No Layer is selected.", MsgBoxStyle.OkOnly, "No Dataset Open!")
            Exit Sub
        End If
        If ElevationTools.ET_SelectOutputFC( _
        "Feature-Type", StartFC, Me) Then
            Me.txtResult.Text = StartFC.fullName
        Else
            Me.txtResult.Text = String.Empty
        End If

        ValidaNext()

    End Sub

    ''' <summary>
    ''' Next is enabled only when a layer is selected and the output text is non-empty; ValidaNext
    ''' doesn't check that the path is valid.
    ''' </summary>
    Private Sub ValidaNext()
        If Me.cmbLay.SelectedIndex < 0 Then

            ContourWizard.CurrentPage.NextEnabled = False
        Else
            If Me.txtResult.Text = String.Empty Then
                ContourWizard.CurrentPage.NextEnabled = False
            Else
                ContourWizard.CurrentPage.NextEnabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks run in order and the first failure disables Finish. For example, base "100" with
    ''' interval "0" or "-5" is rejected. With smoothing checked, "abc" is rejected, but "2.5"
    ''' passes and is later rounded by CShort to 2 using banker's rounding.
    ''' </summary>
    Private Sub ValidaFinish()
        If Not IsNumeric(Me.BaseTextBox.Text) Then
            ContourWizard.CurrentPage.FinishEnabled = False

        ElseIf Not IsNumeric(Me.IntervalTextBox.Text) Then
            ContourWizard.CurrentPage.FinishEnabled = False

        ElseIf CDbl(Me.IntervalTextBox.Text) <= 0 Then
            ContourWizard.CurrentPage.FinishEnabled = False

        ElseIf Me.SmoothCheckBox.Checked Then
            If Not IsNumeric(Me.SmoothTextBox.Text) Then
                ContourWizard.CurrentPage.FinishEnabled = False
            Else
                ContourWizard.CurrentPage.FinishEnabled = True
            End If

        Else
            ContourWizard.CurrentPage.FinishEnabled = True

        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a generator produced a feature class, which is then added to the
    ''' focus map. TIN datasets and feature classes go to TerrainAnalysis.ET_GenerateContours; a
    ''' raster layer is first resolved to its dataset and sent to ModuleFlags.ETR_Contour.
    ''' </summary>
    Private Function InterpolateContoursFC(ByVal sRaster As String, ByVal sOutputFC As String, ByVal dZBase As Double, ByVal dZInterval As Double, ByVal bZ As Boolean, ByVal dSmooth As Short) As Boolean
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pInFeatureLayer As IFeatureLayer
        Dim pInFeatureClass As IFeatureClass
        Dim pTin As ITin
        Dim pInFeatureClassOutputLine As IFeatureClass = Nothing
        Dim pRasterLayer As IRasterLayer
        Dim pTinLayer As ITinLayer
        Dim sNewClass As String

        Dim theApp As IApplication = ElevationTools.MxApplication

        pMxDoc = theApp.Document
        pMap = pMxDoc.FocusMap


        sNewClass = String.Empty

        Try

            ' A layer type matching no case leaves the output Nothing, and the method then returns
            ' False.
            Select Case LayerQueries.FenlaNiaLayerType(sRaster)
                Case ETGeoWaterScratch

                    pTinLayer = LayerQueries.ET_GetTinLayer(sRaster)
                    If pTinLayer Is Nothing Then Return False
                    pTin = pTinLayer.Dataset

                    pInFeatureClassOutputLine = TerrainAnalysis.ET_GenerateContours(pTin, sOutputFC, dZBase, dZInterval, dSmooth, bZ, sNewClass)

                Case ETGeoWaterFunction
                    pInFeatureLayer = LayerQueries.ET_getLayer(sRaster)
                    If pInFeatureLayer Is Nothing Then Return False
                    pInFeatureClass = pInFeatureLayer.FeatureClass
                    pInFeatureClassOutputLine = TerrainAnalysis.ET_GenerateContours(pInFeatureClass, sOutputFC, dZBase, dZInterval, dSmooth, bZ, sNewClass)

                Case ETGeoWaterRaster
                    pRasterLayer = LayerQueries.ET_GetRasterLayer(sRaster)
                    If pRasterLayer Is Nothing Then Return False
                    Dim pRaster As IRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
                    If pRaster Is Nothing Then Return False
                    pInFeatureClassOutputLine = ModuleFlags.ETR_Contour(pRaster, sOutputFC, dZBase, dZInterval, dSmooth, bZ)

            End Select

            ' A Nothing output counts as failure, so nothing is added to the map.
            If pInFeatureClassOutputLine Is Nothing Then Return False
            LayerQueries.ET_AddLayerToMap(pInFeatureClassOutputLine, pMap)
            Return True


        Catch
            ' Every exception becomes a False result; the caller gets no message or exception
            ' detail.
            Return False
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)

        End Try
    End Function

    ''' <summary>
    ''' Each edit to the base, interval or smoothing text re-runs ValidaFinish, so Finish tracks the
    ''' current input.
    ''' </summary>
    Private Sub txtBase_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BaseTextBox.TextChanged
        ValidaFinish()
    End Sub

    Private Sub txtInterval_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IntervalTextBox.TextChanged
        ValidaFinish()
    End Sub

    Private Sub txtSmooth_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SmoothTextBox.TextChanged
        ValidaFinish()
    End Sub

    ''' <summary>
    ''' Setting e.Handled to the helper's result drops the rejected keystroke. The base box passes
    ''' True as the flag and the interval box passes False.
    ''' </summary>
    Private Sub txtBase_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles BaseTextBox.KeyPress
        Dim txtBox As TextBox = sender
        e.Handled = ArcGisHelpers.ET_AllowOnlyNumber(txtBox, e.KeyChar, True)
    End Sub

    Private Sub txtInterval_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles IntervalTextBox.KeyPress
        Dim txtBox As TextBox = sender
        e.Handled = ArcGisHelpers.ET_AllowOnlyNumber(txtBox, e.KeyChar, False)
    End Sub

    ''' <summary>
    ''' This toggles visibility and then revalidates Finish through ValidaFinish.
    ''' </summary>
    Private Sub chkSmooth_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SmoothCheckBox.CheckedChanged
        ' Hiding the smoothing box keeps its text; Finish ignores the text while the box is
        ' unchecked and uses it again if the box is rechecked.
        If Me.SmoothCheckBox.Checked = True Then
            Me.SmoothLabel.Visible = True
            Me.SmoothTextBox.Visible = True
        Else
            Me.SmoothLabel.Visible = False
            Me.SmoothTextBox.Visible = False
        End If
        ValidaFinish()
    End Sub
End Class
End Namespace
