' Runs the no-flow-areas tool as a one-page wizard. The user picks a raster layer from the map,
' then names a result raster and chooses its format. The constructor fills the layer and format
' lists. Picking a layer reveals the output controls, and cmdResultShape_Click gets a name and
' format from the user. Changing the format rewrites the name's extension. IsReadyToFinish enables
' Finish only when a layer is selected and a result name is present. On Finish, the name is
' checked and the layer is turned into a dataset. ModuleFlags2.NoFlowAreas then runs between log
' entries, any new raster goes into the focus map, and a ResultLogForm shows the outcome before
' the wizard closes.
#Region " Compiler options"

Option Explicit On
Option Strict On

#End Region

#Region " Imports"

Imports RasterTools

#End Region

Namespace FenlaNia

Public Class frmETG_NoFlowAreas

#Region " Form initialization"
    '------------------------------------------------------------------------------
    ' Procedure: New
    ' Purpose: Load layers in the application and prepare the form
    '------------------------------------------------------------------------------
    Public Sub New()
        Application.DoEvents()
        InitializeComponent()

        Dim i As Integer
        Dim layerStatus As Integer
        Dim layers As New Collection

        ' The layer list comes back as a 1-based Collection, and layerStatus is read afterwards as
        ' a warning level.
        layers = LayerQueries.ETG_GetRasterLayers(False, layerStatus, EmbeddedResources.aex(50059))
        ' A form cannot close itself from inside its constructor, so both failure paths register a
        ' Load handler and return early, leaving the layer list empty.
        If layers Is Nothing Then
            MsgBox(EmbeddedResources.aex(109736), MsgBoxStyle.OkOnly, EmbeddedResources.aex(137))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' A status of 1 or more only shows a warning; the form still loads if layers were found.
        If layerStatus >= 1 Then
            MsgBox(EmbeddedResources.aex(109795))
        End If

        If layers.Count = 0 Then
            MsgBox(EmbeddedResources.aex(109736), MsgBoxStyle.OkOnly, EmbeddedResources.aex(137))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        ' Collection indexes start at 1, so the loop runs from 1 to Count inclusive.
        For i = 1 To layers.Count
            cmbLay.Items.Add(layers(i))
        Next

        ' These three default format entries are rebuilt in the same order by cmdResultShape_Click
        ' for ordinary formats, so both places must stay in step.
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add(EmbeddedResources.aex(67400))
        cmbFormat.Items.Add(EmbeddedResources.aex(112151))
        cmbFormat.Items.Add(EmbeddedResources.aex(112160))

        Me.Text = EmbeddedResources.aex(41007)
        MainWizard.HelpTitle = EmbeddedResources.aex(41007)
        FirstPage.HelpText = EmbeddedResources.aex(178040)
    End Sub

    ''' <summary>
    ''' F1 and the wizard's Help button open the same help topic.
    ''' </summary>
    Private Sub frmETG_NoFlowAreas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.F1
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, EmbeddedResources.aex(177987))
        End Select
    End Sub
    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick

        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, EmbeddedResources.aex(177987))

    End Sub
    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        'Close form
        Dim answer As MsgBoxResult

        ' Cancel closes the wizard only after a Yes answer; No leaves every entry as it was.
        answer = MsgBox(EmbeddedResources.aex(78523), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, EmbeddedResources.aex(78608))
        If answer = MsgBoxResult.Yes Then

            Me.Close()

        End If

    End Sub

    '------------------------------------------------------------------------------
    ' Procedure: MainWizard_FinishClick
    ' Purpose:   Runs at click of Finish button in ET Wizard
    '------------------------------------------------------------------------------
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick

        'Return results
        Dim logResult As Boolean

        Dim arcApplication As ESRI.ArcGIS.Framework.IApplication
        Dim mxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim map As ESRI.ArcGIS.Carto.IMap

        ' The form title doubles as the log entry label and the title of the error and result
        ' dialogs.
        Dim formTitle As String = Me.Text
        Dim logEntry As String
        Dim logNote As String

        arcApplication = CType(ElevationTools.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        mxDocument = CType(arcApplication.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        map = mxDocument.FocusMap

        Dim layerName As String = cmbLay.Text
        Dim resultName As String = txtResult.Text
        Dim rasterPath As String = String.Empty
        Dim rasterName As String = String.Empty
        Dim rasterFormat As String = String.Empty
        Dim rasterFlag As Boolean = False
        Dim sourceDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset2
        Dim resultDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset2
        Dim rasterLayer As ESRI.ArcGIS.Carto.IRasterLayer
        Dim optionFlag As Boolean
        Dim statusText As String
        Dim statusForm As ResultLogForm

        optionFlag = True
        ' rasterName passed here is the name later used when the result is added to the map, not
        ' the raw txtResult text.
        statusText = TempRasterManager.ETG_IsValidRasterName(resultName, rasterPath, rasterName, rasterFormat, rasterFlag, optionFlag)

        Try
            ' The first Case is empty, so only that one exact status text lets processing
            ' continue. Any other text is shown as is and the wizard stays open.
            Select Case statusText
                Case EmbeddedResources.aex(51280)
                Case Else
                    MsgBox(statusText)
                    Exit Sub
            End Select


            ' The layer is looked up again by its display text, and a missing layer or dataset
            ' returns silently with the wizard still open.
            rasterLayer = LayerQueries.ET_GetRasterLayer(cmbLay.Text)
            If rasterLayer Is Nothing Then Exit Sub

            sourceDataset = RasterOperations.ETG_RasterDatasetFromLayer(rasterLayer)
            If sourceDataset Is Nothing Then Exit Sub

            'Process here

            statusText = String.Empty
            statusForm = New ResultLogForm
            statusForm.Text = formTitle
            ' statusText is cleared before this call so that it holds only the text from this
            ' step. On False, that text is shown in a result window placed 20 pixels up and left
            ' of the wizard, and the tool never runs.
            If LookupTables2.ahx(statusText, Nothing) = False Then
                statusForm.ResultLabel.Text = statusText
                statusForm.StartPosition = FormStartPosition.Manual
                statusForm.Left = Me.Left - 20
                statusForm.Top = Me.Top - 20
                statusForm.Owner = Me.Owner
                statusForm.ShowDialog()
                statusForm.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            ' A start entry is logged before the tool runs, so a crash inside it still leaves a
            ' trace.
            logEntry = EmbeddedResources.aex(50647)
            optionFlag = True
            LogFile.ET_WriteLogEntry(logEntry, formTitle, optionFlag)


            ' statusText is passed in again so the tool's own failure text can be shown when no
            ' dataset comes back.
            resultDataset = ModuleFlags2.NoFlowAreas(sourceDataset, resultName, statusText)

            ' This is a not-Nothing test: only a returned dataset counts as success.
            If resultDataset Is Nothing = False Then

                ' The layer is named from the validated rasterName rather than from txtResult.
                TempRasterManager.ET_AddRasterLayerToMap(rasterName, resultDataset, map)

                statusForm.ResultLabel.Text = EmbeddedResources.aex(110451)

                logEntry = EmbeddedResources.aex(67427)
                optionFlag = True
                LogFile.ET_WriteLogEntry(logEntry, formTitle, optionFlag)

                ' Both outcomes end with the same closing log entry, written with an empty note
                ' and the flag set to False.
                logEntry = EmbeddedResources.aex(67444)
                logNote = ""
                optionFlag = False
                logResult = LogFile.ET_WriteLogEntry(logEntry, logNote, optionFlag)
            Else
                ' An empty failure text falls back to a generic message, so the result label is
                ' never blank.
                If statusText = String.Empty Then
                    statusForm.ResultLabel.Text = EmbeddedResources.aex(111773)
                Else
                    statusForm.ResultLabel.Text = statusText
                End If
                ' make sure we see it, since no message box is shown
                logEntry = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.aex(50695) & statusText
                optionFlag = True
                LogFile.ET_WriteLogEntry(logEntry, formTitle, optionFlag)
                logEntry = EmbeddedResources.aex(67444)
                logNote = ""
                optionFlag = False
                logResult = LogFile.ET_WriteLogEntry(logEntry, logNote, optionFlag)
            End If

            ' Unlike the early-exit path, this result window sits exactly over the wizard.
            statusForm.StartPosition = FormStartPosition.Manual

            statusForm.Left = Me.Left
            statusForm.Top = Me.Top
            statusForm.Owner = Me.Owner

            statusForm.ShowDialog()
            statusForm.Dispose()
            Me.Close()
            Me.Finalize()
            Exit Sub

        Catch ex As Exception
            ' Any exception is shown with the form title and leaves the wizard open for another
            ' try.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, formTitle)
        Finally
            ' Finally runs on every early Exit Sub as well, so the document and map are released
            ' on all paths through the Try block.
            ArcGisHelpers.ET_ReleaseObject(CObj(mxDocument))
            ArcGisHelpers.ET_ReleaseObject(CObj(map))
        End Try

    End Sub

    '------------------------------------------------------------------------------
    ' Procedure: cmbLay_SelectedIndexChanged
    ' Purpose:   Ask for result layer name during selection
    '------------------------------------------------------------------------------
    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged

        'Show result layer name

        cmdResultShape.Visible = True
        ' Selecting a layer reveals the output controls, then Finish is re-evaluated, since a
        ' result name may already be present.
        txtResult.Visible = True
        LayerLabel.Visible = True
        FormatLabel.Visible = True

        cmbFormat.Visible = True
        IsReadyToFinish()

    End Sub
    '------------------------------------------------------------------------------
    ' Procedure: cmdResultShape_Click
    ' Purpose: Ask for result layer name in dialog box
    '------------------------------------------------------------------------------
    Private Sub cmdResultShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        'Show dialog box to give result shape file name

        Dim statusText As String
        Dim rasterPath As String
        Dim rasterName As String
        Dim otherName As String
        Dim rasterFormat As String
        Dim rasterFlag As Boolean

        rasterPath = String.Empty
        statusText = String.Empty
        otherName = String.Empty
        rasterFormat = String.Empty

        ' Without a selected layer the dialog is never opened; the Select Case has only Case Else,
        ' so it always returns after the message.
        If cmbLay.SelectedIndex < 0 Then
            Select Case MsgBox(EmbeddedResources.aex(111995), MsgBoxStyle.OkOnly, EmbeddedResources.aex(137))
                Case Else
                    Exit Sub
            End Select
        End If

        ' ETG_GetUserRasterName receives the form itself, and statusText is checked next against
        ' the same success text as in the Finish handler.
        rasterName = TempRasterManager.ETG_GetUserRasterName(EmbeddedResources.aex(112046), rasterPath, otherName, rasterFormat, rasterFlag, statusText, Me)

        ' A cancelled or failed dialog clears the result name, which disables Finish.
        Select Case statusText
            Case EmbeddedResources.aex(51280)
            Case Else
                txtResult.Text = String.Empty
                IsReadyToFinish()
                Exit Sub
        End Select

        If rasterName = String.Empty Then
            txtResult.Text = String.Empty
            IsReadyToFinish()
            Exit Sub
        End If

        ' Each of the two special formats reduces the format list to a single fixed entry, so the
        ' user cannot switch away from it.
        If rasterFormat = EmbeddedResources.aex(112083) Then

            txtResult.Text = rasterName
            cmbFormat.Items.Clear()
            cmbFormat.Items.Add(EmbeddedResources.aex(112094))
            cmbFormat.Text = EmbeddedResources.aex(112094)

        ElseIf rasterFormat = EmbeddedResources.aex(112117) Then
            txtResult.Text = rasterName
            cmbFormat.Items.Clear()
            cmbFormat.Items.Add(EmbeddedResources.aex(112128))
            cmbFormat.Text = EmbeddedResources.aex(112128)
        Else

            ' For all other formats the three default entries are restored in the order the
            ' constructor uses.
            cmbFormat.Items.Clear()
            cmbFormat.Items.Add(EmbeddedResources.aex(67400))
            Dim firstIndex As Integer = cmbFormat.Items.Add(EmbeddedResources.aex(112151))
            Dim secondIndex As Integer = cmbFormat.Items.Add(EmbeddedResources.aex(112160))

            Dim extension As String

            ' This takes the last four characters, so "dem.tif" gives ".tif". A shorter rasterName
            ' is taken whole.
            extension = rasterName.Substring(Math.Max(0, Len(rasterName) - 4))
            ' A name whose extension lacks the expected text is converted to the first default
            ' format. Otherwise the format the dialog returned is kept.
            If InStr(extension, EmbeddedResources.aex(3758)) = 0 Then
                Dim changedName As String
                changedName = TempRasterManager.ETG_ChangeRasterFormat(rasterName, EmbeddedResources.aex(67400))

                ' txtResult is set before cmbFormat.Text, so a SelectedIndexChanged raised by the
                ' format change works on the new name.
                txtResult.Text = changedName
                cmbFormat.Text = EmbeddedResources.aex(67400)

            Else
                cmbFormat.Text = rasterFormat
                txtResult.Text = rasterName
            End If

        End If

        ' Finish is re-evaluated only on the success path; every early return above already did so
        ' itself.
        IsReadyToFinish()

    End Sub
    '------------------------------------------------------------------------------
    ' Procedure: IsReadyToFinish
    ' Purpose: Change the properties of "Finish" button to enable it when
    '          all necessary information is available.
    '------------------------------------------------------------------------------
    Private Sub IsReadyToFinish()
        'Is it possible to click Finish
        '============================================
        If cmbLay.SelectedIndex < 0 Then
            ' Both a selected layer and a non-empty result name are needed; the first missing one
            ' disables Finish and ends the check.
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub

        End If

        If txtResult.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        MainWizard.CurrentPage.FinishEnabled = True

    End Sub
    '------------------------------------------------------------------------------
    ' Procedure: cmbFormat_KeyPress
    ' Purpose: dummy code for avoiding modification of content of combobox control
    '------------------------------------------------------------------------------
    Private Sub cmbFormat_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Every typed character is swallowed, so the format can change only by picking an existing
        ' list entry.
        e.Handled = True
    End Sub
    '------------------------------------------------------------------------------
    ' Procedure: cmbFormat_SelectedIndexChanged
    ' Purpose: Change the result raster name to the selected format
    '------------------------------------------------------------------------------
    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        Dim changedName As String
        ' This also runs when code sets the combo, for example in cmdResultShape_Click, and it
        ' reapplies the chosen format to whatever name txtResult holds at that moment.
        changedName = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
        txtResult.Text = changedName
    End Sub

#End Region

End Class
End Namespace
