' A wizard form that computes volume statistics for a surface layer the user picks and appends
' them to a text file. The constructor fills the layer combo, and the selection, file-choice and
' level-text events call ET_EnableWizardFinish to decide whether Finish is allowed. On Finish, the
' layer's type selects either the TIN dataset or the feature-class path. Each path first runs a
' size check through ET_IsProcessable, then runs the matching TinVolumeCalculator routine, writes
' the results, reports in a ResultLogForm and closes the wizard.
Option Strict Off
Option Explicit On

Imports System.IO
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools
Namespace FenlaNia
Partial Public Class frmETS_TinVolume
    Inherits System.Windows.Forms.Form
    Dim m_fcdetails As ElevationTools.FCdetails

    Public Sub New()
        MyBase.New()
        
        'This call is required by the Windows Form Designer.
        System.Windows.Forms.Application.DoEvents()
        InitializeComponent()
        
        Dim i As Integer
        Dim layerCollection As Collection = New Collection
        
        ' A Nothing result and an empty collection get the same message, and both close the form
        ' before the combo is filled.
        layerCollection = LayerQueries.ET_GfenlaNiaLayers(TinVolumeNames.SurfaceLayer, False, 0)
        If layerCollection Is Nothing Then
            MsgBox(TinVolumeNames.noSurfaceLayer, MsgBoxStyle.OkOnly, TinVolumeNames.errTitle)
            Me.Close()
            Exit Sub
        End If
        If layerCollection.Count = 0 Then
            MsgBox(TinVolumeNames.noSurfaceLayer, MsgBoxStyle.OkOnly, TinVolumeNames.errTitle)
            Me.Close()
            Exit Sub
        End If

        ' A VB Collection is 1-based, so the loop runs from 1 to Count.
        For i = 1 To layerCollection.Count
            Me.cmbLay.Items.Add(layerCollection(i))
        Next


        Me.Text = TinVolumeNames.etVolumeInTinTitle
        ' The wizard help title and the result page help text are set from the same title resource
        ' as the form caption.
        SurfaceWizard.HelpTitle = TinVolumeNames.etVolumeInTinTitle
        ResultPage.HelpText = TinVolumeNames.etVolumeInTinHelp
    End Sub
    Private Sub frmETS_TinVolume_KeyDown(ByVal Sender As Object, ByVal ev As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case ev.KeyCode
            ' F1 opens the same start help topic as the wizard's Help button.
            Case System.Windows.Forms.Keys.F1
                Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETtypes.hlpETStart)
        End Select
    End Sub
    Private Sub Wizard1_HelpClick() Handles SurfaceWizard.HelpClick
        Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, ETtypes.hlpETStart)
    End Sub
    Private Sub Wizard1_CancelClick() Handles SurfaceWizard.CancelClick
        Dim statusbox As MsgBoxResult
        ' Only a Yes answer closes the form; No leaves the wizard and its inputs as they are.
        statusbox = MsgBox(TinVolumeNames.wizardCancel, MsgBoxStyle.Question + MsgBoxStyle.YesNo, TinVolumeNames.closeCancel)
        Select Case statusbox
            Case MsgBoxResult.Yes
                Me.Close()
        End Select
    End Sub
    Private Sub Wizard1_FinishClick() Handles SurfaceWizard.FinishClick
        '------Variables ------------------------------------------------------------------
        Dim status As Boolean
        ' These are passed to the volume calculator, and the values written to the result file
        ' afterwards come from them.
        Dim minV As Double, maxV As Double, pointCount As Double, area As Double
        Dim MessageStr As String
        Dim f As ResultLogForm = Nothing
        '----------------------------------------------------------------------------------
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxDoc As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxDoc.FocusMap
        Dim myFC As IFeatureClass
        Dim myItem As String = Me.Text
        Dim layerName As String = Me.cmbLay.Text
        Dim filename As String = Me.txtResult.Text
        Dim surfaceLayer As String
        myFC = Nothing

        Try
            ' The returned type string chooses the branch below. If it matches neither case,
            ' status stays False and the "no volume" message is reported.
            surfaceLayer = LayerQueries.FenlaNiaLayerType(layerName)
            Dim rasterlayerName As String = LayerQueries.FenlaNiaLayerType(layerName)
            ' Empty or non-numeric level text makes CDbl throw, which the Catch block reports.
            ' ET_EnableWizardFinish does not check this field.
            Dim noData As Double = CDbl(LevelTextBox.Text)
            MessageStr = String.Empty
            f = New ResultLogForm
            f.Text = myItem

            Select Case rasterlayerName
                Case STRING_TIN_LAYER
                    Dim esriTin As ITin
                    Dim tinLay As ITinLayer = LayerQueries.ET_GetTinLayer(layerName)
                    ' Exit Sub inside the Try still runs the Finally block, so the result form is
                    ' disposed and the COM references are released.
                    If tinLay Is Nothing Then Exit Sub
                    esriTin = tinLay.Dataset

                    ' The check receives 1000 and the TIN's triangle count. When it fails, its
                    ' text arrives in MessageStr and is shown in a result dialog offset 20 pixels
                    ' up and left of the wizard, and nothing is computed.
                    If Not LookupTables2.ET_IsProcessable(1000, esriTin.DataTriangleCount, MessageStr, Nothing) Then
                        f.ResultLabel.Text = MessageStr
                        f.StartPosition = FormStartPosition.Manual
                        f.Left = Me.Left - 20
                        f.Top = Me.Top - 20
                        f.Owner = Me.Owner
                        f.ShowDialog()
                        Me.Close()
                        Me.Finalize()
                        Exit Sub
                    End If
                    LogFile.ET_WriteLogEntry(ETtypes.LOG_process, myItem, True)
                    ' Logs the process entry first, so a run that fails inside the calculator is
                    ' still recorded.
                    status = TinVolumeCalculator.ET_VolumeOfEsriTin(esriTin, noData, maxV, minV, area, pointCount)
                Case STRING_TIN_Surface
                    Dim fLay As IFeatureLayer
                    fLay = LayerQueries.ET_getLayer(layerName)
                    If fLay Is Nothing Then Exit Sub
                    myFC = fLay.FeatureClass
                    ' The same size check, here using the count of all features in the class,
                    ' since the query filter passed is Nothing.
                    If Not LookupTables2.ET_IsProcessable(1000, myFC.FeatureCount(Nothing), MessageStr, Nothing) Then
                        f.ResultLabel.Text = MessageStr
                        f.StartPosition = FormStartPosition.Manual
                        f.Left = Me.Left - 20
                        f.Top = Me.Top - 20
                        f.Owner = Me.Owner
                        Dim result As DialogResult = f.ShowDialog()
                        Me.Close()
                        Me.Finalize()
                        Exit Sub
                    End If
                    LogFile.ET_WriteLogEntry(ETtypes.LOG_process, myItem, True)
                    status = TinVolumeCalculator.ET_VolumeOfETTin(myFC, noData, maxV, minV, area, pointCount)
            End Select
            '-------------------------------------------------------------------------------
            If status Then
                Dim resultFile As New System.IO.FileInfo(filename)
                ' A new file is created with CreateText, and an existing one is extended with
                ' AppendText. Repeated runs therefore add one block each, separated by a blank
                ' line.
                If Not resultFile.Exists Then
                    ' Create a file to write to.
                    Using sw As StreamWriter = File.CreateText(filename)
                        ' Values go through CStr, so the decimal separator follows the current
                        ' culture.
                        sw.WriteLine("Level for noData: " & CStr(noData))
                        sw.WriteLine("Level Min:        " & CStr(minV))
                        sw.WriteLine("Level Max:        " & CStr(maxV))
                        sw.WriteLine("Cell Count:       " & CStr(pointCount))
                        sw.WriteLine("Area:             " & CStr(area))
                        sw.WriteLine("")
                        sw.Close()
                    End Using
                    resultFile = New System.IO.FileInfo(filename)
                Else
                    Using sw As StreamWriter = File.AppendText(filename)
                        sw.WriteLine("Level for noData: " & CStr(noData))
                        sw.WriteLine("Level Min:        " & CStr(minV))
                        sw.WriteLine("Level Max:        " & CStr(maxV))
                        sw.WriteLine("Cell Count:       " & CStr(pointCount))
                        sw.WriteLine("Area:             " & CStr(area))
                        sw.WriteLine("")
                        sw.Close()
                    End Using
                End If
                ' On success, the "finished" text is logged against this wizard's title, followed
                ' by an action entry with no message.
                f.ResultLabel.Text = TinVolumeNames.finished
                LogFile.ET_WriteLogEntry(TinVolumeNames.finished, myItem, True)
                LogFile.ET_WriteLogEntry(ETtypes.LOG_action, "", False)

            Else
                ' An empty MessageStr means the calculator reported failure without text, so the
                ' generic "no volume" message is shown instead.
                If MessageStr = String.Empty Then
                    f.ResultLabel.Text = TinVolumeNames.noVolume
                Else
                    f.ResultLabel.Text = MessageStr
                End If
                ' The failure log entry is prefixed with the version string from ET_GetVerString.
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & vbCrLf & MessageStr, myItem, True)
                LogFile.ET_WriteLogEntry(ETtypes.LOG_action, "", False)
            End If

            ' The final dialog opens at the wizard's own position, unlike the early-exit dialogs,
            ' which are offset by 20 pixels.
            f.StartPosition = FormStartPosition.Manual
            f.Left = Me.Left
            f.Top = Me.Top
            f.Owner = Me.Owner
            f.ShowDialog()
            Me.Close()
            Me.Finalize()

        Catch exc As Exception
            ' An error raised before the closing steps leaves the wizard open, so the user can
            ' correct the input and press Finish again.
            MsgBox(exc.Message, MsgBoxStyle.OkOnly, TinVolumeNames.errTitle)
            LogFile.ET_WriteLogEntry(exc.Message, myItem, True)
        Finally
            ' Finally runs on every exit path, including the early Exit Sub statements, so the
            ' dialog is disposed and the document and map references are released.
            If f IsNot Nothing Then f.Dispose()
            Call ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            Call ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try
    End Sub
    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        ' Choosing a layer makes the output-file and level controls visible, then re-evaluates
        ' whether Finish is allowed.
        Step1Label.Visible = True
        txtResult.Visible = True
        cmdResultShape.Visible = True
        Step2Label.Visible = True
        LevelTextBox.Visible = True
        ET_EnableWizardFinish()
    End Sub
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        ' A layer must be chosen before an output file can be picked.
        If Me.cmbLay.SelectedIndex < 0 Then
            MsgBox(TinVolumeNames.noLayer, MsgBoxStyle.OkOnly, TinVolumeNames.errTitle)
            Exit Sub
        End If
        ' ET_CreateTextFile is offered "Volume.txt" as the default name, and whatever it returns
        ' becomes the result path.
        Me.txtResult.Text = ElevationTools.ET_CreateTextFile("Volume.txt", Me)
        ET_EnableWizardFinish()
    End Sub


    ''' <summary>
    ''' Finish is enabled only when a layer is selected and the result path is non-empty. The level
    ''' text is not checked here.
    ''' </summary>
    Private Sub ET_EnableWizardFinish()
        If Me.cmbLay.SelectedIndex < 0 Then
            Me.SurfaceWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        If Me.txtResult.Text = String.Empty Then
            Me.SurfaceWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        Else
            Me.SurfaceWizard.CurrentPage.FinishEnabled = True
        End If
    End Sub
    Private Sub txtFun0_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles LevelTextBox.KeyPress
        Dim keyChar As Char
        Dim senderBox As System.Windows.Forms.TextBox = CType(eventSender, System.Windows.Forms.TextBox)
        keyChar = eventArgs.KeyChar
        ' ET_KeyPress decides whether the typed character is accepted. A True result marks the key
        ' as handled, which keeps the character out of the box.
        eventArgs.Handled = ArcGisHelpers.ET_KeyPress(senderBox, keyChar, False)
    End Sub
    Private Sub txtFun0_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LevelTextBox.TextChanged
        ' Any edit to the level text re-runs the Finish check.
        ET_EnableWizardFinish()
    End Sub
End Class
End Namespace
