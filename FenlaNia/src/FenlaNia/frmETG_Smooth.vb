' Builds a new raster from a raster layer in the current ArcMap document, using a 3- or 5-cell
' neighbourhood setting, and adds the result to the focus map. The constructor lists the raster
' layers and the default output formats. Choosing a layer reveals the output controls. The output
' button and the format combo together set the output name. cmdResultShape_Exit enables Finish
' only when both a layer and an output name are present. Finish validates the name and initialises
' the sequence lookup through SeqInit before calling ET_GetSeq. It then reports the outcome in a
' modal ResultLogForm and closes this form.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports RasterTools


Namespace FenlaNia
Public Class frmETG_Smooth

    ''' <summary>
    ''' The form is not yet shown while the constructor runs, so it cannot close itself here. When
    ''' no usable layers exist, it hooks ToolHelpers.CloseOnLoad to the Load event instead, and the
    ''' form shuts as soon as it loads.
    ''' </summary>
    Public Sub New()
        Dim l_iInvalidCount As Integer
        Dim l_pTempLayerCol As Collection

        Call System.Windows.Forms.Application.DoEvents()

        InitializeComponent()

        ' l_iInvalidCount is read after ETG_GetRasterLayers returns, so the call fills it with the
        ' number of raster layers it rejected.
        l_pTempLayerCol = New Collection
        ' add layer names to combo box
        l_pTempLayerCol = LayerQueries.ETG_GetRasterLayers(True, l_iInvalidCount, FenlaNia50.modMain.pLanguageFile.Lookup(146820))
        'If ETG_GetRasterLayers() is nothing, no layers were found, Exit sub to prevent crash
        If l_pTempLayerCol Is Nothing Then
            MsgBox(FenlaNia50.modMain.pLanguageFile.Lookup(109736), , FenlaNia50.modMain.pLanguageFile.Lookup(137))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        Else
            ' Rejected layers only raise a warning. The valid layers found alongside them are
            ' still listed.
            Select Case l_iInvalidCount
                Case Is >= 1
                    Dim l_msgboxResult As Microsoft.VisualBasic.MsgBoxResult
                    l_msgboxResult = MsgBox(FenlaNia50.modMain.pLanguageFile.Lookup(109795))
            End Select
            'No valid layers
            Select Case l_pTempLayerCol.Count
                ' A collection that exists but holds no layers is treated the same as Nothing:
                ' error message, then close on load.
                Case 0
                    Dim l_msgboxResult As Microsoft.VisualBasic.MsgBoxResult
                    l_msgboxResult = MsgBox(FenlaNia50.modMain.pLanguageFile.Lookup(109736), , FenlaNia50.modMain.pLanguageFile.Lookup(137))
                    AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
                    Exit Sub
            End Select
            ' VB Collection indexes start at 1, so the loop runs from 1 to Count. Layers are added
            ' to the combo in collection order.
            For i As Integer = 1 To l_pTempLayerCol.Count
                cmbLay.Items.Add(l_pTempLayerCol.Item(i))
            Next i
        End If

        ' Three default output formats are offered. cmdResultShape_Click may later replace this
        ' list depending on the format the user picks.
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add(FenlaNia50.modMain.pLanguageFile.Lookup(67400))
        cmbFormat.Items.Add(FenlaNia50.modMain.pLanguageFile.Lookup(112151))
        cmbFormat.Items.Add(FenlaNia50.modMain.pLanguageFile.Lookup(112160))

        Me.Text = FenlaNia50.modMain.pLanguageFile.Lookup(18583)
        MainWizard.HelpTitle = FenlaNia50.modMain.pLanguageFile.Lookup(18583)

        FormatPage.HelpText = FenlaNia50.modMain.pLanguageFile.Lookup(199704)

    End Sub

    ''' <summary>
    ''' F1 opens help topic 15017, the same topic as the wizard's Help button.
    ''' </summary>
    Private Sub frmETG_Smooth_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "15017")
        End Select
    End Sub

    Private Sub frmETG_Smooth_HelpClick() Handles MainWizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "15017")
    End Sub

    ''' <summary>
    ''' Only a Yes answer closes the form. No leaves the wizard open unchanged.
    ''' </summary>
    Private Sub frmETG_Smooth_CancelClick() Handles MainWizard.CancelClick
        Dim msgboxResult As Microsoft.VisualBasic.MsgBoxResult

        msgboxResult = MsgBox(FenlaNia50.modMain.pLanguageFile.Lookup(78523), MsgBoxStyle.Question + MsgBoxStyle.YesNo, FenlaNia50.modMain.pLanguageFile.Lookup(78608))
        If msgboxResult = MsgBoxResult.Yes Then
            Call Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs the tool. Each early Exit Sub inside the Try still passes through Finally, which
    ''' releases the document and focus map.
    ''' </summary>
    Private Sub frmETG_Smooth_FinishClick() Handles MainWizard.FinishClick
        ' Check output raster.
        Dim l_pRasterDataset As IRasterDataset2
        Dim l_pOutRasterDataset As IRasterDataset2
        Dim l_sResultPath As String
        Dim l_sResultWorkspace As String
        Dim l_sGRIDRaster As String
        Dim l_bNotOK As Boolean
        Dim l_sResult As String
        Dim m_ArcMap As ESRI.ArcGIS.Framework.IApplication
        Dim m_docPage As IMxDocument
        l_sResultPath = String.Empty
        l_sResultWorkspace = String.Empty
        l_sGRIDRaster = String.Empty
        l_bNotOK = False

        m_ArcMap = ElevationTools.MxApplication
        m_docPage = m_ArcMap.Document
        Dim m_focusMap As IMap
        m_focusMap = m_docPage.FocusMap

        Dim l_sFormName As String
        Dim l_sLayerName As String
        Dim l_sRasterOut As String
        l_sFormName = MyBase.Text
        l_sLayerName = cmbLay.Text
        l_sRasterOut = Me.txtResult.Text

        ' ETG_IsValidRasterName returns ET_False for an acceptable name and otherwise returns a
        ' message to show. It also fills the result workspace, path and GRID flag used further
        ' down.
        l_sResult = TempRasterManager.ETG_IsValidRasterName(l_sRasterOut, l_sResultWorkspace, l_sResultPath, l_sGRIDRaster, l_bNotOK, True)
        Try
            If l_sResult <> ET_False Then
                MsgBox(l_sResult)
                Exit Sub
            End If
            Dim l_pRasterLayerIn As IRasterLayer
            l_pRasterLayerIn = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
            ' A missing layer or dataset ends Finish silently, with no message and the form left
            ' open.
            If l_pRasterLayerIn Is Nothing Then
                Exit Sub
            End If
            l_pRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(l_pRasterLayerIn)
            If l_pRasterDataset Is Nothing Then
                Exit Sub
            End If
            Dim l_iNeighGeometry As Integer
            ' The radio choice maps directly to the neighbourhood size: checked gives 3, anything
            ' else gives 5.
            If ThreeNeighborRadio.Checked = True Then
                l_iNeighGeometry = 3
            Else
                l_iNeighGeometry = 5
            End If


            Dim l_sMessage As String
            l_sMessage = String.Empty

            Dim l_frmSeq As ResultLogForm
            l_frmSeq = New ResultLogForm
            l_frmSeq.Text = l_sFormName

            ' SeqInit must succeed before ET_GetSeq is called. On failure, its message is shown in
            ' the result log, placed 20 pixels up and left of this form, and the wizard closes
            ' without running the tool.
            Select Case LookupTables2.SeqInit(l_sMessage, Nothing)
                Case False
                    l_frmSeq.ResultLabel.Text = l_sMessage
                    l_frmSeq.StartPosition = Windows.Forms.FormStartPosition.Manual
                    l_frmSeq.Left = Me.Left - 20
                    l_frmSeq.Top = Me.Top - 20
                    l_frmSeq.Owner = Me.Owner
                    Call l_frmSeq.ShowDialog()
                    l_frmSeq.Dispose()
                    Me.Close()
                    Me.Finalize()
                    Exit Sub
            End Select

            Call LogFile.ET_WriteLogEntry("DATA MANAGEMENT", l_sFormName, True)

            l_pOutRasterDataset = Nothing
            ' l_sMessage is passed in again. When the returned dataset is Nothing, it may hold the
            ' reason, which is used just below.
            l_pOutRasterDataset = ModuleFlags.ET_GetSeq(l_pRasterDataset, l_sRasterOut, l_iNeighGeometry, l_sMessage)

            If Not l_pOutRasterDataset Is Nothing Then
                ' l_sResultPath comes from the earlier name validation, so the layer is added from
                ' the location that was checked.
                Call TempRasterManager.ET_AddRasterLayerToMap(l_sResultPath, l_pOutRasterDataset, m_focusMap)
                Call ArcGisHelpers.ET_ReleaseObject(m_docPage)
                m_docPage = Nothing

                l_frmSeq.ResultLabel.Text = FenlaNia50.modMain.pLanguageFile.Lookup(110451)
                Call LogFile.ET_WriteLogEntry(FenlaNia50.modMain.pLanguageFile.Lookup(67427), l_sFormName, True)
                Call LogFile.ET_WriteLogEntry(FenlaNia50.modMain.pLanguageFile.Lookup(67444), "", False)
            Else
                ' An empty message falls back to a generic failure text so the result label is
                ' never blank.
                If l_sMessage = String.Empty Then
                    l_frmSeq.ResultLabel.Text = FenlaNia50.modMain.pLanguageFile.Lookup(111773)
                Else
                    l_frmSeq.ResultLabel.Text = l_sMessage
                End If
                ' Failures are logged with the version string in front, to match the exception
                ' path below.
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & FenlaNia50.modMain.pLanguageFile.Lookup(50695) & l_sMessage, l_sFormName, True)
                Call LogFile.ET_WriteLogEntry(FenlaNia50.modMain.pLanguageFile.Lookup(67444), "", False)
            End If

            ' Both success and failure reach this point. The log appears at this form's position,
            ' modally, and the wizard closes after it is dismissed.
            l_frmSeq.StartPosition = Windows.Forms.FormStartPosition.Manual
            l_frmSeq.Left = Me.Left
            l_frmSeq.Top = Me.Top
            l_frmSeq.Owner = Me.Owner
            Call l_frmSeq.ShowDialog()
            l_frmSeq.Dispose()
            Me.Close()
            Me.Finalize()
            Exit Sub
        Catch ex As Exception
            Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & ex.Message, l_sFormName, True)
            MsgBox(ex.Message, , FenlaNia50.modMain.pLanguageFile.Lookup(137))
            Exit Sub
        Finally
            ' Runs on every path, including the early exits and after Close.
            Call ArcGisHelpers.ET_ReleaseObject(m_docPage)
            Call ArcGisHelpers.ET_ReleaseObject(m_focusMap)
        End Try

    End Sub

    ''' <summary>
    ''' A layer must be chosen first, otherwise the user only gets a message and the output picker
    ''' does not open.
    ''' </summary>
    Private Sub cmdResultShape_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        'Event enables a user to specify the output RasterPath and file
        'name from a dialog box

        Dim l_sCurPath As String
        Dim l_sCurName As String
        Dim l_sCurFormat As String
        Dim l_bNotOK As Boolean
        Dim l_sGRIDRaster As String
        Dim l_sRasterName As String
        l_sCurPath = String.Empty
        l_sGRIDRaster = String.Empty
        l_sCurName = String.Empty
        l_sCurFormat = String.Empty

        With cmbLay
            If .SelectedIndex < 0 Then
                Dim msgboxResult As Microsoft.VisualBasic.MsgBoxResult
                msgboxResult = MsgBox(FenlaNia50.modMain.pLanguageFile.Lookup(111995), , FenlaNia50.modMain.pLanguageFile.Lookup(137))
                Exit Sub
            End If
        End With

        l_sRasterName = TempRasterManager.ETG_GetUserRasterName(FenlaNia50.modMain.pLanguageFile.Lookup(112046), l_sCurPath, l_sCurName, l_sCurFormat, l_bNotOK, l_sGRIDRaster, Me)

        ' l_sGRIDRaster equal to ET_False means the dialog returned a usable choice. Any other
        ' value clears the output name, which then disables Finish through cmdResultShape_Exit.
        Select Case l_sGRIDRaster
            Case ET_False
                Select Case l_sRasterName
                    Case String.Empty
                        txtResult.Text = String.Empty
                    Case Else
                        ' For GRID and ASCII output, the format combo is narrowed to a single
                        ' entry. Any other format restores the three default choices.
                        Select Case l_sCurFormat

                            Case ET_GridName
                                txtResult.Text = l_sRasterName
                                cmbFormat.Items.Clear()
                                cmbFormat.Items.Add(FenlaNia50.modMain.pLanguageFile.Lookup(112094))
                                cmbFormat.Text = FenlaNia50.modMain.pLanguageFile.Lookup(112094)
                            Case ET_AscRasterName
                                txtResult.Text = l_sRasterName
                                cmbFormat.Items.Clear()
                                cmbFormat.Items.Add(FenlaNia50.modMain.pLanguageFile.Lookup(112128))
                                cmbFormat.Text = FenlaNia50.modMain.pLanguageFile.Lookup(112128)

                            Case Else
                                cmbFormat.Items.Clear()
                                cmbFormat.Items.Add(FenlaNia50.modMain.pLanguageFile.Lookup(67400))
                                cmbFormat.Items.Add(FenlaNia50.modMain.pLanguageFile.Lookup(112151))
                                cmbFormat.Items.Add(FenlaNia50.modMain.pLanguageFile.Lookup(112160))
                                Dim l_sCurFormat2 As String
                                ' The last four characters are taken as the extension; a name
                                ' shorter than four characters is taken whole.
                                l_sCurFormat2 = Strings.Right(l_sRasterName, 4)
                                ' If the extension part does not contain ET_AscName, the name is
                                ' converted to the first default format and that format is
                                ' selected. Otherwise the name and returned format are kept as
                                ' given.
                                Select Case InStr(l_sCurFormat2, ET_AscName)
                                    Case 0
                                        Dim l_sResultName As String
                                        l_sResultName = TempRasterManager.ETG_ChangeRasterFormat(l_sRasterName, FenlaNia50.modMain.pLanguageFile.Lookup(67400))
                                        txtResult.Text = l_sResultName
                                        cmbFormat.Text = FenlaNia50.modMain.pLanguageFile.Lookup(67400)
                                    Case Else

                                        cmbFormat.Text = l_sCurFormat
                                        txtResult.Text = l_sRasterName
                                End Select


                        End Select
                End Select
            Case Else
                txtResult.Text = String.Empty
        End Select

        ' The output name may have just changed or been cleared, so the Finish button state is
        ' recomputed.
        cmdResultShape_Exit()
    End Sub

    ''' <summary>
    ''' This only checks that both fields are filled in. The name itself is validated later, in
    ''' FinishClick.
    ''' </summary>
    Private Sub cmdResultShape_Exit()
        With Me
            If .cmbLay.SelectedIndex < 0 Then
                MainWizard.CurrentPage.FinishEnabled = False
            Else
                Select Case .txtResult.Text
                    Case String.Empty
                        MainWizard.CurrentPage.FinishEnabled = False
                    Case Else
                        MainWizard.CurrentPage.FinishEnabled = True
                End Select
            End If
        End With

    End Sub

    ''' <summary>
    ''' ET_KeyPress decides whether the key is rejected. A True result marks the key handled so it
    ''' never reaches the text box.
    ''' </summary>
    Private Sub txt_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim l_cKeyChar As Char
        Dim eventSenderSave As TextBox = DirectCast(eventSender, TextBox)
        l_cKeyChar = eventArgs.KeyChar
        eventArgs.Handled = ArcGisHelpers.ET_KeyPress(eventSenderSave, l_cKeyChar, False)
    End Sub

    ''' <summary>
    ''' Every typed character is discarded, so the format can only be chosen from the list.
    ''' </summary>
    Private Sub cmbLayers_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The output controls start hidden, and the first layer selection reveals them. Finish is
    ''' rechecked because a layer is now selected.
    ''' </summary>
    Private Sub cmbLayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        Me.cmdResultShape.Visible = True
        Me.txtResult.Visible = True
        Me.labS1.Visible = True
        Me.labS4.Visible = True
        Me.cmbFormat.Visible = True
        Me.NeighborGroup.Visible = True
        cmdResultShape_Exit()
    End Sub

    ''' <summary>
    ''' Keeps the output name consistent with the chosen format. The current text, even if empty, is
    ''' passed to ETG_ChangeRasterFormat and its result replaces the text box contents.
    ''' </summary>
    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        Dim l_sNewName As String
        l_sNewName = TempRasterManager.ETG_ChangeRasterFormat(Me.txtResult.Text, Me.cmbFormat.Text)
        Me.txtResult.Text = l_sNewName

    End Sub

End Class
End Namespace
