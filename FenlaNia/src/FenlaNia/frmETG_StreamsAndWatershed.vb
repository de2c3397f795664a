' Runs a two-page wizard that builds streams and a watershed from a raster layer chosen in the
' current ArcMap document. The constructor fills the layer list. The layer handler reveals the
' method and threshold controls. The three browse buttons collect output names: a stream feature
' class, an optional node feature class and an optional watershed raster. The stream and node
' buttons also fill fpdStream and fpdNode, which the Finish handler reads again to delete classes
' marked for replacement before it calls ModuleFlags2.ETG_DrainageBasin and adds the results to
' the focus map. The output buttons refuse to work until a layer is selected, and Finish is
' enabled only once a stream output name exists.
Imports VB = Microsoft.VisualBasic
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Imports System.IO
Imports System.xml
Imports System.Windows.Forms
Imports ETSCommonApp.ETSCommon
Imports ETSCommonApp.Common
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports RasterTools


Namespace FenlaNia
Public Class frmETG_StreamsAndWatershed

    ''' <summary>
    ''' Filled by the stream browse dialog; Finish uses its classReplace, path, base name and
    ''' category to delete an existing class before the run.
    ''' </summary>
    Private fpdStream As ElevationTools.FCdetails
    ''' <summary>
    ''' Same role as fpdStream, for the optional node feature class.
    ''' </summary>
    Private fpdNode As ElevationTools.FCdetails

    Public Sub New()
        MyBase.New()
        System.Windows.Forms.Application.DoEvents()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim layerCount As Integer
        Dim i As Integer
        Dim colLayers As New Microsoft.VisualBasic.Collection
        ' Returns a 1-based VB Collection of layer names and reports a count through layerCount;
        ' Nothing and an empty collection are both treated as "no usable layer".
        colLayers = LayerQueries.ETG_GetRasterLayers(False, layerCount, EmbeddedResources.GetString(50059))
        If colLayers Is Nothing Then
            MsgBox(EmbeddedResources.GetString(109736), MsgBoxStyle.OkOnly, cError)
            ' The form cannot usefully close from its own constructor, so closing is deferred to
            ' the Load event and the user never works with an empty wizard.
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' This message is informational only; filling the list continues afterwards.
        If layerCount >= 1 Then
            MsgBox(EmbeddedResources.GetString(109795), MsgBoxStyle.OkOnly)
        End If

        If colLayers.Count = 0 Then
            MsgBox(EmbeddedResources.GetString(109736), MsgBoxStyle.OkOnly, cError)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' Collection indexes start at 1, so the loop runs from 1 to Count inclusive.
        For i = 1 To colLayers.Count
            cmbLay.Items.Add(colLayers(i))
        Next

        ' These three entries are the default format list; cmdRaster_Click either replaces them
        ' with one fixed entry or restores them.
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add(FORMAT_FIRST_CHOICE)
        cmbFormat.Items.Add(FORMAT_SECOND_CHOICE)
        cmbFormat.Items.Add(FORMAT_THIRD_CHOICE)

        Me.Text = EmbeddedResources.GetString(181894)
        MainWizard.HelpTitle = EmbeddedResources.GetString(181937)
        FirstPage.HelpText = EmbeddedResources.GetString(48348)
        ' Both pages share one help text.
        SecondPage.HelpText = FirstPage.HelpText
    End Sub

#Region "Form Events"

    Private Sub frmETG_StreamsAndWatershed_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode

        ' F1 opens the same help topic as the wizard's Help button.
        If KeyCode = System.Windows.Forms.Keys.F1 Then
            HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, DIALOG_HELP)
        End If
    End Sub


    Private Sub frmETG_StreamsAndWatershed_HelpClick() Handles MainWizard.HelpClick

        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, DIALOG_HELP)

    End Sub

    Private Sub frmETG_StreamsAndWatershed_CancelClick() Handles MainWizard.CancelClick
        Dim eResp As MsgBoxResult
        ' Answering No leaves the wizard open with all entries intact.
        eResp = MsgBox(cCancel, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, cCancelTitle)
        If eResp = MsgBoxResult.Yes Then
            Me.Close()
        Else
            Exit Sub
        End If
    End Sub

    Private Sub frmETG_StreamsAndWatershed_OnMoveNext(ByVal currentPage As ETwizard.WizardPage) Handles MainWizard.OnMoveNext

        ' Re-evaluates whether Finish may be enabled when the event reports SecondPage.
        If currentPage Is SecondPage Then
            CommandButtonEnable()
        End If

    End Sub

    Private Sub frmETG_StreamsAndWatershed_FinishClick() Handles MainWizard.FinishClick

        Dim pApp As ESRI.ArcGIS.Framework.IApplication

        pApp = ElevationTools.MxApplication
        Dim pMxDoc As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim pDirRaster As IRasterDataset2
        Dim pWatRaster As IRasterDataset2
        Dim aoTitle As String = Me.Text
        Dim pRaster As IRasterLayer
        Dim nameLayer As String = cmbLay.Text
        Dim dblThreshhold As Double
        Dim pNewFclass As IFeatureClass = Nothing
        Dim strSnap As String
        Dim strNodeClass As String

        Try

            ' An empty layer name, a layer that cannot be found or a layer without a raster
            ' dataset ends Finish silently, with no message and no log entry.
            If Len(Trim(cmbLay.Text)) <= 0 Then Exit Sub

            pRaster = LayerQueries.ET_GetRasterLayer(nameLayer)
            If pRaster Is Nothing Then Exit Sub

            pDirRaster = RasterOperations.ETG_RasterDatasetFromLayer(pRaster)
            If pDirRaster Is Nothing Then Exit Sub

            Dim strMethod As String = String.Empty

            ' One of the two options must be checked; if neither is, Finish does nothing.
            If DinfOption.Checked = True Then
                strMethod = INFINITY
            ElseIf D8Option.Checked = True Then
                strMethod = EightDirection
            Else
                Exit Sub
            End If

            ' CDbl throws on non-numeric text such as "abc"; the Catch block logs the message and
            ' shows it, and the wizard stays open.
            dblThreshhold = CDbl(ThresholdBox.Text)

            Dim aNameOut As String = txtWatershed.Text
            Dim directOutput As String = ""
            Dim nameOut As String = ""
            Dim strFormat As String = String.Empty

            Dim boolIsSmartName As Boolean = False
            ' The watershed raster is optional, so the name is validated only when one was
            ' entered. The call fills directOutput, nameOut and strFormat, which are used later to
            ' reopen the result. Any result other than resource string 51280 is shown to the user
            ' and Finish stops.
            If Not aNameOut = String.Empty Then

                Dim strValidResult As String = TempRasterManager.ETG_IsValidRasterName(aNameOut, directOutput, nameOut, strFormat, boolIsSmartName, True)
                If strValidResult <> EmbeddedResources.GetString(51280) Then
                    MsgBox(strValidResult, MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
            End If

            'If Not snapped layer exist and already in directory
            If fpdStream.classReplace = True Then
                ' Existing classes marked for replacement are deleted before anything runs. If
                ' deletion fails, the description turns red and the name box is cleared, so the
                ' user has to browse again.
                If Not (ElevationTools.ET_DeleteFC(fpdStream.locationPath, fpdStream.baseName, fpdStream.locationCategory)) Then
                    MainWizard.labDescription.Text = EmbeddedResources.GetString(120742) & fpdStream.fullName & CANNOT_BE_REPLACED
                    MainWizard.labDescription.ForeColor = System.Drawing.Color.Red
                    txtStream.Text = ""
                    Exit Sub
                End If
            End If
            strSnap = txtStream.Text

            If fpdNode.classReplace = True Then
                If (ElevationTools.ET_DeleteFC(fpdNode.locationPath, fpdNode.baseName, fpdNode.locationCategory)) = False Then
                    MainWizard.labDescription.Text = EmbeddedResources.GetString(120742) & fpdNode.fullName & CANNOT_BE_REPLACED
                    MainWizard.labDescription.ForeColor = System.Drawing.Color.Red
                    txtNode.Text = ""
                    Exit Sub
                End If
            End If
            strNodeClass = txtNode.Text

            Dim pTitle As String = String.Empty
            Dim frmChangeName As New ResultLogForm
            frmChangeName.Text = aoTitle
            ' When this returns False, pTitle is shown in the result dialog, offset 20 pixels up
            ' and left from the wizard. The wizard then closes without running the tool.
            If Not LookupTables2.ET_SetRasterFileName(pTitle, Nothing) Then

                frmChangeName.ResultLabel.Text = pTitle
                frmChangeName.StartPosition = System.Windows.Forms.FormStartPosition.Manual
                frmChangeName.Left = Me.Left - 20
                frmChangeName.Top = Me.Top - 20
                frmChangeName.Owner = Me.Owner

                Dim eResp As System.Windows.Forms.DialogResult = frmChangeName.ShowDialog()
                frmChangeName.Dispose()
                Me.Close() : Me.Finalize()
                Exit Sub

            End If

            Dim strHydLogEntry As String = STREAMS_LOG_START
            Dim boolAddToLogOnly As Boolean
            boolAddToLogOnly = True
            ' The start entry is written before the run, so a failed run still has its beginning
            ' logged.
            LogFile.ET_WriteLogEntry(strHydLogEntry, aoTitle, boolAddToLogOnly)

            'create drainage basin

            pNewFclass = ModuleFlags2.ETG_DrainageBasin(pDirRaster, strSnap, strMethod, dblThreshhold, strNodeClass, aNameOut, pTitle)

            ' A Nothing result skips all map updates and jumps to the failure path.
            If pNewFclass Is Nothing Then

                GoTo staySmall

            End If


            ' The watershed raster is reopened from the pieces that validation produced. For
            ' example, nameOut is opened inside directOutput with strFormat, and it is added under
            ' the name nameOut.
            If aNameOut <> String.Empty Then

                pWatRaster = RasterOperations.ETG_OpenRasterDataset(directOutput, nameOut, strFormat)

                TempRasterManager.ET_AddRasterLayerToMap(nameOut, pWatRaster, pMap)

            End If

            LayerQueries.ET_AddLayerToMap(pNewFclass, pMap)
            ' The node class is opened by its full name and added only if opening succeeds; the
            ' stream class has already been added above.
            If strNodeClass <> "" Then
                Dim pNodeClass As IFeatureClass
                pNodeClass = FieldConverter.ET_OpenFeatureClass(strNodeClass)
                If Not (pNodeClass Is Nothing) Then
                    LayerQueries.ET_AddLayerToMap(pNodeClass, pMap)
                End If
            End If
            frmChangeName.ResultLabel.Text = DIALOG_DONE

            ' A successful run logs a normal-termination entry followed by a blank separator
            ' entry.
            strHydLogEntry = NORMAL_TERMINATION
            boolAddToLogOnly = True
            LogFile.ET_WriteLogEntry(strHydLogEntry, aoTitle, boolAddToLogOnly)

            strHydLogEntry = NewLine
            Dim strText As String = ""
            boolAddToLogOnly = False
            LogFile.ET_WriteLogEntry(strHydLogEntry, strText, boolAddToLogOnly)

            ' Jumps over the failure block so that both outcomes meet at the shared result dialog.
            GoTo leave

staySmall:

            ' An empty pTitle falls back to a generic incomplete-operation message; otherwise the
            ' text from the run is shown.
            If pTitle = String.Empty Then
                frmChangeName.ResultLabel.Text = ERROR_OPERATION_INCOMPLETED
            Else
                frmChangeName.ResultLabel.Text = pTitle
            End If

            ' The failure log records the version string, with pTitle indented on the next line.
            strHydLogEntry = ArcGisHelpers.ET_GetVerString() & NewLine & vbTab & pTitle
            boolAddToLogOnly = True
            LogFile.ET_WriteLogEntry(strHydLogEntry, aoTitle, boolAddToLogOnly)

            strHydLogEntry = NewLine
            strText = ""
            boolAddToLogOnly = False
            LogFile.ET_WriteLogEntry(strHydLogEntry, strText, boolAddToLogOnly)

' The result dialog is placed exactly over the wizard and shown modally; the wizard closes once it
' is dismissed.
leave:      frmChangeName.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            frmChangeName.Left = Me.Left
            frmChangeName.Top = Me.Top
            frmChangeName.Owner = Me.Owner
            frmChangeName.ShowDialog()
            frmChangeName.Dispose()

            Me.Close()
            Me.Finalize()

        Catch excep As System.Exception

            LogFile.ET_WriteLogEntry(excep.Message, aoTitle, True)
            MsgBox(excep.Message, MsgBoxStyle.OkOnly, aoTitle)

        Finally

            ' Runs on every exit path, including the early Exit Sub guards and exceptions.
            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pMap)

        End Try

    End Sub

#End Region

#Region "pfrmETG_HydrologyStreamsAndWatershed Events"

    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        Dim pDir As IRasterDataset2
        Dim pRaster As IRasterLayer
        Dim TheLayer As String = cmbLay.Text
        ' The extra controls appear only when the chosen name resolves to a layer with a raster
        ' dataset; otherwise they keep their current visibility.
        pRaster = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
        If pRaster Is Nothing Then Exit Sub
        pDir = RasterOperations.ETG_RasterDatasetFromLayer(pRaster)
        If pDir Is Nothing Then Exit Sub
        OptionGroup.Visible = True
        labS1.Visible = True
        ThresholdBox.Visible = True
        CommandButtonsEnabling()
    End Sub

    ''' <summary>
    ''' Next is enabled only when a layer is selected and the threshold box is non-empty. The
    ''' threshold is not checked as a number here, so bad text fails later in Finish.
    ''' </summary>
    Private Sub CommandButtonsEnabling()
        'Enable appropriate wizard buttons
        If cmbLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        If ThresholdBox.Text = String.Empty Then
            MainWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        MainWizard.CurrentPage.NextEnabled = True
    End Sub

    Private Sub cmdStream_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStream.Click

        ' Output names cannot be chosen before a layer is selected.
        If cmbLay.SelectedIndex < 0 Then
            Dim eResp As MsgBoxResult = MsgBox(SELECT_FLOWDIR_FIRST, MsgBoxStyle.OkOnly, cError)
            Exit Sub
        End If

        ' Cancelling the dialog clears the name box, which in turn disables Finish through
        ' CommandButtonEnable.
        If ElevationTools.ET_SetDialogProps(SAVE_DIALOG_STREAM, fpdStream, Me) Then
            txtStream.Text = fpdStream.fullName
        Else
            txtStream.Text = String.Empty
        End If

        CommandButtonEnable()

    End Sub

    Private Sub cmdNode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNode.Click

        If cmbLay.SelectedIndex < 0 Then
            Dim eResp As MsgBoxResult = MsgBox(SELECT_FLOWDIR_FIRST, MsgBoxStyle.OkOnly, cError)
            Exit Sub
        End If


        ' The node dialog uses the same save-dialog title as the stream dialog.
        If ElevationTools.ET_SetDialogProps(SAVE_DIALOG_STREAM, fpdNode, Me) Then
            txtNode.Text = fpdNode.fullName
        Else
            txtNode.Text = String.Empty
        End If

        CommandButtonEnable()

    End Sub

    Private Sub cmdRaster_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRaster.Click

        Dim boolIsSmartName As Boolean
        Dim directOutput As String = String.Empty
        Dim strSmartRaster As String = String.Empty
        Dim nameOut As String = String.Empty
        Dim strFormat As String = String.Empty

        If cmbLay.SelectedIndex < 0 Then
            Dim eResp As MsgBoxResult = MsgBox(SELECT_FLOWDIR_FIRST, MsgBoxStyle.OkOnly, cError)
            Exit Sub
        End If

        'Set Label and hints for GetUserName Raster Function
        Dim aoTitle As String = SAVE_DIALOG_WATERSHED

        ' Fills directOutput, nameOut, strFormat and strSmartRaster through its arguments and
        ' returns the chosen path; an empty return means no raster was chosen.
        Dim strGetRasterResult As String = TempRasterManager.ETG_GetUserRasterName(aoTitle, directOutput, nameOut, strFormat, boolIsSmartName, strSmartRaster, Me)

        ' The name is accepted only when strSmartRaster equals resource string 51280, the same
        ' string Finish treats as a valid-name result.
        If strSmartRaster <> EmbeddedResources.GetString(51280) Then
            txtWatershed.Text = String.Empty
        ElseIf strGetRasterResult = String.Empty Then
            txtWatershed.Text = String.Empty
        Else

            ' For these two formats, the format list shrinks to a single fixed entry so the user
            ' cannot switch away from it.
            If strFormat = EmbeddedResources.GetString(112083) Then
                txtWatershed.Text = strGetRasterResult
                ' Setting cmbFormat.Text to a listed item can raise
                ' cmbFormat_SelectedIndexChanged, which passes txtWatershed through
                ' ETG_ChangeRasterFormat again.
                cmbFormat.Items.Clear()
                Dim add0 As Integer = cmbFormat.Items.Add(EmbeddedResources.GetString(112094))
                cmbFormat.Text = EmbeddedResources.GetString(112094)
            ElseIf strFormat = EmbeddedResources.GetString(112117) Then
                txtWatershed.Text = strGetRasterResult
                cmbFormat.Items.Clear()
                Dim add1 As Integer = cmbFormat.Items.Add(EmbeddedResources.GetString(112128))
                cmbFormat.Text = EmbeddedResources.GetString(112128)
            Else
                cmbFormat.Items.Clear()
                cmbFormat.Items.Add(FORMAT_FIRST_CHOICE)
                cmbFormat.Items.Add(FORMAT_SECOND_CHOICE)
                cmbFormat.Items.Add(FORMAT_THIRD_CHOICE)
                ' This takes the last four characters, e.g. "C:\out\ws.tif" gives ".tif". A result
                ' shorter than four characters is taken whole.
                Dim strExtension As String = Strings.Right(strGetRasterResult, 4)
                ' If DOT_TIF is not in the last four characters, the path is converted to the
                ' first format choice, and that choice is selected to match.
                If InStr(strExtension, DOT_TIF) = 0 Then
                    txtWatershed.Text = TempRasterManager.ETG_ChangeRasterFormat(strGetRasterResult, FORMAT_FIRST_CHOICE)
                    cmbFormat.Text = FORMAT_FIRST_CHOICE
                Else
                    cmbFormat.Text = strFormat
                    txtWatershed.Text = strGetRasterResult
                End If

            End If

        End If
        CommandButtonEnable()
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        ' Rewrites the watershed path for the newly selected format, so the text box and the combo
        ' stay consistent.
        txtWatershed.Text = TempRasterManager.ETG_ChangeRasterFormat(txtWatershed.Text, cmbFormat.Text)
    End Sub

    ''' <summary>
    ''' Finish depends only on the stream output name, since the node class and watershed raster are
    ''' optional.
    ''' </summary>
    Private Sub CommandButtonEnable()
        If txtStream.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
        Else
            MainWizard.CurrentPage.FinishEnabled = True
        End If
    End Sub

#End Region

End Class
End Namespace
