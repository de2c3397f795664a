' Runs a focal-statistics wizard over a raster layer of the current map. The constructor fills the
' layer and format lists. Choosing a layer fills the statistic list by pixel type, and the output
' button, format list and size box shape the output name and window size. DoFinishCheck runs again
' after layer, output and size changes, and it enables Finish only once a layer, an output name
' and a numeric size are present. Finish validates the name, resolves the input dataset, shape and
' size, and calls ETG_CalcFocalStats; on success it builds statistics, adds the result to the map
' and logs, and a ResultLogForm reports the outcome before the wizard closes.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports RasterTools


Namespace FenlaNia
Public Class frmETG_FocalStats
    '********************************************************************************************************
    'Procedure:
    '   Focal_Stats.frmETG_FocalStats
    '
    'Purpose:
    '   Form startup
    '
    '********************************************************************************************************
    Public Sub New()
        MyBase.New()

        Dim strHelpText As String
        Dim numLay As Integer
        Dim colRasterLayers As Collection
        Dim cntr As Integer

        ' Pending window messages are processed before the form's controls are built.
        System.Windows.Forms.Application.DoEvents()

        '
        'Initialize form
        '
        InitializeComponent()

        'Get Raster layers
        colRasterLayers = New Collection
        ' numLay is read just after this call, and the returned Collection supplies every entry of
        ' cmbLay.
        colRasterLayers = ETG_GetRasterLayers(True, numLay, My.Resources.str50059)
        ' In both failure cases the form is not closed here; a handler attached to Load closes it
        ' once it loads, and the constructor returns early, leaving the remaining lists unfilled.
        If colRasterLayers Is Nothing Then
            MsgBox(My.Resources.str109736, MsgBoxStyle.OkOnly, My.Resources.str137)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        ' When numLay is 1 or more an extra message is shown before the list is filled; its answer
        ' is not used.
        If numLay >= 1 Then
            Dim msgResponse As MsgBoxResult
            msgResponse = MsgBox(My.Resources.str109795, MsgBoxStyle.OkOnly)
        End If
        'load raster layers to combobox
        If colRasterLayers.Count = 0 Then
            Dim msgResponse As MsgBoxResult
            msgResponse = MsgBox(My.Resources.str109736, MsgBoxStyle.OkOnly, My.Resources.str137)
            AddHandler Me.Load, AddressOf ToolHelpers.CloseOnLoad
            Exit Sub
        End If
        ' Collection indexes start at 1, so the loop runs from 1 to Count inclusive.
        For cntr = 1 To colRasterLayers.Count
            cmbLay.Items.Add(colRasterLayers.Item(cntr))

        Next cntr
        'format
        cmbFormat.Items.Clear()
        ' These three format entries are the same set that is restored for ordinary raster outputs
        ' when the output button is used.
        cmbFormat.Items.Add(My.Resources.str67400)
        cmbFormat.Items.Add(My.Resources.str112151)
        cmbFormat.Items.Add(My.Resources.str112160)
        Me.Text = My.Resources.str39559
        Me.MainWizard.HelpTitle = My.Resources.str39559
        'Initialize Help Element
        strHelpText = My.Resources.str39592

        Me.OptionsPage.HelpText = strHelpText

    End Sub

    ''' <summary>
    ''' F1 opens the same help topic as the wizard's Help button.
    ''' </summary>
    Private Sub ET_Wizard_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As System.Windows.Forms.Keys = eventArgs.KeyCode
        Select Case KeyCode
            Case System.Windows.Forms.Keys.F1
                ET_ShowHelp(Me.Handle.ToInt32, My.Resources.str200272)
        End Select
    End Sub

#Region "Help"
    '********************************************************************************************************
    'Procedure:
    '   Focal_Stats.MainWizard_HelpClick
    '
    'Purpose:
    '   Help button
    '
    '********************************************************************************************************
    Private Sub MainWizard_HelpClick() Handles MainWizard.HelpClick
        ET_ShowHelp(Me.Handle.ToInt32, My.Resources.str200272)
    End Sub

#End Region

    Private Sub MainWizard_CancelClick() Handles MainWizard.CancelClick
        Dim response As MsgBoxResult
        ' Only a Yes answer closes the form; No leaves the wizard open with its inputs intact.
        response = MsgBox(My.Resources.str78523, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.str78608)
        Select Case response
            Case MsgBoxResult.Yes
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Each early Exit Sub leaves the wizard open, while both result paths show a ResultLogForm and
    ''' then close the wizard.
    ''' </summary>
    Private Sub MainWizard_FinishClick() Handles MainWizard.FinishClick

        Dim strTitle As String
        Dim pApp As IApplication
        Dim pDoc As IMxDocument
        Dim pMap As IMap
        Dim intResult As Integer
        Dim strDisplayName As String
        Dim strValidation, strDesiredLayerName, strOutFolder, strOutExtension As String
        Dim strNewRasterName, strStatType, strOpType As String
        Dim bOverwrite As Boolean
        Try
            ' The focus map is taken here because the new layer is added to it after a successful
            ' run.
            pApp = CType(ElevationTools.MxApplication, IApplication)
            pDoc = CType(pApp.Document, IMxDocument)
            pMap = pDoc.FocusMap

            strTitle = Me.Text

            strNewRasterName = txtResult.Text

            strStatType = cmbStats.Text
            strOutFolder = String.Empty
            strDesiredLayerName = String.Empty
            strOutExtension = String.Empty
            bOverwrite = False
            ' strOutFolder, strDesiredLayerName, strOutExtension and bOverwrite start empty or
            ' False and go into the validation call with the name; strDesiredLayerName is later
            ' used as the layer name when the result is added to the map.
            strValidation = ETG_IsValidRasterName(strNewRasterName _
                                                  , strOutFolder _
                                                  , strDesiredLayerName _
                                                  , strOutExtension _
                                                  , bOverwrite _
                                                  , True)
            ' Any returned text other than the str51280 resource is treated as an error message
            ' and shown, and Finish stops before any data is touched.
            If strValidation <> My.Resources.str51280 Then
                Dim msgResponse As MsgBoxResult
                msgResponse = MsgBox(strValidation, MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            Dim pInRasterLayer As IRasterLayer
            ' The layer is looked up again by its displayed name; if no layer or dataset is found,
            ' Finish quietly returns with the wizard still open.
            pInRasterLayer = ET_GetRasterLayer(cmbLay.Text)
            If pInRasterLayer Is Nothing Then Exit Sub

            Dim pRasterDataset As IRasterDataset2

            pRasterDataset = ETG_RasterDatasetFromLayer(pInRasterLayer)
            If pRasterDataset Is Nothing Then Exit Sub

            ' Square is the fallback when neither shape option is checked, so strOpType is never
            ' left unset.
            If SquareOption.Checked Then
                strOpType = My.Resources.str70816  'Square
            ElseIf CircleOption.Checked Then
                strOpType = My.Resources.str70548  'Circle
            Else
                strOpType = My.Resources.str70816  'Square
            End If

            ' Finish is only enabled when this text is numeric, and the TextChanged handler has
            ' already made it odd; a window of 1 is taken as 3 here. A value outside the Short
            ' range throws, and the Catch below shows the error.
            Dim lngSize As Short = Int(CShort(SizeTextBox.Text))
            If lngSize = 1 Then
                lngSize = 3
            End If

            strDisplayName = String.Empty

            ' The same result form is used for both outcomes; only its label text and position
            ' differ.
            Dim hFrm As New ResultLogForm
            hFrm.Text = strTitle
            ' When ETG_CreateProgressMessage returns False nothing is computed: strDisplayName, as
            ' the call left it, becomes the result text, the form is shown 20 pixels up and left
            ' of the wizard, and the wizard closes.
            If ETG_CreateProgressMessage(strDisplayName, Nothing) = False Then
                hFrm.ResultLabel.Text = strDisplayName
                hFrm.StartPosition = FormStartPosition.Manual
                hFrm.Left = Me.Left - 20
                hFrm.Top = Me.Top - 20
                hFrm.Owner = Me.Owner
                intResult = hFrm.ShowDialog
                hFrm.Dispose()
                Me.Close()
                Me.Finalize()
                Exit Sub
            End If
            '
            ' Write to Log file
            '
            ET_WriteLogEntry(My.Resources.str50647, strTitle, True)

            Dim pNewRasterDataset As IRasterDataset2 = Nothing
            ' A Nothing result marks failure, and strDisplayName is then read as the failure
            ' message.
            pNewRasterDataset = ETG_CalcFocalStats(pRasterDataset, strNewRasterName, _
                                                   strStatType, strOpType, lngSize, strDisplayName)
            If Not pNewRasterDataset Is Nothing Then
                ' Statistics and pyramids are built for the new dataset before it is added to the
                ' map as a layer named by strDesiredLayerName.
                ETG_CalcStatsPyr(pNewRasterDataset)
                ET_AddRasterLayerToMap(strDesiredLayerName, pNewRasterDataset, pMap)
                hFrm.ResultLabel.Text = My.Resources.str110451
                ET_WriteLogEntry(My.Resources.str67427, strTitle, True)
                ET_WriteLogEntry(My.Resources.str67444, "", False)
            Else
                ' An empty strDisplayName falls back to a general failure text for the label,
                ' while the log line still appends strDisplayName after the version string and the
                ' str50695 text.
                If strDisplayName = String.Empty Then
                    hFrm.ResultLabel.Text = My.Resources.str111773
                Else
                    hFrm.ResultLabel.Text = strDisplayName
                End If
                ET_WriteLogEntry(ET_GetVerString() & My.Resources.str50695 & strDisplayName, strTitle, True)
                ET_WriteLogEntry(My.Resources.str67444, "", False)
            End If
            ' Unlike the early exit, the form here is placed exactly over the wizard and shares
            ' its owner.
            hFrm.StartPosition = FormStartPosition.Manual
            hFrm.Left = Me.Left
            hFrm.Top = Me.Top
            hFrm.Owner = Me.Owner
            intResult = hFrm.ShowDialog
            hFrm.Dispose()
            Me.Close()
            Me.Finalize()
            Exit Sub

        Catch ex As System.Exception
            ' Any exception from validation, size conversion or the calculation lands here, and
            ' the wizard stays open so the inputs can be changed.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, My.Resources.str137)
        Finally
            ' These run after every path, so both interfaces are released even when Finish returns
            ' early; if an error comes before they are assigned, they are still Nothing.
            ET_ReleaseObject(pDoc)
            ET_ReleaseObject(pMap)
        End Try
    End Sub

    Private Sub cmbLay_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbLay.SelectedIndexChanged
        Dim pInRasterLayer As IRasterLayer
        Dim pRaster As IRaster
        Dim pixeltype As Short
        Dim strPixelType As String

        ' Choosing any layer reveals the output, statistic, format and shape controls, even when
        ' the layer then fails to open and the method returns early.
        cmdResultShape.Visible = True
        txtResult.Visible = True
        labS1.Visible = True
        labS2.Visible = True
        labS4.Visible = True
        cmbStats.Visible = True
        cmbFormat.Visible = True
        OptionGroup.Visible = True

        pInRasterLayer = ET_GetRasterLayer(cmbLay.Text)
        If pInRasterLayer Is Nothing Then Exit Sub
        pRaster = ETG_OpenRasterFromLayer(pInRasterLayer)
        If pRaster Is Nothing Then Exit Sub

        ' ETG_GetPixelType reports the pixel type code through pixeltype, and only that code is
        ' used below.
        strPixelType = ETG_GetPixelType(pRaster, pixeltype)

        '
        'Statistic types
        '
        cmbStats.Items.Clear()
        cmbStats.Items.Add(My.Resources.str64230) 'Sum
        cmbStats.Items.Add(My.Resources.str64239) 'Mean
        cmbStats.Items.Add(My.Resources.str64246) 'Rang
        cmbStats.Items.Add(My.Resources.str64253) 'Majority
        cmbStats.Items.Add(My.Resources.str64260) 'Max
        cmbStats.Items.Add(My.Resources.str64271) 'Min
        cmbStats.Items.Add(My.Resources.str64278) 'Std

        ' Pixel type codes below 9 get three more statistic choices; codes of 9 and up get only
        ' the first seven.
        If pixeltype < 9 Then
            cmbStats.Items.Add(My.Resources.str64291) 'Median
            cmbStats.Items.Add(My.Resources.str64306) 'VAR
            cmbStats.Items.Add(My.Resources.str64323) 'VRT
        End If

        '
        'Finish check
        '
        DoFinishCheck()
    End Sub

    Private Sub cmdResultShape_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdResultShape.Click
        Dim blnReturn As Boolean
        Dim sFileName, sFileExt, sOutputFormat As String
        Dim strPageTitle, strName As String

        'Initialize
        strPageTitle = String.Empty
        sFileName = String.Empty
        sOutputFormat = String.Empty
        sFileExt = String.Empty

        ' An output name is asked for only after an input layer is chosen.
        If cmbLay.SelectedIndex < 0 Then
            Dim msgResponse As MsgBoxResult
            msgResponse = MsgBox(My.Resources.str111995, MsgBoxStyle.OkOnly, My.Resources.str137)
            Exit Sub
        End If

        ' ETG_GetUserRasterName returns the chosen name and fills sFileName and sFileExt;
        ' sFileName acts as a status, and only the same str51280 value that Finish treats as valid
        ' lets the name through.
        strName = ETG_GetUserRasterName(My.Resources.str112046, strPageTitle, sOutputFormat, sFileExt, blnReturn, sFileName, Me)
        If sFileName <> My.Resources.str51280 Then
            txtResult.Text = String.Empty
        Else
            If strName = String.Empty Then
                'user cancelled
                txtResult.Text = String.Empty
            Else
                ' Geodatabase and MDB outputs each allow a single format, so the list is cut to
                ' that one entry and selected after the name is set.
                If sFileExt = My.Resources.str112083 Then  'GDB raster
                    txtResult.Text = strName
                    cmbFormat.Items.Clear()
                    cmbFormat.Items.Add(My.Resources.str112094)
                    cmbFormat.Text = My.Resources.str112094
                ElseIf sFileExt = My.Resources.str112117 Then   'MDB Raster
                    txtResult.Text = strName
                    cmbFormat.Items.Clear()
                    cmbFormat.Items.Add(My.Resources.str112128)
                    cmbFormat.Text = My.Resources.str112128
                Else 'Other raster datasets
                    'Format
                    cmbFormat.Items.Clear()
                    cmbFormat.Items.Add(My.Resources.str67400)
                    cmbFormat.Items.Add(My.Resources.str112151)
                    cmbFormat.Items.Add(My.Resources.str112160)
                    Dim strExtension As String
                    ' The last four characters of the name are searched for the str3758 text; when
                    ' it is absent the name is converted to the first listed format, otherwise the
                    ' name is kept and the format box takes sFileExt.
                    strExtension = strName.Substring(Len(strName) - 4)
                    If InStr(strExtension, My.Resources.str3758) = 0 Then  'IMG
                        Dim strOutputRaster As String
                        strOutputRaster = ETG_ChangeRasterFormat(strName, My.Resources.str67400)
                        txtResult.Text = strOutputRaster
                        cmbFormat.Text = My.Resources.str67400
                    Else
                        cmbFormat.Text = sFileExt
                        txtResult.Text = strName
                    End If
                End If
            End If
        End If

        DoFinishCheck()
    End Sub

    ''' <summary>
    ''' Finish is set only on the wizard's current page. Each failed check disables it and returns,
    ''' so a size text of "abc" keeps Finish off even with a layer and a name chosen.
    ''' </summary>
    Private Sub DoFinishCheck()

        If cmbLay.SelectedIndex < 0 Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If txtResult.Text = String.Empty Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        If IsNumeric(SizeTextBox.Text) = False Then
            MainWizard.CurrentPage.FinishEnabled = False
            Exit Sub
        End If
        MainWizard.CurrentPage.FinishEnabled = True


    End Sub

    Private Sub cmbFormat_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cmbFormat.KeyPress
        ' Typing in the format box is swallowed, so its text changes only by choosing a list item
        ' or through code.
        eventArgs.Handled = True

    End Sub

    ''' <summary>
    ''' Each format choice rewrites the output name through ETG_ChangeRasterFormat, so txtResult
    ''' follows the format; code that sets cmbFormat.Text can reach this handler when the text
    ''' selects a list item.
    ''' </summary>
    Private Sub cmbFormat_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        Dim strOutputRaster As String
        strOutputRaster = ETG_ChangeRasterFormat(txtResult.Text, cmbFormat.Text)
        txtResult.Text = strOutputRaster
    End Sub

    Private Sub txtResult_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs)
        Dim txtBox As System.Windows.Forms.TextBox = CType(eventSender, System.Windows.Forms.TextBox)
        ' ET_CheckFilenameChars decides for each key, and a True result discards the character.
        eventArgs.Handled = ET_CheckFilenameChars(txtBox, eventArgs.KeyChar, False)

    End Sub

    Private Sub txtResult_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Every edit of the output name re-evaluates Finish, including rewrites made by the format
        ' handler.
        DoFinishCheck()
    End Sub

    Private Sub SizeTextBox_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles SizeTextBox.KeyPress
        Dim txtBox As System.Windows.Forms.TextBox = CType(eventSender, System.Windows.Forms.TextBox)
        ' The result of ET_CheckInteger becomes the Handled flag, so a True result blocks the key
        ' before it reaches the text.
        eventArgs.Handled = ET_CheckInteger(txtBox, eventArgs.KeyChar, False)
    End Sub
    ''' <summary>
    ''' Each edit is forced to an odd window. Even values go up by one, so 4 gives 5 and 0 gives 1.
    ''' A window of 1 is taken as 3 when Finish runs, so sizes such as 11 can still be typed.
    ''' Writing Text raises this handler again, but the second pass gets an odd value and writes
    ''' the same digits, so it settles.
    ''' </summary>
    Private Sub SizeTextBox_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SizeTextBox.TextChanged

        ' The Double check keeps CInt from overflowing on large entries: 2147483646 becomes
        ' 2147483647, while 3000000000 is left as typed and still counts as numeric for Finish.
        If IsNumeric(SizeTextBox.Text) AndAlso CDbl(SizeTextBox.Text) <= Integer.MaxValue Then
            Dim rr As Integer = Int(CInt(SizeTextBox.Text))
            ' Mod keeps the sign, so -4 gives 0 and becomes -3, and a pasted 2.5 is rounded by
            ' CInt to 2 and shown as 3.
            If rr Mod 2 = 0 Then
                rr = rr + 1
            End If
            SizeTextBox.Text = rr.ToString
        End If
        DoFinishCheck()

    End Sub

    Private Sub CircleOption_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CircleOption.CheckedChanged
        If CircleOption.Checked Then
            ' Only the caption beside the size box changes; the shape itself is read from the
            ' option buttons when Finish runs.
            SizeCaption.Text = My.Resources.str200333
        End If
    End Sub
    Private Sub SquareOption_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SquareOption.CheckedChanged
        If SquareOption.Checked Then
            SizeCaption.Text = My.Resources.str200149
        End If

    End Sub

    Private Sub cmbStats_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles cmbStats.KeyPress
        ' Typing in the statistic box is swallowed, so cmbStats.Text holds a list item or stays
        ' empty.
        eventArgs.Handled = True
    End Sub
End Class
End Namespace
