' Runs a wizard that calculates volumes for the polygons of a chosen layer against a chosen TIN
' surface, either as a 3D volume or relative to a level. The constructor fills the polygon and TIN
' lists from the current map and sets the caption and help text for the function string it is
' given. The control handlers show the level inputs and call checkWizardPage after each change, so
' Finish is enabled only when every required input is present. Finish may delete an existing
' output class, checks a size limit, and picks one of four calculation routines by surface type
' and function. It then logs the outcome, adds any result to the map, shows a result dialog and
' closes.
Option Strict On

Imports ET
Imports ETSpatial
Imports ETDataMan
Imports RasterTools

Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.SystemUI

Namespace FenlaNia
Public Class frmETS_VolumeForPolygons

    ''' <summary>
    ''' Output feature class settings filled by ET_BrowseSaveShapefile in cmdAdd_OK_Click; Finish
    ''' reads its full name, replace flag and location fields.
    ''' </summary>
    Dim m_FCDetails As ElevationTools.FCdetails
    ''' <summary>
    ''' Set once in the constructor and compared against MATH_SpatialVolume3D and
    ''' MATH_SpatialVolumePlane; any other value leaves the caption unchanged, makes help do nothing
    ''' and makes Finish report failure because no routine runs.
    ''' </summary>
    Private m_sVolumeFunction As String

    Public Sub New(ByVal sFun As String)
        MyBase.New()

        System.Windows.Forms.Application.DoEvents()

        InitializeComponent()

        Dim Lays As New Collection
        Dim i As Integer
        Dim bEmpty As Boolean

        m_sVolumeFunction = sFun

        'Polygon layer
        bEmpty = False
        ' A True bEmpty after this call only produces a warning, and setup continues with whatever
        ' layers came back.
        Lays = ET_GetProjectedFL(ET.g_str_DescSL_Box, bEmpty)
        If Lays Is Nothing Then
            MsgBox(g_str_DataNoExists, MsgBoxStyle.OkOnly, g_str_Error)
            ' Exit Sub right after Close skips the rest of the setup, so the TIN list and the
            ' captions are never filled.
            Close()
            Exit Sub
        End If
        If bEmpty = True Then
            MsgBox(g_str_DataIsEmpty, MsgBoxStyle.OkOnly)
        End If
        ' An empty collection is handled like a missing one, because the wizard cannot run without
        ' a polygon layer.
        If Lays.Count = 0 Then
            MsgBox(g_str_DataNoExists, MsgBoxStyle.OkOnly, g_str_Error)
            Close()
            Exit Sub
        End If
        ' VB Collection indexes start at 1, hence the loop from 1 to Count.
        For i = 1 To Lays.Count
            LayerComboBox.Items.Add(Lays.Item(i))
        Next i

        'TIN layers
        Dim iCount As Integer
        Lays = ET_GfenlaNiaLayers(TINCapt, False, iCount)
        If Lays Is Nothing Then
            MsgBox(g_str_DataNoExists, MsgBoxStyle.OkOnly, g_str_Error)
            Close()
            Exit Sub
        End If
        ' A positive iCount only warns; the TIN list is still filled.
        If iCount > 0 Then
            MsgBox(g_str_DataIsEmpty)
        End If
        ' A Select with a single case, used here as an If: no TIN layers means the form cannot
        ' proceed.
        Select Case Lays.Count
            Case 0
                MsgBox(g_str_DataNoExists, MsgBoxStyle.OkOnly, g_str_Error)
                Close()
                Exit Sub
        End Select
        TinLayerComboBox.Items.Clear()
        For i = 1 To Lays.Count
            TinLayerComboBox.Items.Add(Lays.Item(i))
        Next i

        ' The same function string later chooses the help topic and the calculation routine in
        ' Finish.
        Select Case m_sVolumeFunction
            Case MATH_SpatialVolume3D
                Me.Text = g_str_CalcVolume
                WizardHost.HelpTitle = g_str_CalcVolume
                SelectionPage.HelpText = g_str_HP_CalcVolumePolygon
            Case MATH_SpatialVolumePlane
                Me.Text = g_str_CalcUsingLevel
                WizardHost.HelpTitle = g_str_CalcUsingLevel
                SelectionPage.HelpText = g_str_HP_CalcVolumePolygonLevel
        End Select
    End Sub
    ''' <summary>
    ''' F1 gives the same help topics as the wizard's Help button.
    ''' </summary>
    Private Sub frmETS_VolumeForPolygons_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        'OnHelp
        Select Case e.KeyCode
            Case Windows.Forms.Keys.F1
                Select Case m_sVolumeFunction
                    Case MATH_SpatialVolume3D
                        ET_ShowHelp(Me.Handle.ToInt32, HLP_CalcVolumePolygon)
                    Case MATH_SpatialVolumePlane
                        ET_ShowHelp(Me.Handle.ToInt32, HLP_CalcVolumePolygonPlane)
                End Select
        End Select
    End Sub

    Private Sub WizardHost_HelpClick() Handles WizardHost.HelpClick
        Select Case m_sVolumeFunction
            Case MATH_SpatialVolume3D
                ET_ShowHelp(Me.Handle.ToInt32, HLP_CalcVolumePolygon)
            Case MATH_SpatialVolumePlane
                ET_ShowHelp(Me.Handle.ToInt32, HLP_CalcVolumePolygonPlane)
        End Select
    End Sub

    Private Sub WizardHost_CancelClick() Handles WizardHost.CancelClick
        Dim R As MsgBoxResult = MsgBox(Question_CancelCurrentOperationMSG, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, _
               Question_cancel_caption)
        ' Only a Yes answer closes the form; No leaves all inputs as they are.
        If R = MsgBoxResult.Yes Then Me.Close()
    End Sub

    Private Sub WizardHost_OnMoveNext(ByVal currentpage As ETwizard.WizardPage) Handles WizardHost.OnMoveNext

    End Sub
    Private Sub WizardHost_FinishClick() Handles WizardHost.FinishClick
        Dim pApp As IApplication = CType(ElevationTools.MxApplication, IApplication)
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap

        Dim RetFeatClass As IFeatureClass
        Dim sAccept As String

        Dim sReportTitle As String = Me.Text
        Dim sPolygonLayer As String = LayerComboBox.Text

        ' Finish is enabled only after a successful browse has filled txtResult, and that browse
        ' also fills m_FCDetails, so the full name is set here.
        Dim sOutshape As String = m_FCDetails.fullName
        RetFeatClass = Nothing
        Dim pAProp As ResultLogForm = Nothing

        Try
            'Delete
            If m_FCDetails.classReplace Then
                If ElevationTools.ET_DeleteFC(m_FCDetails.locationPath, m_FCDetails.baseName, m_FCDetails.locationCategory) = False Then
                    WizardHost.labDescription.Text = g_str_ShapeExists1 & m_FCDetails.fullName & g_str_ShapeExists2
                    WizardHost.labDescription.ForeColor = Color.Red
                    txtResult.Text = ""
                    Exit Sub
                End If
            End If

            Dim pInPolyFC As IFeatureClass
            Dim pInPloyLayer As IFeatureLayer
            Dim sTIN As String
            Dim dLevel As Double
            Dim sLevelField As String
            Dim sSuffix As String
            Dim sSurfaceType As String
            Dim tin As ITin
            Dim bSelect As Boolean
            Dim pTinLayer As ITinLayer

            'GetLayer
            pInPloyLayer = ET_getLayer(sPolygonLayer)
            ' Missing layers end the operation with no message, and the Finally block still
            ' releases the map references.
            If pInPloyLayer Is Nothing Then
                Exit Sub
            End If
            pInPolyFC = pInPloyLayer.FeatureClass
            If pInPolyFC Is Nothing Then Exit Sub

            sTIN = TinLayerComboBox.Text
            sSurfaceType = FenlaNiaLayerType(sTIN)
            bSelect = UseLevelFieldsCheckBox.Checked
            ' A level comes either from a field, with dLevel 0, or from a constant with an empty
            ' field name. For example, the text "12.5" gives dLevel = 12.5 and sLevelField = "".
            ' CDbl is safe to call here because checkWizardPage required IsNumeric before Finish
            ' was enabled.
            If bSelect Then
                sLevelField = cmbLevelFields.Text
                dLevel = 0
            Else
                dLevel = CDbl(LevelTextBox.Text)
                sLevelField = ""
            End If
            ' sSuffix is passed by the limit check and the routines; if it is non-empty when no
            ' result comes back, it replaces the generic failure text.
            sSuffix = String.Empty

            pAProp = New ResultLogForm
            pAProp.Text = sReportTitle
            ' The surface type string picks the branch; a type matching neither case leaves
            ' RetFeatClass Nothing, so the failure path runs.
            Select Case sSurfaceType
                Case g_str_PointLayName_ESRITin
                    pTinLayer = ET_GetTinLayer(sTIN)
                    If pTinLayer Is Nothing Then Exit Sub
                    tin = pTinLayer.Dataset

                    'check if the number of TIN triangles exceeds the MAX allowable number
                    If ET_MaxAllowedNumInEdit(1000, tin.DataTriangleCount, sSuffix, Nothing) = False Then
                        pAProp.ResultLabel.Text = sSuffix
                        pAProp.StartPosition = FormStartPosition.Manual
                        pAProp.Left = Me.Left - 20
                        pAProp.Top = Me.Top - 20
                        pAProp.Owner = Me.Owner
                        pAProp.ShowDialog()

                        Close()
                        MyBase.Finalize()
                        Exit Sub
                    End If

                    'Report execution and start time.
                    ET_WriteLogEntry(g_sLogFile, sReportTitle, True)

                    'Execute depending on the function type:
                    Select Case m_sVolumeFunction
                        Case MATH_SpatialVolume3D
                            RetFeatClass = ETS_VolumeOfPolygonsEsriTin(pInPolyFC, tin, sOutshape, dLevel, sLevelField, sSuffix)
                        Case MATH_SpatialVolumePlane
                            RetFeatClass = ETS_VolumePolygonsEsriTinForLevel(pInPolyFC, tin, sOutshape, dLevel, sLevelField, sSuffix)
                    End Select
                Case g_str_PointLayName_ETTin
                    Dim pInLayer As IFeatureLayer
                    Dim pInFClass As IFeatureClass
                    Dim iCount As Integer

                    pInLayer = ET_getLayer(sTIN)
                    If pInLayer Is Nothing Then
                        Exit Sub
                    End If
                    pInFClass = pInLayer.FeatureClass
                    If pInFClass Is Nothing Then
                        Exit Sub
                    End If

                    'count how many features to calculate
                    iCount = pInFClass.FeatureCount(Nothing)
                    'check if the number of features exceeds the MAX allowable number
                    If ET_MaxAllowedNumInEdit(1000, iCount, sSuffix, Nothing) = False Then
                        pAProp.ResultLabel.Text = sSuffix
                        pAProp.StartPosition = FormStartPosition.Manual
                        pAProp.Left = Me.Left - 20
                        pAProp.Top = Me.Top - 20
                        pAProp.Owner = Me.Owner
                        Dim dlgResult As DialogResult = pAProp.ShowDialog()

                        Close()
                        MyBase.Finalize()

                        Exit Sub
                    End If

                    'Report execution and start time.
                    ET_WriteLogEntry(g_sLogFile, sReportTitle, True)

                    'Execute depending on the function type:
                    Select Case m_sVolumeFunction
                        Case MATH_SpatialVolume3D
                            RetFeatClass = ETS_VolumeOfPolygonsETTin(pInPolyFC, pInFClass, sOutshape, dLevel, sLevelField, sSuffix)
                        Case MATH_SpatialVolumePlane
                            RetFeatClass = ETS_VolumePolygonsETTinForLevel(pInPolyFC, pInFClass, sOutshape, dLevel, sLevelField, sSuffix)
                    End Select
            End Select

            ' On failure the log gets the version string, the end-time label and sSuffix. On
            ' success it gets only the output label, after the new class has been added to the
            ' focus map.
            If RetFeatClass Is Nothing Then
                If sSuffix <> String.Empty Then
                    pAProp.ResultLabel.Text = sSuffix
                Else
                    pAProp.ResultLabel.Text = g_str_OpFailed
                End If
                '**** Report Execution and End Time.
                sAccept = ET_GetVerString() & g_Logf_ExecEndTime & sSuffix
                ET_WriteLogEntry(sAccept, sReportTitle, True)
                sAccept = vbTab & g_Logf_Done
                ET_WriteLogEntry(sAccept, "", False)
            Else
                ET_AddLayerToMap(RetFeatClass, pMap)
                pAProp.ResultLabel.Text = sOutput
                sAccept = g_Logf_Output
                ET_WriteLogEntry(sAccept, sReportTitle, True)
                sAccept = vbTab & g_Logf_Done
                ET_WriteLogEntry(sAccept, "", False)
            End If

            ' The final result dialog opens at the wizard's own position, unlike the limit
            ' dialogs, which are offset by 20 pixels.
            pAProp.StartPosition = FormStartPosition.Manual
            pAProp.Left = Me.Left
            pAProp.Top = Me.Top
            pAProp.Owner = Me.Owner
            pAProp.ShowDialog()

            Close()
            MyBase.Finalize()
        Catch ex As Exception
            ET_WriteLogEntry(ex.Message, sReportTitle, True)
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, g_str_Error)
        Finally
            If pAProp IsNot Nothing Then pAProp.Dispose()
            ET_ReleaseObject(CObj(pMxDoc))
            ET_ReleaseObject(CObj(pMap))
        End Try

    End Sub

    ''' <summary>
    ''' Choosing a polygon layer shows the remaining controls and rebuilds the level-field list from
    ''' that layer. It shows either the field list or the level box, depending on the checkbox.
    ''' </summary>
    Private Sub LayerComboBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        ResultLabel.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True

        TinLayerLabel.Visible = True
        TinLayerComboBox.Visible = True
        UseLevelFieldsCheckBox.Visible = True

        fillFieldCombobox(LayerComboBox.Text)

        LevelLabel.Visible = True
        If UseLevelFieldsCheckBox.Checked = True Then
            cmbLevelFields.Visible = True
            LevelTextBox.Visible = False
        Else
            cmbLevelFields.Visible = False
            LevelTextBox.Visible = True
        End If
        checkWizardPage()
    End Sub

    Private Sub cmdAdd_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        ' An output path may be chosen only after a polygon layer is selected.
        If LayerComboBox.SelectedIndex < 0 Then
            MsgBox(g_str_noInputLayerError, MsgBoxStyle.OkOnly, g_str_Error)
            Exit Sub
        End If
        ' A cancelled or failed browse clears the path, which disables Finish again.
        If ET_BrowseSaveShapefile("", m_FCDetails, Me) = True Then
            txtResult.Text = m_FCDetails.fullName
        Else
            txtResult.Text = String.Empty
        End If
        checkWizardPage()
    End Sub

    ''' <summary>
    ''' Checks run in order: polygon layer, output path, TIN layer, then a level field or a numeric
    ''' level. The first missing input disables Finish and stops. For example, with all else set and
    ''' the checkbox off, level "abc" disables Finish while "25" enables it.
    ''' </summary>
    Private Sub checkWizardPage()
        If LayerComboBox.SelectedIndex < 0 Then
            WizardHost.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            WizardHost.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If TinLayerComboBox.SelectedIndex < 0 Then
            WizardHost.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If UseLevelFieldsCheckBox.Checked Then
            If cmbLevelFields.SelectedIndex < 0 Then
                WizardHost.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
        Else
            If Not IsNumeric(LevelTextBox.Text) Then
                WizardHost.CurrentPage.FinishEnabled = False
                Exit Sub
            End If
        End If

        WizardHost.CurrentPage.FinishEnabled = True

    End Sub
    Private Sub TinLayerComboBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TinLayerComboBox.SelectedIndexChanged
        checkWizardPage()
    End Sub
    Private Sub LevelTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LevelTextBox.KeyPress
        ' Setting Handled to True drops the typed character, so only keys accepted by
        ' ET_ControlDecimalKeyPress reach the box.
        e.Handled = ET_ControlDecimalKeyPress(CType(sender, TextBox), e.KeyChar, False)
    End Sub
    Private Sub LevelTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LevelTextBox.TextChanged
        checkWizardPage()
    End Sub
    ''' <summary>
    ''' Swaps the field list and level box, and the label text, to match the checkbox; the swap
    ''' happens only while the checkbox is visible, though the Finish state is rechecked either way.
    ''' </summary>
    Private Sub UseLevelFieldsCheckBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseLevelFieldsCheckBox.Click
        If UseLevelFieldsCheckBox.Visible = True Then
            If UseLevelFieldsCheckBox.Checked = True Then
                cmbLevelFields.Visible = True
                LevelTextBox.Visible = False
                LevelLabel.Text = g_str_FieldName
            Else
                cmbLevelFields.Visible = False
                LevelTextBox.Visible = True
                LevelLabel.Text = g_str_Level
            End If
        End If
        checkWizardPage()
    End Sub

    Private Sub UseLevelFieldsCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseLevelFieldsCheckBox.CheckedChanged

    End Sub
    ''' <summary>
    ''' Rebuilds the level-field list from the named layer. Blob, date, geometry, GUID, OID, raster
    ''' and string fields are skipped, so numeric fields and any other type remain.
    ''' </summary>
    Private Sub fillFieldCombobox(ByVal sLayer As String)
        Dim pInLayer As IFeatureLayer
        Dim pInFClass As IFeatureClass

        Dim pField As IField = Nothing
        Dim pFields As IFields
        Dim i As Integer

        pInLayer = ET_getLayer(sLayer)
        pInFClass = pInLayer.FeatureClass

        pFields = pInFClass.Fields

        ' Clearing first stops fields from an earlier polygon layer from staying in the list after
        ' a new layer is chosen.
        Me.cmbLevelFields.Items.Clear()

        For i = 0 To pFields.FieldCount - 1
            pField = pFields.Field(i)

            Select Case pField.Type
                Case esriFieldType.esriFieldTypeBlob, esriFieldType.esriFieldTypeDate, esriFieldType.esriFieldTypeGeometry, esriFieldType.esriFieldTypeGUID, esriFieldType.esriFieldTypeOID, esriFieldType.esriFieldTypeRaster, _
                        esriFieldType.esriFieldTypeString
                    'Skip
                Case Else
                    'Add the field to the combobox.
                    Me.cmbLevelFields.Items.Add(pField.Name)
            End Select
        Next

    End Sub
    Private Sub cmbLevelFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLevelFields.SelectedIndexChanged
        checkWizardPage()
    End Sub
End Class
End Namespace
