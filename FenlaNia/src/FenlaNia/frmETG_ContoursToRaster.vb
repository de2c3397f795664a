' Turns a chosen contour feature layer into a raster dataset and adds it to the focused map,
' driven by a two-page wizard. The constructor fills the layer list. Picking a layer fills the
' value-field list, the units label and a default cell size, and picking an output name sets the
' format list. VerifyIfCanNextPage2 and VerifyPage3 enable Next and Finish from the current
' control values. FinishClick then validates the output name, starts logging, builds the raster,
' computes statistics and pyramids, adds the raster to the map, shows a result form and closes the
' wizard.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_ContoursToRaster

    Public Sub New()
        Application.DoEvents()
        InitializeComponent()

        Dim nCount As Integer
        Dim bHasUnprojected As Boolean
        Dim colLayers As New Collection

        ' bHasUnprojected is read right after this call, so the call sets it as well as returning
        ' the projected feature layers.
        colLayers = ET_GetProjectedFL("", bHasUnprojected)
        If bHasUnprojected Then
            MsgBox("", MsgBoxStyle.OkOnly)
        End If

        If colLayers Is Nothing Then
            MsgBox("", MsgBoxStyle.OkOnly, cError)
            ' Closing is handed to the Load event, since the constructor runs before the form is
            ' shown; the Exit Sub leaves the layer and format lists empty.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If colLayers.Count = 0 Then
            MsgBox("", MsgBoxStyle.OkOnly, cError)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' A VB Collection is 1-based, so the loop runs from 1 to Count.
        For nCount = 1 To colLayers.Count
            cmbLay.Items.Add(colLayers(nCount))
        Next

        ' Default format choices; cmdResultShape_Click may replace them with a single grid or
        ' floating-point entry.
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add(cTIFF)
        cmbFormat.Items.Add(cGIF)
        cmbFormat.Items.Add(cBMP)

        LayerPage.HelpText = ""
        ' Both pages share one help text, which VerifyPage3 later copies into the wizard's
        ' description label.
        CellSizePage.HelpText = LayerPage.HelpText
    End Sub

    Private Sub frmETG_ContoursToRaster_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = e.KeyCode
        Select Case KeyCode
            ' Only F1 is handled; any other key falls through with no effect.
            Case Windows.Forms.Keys.F1
                Call ET_ShowHelp(Me.Handle.ToInt32, cETG_ContoursToRaster)
        End Select
    End Sub

    Private Sub frmETG_ContoursToRaster_HelpClick() Handles MainWizard.HelpClick
        Call ET_ShowHelp(Me.Handle.ToInt32, cETG_ContoursToRaster)

    End Sub

    Private Sub frmETG_ContoursToRaster_CancelClick() Handles MainWizard.CancelClick
        Dim retval As MsgBoxResult

        ' Answering No leaves the wizard open with its entries kept.
        retval = MsgBox(cCancel, MsgBoxStyle.YesNo + MsgBoxStyle.Question, cCancelTitle)
        If retval = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub

    Private Sub MainWizard_OnMoveNext(ByVal oPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext
        ' Leaving the cell size page re-runs VerifyPage3, so the Finish state matches the current
        ' entries.
        If oPage Is CellSizePage Then
            Call VerifyPage3()
        End If
    End Sub

    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick

        Dim pMxApp As ESRI.ArcGIS.Framework.IApplication
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pMap As ESRI.ArcGIS.Carto.IMap
        ' The document and map are fetched before the Try so that the Finally block can release
        ' them on every path, including the early Exit Sub ones.
        pMxApp = MxApplication
        pMxDoc = pMxApp.Document
        pMap = pMxDoc.FocusMap

        Try
            Dim pFLayer As IFeatureLayer
            Dim pFClass As IFeatureClass
            Dim MName As String

            Dim ValueField As String
            Dim CellSize As Double

            Dim sUserLayer As String
            Dim sUserOutput As String
            Dim sOutVectorLayer As String
            Dim sOutWorkspace As String
            Dim sOutNewLayer As String = ""

            Dim pDEMRasterDs As IRasterDataset2
            Dim sLogFile As String
            Dim sErrorString As String

            Dim dNoDataValue As Double
            Dim bOKToOverWriteExsistingLayer As Boolean
            Dim frmResult As ResultLogForm

            MName = Me.Text
            ''''''''''''''''''''''''''''''''''''''''''
            'Get data from the frmETG_ContoursToRaster form

            sUserLayer = cmbLay.Text
            sUserOutput = txtResult.Text
            CellSize = Convert.ToDouble(CellSizeBox.Text)
            ValueField = FieldList.Items.Item(FieldList.SelectedIndex).ToString

            'Assume that the name of the result string is valid
            sOutWorkspace = String.Empty
            sOutNewLayer = String.Empty
            sOutVectorLayer = String.Empty
            bOKToOverWriteExsistingLayer = False

            ''''''''''''''''''''''''''''''''''''''''''''
            'Step 1: check if the name of the output raster is valid
            sErrorString = ETG_IsValidRasterName(sUserOutput, sOutNewLayer,
                                                     sOutWorkspace, sOutVectorLayer,
                                                     bOKToOverWriteExsistingLayer, True)
            ' ETG_IsValidRasterName returns its outputs through the workspace, layer name, vector
            ' layer and overwrite arguments; any result other than cNoErrors is shown and the
            ' wizard stays open. Of those outputs only sOutWorkspace is used later, when the layer
            ' is added to the map.
            If sErrorString <> cNoErrors Then
                MsgBox(sErrorString)
                Exit Sub
            End If

            ''''''''''''''''''''''''''''''''''''''''''''
            'Step 2: Make start logging
            sLogFile = String.Empty
            frmResult = New ResultLogForm
            frmResult.Text = MName
            ' When logging cannot start, the result form shows whatever sLogFile holds, placed 20
            ' pixels up and left of the wizard, and the wizard closes without building a raster.
            If Not ET_StartLogging(sLogFile, Nothing) Then
                frmResult.ResultLabel.Text = sLogFile
                frmResult.StartPosition = FormStartPosition.Manual
                frmResult.Left = Me.Left - 20
                frmResult.Top = Me.Top - 20
                frmResult.Owner = Me.Owner
                frmResult.ShowDialog()
                frmResult.Dispose()

                Me.Close()
                Call Me.Finalize()
                Exit Sub
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 4: Converting Contours To Raster started...
            sErrorString = ""
            ' Opening log entry, written under the form title with the flag True.
            Call ET_WriteLogEntry(sErrorString, MName, True)

            'Get input feature class
            pFLayer = ET_getLayer(sUserLayer)
            ' A missing layer or feature class takes the failure branch below.
            If pFLayer IsNot Nothing Then
                pFClass = pFLayer.FeatureClass
            End If

            'Set the data type no data value here.
            dNoDataValue = -1000000000.0#

            If pFClass IsNot Nothing Then
                ' ETG_CreateRasterDs gets the output path as typed in txtResult, not the parts
                ' split out in step 1; a Nothing result sends control to the failure branch.
                pDEMRasterDs = ETG_CreateRasterDs(pFClass, sUserOutput, ValueField, CellSize, sLogFile)
            End If
            If pDEMRasterDs IsNot Nothing Then
                'Finally make a calculation of statistic pyramid
                Call ETG_CalcStatsPyr(pDEMRasterDs)

                ' Statistics and pyramids are built before the raster is added to the map.
                Call ET_AddRasterLayerToMap(sOutWorkspace, pDEMRasterDs, pMap)

                frmResult.ResultLabel.Text = cComplete

                ' Both branches end with an empty entry written with the flag False, after an
                ' entry under the form title.
                sErrorString = cIntermediateResultLocatedAt
                Call ET_WriteLogEntry(sErrorString, MName, True)
                sErrorString = ""
                Call ET_WriteLogEntry(sErrorString, String.Empty, False)
            Else
                'End With Error message...
                If sLogFile = String.Empty Then
                    frmResult.ResultLabel.Text = cSeeLogFile
                Else
                    frmResult.ResultLabel.Text = sLogFile
                End If

                ' The failure entry joins the version string and the log path with a tab.
                sErrorString = ET_GetVerString() & vbTab & sLogFile
                Call ET_WriteLogEntry(sErrorString, MName, True)
                sErrorString = ""
                Call ET_WriteLogEntry(sErrorString, String.Empty, False)

            End If

            ''''''''''''''''''''''''''''''''''''''''
            frmResult.StartPosition = FormStartPosition.Manual
            ' This time the result form opens at the wizard's own position, modally; the wizard
            ' closes only after it is dismissed.
            frmResult.Left = Me.Left
            frmResult.Top = Me.Top
            frmResult.Owner = Me.Owner
            frmResult.ShowDialog()
            frmResult.Dispose()

            Me.Close()
            Call Me.Finalize()

        Catch excep As Exception
            ' Any exception from the steps above ends here, with the wizard left open and no
            ' result form shown.
            MsgBox(excep.Message, MsgBoxStyle.OkOnly, cError)
        Finally
            Call ET_ReleaseObject(pMxDoc)
            Call ET_ReleaseObject(pMap)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing a layer sets the units label from the layer's spatial reference and reveals the
    ''' output controls, which stay hidden until then.
    ''' </summary>
    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        Dim pFLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference

        pFLayer = ET_getLayer(cmbLay.Text)
        pFClass = pFLayer.FeatureClass
        ' The feature class is assigned to an IGeoDataset variable to reach its spatial reference;
        ' Option Strict Off allows this implicit interface cast.
        pGeoDataset = pFClass
        pSpatialReference = pGeoDataset.SpatialReference
        UnitsLabel.Text = ET_GetCoordUnits(pSpatialReference)

        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS1.Visible = True
        labS4.Visible = True
        cmbFormat.Visible = True

        ' FillUpLayerFields also overwrites CellSizeBox, and its TextChanged handler then re-runs
        ' VerifyPage3.
        Call Me.FillUpLayerFields(cmbLay.Text)
        Call VerifyIfCanNextPage2()
    End Sub

    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click

        Dim MDialogResult As Long
        Dim sOutputPath As String
        Dim sOutputFullName As String
        Dim sTypeOfRaster As String
        Dim sOutputFile As String = String.Empty
        Dim bIfVectorOutPut As Boolean
        Dim sCompareString As String = String.Empty

        sOutputPath = String.Empty
        sOutputFile = String.Empty
        bIfVectorOutPut = False
        sTypeOfRaster = String.Empty

        ' A SelectedIndex of -1 means no input layer is chosen yet, so the output dialog is not
        ' opened.
        MDialogResult = cmbLay.SelectedIndex
        If MDialogResult < 0 Then
            MsgBox(cSelectFirstYourInputDataset, MsgBoxStyle.OkOnly, cError)
            Exit Sub
        End If

        '''''''''''''''''''''''''''''''''''''''''
        sOutputFullName = ETG_GetUserRasterName(cDefDEMName, sOutputPath, sOutputFile, sTypeOfRaster, bIfVectorOutPut, sCompareString, Me)

        ' ETG_GetUserRasterName reports its status in sCompareString and the chosen raster type in
        ' sTypeOfRaster. An empty name clears the output, while grid and binary floating-point
        ' each lock the format list to their single entry.
        If sCompareString = cNoErrors Then
            If sOutputFullName = String.Empty Then
                txtResult.Text = String.Empty
            ElseIf sTypeOfRaster = cESRIGRID Then
                txtResult.Text = sOutputFullName

                cmbFormat.Items.Clear()
                cmbFormat.Items.Add(cESRIGRID)
                cmbFormat.Text = cESRIGRID
            ElseIf sTypeOfRaster = cESRIBINARYFLOATINGPOINT Then
                txtResult.Text = sOutputFullName

                cmbFormat.Items.Clear()
                cmbFormat.Items.Add(cESRIBINARYFLOATINGPOINT)
                cmbFormat.Text = cESRIBINARYFLOATINGPOINT
            Else
                ' Any other raster type restores the three-format list.
                cmbFormat.Items.Clear()
                cmbFormat.Items.Add(cTIFF)
                cmbFormat.Items.Add(cGIF)
                cmbFormat.Items.Add(cBMP)

                ' Takes the last four characters of the name; for a name of 10 characters,
                ' Substring(6) keeps characters 6 to 9. If these contain cTIFFExtension, the name
                ' is rewritten through ETG_ChangeRasterFormat for TIFF.
                sCompareString = sOutputFullName.Substring(Len(sOutputFullName) - 4)
                If InStr(sCompareString, cTIFFExtension) <> 0 Then
                    Dim sNewURL As String
                    sNewURL = ETG_ChangeRasterFormat(sOutputFullName, cTIFF)
                    txtResult.Text = sNewURL
                    cmbFormat.Text = cTIFF
                Else
                    cmbFormat.Text = sTypeOfRaster
                    txtResult.Text = sOutputFullName
                End If
            End If
        Else
            txtResult.Text = String.Empty
        End If
        ' Re-checks Next after every outcome, including the cleared ones.
        Call VerifyIfCanNextPage2()

    End Sub

    Private Sub VerifyIfCanNextPage2()
        ' Next needs both a chosen layer and a non-empty output path.
        If cmbLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        If txtResult.Text = String.Empty Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        MainWizard.CurrentPage.NextEnabled = True
    End Sub

    Private Sub CellSizeBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles CellSizeBox.KeyPress
        Dim KeyChar As Char
        Dim txtBox As System.Windows.Forms.TextBox = CType(eventSender, System.Windows.Forms.TextBox)
        KeyChar = eventArgs.KeyChar
        ' Prj_OnlyNumbersWithDot decides each keystroke; a True result marks it handled, so the
        ' character is not entered.
        eventArgs.Handled = Prj_OnlyNumbersWithDot(txtBox, KeyChar, False)
    End Sub

    Private Sub CellSizeBox_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CellSizeBox.TextChanged
        Call VerifyPage3()
    End Sub

    Private Sub FieldList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FieldList.SelectedIndexChanged
        Call VerifyPage3()
    End Sub

    Private Sub VerifyPage3()
        ' Finish needs a non-empty, numeric, non-zero cell size and a selected field. For example,
        ' "abc" fails IsNumeric and "0.0" fails the zero test, and both disable Finish. Only when
        ' all checks pass does the description label return to the page help text in the normal
        ' colour.
        If CellSizeBox.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If Not IsNumeric(CellSizeBox.Text) OrElse CDbl(CellSizeBox.Text) = 0.0# Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        ' FieldList.Text is empty while no field is selected.
        If FieldList.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        MainWizard.labDescription.Text = MainWizard.CurrentPage.HelpText
        MainWizard.labDescription.ForeColor = System.Drawing.SystemColors.ControlText
        MainWizard.CurrentPage.FinishEnabled = True
    End Sub

    Private Sub FillUpLayerFields(ByVal sLayerName As String)
        Dim pFLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim pFields As IFields
        Dim pField As IField = Nothing
        Dim nCount As Integer

        pFLayer = ET_getLayer(sLayerName)
        pFClass = pFLayer.FeatureClass
        pFields = pFClass.Fields

        FieldList.Items.Clear()

        ' A Z-aware polyline class gets cZValue as its first entry, ahead of the attribute fields.
        If ET_FCHasZ(pFClass) = True Then
            If ET_GetShapeType(pFClass) = cPolyline Then
                FieldList.Items.Add(cZValue)
            End If
        End If

        For nCount = 0 To pFields.FieldCount - 1
            pField = pFields.Field(nCount)
            ' In esriFieldType, the values before esriFieldTypeString are SmallInteger, Integer,
            ' Single and Double, so only numeric fields are listed.
            If pField.Type < esriFieldType.esriFieldTypeString Then
                FieldList.Items.Add(pField.Name)
            End If
        Next

        'Set default cell size
        CellSizeBox.Text = ETG_GetDefaultCellSize(pFClass).ToString
    End Sub

    Private Sub cmbFormat_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Every keystroke is discarded, so the format can only be changed by picking from the
        ' list.
        eventArgs.Handled = True
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        Dim sNewURL As String
        ' A new format rewrites the output path through ETG_ChangeRasterFormat to match it.
        sNewURL = ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
        txtResult.Text = sNewURL
    End Sub

End Class
End Namespace
