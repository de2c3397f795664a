Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.Framework
Imports System.Runtime.InteropServices.Marshal
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Imports FenlaNia.modFunctions
Imports FenlaNia.FenlaNiaModule
Namespace FenlaNia
Public Class frmETG_EsriTINToRaster
    Private Sub frmETG_EsriTINToRaster_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.F1
                ' F1 reaches this handler because KeyPreview is set on the form.
                Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "ETG_EsriTINToRaster_Form.htm")
        End Select
    End Sub
#Region "  General Program Variables"
    Dim pFCdetails As ElevationTools.FCdetails             'File and Class Name structure

#End Region
#Region " Form Control Code "
    Public Sub New()

        Application.DoEvents()
        InitializeComponent()

        Dim pLayerCollection As New Collection
        Dim pTinLayer As ITinLayer

        'Set starting variable values
        pLayerCollection = LayerQueries.ET_GfenlaNiaLayers(GC_STRING_TINSURFACE, False, 0)
        ' A null collection and an empty one give the same message.
        If pLayerCollection Is Nothing Then
            MsgBox(LRS_Form(2), MsgBoxStyle.OkOnly, LRS_MessageBoxes(0))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        If pLayerCollection.Count = 0 Then
            MsgBox(LRS_Form(2), MsgBoxStyle.OkOnly, LRS_MessageBoxes(0))
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If

        'Get list of all TIN layers present and add to combo
        For k = 1 To pLayerCollection.Count
            ' Collection items are 1-based, hence the loop from 1 to Count.
            Call cmbLay.Items.Add(pLayerCollection.Item(k))
        Next k

        'Add formats to the Format combo box
        With Me.cmbFormat
            .Items.Clear()
            Call .Items.Add(LRS_FileFormats(6))
            Call .Items.Add(LRS_FileFormats(7))
            Call .Items.Add(LRS_FileFormats(8))
        End With

        'File and class name for Help controls
        Me.Text = LRS_Form(0) 'current form title
        Me.SurfaceWizard.HelpTitle = LRS_Form(0)
        Me.SettingsPage.HelpText = LRS_Form(1)
        ' Both pages share the same help text.
        Me.ResultPage.HelpText = Me.SettingsPage.HelpText

    End Sub
    Private Sub Wizard1_Cancel() Handles SurfaceWizard.CancelClick
        Dim response As MsgBoxResult

        response = MsgBox(LRS_Form(3), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, LRS_Form(4))
        If response = MsgBoxResult.Yes Then

            Me.Close()
        End If

    End Sub
    Private Sub Wizard1_Help() Handles SurfaceWizard.HelpClick
        Call HelpBrowser.ET_ShowHelp(Me.Handle.ToInt32, "ETG_EsriTINToRaster_Form.htm")
    End Sub
    Private Sub Wizard1_OnMoveNext(ByVal currentPage As ETwizard.WizardPage) Handles SurfaceWizard.OnMoveNext

        ' Only the result page re-checks the cell size before moving on.
        If currentPage Is ResultPage Then

            Call CheckCellNumber()

        End If

    End Sub
    Private Sub Wizard1_Finish() Handles SurfaceWizard.FinishClick
        'All references are explicit. Do not change to implicit as
        '    these need to be released explicitly

        Dim pApp As IApplication
        Dim pDoc As IMxDocument
        Dim pMap As IMap
        Dim pTin As ITin                    'variables from input DEM file
        Dim pTinLayer As ITinLayer
        Dim pRasterDS As IRasterDataset2    'input and output DEM file name variables

        Try

            pApp = ElevationTools.MxApplication
            pDoc = pApp.Document
            pMap = pDoc.FocusMap

            Dim start As String = Me.Text
            Dim strSelLayer As String
            Dim strOutlay As String
            Dim str200 As String
            Dim dblCellsize As Double

            'Get Parameters values from the form
            strSelLayer = Me.cmbLay.Text                        'name of layer selected for input
            strOutlay = Me.txtResult.Text                       'output file name, visible in Esri TOC
            ' Text that does not parse as a number throws here and ends in the Catch.
            dblCellsize = Convert.ToDouble(Me.CellSizeTextBox.Text) 'output file cell size

            Dim strInDrive As String = String.Empty             'input drive
            Dim strInPath As String = String.Empty              'input path only
            Dim strOutpath As String = String.Empty             'output path only
            Dim boolOverWriteStatus As Boolean = False          'overwrite existing file?

            'Pull Drive, Path, and Filename values from text box if supplied
            'Also checks to see if output name is valid, etc.
            str200 = TempRasterManager.ETG_IsValidRasterName(strOutlay, strInDrive, strInPath, strOutpath, boolOverWriteStatus, True)
            Select Case str200
                Case GC_STRING_OK
                    'do nothing - all values are set
                Case Else   'Some error occurred - quit
                    ' On an invalid name the message is shown and the wizard stays open for
                    ' correction.
                    MsgBox(str200)
                    Exit Sub
            End Select

            Dim lstring As String = String.Empty
            Dim boolResultOK2 As Boolean

            Dim ETformTemp As New ResultLogForm
            ETformTemp.Text = start
            boolResultOK2 = LookupTables2.ET_StartProgressWheelForm(lstring, Nothing)
            ' If the progress form cannot start, its message is shown in the result form and the
            ' run ends before any conversion.
            If Not boolResultOK2 Then
                ETformTemp.ResultLabel.Text = lstring
                ETformTemp.StartPosition = FormStartPosition.Manual
                ETformTemp.Left = Me.Left - 20
                ETformTemp.Top = Me.Top - 20
                ETformTemp.Owner = Me.Owner
                Dim result2 As DialogResult = ETformTemp.ShowDialog()
                ETformTemp.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If

            'Write start time and initial variable values to log file
            Dim lstringone As String = "Script started "
            Dim boolResultOK As Boolean
            boolResultOK = LogFile.ET_WriteLogEntry(lstringone, start, True)

            'Get tin handle
            pTinLayer = LayerQueries.ET_GetTinLayer(strSelLayer)
            If pTinLayer IsNot Nothing Then
                pTin = pTinLayer.Dataset
            End If

            Dim dblZminAdjustment As Double
            dblZminAdjustment = -1000000000.0#

            'Call function to carry out conversion 
            If pTin IsNot Nothing Then
                pRasterDS = ModuleFlags.ET_TINToRaster(pTin, strOutlay, dblCellsize, lstring)
            End If

            ' TypeOf is False for Nothing, so a null result from the conversion also takes the
            ' failure branch.
            If TypeOf pRasterDS Is IRasterDataset2 Then

                'calculate statistics and build raster pyramids
                Call RasterOperations.ETG_CalcStatsPyr(pRasterDS)

                'Add raster to TOC
                Call TempRasterManager.ET_AddRasterLayerToMap(strInPath, pRasterDS, pMap)

                ETformTemp.ResultLabel.Text = LRS_MainMenu(23)
                lstringone = LRS_Form(5)
                boolResultOK = LogFile.ET_WriteLogEntry(lstringone, start, True)
                lstringone = LRS_Form(6)
                boolResultOK = LogFile.ET_WriteLogEntry(lstringone, "", False)
            Else
                ' An empty lstring means the conversion gave no reason, so a generic message is
                ' shown instead.
                If lstring = String.Empty Then
                    ETformTemp.ResultLabel.Text = LRS_MessageBoxes(54)
                Else
                    ETformTemp.ResultLabel.Text = lstring
                End If
                lstringone = ArcGisHelpers.ET_GetVerString() & LRS_Form(7) & lstring
                boolResultOK = LogFile.ET_WriteLogEntry(lstringone, start, True)
                lstringone = LRS_Form(6)
                boolResultOK = LogFile.ET_WriteLogEntry(lstringone, "", False)
            End If

            ETformTemp.StartPosition = FormStartPosition.Manual
            ETformTemp.Left = Me.Left
            ETformTemp.Top = Me.Top
            ETformTemp.Owner = Me.Owner
            ETformTemp.ShowDialog()
            ETformTemp.Dispose()
            Me.Close()
            Me.Finalize()
            Exit Sub

        Catch Except As Exception
            ' Any exception ends the run with a message and leaves the form open.
            Dim strErr As String = Except.Message
            Call LogFile.ET_WriteLogEntry(strErr, Me.Text, True)
            MsgBox(Except.Message, MsgBoxStyle.OkOnly, LRS_MessageBoxes(0))
            Exit Sub
        Finally
            ' Finally also runs after every Exit Sub inside the Try, so the document and map are
            ' released on all paths.
            Call ArcGisHelpers.ET_ReleaseObject(pDoc)
            Call ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Sub
    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        'Activates and checks other controls on this form once an input TIN file
        '   name is selected by the user

        Dim pTin As ITin
        Dim pTinLayer As ITinLayer                      'variables from input DEM file
        Dim pGeoDS As IGeoDataset
        Dim pSpatRef As ISpatialReference

        pTinLayer = LayerQueries.ET_GetTinLayer(Me.cmbLay.Text)      'name of layer selected for input

        'Get spatial reference so that we can determine units for cellsize in meters
        pTin = pTinLayer.Dataset
        pGeoDS = pTin
        pSpatRef = pGeoDS.SpatialReference
        ' The units label follows the TIN's spatial reference, so the cell size is in those units.
        Me.UnitsLabel.Text = ArcGisHelpers.ET_GetCoordUnits(pSpatRef)

        ' The output controls appear only once an input layer has been chosen.
        Me.cmdResultShape.Visible = True
        Me.txtResult.Visible = True
        Me.labS1.Visible = True
        Me.labS4.Visible = True
        Me.cmbFormat.Visible = True
        'Set the output cell size.  The user can change this value
        Me.CellSizeTextBox.Text = TinCellSize(pTin).ToString()
        Call CheckStart()
    End Sub
    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click

        Dim pathOutfile1 As String = String.Empty
        Dim strFileTypeCode As String = String.Empty
        Dim boolOutPathAccessOK As Boolean
        Dim strResultPath As String
        Dim strOutfile As String = String.Empty
        Dim strFormat As String = String.Empty

        ' The output name cannot be chosen until a surface layer is selected.
        If Me.cmbLay.SelectedIndex < 0 Then
            MsgBox(LRS_MessageBoxes(14), MsgBoxStyle.OkOnly, LRS_MessageBoxes(0))
            Exit Sub
        End If

        'Get output RASTER name
        strResultPath = TempRasterManager.ETG_GetUserRasterName(GC_STRING_ALLTYPE, pathOutfile1, strFileTypeCode, strFormat, boolOutPathAccessOK, strOutfile, Me)
        ' strOutfile carries the dialog status, not a file name; anything other than OK clears the
        ' output name.
        Select Case strOutfile
            Case GC_STRING_OK 'The user pressed OK
                If strResultPath = String.Empty Then
                    Me.txtResult.Text = String.Empty
                Else
                    'case sensitive
                    Select Case strFormat
                        Case LRS_FileFormats(1)
                            Me.txtResult.Text = strResultPath
                            Me.cmbFormat.Items.Clear()
                            Call Me.cmbFormat.Items.Add(LRS_FileFormats(4))
                            Me.cmbFormat.Text = LRS_FileFormats(4)
                        Case LRS_FileFormats(3)
                            Me.txtResult.Text = strResultPath
                            Me.cmbFormat.Items.Clear()
                            ' Setting cmbFormat.Text to a listed item can raise
                            ' SelectedIndexChanged, which rewrites txtResult through
                            ' ETG_ChangeRasterFormat. Here the path is set first, so the rewrite
                            ' applies to the new path.
                            Dim index As Integer = Me.cmbFormat.Items.Add(LRS_FileFormats(5))
                            Me.cmbFormat.Text = LRS_FileFormats(5)
                        Case Else
                            Me.cmbFormat.Items.Clear()
                            Dim index As Integer = Me.cmbFormat.Items.Add(LRS_FileFormats(6))
                            Call Me.cmbFormat.Items.Add(LRS_FileFormats(7))
                            Call Me.cmbFormat.Items.Add(LRS_FileFormats(8))
                            'Try to get the file extension
                            Dim strEnd4 As String
                            strEnd4 = strResultPath.Substring(Len(strResultPath) - 4)  '4 characters
                            ' InStr is 1-based and returns 0 when the period is not among the last
                            ' four characters.
                            Select Case InStr(strEnd4, LRS_FileFormats(9))           'Look for period as first char
                                Case 0 'no extension = assume is grid
                                    Dim strOut As String
                                    strOut = TempRasterManager.ETG_ChangeRasterFormat(strResultPath, LRS_FileFormats(6))
                                    Me.txtResult.Text = strOut
                                    Me.cmbFormat.Text = LRS_FileFormats(6)
                                ' Text is set before the path here, so txtResult ends up holding
                                ' strResultPath exactly as chosen.
                                Case Else
                                    Me.cmbFormat.Text = strFormat
                                    Me.txtResult.Text = strResultPath
                            End Select

                    End Select
                End If

            Case Else    'The user pressed cancel or an error occurred
                Me.txtResult.Text = String.Empty
        End Select

        Call CheckStart()
    End Sub
    Private Sub CheckStart()

        'First check that user has selected a tin layer
        If Me.cmbLay.SelectedIndex < 0 Then
            ' Next is enabled only when both a layer and an output name exist, and only on the
            ' current page.
            Me.SurfaceWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If

        'second, check if there is text in output file name
        If Me.txtResult.Text = String.Empty Then
            Me.SurfaceWizard.CurrentPage.NextEnabled = False
            Exit Sub
        End If
        'now all boxes can be considered filled in for any permissible data types
        Me.SurfaceWizard.CurrentPage.NextEnabled = True


    End Sub
    Private Sub CellSizeTextBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CellSizeTextBox.KeyPress
        Dim TextIn As TextBox = CType(sender, System.Windows.Forms.TextBox)
        Dim KeyAscii As Char = e.KeyChar

        ' When Handled is True the keystroke is discarded, so the helper's result decides which
        ' characters reach the box.
        e.Handled = ArcGisHelpers.ET_IsValidDouble(TextIn, KeyAscii, False)

    End Sub
    Private Sub CellSizeTextBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CellSizeTextBox.TextChanged
        Call CheckCellNumber()
    End Sub
    Private Sub SettingsPage_BackClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Call CheckCellNumber()
    End Sub
    Private Sub CheckCellNumber() 'just enables the Finish button

        ' Finish stays off for an empty or zero cell size. Only the page shown at the moment is
        ' changed.
        Dim dblCellCheck As Double
        If Me.CellSizeTextBox.Text = String.Empty Then
            Me.SurfaceWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        ElseIf Not Double.TryParse(Me.CellSizeTextBox.Text, dblCellCheck) OrElse dblCellCheck = 0 Then
            Me.SurfaceWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If

        Me.SurfaceWizard.CurrentPage.FinishEnabled = True
        Exit Sub

    End Sub

    Private Sub cmbFormat_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Typing is blocked, so cmbFormat.Text is always one of the listed formats passed to
        ' ETG_ChangeRasterFormat.
        e.Handled = True
    End Sub
    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        'Changes format selection

        Dim strFile2 As String
        strFile2 = TempRasterManager.ETG_ChangeRasterFormat(Me.txtResult.Text, Me.cmbFormat.Text)
        Me.txtResult.Text = strFile2

    End Sub
    Private Function TinCellSize(ByVal pTin As ITin) As Double

        'Sets an initial cell size for cell creation

        'All variables are explicit - do not change to implied

        Dim dblCell As Double
        Dim dblWidth As Double
        Dim dblHeight As Double
        Dim pEnv As IEnvelope
        Dim pGeoDS As IGeoDataset

        Try
            'Get width and height 
            pGeoDS = pTin
            pEnv = pGeoDS.Extent

            dblWidth = pEnv.Width
            dblHeight = pEnv.Height

            ' Extents under 1e7 square units get a fixed cell size of 10, in the units shown by
            ' UnitsLabel.
            If dblWidth * dblHeight < 10000000.0# Then
                dblCell = 10
            Else 'Want at most a 5000 x 2000 pixel >>10 meg file
                ' Sizes cells so the grid has about 10,000,000 cells, rounded to a multiple of 10;
                ' e.g. a 20,000 x 10,000 extent gives sqrt(2e8 / 1e7) = 4.47, rounded to 4, times
                ' 10 = 40. Since this branch needs an area of at least 1e7, the result is never
                ' below 10.
                dblCell = System.Math.Sqrt(dblWidth * dblHeight / 10000000.0#)
                dblCell = System.Math.Round(dblCell, 0) * 10
            End If

            TinCellSize = dblCell
        Catch
            ' If the extent cannot be read, a fixed 1000 is offered; the user can still edit it.
            TinCellSize = 1000
        End Try


    End Function

#End Region
End Class
End Namespace
