' Builds a map-algebra expression from button clicks, checks it with a muParser parser, and runs
' it against up to four rasters picked from the current ArcMap document. OnLoad reads the system
' decimal sign, creates the parser with it, and fills ComboA with the map's raster layer names.
' Choosing a raster in each combo fills the next combo with the remaining names and stores that
' raster's minimum in one of the dblRulMax fields. Raster A's selection also sets dblNodata.
' EvalExpression passes these fields and the parser to FormulaFunctions.ET_ParseRasterCalcExp and
' uses GoButton.Enabled to record whether the expression is valid. cmdGo_Click checks that flag
' again, resolves the chosen layers to datasets, checks coordinate systems, then writes the result
' raster to the context path and adds it to the focus map.
Option Strict Off
Option Explicit On
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports RasterTools

Namespace FenlaNia
Public Class frmETG_RasterCalc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created once in OnLoad for the system decimal sign and reused on every evaluation, so
    ''' literals typed with DecimalButton match what the parser was built for.
    ''' </summary>
    Dim pParser As muParser.Parser
    Dim pToolTip As New ToolTip
    ''' <summary>
    ''' The four dblRulMax fields are set by the selection handlers of ComboA, ComboB, ComboC and
    ''' ComboD in that order. They start at 0 until a raster is chosen.
    ''' </summary>
    Dim dblRulMaxA As Double
    Dim dblRulMaxT As Double
    Dim dblRulMaxF As Double
    Dim dblRulMaxS As Double
    ''' <summary>
    ''' Nodata value of the raster chosen in ComboA. It is passed to the parser and also used to
    ''' reset the other dblRulMax fields when raster A has statistics.
    ''' </summary>
    Dim dblNodata As Double

    ''' <summary>
    ''' Runs when the form loads: it sets up the parser and separator buttons, wires the text
    ''' handler, then fills ComboA. If no raster names come back it closes the form before any combo
    ''' is filled.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' populate the first raster combobox with the rasters in the TOC

        Dim lngListCount As Integer
        Dim colExtModules As Collection
        Dim strDesc As String

        'get parser from class and set decimal sepchar
        Dim StrDp As String
        ' The decimal sign comes from the environment and is handed to ET_Parser, so parsing
        ' follows the same separator the user sees on DecimalButton.
        StrDp = ArcGisHelpers.ET_GetDecimalSign()
        pParser = FormulaFunctions.ET_Parser(StrDp)

        ' The argument delimiter is chosen so it never equals the decimal sign. A "." decimal
        ' gives "," between arguments, and any other sign (for example ",") gives ";". Both
        ' buttons insert their Tag/Text values, so expressions built by clicking always use the
        ' matching pair.
        If StrDp = "." Then
            strDesc = ","
            DecimalButton.Text = StrDp
            DecimalButton.Tag = StrDp
            DelimiterButton.Text = ","
            DelimiterButton.Tag = ","
        Else
            strDesc = ";"
            DecimalButton.Text = StrDp
            DecimalButton.Tag = StrDp
            DelimiterButton.Text = ";"
            DelimiterButton.Tag = ";"
        End If

        ' The syntax hints use the chosen delimiter, so with a "." decimal the IF hint reads
        ' "IF(condition , true value , false value)".
        pToolTip.SetToolTip(IfButton, "IF(condition " & strDesc & " true value " & strDesc & " false value)")
        pToolTip.SetToolTip(AvgButton, "avg(raster1 " & strDesc & " raster2 " & strDesc & " raster3 " & strDesc & " ...)")
        pToolTip.SetToolTip(SumButton, "sum(raster1 " & strDesc & " raster2 " & strDesc & " raster3 " & strDesc & " ...)")
        pToolTip.SetToolTip(MinButton, "min(raster1 " & strDesc & " raster2 " & strDesc & " raster3 " & strDesc & " ...)")
        pToolTip.SetToolTip(MaxButton, "max(raster1 " & strDesc & " raster2 " & strDesc & " raster3 " & strDesc & " ...)")
        pToolTip.SetToolTip(DecimalButton, "Decimal separator")
        pToolTip.SetToolTip(DelimiterButton, "Argument delimiter")
        pToolTip.SetToolTip(LnButton, "Natural logarithm")
        pToolTip.SetToolTip(LogButton, "Logarithm")
        pToolTip.SetToolTip(Log10Button, "Base 10 logarithm")
        pToolTip.SetToolTip(ExpButton, "Exponential")
        pToolTip.SetToolTip(FloorButton, "Round Down")
        pToolTip.SetToolTip(FloorButton, "Round down to the nearest integer")
        pToolTip.SetToolTip(RoundButton, "Round Up")
        pToolTip.SetToolTip(AbsButton, "Absolute value")
        pToolTip.SetToolTip(SinButton, "sine")
        pToolTip.SetToolTip(CosButton, "cosine")
        pToolTip.SetToolTip(TanButton, "tangent")
        pToolTip.SetToolTip(AsinButton, "arcsine")
        pToolTip.SetToolTip(AcosButton, "arccosine")
        pToolTip.SetToolTip(AtanButton, "arctangent")
        pToolTip.SetToolTip(NotEqualButton, "Not Equal")
        pToolTip.SetToolTip(PowerButton, "Power")
        pToolTip.SetToolTip(RadButton, "Convert degrees to radians")
        pToolTip.SetToolTip(PiButton, "Pi")
        pToolTip.SetToolTip(SqrtButton, "Square root")
        pToolTip.SetToolTip(SqrButton, "Square")

        ' Attaches the TextChanged handler that turns the Validate and Go buttons on or off as the
        ' expression text changes.
        GetTxtExpressionEventConnect()

        colExtModules = New Collection
        ' Returns the raster layer names to list. lngListCount comes back set by the call, and a
        ' value of 1 or more triggers the notice that some rasters were left out.
        colExtModules = LayerQueries.ETG_GetRasterLayers(True, lngListCount, "RasterCalc")

        ' A Nothing collection is tested before Count is read, because Count on Nothing would
        ' throw. The empty case is handled separately below.
        If colExtModules Is Nothing Then
            Dim msg As MsgBoxResult
            msg = MsgBox("No rasters were found." & vbLf & vbLf & _
                        "Please start an ArcMap session and load a raster.", vbOKOnly, "class location dialog")
            Me.Close() ' close this dialog
            Exit Sub
        End If

        Dim MSGG As MsgBoxResult
        If lngListCount >= 1 Then MSGG = MsgBox("Status:." & vbLf & vbLf & _
                        "Omitted some " & vbLf & "unsuitable Rasters!", vbOKOnly)

        If colExtModules.Count = 0 Then
            MsgBox("No rasters were found." & vbLf & vbLf & _
                        "Please start an ArcMap session and load a raster.", vbOKOnly, "class location dialog")
            Me.Close() ' close this dialog
            Exit Sub
        End If

        If colExtModules.Count > 0 Then
            ' Visual Basic Collection indexes start at 1, so the loop runs from 1 to Count. Only
            ' ComboA is filled here; ComboB to ComboD are filled later by the selection handlers.
            For i As Long = 1 To colExtModules.Count
                ComboA.Items.Add(colExtModules(i))
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Connect and disconnect use the same handler delegate, so RemoveHandler detaches exactly what
    ''' AddHandler attached.
    ''' </summary>
    Private Sub GetTxtExpressionEventConnect()

        'connect
        AddHandler ExpressionBox.TextChanged, AddressOf txtExpression_TextChanged

    End Sub

    Private Sub GetTxtExpressionEventDisconnect()

        'disconnect
        RemoveHandler ExpressionBox.TextChanged, AddressOf txtExpression_TextChanged

    End Sub

    ''' <summary>
    ''' Any edit clears the last validation message. Empty text disables both Validate and Go.
    ''' Non-empty text enables Go before validation, which is why cmdGo_Click validates again before
    ''' computing.
    ''' </summary>
    Private Sub txtExpression_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpressionBox.TextChanged

        Dim strTextBoxText As String
        strTextBoxText = CType(sender, TextBox).Text

        If strTextBoxText = String.Empty Then

            ValidateButton.Enabled = False
            GoButton.Enabled = False

            ResultLabel.Text = String.Empty
            Return
        End If

        ValidateButton.Enabled = True
        GoButton.Enabled = True
        ResultLabel.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Sends the expression, the parser, the four dblRulMax values and dblNodata to
    ''' ET_ParseRasterCalcExp and shows the outcome in ResultLabel. Its main side effect is
    ''' GoButton.Enabled: cmdGo_Click calls this method and reads that flag afterwards to decide
    ''' whether to continue.
    ''' </summary>
    Private Sub EvalExpression(ByVal RasterEX As String)

        Dim strResult As String 'a string for a value or meaningful error message
        Dim strOut As String
        strOut = ""
        Dim strErr As String
        strErr = ""
        Dim errorMessage As String
        Dim strWarning As String
        errorMessage = ""
        strWarning = ""

        Try

            strResult = FormulaFunctions.ET_ParseRasterCalcExp(pParser, dblRulMaxA, dblRulMaxT, dblRulMaxF, dblRulMaxS, dblNodata, RasterEX, strOut, strErr, errorMessage, strWarning)
            ' A non-numeric result means the expression failed. The message shown in red is strErr
            ' as filled by the parse call, and Go is disabled so cmdGo_Click stops.
            If Not IsNumeric(strResult) Then

                GoButton.Enabled = False
                ResultLabel.Text = strErr
                ResultLabel.ForeColor = Drawing.Color.Red

            Else

                If strResult = "nada" Then
                    GoButton.Enabled = False
                    ResultLabel.Text = "could not parse raster expression"
                    ResultLabel.ForeColor = Drawing.Color.Red
                ElseIf strResult = "IncorrectOutType" Then
                    GoButton.Enabled = False
                    ResultLabel.Text = "correct output type is Grid"
                    ResultLabel.ForeColor = Drawing.Color.Red
                Else

                    ' A numeric result counts as success and is echoed, for example "Expression is
                    ' valid: 12.5" in green, and Go is enabled.
                    GoButton.Enabled = True
                    ResultLabel.Text = "Expression is valid: " & strResult
                    ResultLabel.ForeColor = Drawing.Color.Green
                End If

            End If

        Catch ex As Exception

            'the expression is not valid
            ResultLabel.ForeColor = Drawing.Color.Red
            ' Err.Description reflects the exception just caught, so the parser's own error text
            ' reaches the label.
            ResultLabel.Text = Err.Description
            GoButton.Enabled = False

        End Try

    End Sub

    ''' <summary>
    ''' Runs the calculation in a fixed order: validate, resolve raster A (required) and B to D
    ''' (optional), check coordinate systems, log, compute, then add the result to the map. Each
    ''' check that fails exits before any raster is written.
    ''' </summary>
    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GoButton.Click

        ' ** get current map
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument
        Dim pCurrentMap As IMap
        Dim pQueryRaster As IRasterDataset2
        Dim pParamRaster As IRasterDataset2
        Dim pParamRasterB As IRasterDataset2
        Dim pParamRasterC As IRasterDataset2
        Dim pOutRaster As IRasterDataset
        Dim pRasLayer As IRasterLayer

        Dim pSpRef As ISpatialReference2
        Dim pEnv As IEnvelope

        Dim strExp As String
        ' Lower-casing happens here and in cmdValidate_Click, so both evaluate the same text.
        ' Variable letters inserted as M, R, N and L therefore reach the parser and map algebra as
        ' m, r, n and l.
        strExp = LCase(ExpressionBox.Text)

        ' The optional datasets start as Nothing, so an unused ComboB, ComboC or ComboD passes
        ' Nothing to the map-algebra call.
        pQueryRaster = Nothing
        pParamRaster = Nothing
        pParamRasterB = Nothing
        pParamRasterC = Nothing
        pSpRef = Nothing
        pEnv = Nothing

        ' pMxDoc and pCurrentMap are released in Finally, which also runs when one of the Exit Sub
        ' statements inside the Try is reached.
        pApp = ElevationTools.MxApplication
        pMxDoc = pApp.Document
        pCurrentMap = pMxDoc.FocusMap

        Try

            Dim msg As Microsoft.VisualBasic.MsgBoxResult
            Dim frmE As ResultLogForm

            Dim strMessage As String
            strMessage = Me.Text

            ' check to see if expression is valid before calculating
            EvalExpression(strExp)
            ' EvalExpression reports validity only through GoButton.Enabled. Exiting here leaves
            ' its red error message visible.
            If Not GoButton.Enabled Then Exit Sub

            ' select the raster to calculate from
            pRasLayer = LayerQueries.ET_GetRasterLayer(ComboA.Text)

            ' Raster A is the only required input; the expression cannot be computed without it.
            If pRasLayer Is Nothing = True Then
                msg = MsgBox("No rasters were detected." & vbLf & vbLf & _
                        "Though a raster is selected as the name of the output calculation, " & vbLf & _
                        "Rasters are needed to base the calculation on.")
                Exit Sub
            End If

            ' A layer whose dataset cannot be obtained is treated the same as a missing layer.
            pQueryRaster = RasterOperations.ETG_RasterDatasetFromLayer(pRasLayer)

            If pQueryRaster Is Nothing Then
                'no valid raster found so inform the user and exit
                msg = MsgBox("input raster is not present in current map document")
                Exit Sub

            End If

            ' set the output name and path
            Dim strOutBase As String
            Dim strOutPath As String
            ' The output location is the context path plus a generated name with the prefix
            ' "Result". With a path of C:\work and a generated name ResultX, strOutBase is
            ' C:\work\ResultX.
            strOutPath = TempPathTools.ET_GetContextPath()
            Dim strOutName As String
            strOutName = TempRasterManager.ETG_GetCalcRasterName("Result", "")

            strOutBase = strOutPath & "\" & strOutName

            ' Each optional combo is looked up by name. A blank or unmatched name leaves the
            ' matching dataset Nothing. pRasLayer is reused for each lookup because only the
            ' dataset is kept.
            If LayerQueries.ET_GetRasterLayer(ComboB.Text) IsNot Nothing Then
                pRasLayer = LayerQueries.ET_GetRasterLayer(ComboB.Text)
                pParamRaster = RasterOperations.ETG_RasterDatasetFromLayer(pRasLayer)
            End If

            If LayerQueries.ET_GetRasterLayer(ComboC.Text) IsNot Nothing Then
                pRasLayer = LayerQueries.ET_GetRasterLayer(ComboC.Text)
                pParamRasterB = RasterOperations.ETG_RasterDatasetFromLayer(pRasLayer)

            End If

            If LayerQueries.ET_GetRasterLayer(ComboD.Text) IsNot Nothing Then
                pRasLayer = LayerQueries.ET_GetRasterLayer(ComboD.Text)
                pParamRasterC = RasterOperations.ETG_RasterDatasetFromLayer(pRasLayer)

            End If

            Dim mosaicDB As String 'name of mosaic dataset coordinate system interrogated

            mosaicDB = String.Empty
            ' mosaicDB is passed in empty, and whatever it holds after the call is shown as the
            ' report text. When the check returns False, the report is shown modally, then this
            ' form closes and no calculation runs.
            If LookupTables2.ET_ChkCoordSys_Mult(mosaicDB, Nothing) = False Then

                ' create a dialog to report the coordinate system check
                frmE = New ResultLogForm()
                frmE.Text = strMessage

                frmE.ResultLabel.Text = mosaicDB
                frmE.StartPosition = FormStartPosition.Manual
                ' Opens the report 20 pixels above and to the left of this form and gives it the
                ' same owner, so it appears on top of the dialog it replaces.
                frmE.Left = Me.Left - 20
                frmE.Top = Me.Top - 20
                frmE.Owner = Me.Owner

                Dim result As DialogResult
                result = frmE.ShowDialog
                frmE.Dispose()
                Me.Close()

                Me.Finalize()

                Exit Sub

            End If

            Dim blnResult As Boolean
            ' The expression is logged before computing, so the entry exists even if the
            ' calculation then fails.
            blnResult = LogFile.ET_WriteLogEntry("Status", "Map Algebra: " & strExp, True)

            ' compute the expression and return a calculated raster
            pOutRaster = ModuleFlags.ETG_GetRasterFromMapAlgebra(strOutBase, pQueryRaster, pParamRaster, pParamRasterB, pParamRasterC, strExp, False, False, False)

            ' add the respective raster to the current map

            If Not pOutRaster Is Nothing Then

                ' Statistics and pyramids are built on the new dataset before it is added to the
                ' focus map as a layer named strOutName.
                RasterOperations.ETG_CalcStatsPyr(pOutRaster)
                TempRasterManager.ET_AddRasterLayerToMap(strOutName, pOutRaster, pCurrentMap)

                ResultLabel.ForeColor = Drawing.Color.Green
                ResultLabel.Text = "Raster Calculation Succeeded"

                ' Both the success path and the failure path end with an EndOperation entry, so
                ' each run closes its log block.
                LogFile.ET_WriteLogEntry("Success", "Raster Calculation", True)
                LogFile.ET_WriteLogEntry("EndOperation", "", False)
            Else
                ResultLabel.ForeColor = Drawing.Color.Red
                ResultLabel.Text = "Raster Calculation Failed"

                LogFile.ET_WriteLogEntry("Error", "Raster Calculation", True)
                LogFile.ET_WriteLogEntry("EndOperation", "", False)
            End If

        Catch ex As Exception

            ' Any exception from the steps above is shown to the user. The Finally block still
            ' releases the document and map references.
            MsgBox(Err.Description)

        Finally

            ArcGisHelpers.ET_ReleaseObject(pMxDoc)
            ArcGisHelpers.ET_ReleaseObject(pCurrentMap)

        End Try

    End Sub

    ''' <summary>
    ''' EvalExpression already catches its own errors and writes them to ResultLabel. This handler
    ''' only triggers it for the current lower-cased text.
    ''' </summary>
    Private Sub cmdValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValidateButton.Click

        Dim strExp As String
        strExp = LCase(ExpressionBox.Text)

        Try

            EvalExpression(strExp)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Inserts a raster variable letter, taken as the last character of the button text, at the
    ''' caret. First it checks that the combo for that letter names a loaded layer: M uses ComboA, R
    ''' ComboB, N ComboC and L ComboD. Any other letter is inserted without a check.
    ''' </summary>
    Private Sub cmdButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VariableAButton.Click, VariableDButton.Click, VariableCButton.Click, VariableBButton.Click

        Dim intSelectionLength As Integer
        Dim intSelectionStart As Integer
        Dim commandStr As String
        Dim strText As String

        strText = ExpressionBox.Text
        intSelectionStart = ExpressionBox.SelectionStart
        intSelectionLength = ExpressionBox.SelectionLength

        Dim strLeft As String
        Dim My_text As String

        ' My_text contains the text of the button pressed.
        My_text = CType(sender, Button).Text

        ' the last character of the button text names the raster variable
        commandStr = My_text.Substring(Len(My_text) - 1, 1)

        Dim strRight As String
        Dim lngLen As Integer
        lngLen = Len(strText)

        Try

            Dim msg As MsgBoxResult

            ' Each case stops the insertion if its combo does not resolve to a raster layer, so
            ' the expression cannot reference a variable with no raster behind it.
            Select Case commandStr

                Case "M"

                    Dim RastLayer As ESRI.ArcGIS.Carto.IRasterLayer
                    RastLayer = LayerQueries.ET_GetRasterLayer(Me.ComboA.Text)
                    If RastLayer Is Nothing = True Then

                        msg = MsgBox("raster has not been defined")
                        Exit Sub

                    End If

                Case "R"

                    Dim RastLayer As ESRI.ArcGIS.Carto.IRasterLayer
                    RastLayer = LayerQueries.ET_GetRasterLayer(Me.ComboB.Text)
                    If RastLayer Is Nothing = True Then

                        msg = MsgBox("raster has not been defined")
                        Exit Sub

                    End If

                Case "N"

                    If LayerQueries.ET_GetRasterLayer(Me.ComboC.Text) Is Nothing Then

                        MsgBox("raster has not been defined")
                        Exit Sub

                    End If

                Case "L"

                    Dim RastLayer As ESRI.ArcGIS.Carto.IRasterLayer
                    RastLayer = LayerQueries.ET_GetRasterLayer(Me.ComboD.Text)
                    If RastLayer Is Nothing = True Then

                        msg = MsgBox("raster has not been defined")
                        Exit Sub

                    End If

            End Select

            ' There are three editing cases: empty text becomes the letter alone, a bare caret
            ' inserts the letter at that position, and a selection is replaced by the letter. For
            ' example, "a+b" with the caret at 2 becomes "a+Mb".
            Select Case lngLen

                Case 0

                    ExpressionBox.Text = commandStr

                Case Else ' Not first entry replaces selected text, inserts or appends.

                    If intSelectionLength = 0 Then

                        ' No selected text so insert button text at cursor and shift text
                        strLeft = strText.Substring(0, intSelectionStart)
                        strRight = strText.Substring(intSelectionStart, lngLen - intSelectionStart)
                        ExpressionBox.Text = strLeft & commandStr & strRight

                    ElseIf intSelectionLength > 0 Then

                        ' Selected text so replace with button text.
                        strLeft = strText.Substring(0, intSelectionStart)
                        strRight = strText.Substring(intSelectionStart + intSelectionLength, _
                                                     lngLen - intSelectionStart - intSelectionLength)
                        ExpressionBox.Text = strLeft & commandStr & strRight
                    End If

            End Select

            ' Restore the caret after the last inserted char.
            ExpressionBox.Focus()

            ' Exactly one character was inserted, so the caret moves to one past the old start. In
            ' the "a+Mb" example it ends at 3, right after M.
            ExpressionBox.SelectionStart = intSelectionStart + 1
            ExpressionBox.SelectionLength = 0

        Catch ex As Exception

            ' If the substring arithmetic throws, the caret falls back to the start of the text
            ' and the text is not changed.
            ExpressionBox.SelectionStart = 0
            ExpressionBox.SelectionLength = 0

        End Try

    End Sub

    ''' <summary>
    ''' Inserts the full button text at the caret, or replaces the selection with it. This covers
    ''' digits, arithmetic and comparison operators, parentheses, pi, nodata and the two separator
    ''' buttons, whose text OnLoad set to match the locale.
    ''' </summary>
    Private Sub cmdInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Digit7Button.Click, Digit0Button.Click, Digit1Button.Click, Digit2Button.Click, Digit3Button.Click, Digit6Button.Click, Digit5Button.Click, Digit4Button.Click, Digit9Button.Click, Digit8Button.Click, MultiplyButton.Click, DivideButton.Click, DecimalButton.Click, MinusButton.Click, PlusButton.Click, PowerButton.Click, GreaterButton.Click, GreaterEqualButton.Click, EqualButton.Click, LessEqualButton.Click, LessButton.Click, LeftButton.Click, RightButton.Click, NotEqualButton.Click, DelimiterButton.Click, PiButton.Click, NoDataButton.Click

        Dim intSelectionLength As Integer
        Dim intSelectionStart As Integer
        Dim lngLen As Integer
        Dim strButtonText As String
        Dim strText As String

        strText = ExpressionBox.Text
        intSelectionStart = ExpressionBox.SelectionStart
        intSelectionLength = ExpressionBox.SelectionLength

        ' this operator button text
        strButtonText = CType(sender, Button).Text

        'control for empty buffer
        lngLen = Len(strText)

        Try

            Select Case lngLen

                Case 0 ' If textbox empty insert button text.

                    ExpressionBox.Text = strButtonText

                Case Else ' Textbox is not empty so
                    ' replace selected text, insert and append text.

                    Dim strLeft As String
                    Dim strRight As String

                    ' With no selection, the text is split at the caret. With a selection,
                    ' everything from SelectionStart up to SelectionStart plus SelectionLength is
                    ' dropped before rejoining.
                    If intSelectionLength = 0 Then
                        'Gets the substring to the left of insertion point
                        strLeft = strText.Substring(0, intSelectionStart)
                        'Gets the substring to the right of the insertion point
                        strRight = strText.Substring(intSelectionStart, lngLen - intSelectionStart)
                        ExpressionBox.Text = strLeft & strButtonText & strRight

                    ElseIf intSelectionLength > 0 Then

                        ' Replace the selected text.
                        strLeft = strText.Substring(0, intSelectionStart)
                        strRight = strText.Substring(intSelectionStart + intSelectionLength, _
                                         lngLen - intSelectionStart - intSelectionLength)
                        ExpressionBox.Text = strLeft & strButtonText & strRight

                    End If

            End Select

            ' Restore the caret after the last inserted char.
            ExpressionBox.Focus()

            ' The caret moves by the length of the inserted text. For example, "12" with the caret
            ' at 2 and a ">=" button becomes "12>=" with the caret at 4.
            ExpressionBox.SelectionStart = intSelectionStart + Len(strButtonText)
            ExpressionBox.SelectionLength = 0

        Catch ex As Exception

            ExpressionBox.SelectionStart = 0
            ExpressionBox.SelectionLength = 0

        End Try

    End Sub

    ''' <summary>
    ''' Inserts logical operators with one space on each side, so they stay separated from the
    ''' operands next to them.
    ''' </summary>
    Private Sub cmdOperator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XorButton.Click, OrButton.Click, AndButton.Click

        Dim intSelectionLength As Integer
        Dim intSelectionStart As Integer
        Dim lngLen As Integer
        Dim strButtonText As String
        Dim strText As String

        strText = ExpressionBox.Text
        intSelectionStart = ExpressionBox.SelectionStart
        intSelectionLength = ExpressionBox.SelectionLength

        ' logical operators are inserted with a space on each side
        strButtonText = " " & CType(sender, Button).Text & " "

        lngLen = Len(strText)

        Try

            Select Case lngLen

                Case 0 ' If textbox empty insert button text.

                    ExpressionBox.Text = strButtonText

                Case Else ' Textbox is not empty so apply text editing.

                    Dim strLeft As String
                    Dim strRight As String

                    If intSelectionLength = 0 Then

                        ' No selected text so insert button text at cursor and shift text.
                        strLeft = strText.Substring(0, intSelectionStart)
                        strRight = strText.Substring(intSelectionStart, lngLen - intSelectionStart)
                        ExpressionBox.Text = strLeft & strButtonText & strRight

                    ElseIf intSelectionLength > 0 Then

                        ' Selected text so replace with button text.
                        strLeft = strText.Substring(0, intSelectionStart)
                        strRight = strText.Substring(intSelectionStart + intSelectionLength, _
                                                     lngLen - intSelectionStart - intSelectionLength)
                        ExpressionBox.Text = strLeft & strButtonText & strRight

                    End If

            End Select

            ' Restore the caret after the last inserted char.
            ExpressionBox.Focus()
            ' The caret advances by the padded length, which is the button text length plus 2, so
            ' it ends just after the trailing space.
            ExpressionBox.SelectionStart = intSelectionStart + Len(strButtonText)
            ExpressionBox.SelectionLength = 0

        Catch ex As Exception

            ExpressionBox.SelectionStart = 0
            ExpressionBox.SelectionLength = 0

        End Try

    End Sub

    ''' <summary>
    ''' Inserts a function name followed by "()" at the caret, or replaces the selection with it.
    ''' The caret is then placed inside the parentheses so the arguments can be typed straight away.
    ''' </summary>
    Private Sub cmdFunction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TanButton.Click, CosButton.Click, SinButton.Click, NotButton.Click, IfButton.Click, AsinButton.Click, AcosButton.Click, AtanButton.Click, FloorButton.Click, RoundButton.Click, CeilingButton.Click, MaxButton.Click, MinButton.Click, LogButton.Click, Log10Button.Click, LnButton.Click, ExpButton.Click, AvgButton.Click, SumButton.Click, AbsButton.Click, RadButton.Click, SqrtButton.Click, SqrButton.Click

        Dim intSelectionLength As Integer
        Dim intSelectionStart As Integer
        Dim lngLen As Integer
        Dim strButtonText As String
        Dim strText As String

        strText = ExpressionBox.Text
        intSelectionStart = ExpressionBox.SelectionStart
        intSelectionLength = ExpressionBox.SelectionLength

        ' functions are inserted with their parentheses
        strButtonText = CType(sender, Button).Text & "()"

        ' The length is measured on trimmed text, so text made only of spaces is replaced entirely
        ' by the function. The splitting below uses the untrimmed length to keep the indexes
        ' valid.
        lngLen = Len(Trim(strText))

        Try

            Select Case lngLen

                Case 0 ' If textbox empty insert button text.

                    ExpressionBox.Text = strButtonText

                Case Else ' Textbox is not empty so apply text editing.

                    Dim strLeft As String
                    Dim strRight As String

                    If intSelectionLength = 0 Then

                        ' No selected text so insert button text at cursor and shift text.
                        strLeft = strText.Substring(0, intSelectionStart)
                        strRight = strText.Substring(intSelectionStart, Len(strText) - intSelectionStart)
                        ExpressionBox.Text = strLeft & strButtonText & strRight

                    ElseIf intSelectionLength > 0 Then

                        ' Selected text so replace with button text.
                        strLeft = strText.Substring(0, intSelectionStart)
                        strRight = strText.Substring(intSelectionStart + intSelectionLength, _
                                                     Len(strText) - intSelectionStart - intSelectionLength)
                        ExpressionBox.Text = strLeft & strButtonText & strRight

                    End If

            End Select

            ' Place the caret between the inserted parentheses.
            ExpressionBox.Focus()
            ' Subtracting 1 puts the caret before the closing parenthesis. For example, inserting
            ' "sin()" at 0 gives 0 + 5 - 1 = 4, which is between "(" and ")".
            ExpressionBox.SelectionStart = intSelectionStart + Len(Trim(strButtonText)) - 1
            ExpressionBox.SelectionLength = 0

        Catch ex As Exception

            ExpressionBox.SelectionStart = 0
            ExpressionBox.SelectionLength = 0

        End Try

    End Sub

    Private Sub cmbA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboA.Click

    End Sub

    ''' <summary>
    ''' Choosing raster A reads its nodata value and statistics into the fields used for evaluation,
    ''' clears ComboB to ComboD, and fills ComboB with every other ComboA name. If the layer or its
    ''' raster cannot be found, the expression text is cleared instead.
    ''' </summary>
    Private Sub cmbA_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboA.SelectedIndexChanged

        Dim dblminT As Double
        Dim dblMaxT As Double
        Dim RastTOC_item As Integer
        Dim strTerrainRaster As String = ComboA.Text
        dblMaxT = 1
        dblminT = 1

        Try

            Dim strTOC_Member As String
            Dim blnHasStats As Boolean
            Dim strNodata As Double
            Dim pRaster As IRaster
            Dim raslayer As IRasterLayer
            raslayer = LayerQueries.ET_GetRasterLayer(strTerrainRaster)

            If raslayer Is Nothing Then
                ExpressionBox.Text = String.Empty
                Exit Sub
            End If

            pRaster = raslayer.Raster

            If pRaster Is Nothing Then
                ExpressionBox.Text = String.Empty
                Exit Sub
            End If

            ' The nodata value is kept as a Double even though the local name starts with str.
            strNodata = GridHelpers.ETG_GetNoDataValue(pRaster, 0)
            dblNodata = strNodata

            blnHasStats = GridHelpers.ETG_GetRasterStats(pRaster, 0, dblminT, dblMaxT)

            ' With statistics, A's minimum goes to dblRulMaxA, and the B to D fields are reset to
            ' nodata because their combos are cleared below. Without statistics, only dblRulMaxA
            ' changes, and the other fields keep their previous values.
            If blnHasStats = True Then

                dblRulMaxA = dblminT
                dblRulMaxT = dblNodata
                dblRulMaxF = dblNodata
                dblRulMaxS = dblNodata

            Else

                dblRulMaxA = dblNodata       'protect against the Nodata value in a statsless raster

            End If

            If blnHasStats Then dblRulMaxA = dblminT
            ' resets the raster B list to have all rasters in the raster TOC except for the chosen raster
            ComboB.Items.Clear()    'resets Raster B
            ComboC.Items.Clear()    'resets Raster C
            ComboD.Items.Clear()    'resets Raster D

            ' Example: if ComboA holds dem, slope and aspect and slope is chosen, ComboB then
            ' holds dem and aspect.
            For RastTOC_item = 0 To ComboA.Items.Count - 1

                strTOC_Member = ComboA.Items.Item(RastTOC_item).ToString
                If strTOC_Member <> strTerrainRaster Then

                    ComboB.Items.Add(strTOC_Member)

                End If

            Next RastTOC_item

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Raster B can only be chosen after raster A. Clicking ComboB first shows a message and blanks
    ''' its text.
    ''' </summary>
    Private Sub cmbB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboB.Click

        If Me.ComboA.SelectedIndex < 0 Then
            Dim msg As MsgBoxResult
            msg = MsgBox("you need to choose a Raster to evaluate")
            ComboB.Text = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Choosing raster B stores its minimum in dblRulMaxT, clears ComboC and ComboD, and fills
    ''' ComboC with ComboB's names except the chosen one. For example, choosing dem from {dem,
    ''' aspect} leaves {aspect}.
    ''' </summary>
    Private Sub cmbB_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboB.SelectedIndexChanged

        Dim dblminT As Double
        Dim dblMaxT As Double
        Dim RastTOC_item As Integer
        Dim strTerrainRaster As String = ComboB.Text
        dblMaxT = 1
        dblminT = 1

        Dim strTOC_Member As String
        Dim pRaster As IRaster
        Dim raslayer As IRasterLayer

        Try

            raslayer = LayerQueries.ET_GetRasterLayer(strTerrainRaster)

            If raslayer Is Nothing Then
                Exit Sub
            End If

            pRaster = raslayer.Raster

            If pRaster Is Nothing Then
                Exit Sub
            End If

            ' The statistics call's return value is not checked, so dblRulMaxT takes whatever
            ' dblminT holds afterwards. dblminT starts at 1.
            GridHelpers.ETG_GetRasterStats(pRaster, 0, dblminT, dblMaxT)

            dblRulMaxT = dblminT
            ' resets the raster C list to have all rasters of raster B except for the chosen one

            ComboC.Items.Clear()    'resets Raster C
            ComboD.Items.Clear()    'resets Raster D

            For RastTOC_item = 0 To ComboB.Items.Count - 1

                strTOC_Member = ComboB.Items.Item(RastTOC_item).ToString

                If strTOC_Member <> strTerrainRaster Then

                    ComboC.Items.Add(strTOC_Member)

                End If

            Next RastTOC_item

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' ComboC requires both earlier combos to have a selection. Otherwise a message is shown and
    ''' its text is blanked.
    ''' </summary>
    Private Sub cmbC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboC.Click

        If Me.ComboA.SelectedIndex < 0 Or Me.ComboB.SelectedIndex < 0 Then
            Dim msg As MsgBoxResult
            msg = MsgBox("you need to choose the previous Rasters first")
            ComboC.Text = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Choosing raster C stores its minimum in dblRulMaxF and fills ComboD with ComboC's names
    ''' except the chosen one. ComboD is always the shortest list.
    ''' </summary>
    Private Sub cmbC_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboC.SelectedIndexChanged

        Dim dblminT As Double
        Dim dblMaxT As Double
        Dim RastTOC_item As Integer
        Dim strTerrainRaster As String = ComboC.Text
        dblMaxT = 1
        dblminT = 1

        Dim strTOC_Member As String
        Dim pRaster As IRaster
        Dim raslayer As IRasterLayer

        Try

            raslayer = LayerQueries.ET_GetRasterLayer(strTerrainRaster)

            If raslayer Is Nothing Then
                Exit Sub
            End If

            pRaster = raslayer.Raster

            If pRaster Is Nothing Then
                Exit Sub
            End If

            Dim blnHasStats As Boolean = GridHelpers.ETG_GetRasterStats(pRaster, 0, dblminT, dblMaxT)

            dblRulMaxF = dblminT

            ' resets the raster D list to have all rasters of raster C except for the chosen one

            ComboD.Items.Clear()    'resets Raster D

            For RastTOC_item = 0 To ComboC.Items.Count - 1

                strTOC_Member = ComboC.Items.Item(RastTOC_item).ToString

                If strTOC_Member <> strTerrainRaster Then

                    ComboD.Items.Add(strTOC_Member)

                End If

            Next RastTOC_item

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' ComboD requires a selection in all three earlier combos before it can be used.
    ''' </summary>
    Private Sub cmbD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboD.Click

        If Me.ComboA.SelectedIndex < 0 Or _
           Me.ComboB.SelectedIndex < 0 Or _
           Me.ComboC.SelectedIndex < 0 Then
            MsgBox("a Raster has not been selected")
            ComboD.Text = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Choosing raster D is the last step of the chain. It only stores the minimum in dblRulMaxS,
    ''' since no later combo needs filling.
    ''' </summary>
    Private Sub cmbD_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboD.SelectedIndexChanged

        Dim dblminT As Double
        Dim dblMaxT As Double
        Dim strTerrainRaster As String = ComboD.Text
        dblMaxT = 1
        dblminT = 1

        Try

            Dim pRaster As IRaster
            Dim raslayer As IRasterLayer
            raslayer = LayerQueries.ET_GetRasterLayer(strTerrainRaster)

            If raslayer Is Nothing Then
                Exit Sub
            End If

            pRaster = raslayer.Raster

            If pRaster Is Nothing Then
                Exit Sub
            End If

            Dim blnHasStats As Boolean = GridHelpers.ETG_GetRasterStats(pRaster, 0, dblminT, dblMaxT)
            dblRulMaxS = dblminT

        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpButton.Click

        ' Opens this dialog's topic in the compiled help file through HelpBrowser.ET_ShowHelp.
        HelpBrowser.ET_ShowHelp(0, "FenlaNia_Calculations.chm>" & "_" & "152")

    End Sub

    Private Sub cmdViewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewLogButton.Click

        ' The log viewer is shown modally and disposed as soon as it closes, so each click opens a
        ' new instance.
        Dim frmLog As New LogViewerForm()
        If Not frmLog Is Nothing And Not frmLog.Disposing Then
            Dim result As DialogResult
            result = frmLog.ShowDialog()
            frmLog.Dispose()
        End If

    End Sub

End Class
End Namespace
