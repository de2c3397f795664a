' A wizard form collects a projected feature layer, a raster layer, a search shape and size, a
' text value and an output target, then runs a point statistics task and adds the result to the
' focus map. The constructor fills both layer lists, and hands the Load event to
' ToolHelpers.CloseOnLoad if either query returns Nothing or an empty collection. Picking an input
' layer reveals the remaining controls, and choosing an output fills outputDetails and txtResult.
' CheckFinish enables Finish only when an input layer, a raster layer and a non-empty result path
' are all set. FinishClick resolves those choices to layers, may delete the old output, checks the
' search interval and the feature count, calls ETG_PointStat and reports through a ResultLogForm.
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_PointStatistics

    '/// GENERAL VARIABLES
    Private outputDetails As ElevationTools.FCdetails


    '----------------------------------------------------------------------------------
    Private Sub frmETG_PointStatistics_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens the same help topic as the wizard's Help button, against this window's handle.
        Dim KeyCode As Integer = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "500_0_PointStat.htm")
        End Select
    End Sub

    Public Sub New()
        System.Windows.Forms.Application.DoEvents()
        InitializeComponent()

        Dim MyCol As New Collection
        Dim myCount As Integer
        Dim theMsg As MsgBoxResult
        Dim i As Integer
        Dim existsWarning As Boolean

        'get Projected FL
        existsWarning = False
        ' existsWarning goes in as False and is checked afterwards; a True value only adds a
        ' warning, and the returned layers are still listed.
        MyCol = LayerQueries.ET_GetProjectedFL("", existsWarning)
        ' The form is not shown yet inside the constructor, so closing is handed to the Load event
        ' through ToolHelpers.CloseOnLoad. Exit Sub then also skips the caption and help text set
        ' at the end.
        If MyCol Is Nothing Then
            theMsg = MsgBox("No projected Feature Layers in the actual map.", MsgBoxStyle.OkOnly, "Designer® Surface")
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        Else
            If existsWarning Then MsgBox("At least a projected FL is badly defined in the TOC." & vbNewLine & "Consider deleting it.")
            myCount = MyCol.Count
            If myCount = 0 Then
                theMsg = MsgBox("No projected Feature Layers in the actual map.", MsgBoxStyle.OkOnly, "Designer® Surface")
                AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                Exit Sub
            Else
                ' A VB Collection is indexed from 1, hence the loop from 1 to Count.
                For i = 1 To MyCol.Count
                    LayerComboBox.Items.Add(MyCol.Item(i))
                Next i
            End If
        End If


        'Get raster layer
        Dim warningRaster As Integer = 0
        ' warningRaster counts as a warning only when it is above zero; as with the feature
        ' layers, the list is still filled.
        MyCol = LayerQueries.ET_GfenlaNiaLayers("", False, warningRaster)
        If MyCol Is Nothing Then
            theMsg = MsgBox("No projected Feature Layers in the actual map.", MsgBoxStyle.OkOnly, "Designer® Surface")
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        Else
            If warningRaster > 0 Then MsgBox("At least a raster layer is badly defined in the TOC." & vbNewLine & "Consider deleting it.")
            myCount = MyCol.Count
            If myCount = 0 Then
                theMsg = MsgBox("No projected Feature Layers in the actual map.", MsgBoxStyle.OkOnly, "Designer® Surface")
                AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                Exit Sub
            Else
                ' The list is cleared first so it holds only this query's raster layers.
                cmbRasterLay.Items.Clear()
                For i = 1 To MyCol.Count
                    cmbRasterLay.Items.Add(MyCol.Item(i))
                Next i
            End If
        End If

        ' This is reached only when both lists were filled; every early exit above leaves the
        ' caption and help text unset.
        Text = ModEtgConstants.SHP_POINTSTATISTICS_NAME
        SurfaceWizard.HelpTitle = ModEtgConstants.SHP_POINTSTATISTICS_NAME
        SelectionPage.HelpText = ModEtgConstants.SHP_POINTSTATISTICS_DESCRIPTION

    End Sub

    Private Sub SurfaceWizard_CancelClick() Handles SurfaceWizard.CancelClick
        ' The wizard closes only on Yes; No leaves it open with its selections intact.
        Dim rep As MsgBoxResult = MsgBox("Do you really want to exit ?", vbQuestion + vbYesNo, "Designer® Surface")
        If rep = vbYes Then
            Me.Close()
        End If
    End Sub

    Private Sub SurfaceWizard_HelpClick() Handles SurfaceWizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "500_0_PointStat.htm")
    End Sub

    Private Sub SurfaceWizard_OnMoveNext(ByVal NextPage As ETwizard.WizardPage) Handles SurfaceWizard.OnMoveNext

    End Sub

    Private Sub SurfaceWizard_FinishClick() Handles SurfaceWizard.FinishClick
        Dim app As ESRI.ArcGIS.Framework.IApplication
        app = ElevationTools.MxApplication
        ' pMap is the map that receives the new layer.
        Dim mxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = app.Document
        Dim pMap As ESRI.ArcGIS.Carto.IMap = mxDoc.FocusMap

        Dim taskname As String = Me.Text
        Dim sStart As String = LayerComboBox.Text
        ' outputDetails is filled only by cmdResultShape_Click. Finish needs a non-empty txtResult, and
        ' txtResult gets text only when ET_GetFileNames succeeds.
        Dim sOut As String = outputDetails.fullName
        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing

        Try
            Dim pFeatLay As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim pInFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
            ' Layers are looked up again by their displayed names. If the layer, its feature class
            ' or the raster dataset can't be resolved, the method returns without a message and
            ' the wizard stays open.
            pFeatLay = LayerQueries.ET_getLayer(sStart)
            If pFeatLay Is Nothing Then Exit Sub
            pInFC = pFeatLay.FeatureClass
            If pInFC Is Nothing Then Exit Sub

            Dim rasterLay As ESRI.ArcGIS.Carto.IRasterLayer
            Dim pRasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset2
            rasterLay = LayerQueries.ET_GetRasterLayer(cmbRasterLay.Text)
            If rasterLay Is Nothing Then Exit Sub
            pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(rasterLay)
            If pRasterDataset Is Nothing Then Exit Sub

            ' With classReplace set, the existing output is deleted first. If ET_DeleteFC returns
            ' False, the description turns red, txtResult is cleared so the next CheckFinish call
            ' disables Finish, and nothing is processed.
            If outputDetails.classReplace Then
                'delete the existing FC before continuing
                If ElevationTools.ET_DeleteFC(outputDetails.locationPath, outputDetails.baseName, outputDetails.locationCategory) = False Then
                    SurfaceWizard.labDescription.Text = "Surface " & outputDetails.fullName & " has been successfully deleted" & vbNewLine & "You can overwrite an existing surface."
                    SurfaceWizard.labDescription.ForeColor = Color.Red
                    txtResult.Text = ""
                    Return
                End If
            End If


            'Processing parameters
            Dim shape As String
            ' shape becomes "SQUARE" or "CIRCLE" and is passed to ETG_PointStat together with
            ' pointshape, which the option handlers label as the block size or the circle radius.
            If SquareOption.Checked = True Then shape = "SQUARE"
            If CircleOption.Checked = True Then shape = "CIRCLE"

            ' A value above the Short range overflows here, and the Catch below reports the
            ' error.
            Dim pointshape As Short = CInt(SizeTextBox.Text)

            Dim maxpoint As String
            ' maxpoint is the raw text of PrefixTextBox, passed on as a string with no conversion.
            maxpoint = PrefixTextBox.Text

            Dim resultFields As String = String.Empty
            Dim mfrm As ResultLogForm

            mfrm = New ResultLogForm
            mfrm.Text = taskname

            'Search intervall
            If LookupTables2.ETG_PtStatSearchIntervall(pInFC, resultFields, Nothing) = False Then
                mfrm.ResultLabel.Text = resultFields
                mfrm.StartPosition = FormStartPosition.Manual
                mfrm.Left = Me.Left - 20
                mfrm.Top = Me.Top - 20
                mfrm.Owner = Owner
                mfrm.ShowDialog()
                mfrm.Dispose()
                Me.Close()
                Me.Finalize()
                Return
            End If

            'Put in the Log
            Dim writeLOg As Boolean
            ' The execution status is logged before the feature count check, so an aborted run
            ' still leaves this entry.
            LogFile.ET_WriteLogEntry(ModEtgConstants.LOGMODULETEXT_EXECSTATUS, taskname, True)

            'Check the number of features to elaborate
            If LookupTables2.ETG_LimitNumFeatures(100, pInFC.FeatureCount(Nothing)) = True Then
                'continue the processing
                writeLOg = ArcGisHelpers.ET_InitTaskLog(taskname)

                LogFile.ET_WriteLogEntry(Replace(ModEtgConstants.ETG_LOGMESSAGE034, "$@NUMROWS@$", "100.000"), taskname, True)

                pFC = ModuleFlags.ETG_PointStat(pInFC, pRasterDataset, sOut, shape, pointshape, maxpoint, resultFields)
                ' A Nothing result means failure. resultFields becomes the shown message if it has
                ' text, otherwise ETG_MESSAGE057 is shown; both branches end with the HTML report
                ' entry.
                If pFC Is Nothing = False Then
                    'Add to the current map
                    LayerQueries.ET_AddLayerToMap(pFC, pMap)
                    mfrm.ResultLabel.Text = ModEtgConstants.ETG_MESSAGE076
                    LogFile.ET_WriteLogEntry(ModEtgConstants.ET_HTML_LOGMODULETEXT_EXECREPORT, "", False)
                Else
                    If resultFields = String.Empty Then
                        mfrm.ResultLabel.Text = ModEtgConstants.ETG_MESSAGE057
                    Else
                        mfrm.ResultLabel.Text = resultFields
                    End If
                    LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ModEtgConstants.LOGMODULETEXT_ERROR & resultFields, taskname, True)
                    LogFile.ET_WriteLogEntry(ModEtgConstants.ET_HTML_LOGMODULETEXT_EXECREPORT, "", False)
                End If
            Else
                'interruption of the process
                writeLOg = ArcGisHelpers.ET_InitTaskLog(taskname)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ModEtgConstants.LOGMODULETEXT_ABORT, taskname, True)
                Me.Close()
                Me.Finalize()
                Return
            End If

            ' The result form opens modally at the wizard's own position, and the wizard closes
            ' only after it is dismissed.
            mfrm.StartPosition = FormStartPosition.Manual
            mfrm.Left = Me.Left
            mfrm.Top = Me.Top
            mfrm.Owner = Owner
            Dim rep As DialogResult = mfrm.ShowDialog()
            mfrm.Dispose()
            Me.Close()
            Me.Finalize()
            Return

        Catch ex As Exception
            ' Any exception, including a Short overflow in the size conversion, is logged and
            ' shown, and the wizard stays open for another attempt.
            LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ModEtgConstants.LOGMODULETEXT_ERROR & ex.Message, taskname, True)
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Designer® Surface")
        Finally
            ' Finally runs on every exit path, including the silent Exit Sub returns and each
            ' Return after the wizard closes, so both COM references are always released.
            ArcGisHelpers.ET_ReleaseObject(mxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Sub


    Private Sub LayerComboBox_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        ' Every control except the input layer list stays hidden until a layer is picked. The
        ' handler then rechecks whether Finish can be enabled.
        LayerCaptionLabel.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True

        TinLabel.Visible = True
        cmbRasterLay.Visible = True
        PrefixTextBox.Visible = True
        PrefixLabel.Visible = True
        OptionGroup.Visible = True

        CheckFinish()
    End Sub

    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        ' Without an input layer selected, the output dialog isn't opened and txtResult keeps its
        ' current text.
        If LayerComboBox.SelectedIndex < 0 Then
            MsgBox("Choose an input layer first", MsgBoxStyle.OkOnly, "Designer® Surface")
            Exit Sub
        End If

        ' A cancelled or failed choice empties txtResult, so CheckFinish keeps Finish disabled.
        If ElevationTools.ET_GetFileNames(ModEtgConstants.ET_SHPPOINTSTATISTIC_DEFCLASSIFICATION, outputDetails, Me) = True Then
            txtResult.Text = outputDetails.fullName
        Else
            txtResult.Text = String.Empty
        End If

        CheckFinish()
    End Sub

    ''' <summary>
    ''' Finish requires all three conditions: an input layer, a raster layer and a non-empty result
    ''' path. The check is rerun whenever any of them changes.
    ''' </summary>
    Private Sub CheckFinish()
        If LayerComboBox.SelectedIndex < 0 Then
            SurfaceWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        ElseIf txtResult.Text = String.Empty Then
            SurfaceWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If cmbRasterLay.SelectedIndex < 0 Then
            SurfaceWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        SurfaceWizard.CurrentPage.FinishEnabled = True
    End Sub

    Private Sub cmbRasterLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbRasterLay.SelectedIndexChanged
        CheckFinish()
    End Sub

    Private Sub SquareOption_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SquareOption.CheckedChanged
        ' Only the button that becomes checked updates the label; the one being unchecked also
        ' raises CheckedChanged but does nothing.
        If SquareOption.Checked = True Then
            SizeLabel.Text = "Size of the search block:"

        End If
    End Sub

    Private Sub CircleOption_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CircleOption.CheckedChanged
        If CircleOption.Checked = True Then
            SizeLabel.Text = "Radius of the search circle:"
        End If
    End Sub

    Private Sub SizeTextBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles SizeTextBox.KeyPress
        Dim KeyAscii As Char = eventArgs.KeyChar
        ' When ET_CheckInteger returns True, setting Handled drops the typed character before it
        ' reaches the box.
        eventArgs.Handled = ArcGisHelpers.ET_CheckInteger(CType(eventSender, System.Windows.Forms.TextBox), KeyAscii, False)
    End Sub

    Private Sub SizeTextBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SizeTextBox.TextChanged
        ' The size is forced to an odd value, and for non-negative input to at least 3. CInt first
        ' rounds any decimal, then even numbers go up by one and 1 becomes 3. For example, 4 gives
        ' 5, 2 gives 3, 0 gives 3, and 7 stays 7.
        If IsNumeric(SizeTextBox.Text) = True Then
            Dim res As Integer
            res = Int(CInt(SizeTextBox.Text))
            If (res Mod 2) = 0 Then res += 1
            If res = 1 Then res = 3
            ' Writing the value back raises TextChanged again. The value is now odd and not 1, so
            ' the second pass leaves it unchanged and the recursion stops.
            SizeTextBox.Text = res.ToString
        End If

    End Sub
End Class
End Namespace
