' Runs a wizard that converts a chosen TIN or GRID surface layer into a new feature class of
' nodes, edges or both, depending on the function string passed to the constructor. The
' constructor fills the layer list and sets the title, help text and node-type choices for that
' function. Choosing a layer reveals the output controls, and choosing an output fills p_FCdata.
' setFinish enables Finish only once both are set. FinishButton_Click optionally deletes an
' existing class, runs the matching conversion, adds the result to the focus map, writes log
' entries, shows a result form and closes the wizard.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ESRI
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.System
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geometry

Namespace FenlaNia
Public Class frmETG_TIN2EdgesNodes
    ''' <summary>
    ''' Output feature class details, filled by ET_ResultLayer in cmdResultShape_Click.
    ''' FinishButton_Click later reads fullName, classReplace, locationPath, baseName and
    ''' locationCategory from it.
    ''' </summary>
    Private p_FCdata As RasterTools.ElevationTools.FCdetails
    ''' <summary>
    ''' Function string fixed at construction. It selects the title, help page, node-type options,
    ''' F1 target and which conversion FinishButton_Click calls.
    ''' </summary>
    Private m_sFun As String

    Public Sub New(ByVal sFun As String)
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich
        System.Windows.Forms.Application.DoEvents()
        InitializeComponent()

        ' store parameter:
        m_sFun = sFun

        Dim pLayers As Collection ' holds surface layers

        ' find surfaces (TIN and GRID)
        pLayers = New Collection
        ' The returned collection replaces the one just created, and its items become the layer
        ' combo entries.
        pLayers = RasterTools.LayerQueries.ET_GfenlaNiaLayers(ETM.ETStringTable.et_TIN, False, 0)

        ' A Nothing result and an empty collection both show the same message. The constructor
        ' then hooks CloseOnLoad to Load and returns, leaving the title and type setup undone.
        If pLayers Is Nothing Then
            Dim j As MsgBoxResult = MsgBox(ETM.ETStringTable.et_TIN & " / " & ETM.ETStringTable.et_GRID & " Layer, " & vbNewLine & "not found in active dataframe !", MsgBoxStyle.OkOnly, ET.ETStringTable.et_FormatError)

            AddHandler Me.Load, AddressOf RasterTools.ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If pLayers.Count = 0 Then
            Dim j As MsgBoxResult = MsgBox(ETM.ETStringTable.et_TIN & " / " & ETM.ETStringTable.et_GRID & " Layer, " & vbNewLine & "not found in active dataframe !", MsgBoxStyle.OkOnly, ET.ETStringTable.et_FormatError)

            AddHandler Me.Load, AddressOf RasterTools.ToolHelpers.CloseOnLoad
            Exit Sub

        Else
            ' found a layer:
            Dim i As Integer

            ' init the lists:
            For i = 1 To pLayers.Count

                ' Collection items are 1-based, hence the loop runs from 1 to Count.
                Call Me.LayerComboBox.Items.Add(pLayers.Item(i))

            Next i

        End If

        ' If m_sFun matches no case, the title and help keep their designer values and
        ' TypeComboBox stays empty.
        Select Case m_sFun
            Case ES.ETStringTable.et_TIN2Nodes

                Me.Text = ES.ETStringTable.et_TIN2Nodes
                Me.Wizard.HelpTitle = ES.ETStringTable.et_TIN2Nodes
                Me.WizardPage.HelpText = ETR.ETResStringTable.et_Info_TIN2Nodes

                Me.TypeComboBox.Items.Add(ES.ETStringTable.et_Chk_MassPoints)
                Me.TypeComboBox.Items.Add(ES.ETStringTable.et_Chk_IrregularMassPoints)
                Me.TypeComboBox.Items.Add(ES.ETStringTable.et_Chk_SoftCliping)
                Me.TypeComboBox.Items.Add(ES.ETStringTable.et_Chk_HardCliping)

                Me.TypeComboBox.Text = ES.ETStringTable.et_Chk_MassPoints
                Me.TypeLabel.Text = ETR.ETResStringTable.et_OutPutNodes

            ' Edges-only adds no type options, and LayerComboBox_selChange keeps the type controls
            ' hidden for this function.
            Case ES.ETStringTable.et_TIN2Edges

                Me.Text = ES.ETStringTable.et_TIN2Edges
                Me.Wizard.HelpTitle = ES.ETStringTable.et_TIN2Edges
                Me.WizardPage.HelpText = ETR.ETResStringTable.et_Info_TIN2Edges

            Case ES.ETStringTable.et_TIN2EdgesNodes

                Me.Text = ES.ETStringTable.et_TIN2EdgesNodes
                Me.Wizard.HelpTitle = ES.ETStringTable.et_TIN2EdgesNodes
                Me.WizardPage.HelpText = ETR.ETResStringTable.et_Info_TIN2EdgesNodes

                ' Edges plus nodes offers only the two mass-point options, while nodes-only also
                ' offers the clipping entries.
                Me.TypeComboBox.Items.Add(ES.ETStringTable.et_Chk_MassPoints)
                Me.TypeComboBox.Items.Add(ES.ETStringTable.et_Chk_IrregularMassPoints)

                Me.TypeComboBox.Text = ES.ETStringTable.et_Chk_MassPoints
                Me.TypeLabel.Text = ETR.ETResStringTable.et_OutPutNodes
        End Select

    End Sub

    '
    '============================================================================
    '
    Private Sub frmETG_TIN2EdgeNodes_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode

        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                ' F1 opens the help page matching the current function, the same mapping
                ' HelpButton_Click uses.
                Select Case m_sFun
                    Case ES.ETStringTable.et_TIN2Nodes
                        Call RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ES.ETStringTable.et_FunDoc_TIN02Nodes)

                    Case ES.ETStringTable.et_TIN2Edges
                        Call RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ES.ETStringTable.et_FunDoc_TIN03Edges)

                    Case ES.ETStringTable.et_TIN2EdgesNodes
                        Call RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ES.ETStringTable.et_FunDoc_TIN04Edges_Nodes)
                End Select
        End Select
    End Sub

    '
    '============================================================================
    '
    Private Sub HelpButton_Click() Handles Wizard.HelpClick

        Select Case m_sFun
            Case ES.ETStringTable.et_TIN2Nodes
                Call RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ES.ETStringTable.et_FunDoc_TIN02Nodes)

            Case ES.ETStringTable.et_TIN2Edges
                Call RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ES.ETStringTable.et_FunDoc_TIN03Edges)

            Case ES.ETStringTable.et_TIN2EdgesNodes
                Call RasterTools.HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ES.ETStringTable.et_FunDoc_TIN04Edges_Nodes)
        End Select

    End Sub

    '
    '============================================================================
    '
    Private Sub CancelButton_Click() Handles Wizard.CancelClick

        ' The wizard closes only when the user answers Yes; No leaves it open with all inputs
        ' intact.
        Dim j As MsgBoxResult = MsgBox(ETM.ETStringTable.et_CancelConfirm, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, ET.ETStringTable.et_CancelDialogTitle)

        ' cancel confirmed :
        If j = MsgBoxResult.Yes Then
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Page changes need no handling because the wizard works from a single page.
    ''' </summary>
    Private Sub Wizard_OnMoveNext(ByVal NewPage As ETwizard.WizardPage) Handles Wizard.OnMoveNext

    End Sub

    '
    '============================================================================
    '
    Private Sub FinishButton_Click() Handles Wizard.FinishClick
        Dim application As ESRI.ArcGIS.Framework.IApplication = RasterTools.ElevationTools.MxApplication

        Dim pMap As ESRI.ArcGIS.Carto.IMap
        Dim pDoc1 As ESRI.ArcGIS.ArcMapUI.IMxDocument = application.Document
        pMap = pDoc1.FocusMap

        Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass

        Dim sWizTitle As String = Me.Text
        Dim sSurfaceName As String = Me.LayerComboBox.Text
        ' Read from p_FCdata, which is filled only through cmdResultShape_Click; setFinish keeps
        ' Finish disabled until txtResult shows that name.
        Dim sOutputFC As String = p_FCdata.fullName
        Dim bOutPutNode As Boolean ' 3D Node creation
        Dim bOutPutZ As Boolean ' z value

        ' result from selection form:
        Dim sErrorString As String

        '  for forms, setting the result shape name:
        Dim pFR As RasterTools.ResultLogForm

        Dim sSurfaceType As String

        ' TIN:
        Dim pTinLayer As ESRI.ArcGIS.Carto.ITinLayer
        Dim pTin As ESRI.ArcGIS.Geodatabase.ITin

        ' GRID:
        Dim pFeLay As IFeatureLayer
        Dim pFDS As IFeatureClass

        pFC = Nothing
        Try

            ' get the FC replace status:
            If p_FCdata.classReplace Then
                ' if the class already exist, return with a message:
                If RasterTools.ElevationTools.ET_DeleteFC(p_FCdata.locationPath, p_FCdata.baseName, p_FCdata.locationCategory) Then
                Else
                    ' The existing class could not be deleted, so the run stops before any
                    ' conversion and the message is shown in red on the wizard.
                    Wizard.labDescription.Text = ETM.ETStringTable.et_FCAlreadyExist1 & p_FCdata.fullName & ETM.ETStringTable.et_FCAlreadyExist2
                    Wizard.labDescription.ForeColor = System.Drawing.Color.Red
                    Me.txtResult.Text = ""
                    Exit Sub

                End If

            End If

            ' ==================================
            ' create the TIN 2 Nodes, edges or both
            If Me.TypeComboBox.Text = ES.ETStringTable.et_Chk_MassPoints Then
                ' Only the plain mass-points choice sets the flag. IrregularMassPoints, the
                ' clipping entries or an empty combo (edges-only) all give False.
                bOutPutNode = True
            Else
                bOutPutNode = False

            End If

            bOutPutZ = Me.ZValuesCheckBox.Checked

            ' The surface type decides between the TIN and GRID branches. Any other type leaves
            ' pFC as Nothing, so the failure path below reports it.
            sSurfaceType = RasterTools.LayerQueries.FenlaNiaLayerType(sSurfaceName)
            sErrorString = String.Empty

            pFR = New RasterTools.ResultLogForm
            pFR.Text = sWizTitle

            ' When this check fails, the error goes into a result form placed 20 pixels up and
            ' left of the wizard. The wizard then closes without writing a start entry to the log.
            If Not RasterTools.LookupTables2.CheckFunction(sErrorString, Nothing) Then
                pFR.ResultLabel.Text = sErrorString
                pFR.StartPosition = FormStartPosition.Manual
                pFR.Left = Me.Left - 20
                pFR.Top = Me.Top - 20
                pFR.Owner = Me.Owner

                Dim k As DialogResult = pFR.ShowDialog()
                pFR.Dispose()
                Me.Close()
                Call Me.Finalize()
                Exit Sub
            End If

            ' The start entry is written before conversion, so every run that reaches here also
            ' gets a completion or notification entry unless it exits early or throws.
            Call RasterTools.LogFile.ET_WriteLogEntry(ETM.ETStringTable.et_Started, sWizTitle, True)

            ' === TIN ============================================================
            If sSurfaceType = ES.ETStringTable.et_TIN Then

                ' get the layer:
                pTinLayer = RasterTools.LayerQueries.ET_GetTinLayer(sSurfaceName)
                ' Leaving here skips the result form and log end entry; Finally still releases the
                ' document and map.
                If pTinLayer Is Nothing Then
                    Exit Sub
                End If

                pTin = pTinLayer.Dataset

                Select Case m_sFun

                    Case ES.ETStringTable.et_TIN2Nodes

                        ' Nodes-only passes the raw type text rather than bOutPutNode, so all four
                        ' type choices reach the conversion.
                        pFC = RasterTools.ConversionFlags.Tin2Nodes(pTin, sOutputFC, bOutPutZ, Me.TypeComboBox.Text, sErrorString)

                    Case ES.ETStringTable.et_TIN2Edges
                        pFC = RasterTools.ConversionFlags.Tin2Edges(pTin, sOutputFC, bOutPutZ, sErrorString)

                    Case ES.ETStringTable.et_TIN2EdgesNodes
                        pFC = RasterTools.ConversionFlags.Tin2Edges_Nodes(pTin, sOutputFC, bOutPutZ, bOutPutNode, sErrorString)
                End Select

                ' === GRID ============================================================
            ElseIf sSurfaceType = ES.ETStringTable.et_GRID Then

                pFeLay = RasterTools.LayerQueries.ET_getLayer(sSurfaceName)
                If pFeLay Is Nothing Then
                    Exit Sub
                End If

                ' The GRID path works on the layer's feature class rather than a TIN dataset.
                pFDS = pFeLay.FeatureClass

                Select Case m_sFun

                    Case ES.ETStringTable.et_TIN2Nodes
                        pFC = RasterTools.ConversionFlags.Grid2Nodes(pFDS, sOutputFC, bOutPutZ, sErrorString)

                    Case ES.ETStringTable.et_TIN2Edges
                        pFC = RasterTools.ConversionFlags.Grid2Edges(pFDS, sOutputFC, bOutPutZ, sErrorString)

                    Case ES.ETStringTable.et_TIN2EdgesNodes
                        pFC = RasterTools.ConversionFlags.Grid2Edges_Nodes(pFDS, sOutputFC, bOutPutZ, bOutPutNode, sErrorString)

                End Select

            End If

            ' end check
            Dim sMsg As String
            ' A non-Nothing class counts as success; it is added to the focus map before the
            ' completion message is logged.
            If Not pFC Is Nothing Then
                Call RasterTools.LayerQueries.ET_AddLayerToMap(pFC, pMap)

                pFR.ResultLabel.Text = ETM.ETStringTable.et_Completed

                sMsg = ETM.ETStringTable.et_FeatureClass & STConst.cSPACE & ETM.ETStringTable.et_Created
                Call RasterTools.LogFile.ET_WriteLogEntry(sMsg, sWizTitle, True)          ' now log file process:
                sMsg = STConst.cSEP1
                Call RasterTools.LogFile.ET_WriteLogEntry(sMsg, "", False)

            Else
                ' A Nothing result with no error text is reported with the cancel title, treating
                ' it as an aborted run.
                If sErrorString = String.Empty Then
                    pFR.ResultLabel.Text = ETM.ETStringTable.et_CancelDialogTitle
                Else
                    pFR.ResultLabel.Text = sErrorString
                End If

                sMsg = RasterTools.ArcGisHelpers.ET_GetVerString() & ETM.ETStringTable.et_Notification & STConst.cSPACE & sErrorString
                Call RasterTools.LogFile.ET_WriteLogEntry(sMsg, sWizTitle, True)          ' now log file process:
                sMsg = STConst.cSEP1
                Call RasterTools.LogFile.ET_WriteLogEntry(sMsg, "", False)

            End If
            ' Unlike the early check failure, the final result form is placed exactly at the
            ' wizard's position.
            pFR.StartPosition = FormStartPosition.Manual ' Besser

            pFR.Left = Me.Left ' Speziell, bestimmte Position angeben
            pFR.Top = Me.Top ' festlegen, keine Variable!

            pFR.Owner = Me.Owner

            ' The result form is modal, so the wizard closes only after the user dismisses it.
            Dim j As DialogResult = pFR.ShowDialog()
            pFR.Dispose()

            Me.Close()
            Call Me.Finalize()
            Exit Sub

        Catch ex As Exception
            ' On an exception, only a message box is shown; the wizard stays open, so the user can
            ' adjust inputs and press Finish again.
            Dim jErr As MsgBoxResult = MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, sWizTitle)

        Finally
            ' Runs on every exit, including the early Exit Sub returns and exceptions reported by
            ' the Catch. Only the document and map references are released here.
            Call RasterTools.ArcGisHelpers.ET_ReleaseObject((pDoc1))
            Call RasterTools.ArcGisHelpers.ET_ReleaseObject((pMap))

        End Try

    End Sub

    '
    '=================================================================================================
    '
    Private Sub LayerComboBox_selChange(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LayerComboBox.SelectedIndexChanged
        ' The output and Z controls stay hidden until a surface layer is chosen.
        Me.OutputLabel.Visible = True
        Me.txtResult.Visible = True
        Me.cmdResultShape.Visible = True
        Me.ZValuesCheckBox.Visible = True

        ' The type controls are shown for every function except edges-only, whose type combo has
        ' no entries.
        If m_sFun <> ES.ETStringTable.et_TIN2Edges Then
            Me.TypeLabel.Visible = True
            Me.TypeComboBox.Visible = True

        End If

        ' Re-evaluated here because a layer may be chosen after the output name is already set.
        Call setFinish()

    End Sub

    '
    '=================================================================================================
    '     
    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        Dim sClasses As String

        ' An output can only be chosen after a surface layer, so SelectedIndex -1 stops here with
        ' a message.
        If Me.LayerComboBox.SelectedIndex < 0 Then
            Dim j As MsgBoxResult

            j = MsgBox(ETM.ETStringTable.et_Select_Lay, MsgBoxStyle.OkOnly, ETM.ETStringTable.et_FormatError)
            Exit Sub
        End If

        sClasses = ET.ST_LAYERS_FC_SPATIAL
        ' On success the chosen name is shown; on failure the text is cleared, which disables
        ' Finish through setFinish.
        If RasterTools.ElevationTools.ET_ResultLayer(sClasses, p_FCdata, Me) Then
            Me.txtResult.Text = p_FCdata.fullName
        Else
            Me.txtResult.Text = String.Empty
        End If

        Call setFinish()

    End Sub

    ''' <summary>
    ''' Finish is enabled only when both a layer is selected and txtResult is non-empty. For
    ''' example, SelectedIndex 0 with txtResult "" gives False, and SelectedIndex -1 gives False
    ''' whatever the text.
    ''' </summary>
    Private Sub setFinish()

        If Me.LayerComboBox.SelectedIndex >= 0 Then
            If Me.txtResult.Text <> String.Empty Then
                Me.Wizard.CurrentPage.FinishEnabled = True
            Else
                Me.Wizard.CurrentPage.FinishEnabled = False
            End If
        Else
            Me.Wizard.CurrentPage.FinishEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Nothing runs on Load here. CloseOnLoad is attached separately in the constructor when no
    ''' surface layers are found.
    ''' </summary>
    Private Sub frmETG_TIN2EdgeNodes_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace
