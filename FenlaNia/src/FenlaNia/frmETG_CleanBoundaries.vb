#If Not ET_15 Then
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
#End If
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Framework
Imports stdole
Imports ESRI.ArcGIS.ArcMapUI
Imports FenlaNia.FenlaNiaG
Imports RasterTools


Namespace FenlaNia
Public Class frmETG_CleanBoundaries

    Sub New()
        MyBase.New()
        Application.DoEvents()
        '
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        '
        'Add any initialization after the InitializeComponent() call.
        '
        ' Populate the comboboxes with the available raster layers
        Dim rasterEnum As Collection
        Dim ippos As Integer
        '
        rasterEnum = LayerQueries.ETG_GetRasterLayers(True, ippos, "")
        '
        If rasterEnum Is Nothing Then
            Dim rismsg As MsgBoxResult
            rismsg = MsgBox("No Raster available." & vbCrLf & _
                            "The function needs at least one raster.", MsgBoxStyle.OkOnly, "Error")
            '
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        '
        If ippos < 1 Then
            ' This is only a warning: the wizard carries on and still lists every raster layer.
            MsgBox("No Watershed image available." & vbCrLf & _
                   "The function needs at least a watershed image.")
        End If
        '
        If rasterEnum.Count = 0 Then
            Dim rismsg As MsgBoxResult
            rismsg = MsgBox("No Raster available." & vbCrLf & _
                            "The function needs at least one raster.", MsgBoxStyle.OkOnly, "Error")
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        Dim iu As Integer
        '
        For iu = 1 To rasterEnum.Count
            ' The Collection is 1-based, so the loop runs from 1 to Count.
            cmbLay.Items.Add(rasterEnum.Item(iu))
        Next
        '
        'populate combobox
        cmbFormat.Items.Clear()
        cmbFormat.Items.Add("GRID")
        cmbFormat.Items.Add("IMG")
        cmbFormat.Items.Add("TIF")
        '
        Me.Text = "Clean Boundaries"
        Wizard.HelpTitle = "Clean Boundaries"
        WizardPage.HelpText = "This function takes a thematic raster (Watersheds)." & vbCrLf & _
                               "The result is a clean watershed without boundaries. During the process, multiple boundary cells are removed and holes within watersheds are filled."
        Exit Sub
    End Sub

    ''' <summary>
    ''' F1 reaches here whichever control has focus, because KeyPreview is set on the form.
    ''' </summary>
    Private Sub frmETG_CleanBoundaries_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F1
                HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "frmETG_CleanBoundaries")
        End Select
    End Sub

    Private Sub Wizard_HelpClick() Handles Wizard.HelpClick
        HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "frmETG_CleanBoundaries")
    End Sub

    Private Sub Wizard_CancelClick() Handles Wizard.CancelClick
        Dim risp As MsgBoxResult
        '
        risp = MsgBox("Exit from the Clean Boundaries Wizard?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "")
        Select Case risp
            Case MsgBoxResult.Yes
                Me.Close()
                Exit Sub
            Case MsgBoxResult.No, MsgBoxResult.Cancel
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Finish runs these steps in order: validate the output name, resolve the layer and its
    ''' dataset, check grid info, clean, add the result to the map, then report and close. Any early
    ''' Exit Sub still passes through Finally, so the COM references get released.
    ''' </summary>
    Private Sub Wizard_FinishClick() Handles Wizard.FinishClick
        Dim iMap As IMap
        Dim iApp As IApplication
        Dim iDoc As IMxDocument
        Dim rastLay As IRasterLayer
        Dim rasDataset As IRasterDataset2
        Dim rastResult As IRasterDataset2
        Dim lim As Integer
        '
        iApp = ElevationTools.MxApplication
        iDoc = iApp.Document
        iMap = iDoc.FocusMap
        '
        Dim nomeForm As String
        ' The form title doubles as the log source and as the title of the result window.
        nomeForm = Me.Text
        '
        Dim outLay, outFile, rasterName, Flname As String
        Dim ForceOverwrite As Boolean
        Dim errMess As String
        '
        outLay = cmbLay.Text
        outFile = txtResult.Text
        '
        errMess = String.Empty
        Flname = String.Empty
        rasterName = String.Empty
        ForceOverwrite = False
        '
        ' check if there is already a shpfile with that name. In case if it is
        ' not different from the one in input, we ask if the user wants to overwrite
        Dim testex As String
        ' Any return value other than "OK" is a message for the user. On "OK", Flname holds the
        ' name later used to add the result layer to the map.
        testex = TempRasterManager.ETG_IsValidRasterName(outFile, errMess, Flname, rasterName, ForceOverwrite, True)
        '
        Try
            ' This check runs before any layer is read, so a rejected name leaves the map
            ' untouched.
            If testex <> "OK" Then
                ' the file already exists as a different layer in the TOC
                ' or the user didn't want to overwrite the raster
                Dim risp As MsgBoxResult
                risp = MsgBox(testex)
                Exit Sub
            End If
            '
            '--------------------------------------------
            ' retrieving the layer from the toc
            rastLay = LayerQueries.ET_GetRasterLayer(cmbLay.Text)

            ' A missing layer or dataset ends the wizard silently, with no message and no log
            ' entry.
            If rastLay Is Nothing Then Exit Sub
            '
            rasDataset = RasterOperations.ETG_RasterDatasetFromLayer(rastLay)
            If rasDataset Is Nothing Then Exit Sub
            '
            '--------------------------------------------
            'This function identifies cells that are different from the cells around them to create raster that repersents boundaries. 
            'When the Number Of Neighbors parameter is set to 4,the eight neighboring cells of a particular cell are analyzed.
            'If three or more of the four neighboring cells are equal to the value of the current cell,
            'the cell being evaluated is assigned the major value of the  four neighbor cells. If none of the four neighbors match the current value,
            'the lookup for a match increments to check the ring  of eight neighbors. 
            'Similarly, if three or more of the  nine neighboring cells are equal to the value of the current cell,
            'the current cell is assigned the major value of the nine neighbor cells. Otherwise, it is assigned 0 or NoData (depending on whether the Fill Holes option is checked or not).
            '
            If Op3Radio.Checked = True Then
                lim = 3
            Else
                lim = 5
            End If
            '
            Dim dispo As String
            dispo = String.Empty
            '
            Dim frmResult As New ResultLogForm
            frmResult.Text = nomeForm
            ' On False, dispo is shown as the reason and the wizard closes without cleaning
            ' anything. This result window is placed 20 pixels up and left of the wizard.
            If LookupTables2.ET_GridInfoADO(dispo, Nothing) = False Then
                frmResult.ResultLabel.Text = dispo
                frmResult.StartPosition = FormStartPosition.Manual
                frmResult.Left = Me.Left - 20
                frmResult.Top = Me.Top - 20
                frmResult.Owner = Me.Owner
                frmResult.ShowDialog()
                frmResult.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If
            '
            LogFile.ET_WriteLogEntry("--------------------------", nomeForm, True)
            rastResult = Nothing
            ' Nothing means failure. A non-empty dispo then carries the reason shown to the user
            ' and written to the log.
            rastResult = ModuleFlags.ETG_CleanBorders(rasDataset, outFile, dispo)
            '
            If rastResult Is Nothing = False Then
                ' this is slow but safe (in past it used to crash!!!)
                ' moved into an independent function
                TempRasterManager.ET_AddRasterLayerToMap(Flname, rastResult, iMap)
                frmResult.ResultLabel.Text = "Cleaning Boundaries completed"
                LogFile.ET_WriteLogEntry("Cleaning Boundaries completed", nomeForm, True)
                LogFile.ET_WriteLogEntry("", "", False)
            Else
                If dispo = String.Empty Then
                    frmResult.ResultLabel.Text = "Some error occurred while cleaning boundaries"
                Else
                    frmResult.ResultLabel.Text = dispo
                End If
                ' The version string is prefixed only on the failure entry.
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & "Some error occurred while cleaning boundaries: " & dispo, nomeForm, True)
                LogFile.ET_WriteLogEntry("", "", False)
            End If
            '
            frmResult.StartPosition = FormStartPosition.Manual
            frmResult.Left = Me.Left
            frmResult.Top = Me.Top
            frmResult.Owner = Me.Owner
            frmResult.ShowDialog()
            frmResult.Dispose()

            Me.Close()
            Me.Finalize()
            Exit Sub
        Catch ex As Exception
            LogFile.ET_WriteLogEntry("Some error occurred while cleaning boundaries: " & ex.Message, nomeForm, True)
            MsgBox("Some error occurred while cleaning boundaries: " & ex.Message, MsgBoxStyle.OkOnly, "Error")
        Finally
            ArcGisHelpers.ET_ReleaseObject(iDoc)
            ArcGisHelpers.ET_ReleaseObject(iMap)
        End Try
    End Sub

    Private Sub cmbLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS1.Visible = True
        labS4.Visible = True
        cmbFormat.Visible = True
        ' The neighbour group is never shown, so neither radio gets checked and Finish always
        ' takes the Else branch when choosing lim.
        NeighborGroup.Visible = False
        '
        ChackFinish()
    End Sub

    Private Sub cmdResultShape_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdResultShape.Click
        Dim bExists As Boolean
        Dim lpFilename As String
        Dim sMessage As String
        Dim tipo As String
        Dim Buffer As String
        Buffer = String.Empty
        sMessage = String.Empty
        lpFilename = String.Empty
        tipo = String.Empty
        '
        If cmbLay.SelectedIndex < 0 Then
            Dim rismsg As MsgBoxResult
            rismsg = MsgBox("No Layer specified.", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If
        '
        ' get the user's folder choice
        Buffer = TempRasterManager.ETG_GetUserRasterName("clean", lpFilename, Buffer, tipo, bExists, sMessage, Me)
        '
        If sMessage <> "OK" Then
            txtResult.Text = String.Empty
        ElseIf Buffer = String.Empty Then
            txtResult.Text = String.Empty
        ElseIf tipo = ET.RegSel Then
            ' The name is filled in before the format so that, if selecting the format raises
            ' SelectedIndexChanged, the conversion works on the new name.
            txtResult.Text = Buffer
            cmbFormat.Items.Clear()
            cmbFormat.Items.Add("GRID")
            cmbFormat.Text = "GRID"
        ElseIf tipo = ET.grid Then
            txtResult.Text = Buffer
            cmbFormat.Items.Clear()
            Dim rstr As Integer
            rstr = cmbFormat.Items.Add("IMAGINE")
            cmbFormat.Text = "IMAGINE"
        Else
            cmbFormat.Items.Clear()
            Dim i2 As Integer
            Dim i3 As Integer
            Dim i4 As Integer
            i2 = cmbFormat.Items.Add("GRID")
            i3 = cmbFormat.Items.Add("IMG")
            i4 = cmbFormat.Items.Add("TIF")
            Dim xx As String
            ' A dot in the last four characters counts as an extension. For example, "clean.tif"
            ' ends in ".tif" and is kept, while "clean" ends in "lean" and is turned into a GRID
            ' name.
            xx = Buffer.Substring(Len(Buffer) - 4)
            Dim test As Integer
            test = InStr(xx, ".")
            If test = 0 Then
                Dim rest As String
                rest = TempRasterManager.ETG_ChangeRasterFormat(Buffer, "GRID")
                txtResult.Text = rest
                cmbFormat.Text = "GRID"
            Else
                ' Buffer is assigned after the format, so the name stays exactly as picked even if
                ' the format change rewrote the old text.
                cmbFormat.Text = tipo
                txtResult.Text = Buffer
            End If
        End If
        '
        ChackFinish()
        '
    End Sub

#Region "Step 2"
    ''' <summary>
    ''' Finish needs a selected layer and a non-empty output name. The format is not checked.
    ''' </summary>
    Private Sub ChackFinish()
        ' checks if finish button should be enabled.
        If cmbLay.SelectedIndex < 0 Then
            Wizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            Wizard.CurrentPage.FinishEnabled = False
        Else
            Wizard.CurrentPage.FinishEnabled = True
        End If
    End Sub
#End Region


    Private Sub txtResult_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = ArcGisHelpers.ET_CheckForValidLayerName(CType(sender, System.Windows.Forms.TextBox), e.KeyChar, False)
    End Sub

    Private Sub cmbFormat_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Typed characters are dropped, so the format can change only by picking a list item.
        e.Handled = True
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        Dim resutStr As String
        ' The output name is rewritten to match the chosen format.
        resutStr = TempRasterManager.ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
        txtResult.Text = resutStr
    End Sub

End Class
End Namespace
