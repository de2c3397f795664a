' Registers a geoprocessing tool that turns a Z-enabled polygon feature class into a new feature
' class through ClassBreakTools.CreateTIN, using a light-source azimuth and altitude. The tool
' declares four parameters: the input polygons, the output feature class and the two optional
' angles. Validate unpacks each value, requires Z values on the input and builds the output's
' schema ahead of time from the input's fields plus a fixed set of extra fields. Execute reads the
' same four values by position, handles an existing output, applies default angles, passes two
' gating checks, then calls CreateTIN and logs the start and the result. Both methods store
' intermediate values in the shared _arg field, so only its most recent assignment is meaningful.
#Region "Namespaces"
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessor.LinearReferencing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.AnalysisTools
Imports RasterTools
#End Region

Namespace FenlaNia
''' <summary>
''' Geoprocessing function object; the framework calls ParameterInfo, Validate and Execute, and
''' IXLABEXTool at the bottom hands out new instances.
''' </summary>
Public Class IXLABEXAnalyzeTIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground


    ''' <summary>
    ''' Scratch slot shared by Validate and Execute; every parameter read overwrites it, so its
    ''' value is only valid right after the assignment that precedes each use.
    ''' </summary>
    Private _arg As IGPValue
    ''' <summary>
    ''' Cached parameter definitions, filled lazily by Validate; Execute declares a local of the
    ''' same name instead of using this field.
    ''' </summary>
    Private _pParamsInfo As IArray
    ''' <summary>
    ''' One GPUtilities instance serves every unpack, pack, decode, exists and delete call made by
    ''' this object.
    ''' </summary>
    Private ReadOnly _gpUtils As GPUtilities = New GPUtilitiesClass()
    'BACKGROUND
    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter discards its value, so this answer always comes from
            ' ArcGisHelpers.GetETBackground, which Execute resets through ClearETBackground.
            Return ArcGisHelpers.GetETBackground()
        End Get
        Set(value As Boolean)
        End Set
    End Property
    'String
    Private ReadOnly Property IGPFunction_DisplayName As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "1A. Create 3D TIN Elevation Feature Class"
        End Get
    End Property
    'IName
    Private ReadOnly Property IGPFunction_FullName As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.CastIName(2), IName)
        End Get
    End Property
    'Integer
    Private ReadOnly Property IGPFunction_HelpContext As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 470
        End Get
    End Property

    'String
    Private ReadOnly Property IGPFunction_HelpFile As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' Joins the application directory and a resource string with no separator added here,
            ' so any path separator must come from the resource text.
            Return My.Application.Info.DirectoryPath + EmbeddedResources.GetString(12139)
        End Get
    End Property
    'String
    Private ReadOnly Property IGPFunction_MetadataFile As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "TM-E1A_Analyze_Tin.xml"
        End Get
    End Property


    'String
    Private ReadOnly Property IGPFunction_Name As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "TM-E1A_Analyze_Tin"
        End Get
    End Property
    'UID
    Private ReadOnly Property IGPFunction_DialogCLSID As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    'Object

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        'Not implemented
        Return Nothing
    End Function
    'Boolean
    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing depends entirely on LookupTables2; Execute applies a separate license-level
        ' check before running.
        Return LookupTables2.GetLicenseStatus()
    End Function

    'IArray
    Private ReadOnly Property IGPFunction_ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' The order of parameters added below fixes their indexes: 0 input polygons, 1 output,
            ' 2 azimuth, 3 altitude; Validate and Execute read values by these indexes.
            Try
                Dim parameterArray As IArray = New Array

                ' Create parameters.
                Dim param As IGPParameterEdit = New GPParameter
                Dim featTypeDEline As IGPFeatureClassDomain
                'Input polygons
                featTypeDEline = New GPFeatureClassDomain()
                ' The domain admits only polygon layers, so the layer picker rejects lines or
                ' points before Validate runs.
                featTypeDEline.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon)
                param.DataType = New GPFeatureLayerType()
                param.Domain = featTypeDEline
                param.Value = New GPFeatureLayer
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = "Input Feature Class Polygons"
                param.Name = "Input_Features"
                param.Enabled = True
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(param)

                ' Output parameter; its value is a DEFeatureClass, and Validate later replaces it
                ' with a clone carrying the computed field list.
                param = New GPParameter
                param.DataType = New DEFeatureClassTypeClass()
                param.Value = New DEFeatureClass()
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                param.DisplayName = "Output Feature Class Polylines"
                param.Enabled = True
                param.Name = "Output_Feature_Class"
                param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(param)

                param = New GPParameter()
                param.DataType = New GPDoubleType()
                param.Value = New GPDouble()
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = "Light Source Azimuth Direction"
                param.Enabled = True
                param.Name = "Light_Source_Azimuth"
                param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' AllowEmpty lets the optional azimuth stay blank, in which case Execute
                ' substitutes 315; entered values must lie in 0 to 360, both ends inclusive.
                Dim dom As IGPNumericDomain = New GPNumericDomain()
                dom.AllowEmpty = True
                dom.LowLimit = 0.0
                dom.LowLimitInclusive = True
                dom.SetHighLimit(True, 360.0)
                param.Domain = dom
                parameterArray.Add(param)

                param = New GPParameter
                param.DataType = New GPDoubleType
                param.Value = New GPDouble
                param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                param.DisplayName = "Light Source Altitude Above the Horizontal Direction"
                param.Enabled = True
                param.Name = "Light_Source_Altitude"
                param.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Altitude accepts 0 to 90 inclusive; a blank value becomes 45 in Execute.
                Dim sdom As IGPNumericDomain = New GPNumericDomain()
                sdom.AllowEmpty = True
                sdom.LowLimit = 0.0
                sdom.LowLimitInclusive = True
                sdom.SetHighLimit(True, 90.0)
                param.Domain = sdom
                parameterArray.Add(param)

                Return parameterArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    'IGPMessages
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        ' Filled by DecodeFeatureLayer for parameter 0 and used only for the Z check.
        Dim pTINFeatureClass As IFeatureClass = Nothing
        Dim _message As IGPMessage
        Dim eMessages As IGPMessages = New GPMessages

        Dim pGPParam As IGPParameter
        Dim pParam As IGPParameter

        Dim retValPass As Integer
        Dim sCap As String = String.Empty

        Try
            ' Builds the definitions once per instance; if ParameterInfo failed and returned
            ' Nothing, the Count read below throws and the Catch turns it into an error message.
            If _pParamsInfo Is Nothing Then
                _pParamsInfo = Me.IGPFunction_ParameterInfo
            End If
            ' Standard framework checks come first; the loop below then replaces individual
            ' messages by parameter index, so message i always belongs to parameter i.
            eMessages = _gpUtils.InternalValidate(_pParamsInfo, paramvalues, updateValues, True, envMgr)

            ' Get arguments and messages.
            For retValPass = 0 To _pParamsInfo.Count - 1
                ' pGPParam supplies the display name used in error text, while pParam is the live
                ' value that may be repacked for the output.
                pGPParam = _pParamsInfo.Element(retValPass)
                pParam = paramvalues.Element(retValPass)
                _arg = _gpUtils.UnpackGPValue(pParam)
                _message = eMessages.GetMessage(retValPass)

                ' Check for an empty value.
                If _arg.IsEmpty() Then

                Else
                    ' Only indexes 0 and 1 get extra checks; the azimuth and altitude rely on
                    ' their numeric domains through InternalValidate.
                    If retValPass = 0 Then
                        ' You could do further validation here on the first gp value.
                        If _gpUtils.Exists(_arg) Then
                            ' When the text contains a particular resource marker, the name is
                            ' passed through CleanUpNameString and written back into the value
                            ' before decoding.
                            sCap = _arg.GetAsText()
                            If sCap.Contains(EmbeddedResources.GetString(49799)) Then
                                sCap = WorkspaceTypeResolver.CleanUpNameString(sCap)
                                _arg.SetAsText(sCap)
                            End If
                            ' The input must have Z values; if not, parameter 0's message becomes
                            ' an error and Exit For skips the checks on every later parameter.
                            _gpUtils.DecodeFeatureLayer(_arg, pTINFeatureClass, Nothing)
                            If ArcGisHelpers.ET_FCHasZ(pTINFeatureClass) Then
                            Else
                                eMessages.ReplaceError(retValPass, 2, pGPParam.DisplayName & EmbeddedResources.GetString(50903))
                                Exit For
                            End If
                        End If 'Exists
                    ElseIf retValPass = 1 Then

                        ' Applies the same marker cleanup as parameter 0, but only to a local
                        ' copy; the output value itself is not rewritten here.
                        Dim sCap2 As String = _arg.GetAsText()
                        If sCap2.Contains(EmbeddedResources.GetString(49799)) Then
                            sCap2 = WorkspaceTypeResolver.CleanUpNameString(sCap2)
                        End If
                        ' GetNameString classifies the output path; an empty result skips schema
                        ' building, leaving the output parameter as the user entered it.
                        Dim sTIN As String = WorkspaceTypeResolver.GetNameString(sCap2)
                        If sTIN <> String.Empty Then
                            ' The output schema is derived from the input, so a blank input (for
                            ' example, still being chosen) just moves on with Continue For.
                            Dim pFtrval As IGPParameter = paramvalues.Element(0)
                            Dim pTINgpvalue As IGPValue = _gpUtils.UnpackGPValue(pFtrval)
                            If pTINgpvalue.IsEmpty Then Continue For
                            ' Reads the input's field list from its data element rather than
                            ' opening the data, and clones it so later edits leave the input's
                            ' schema alone.
                            Dim pTINTable As IDETable = _gpUtils.DecodeDETable(pTINgpvalue)
                            Dim pTINDETable As IDEFeatureClass = CType(pTINTable, IDEFeatureClass)
                            Dim pfields As IFieldsEdit = CType(pTINTable.Fields, IFieldsEdit)
                            Dim pFieldClone As IClone = CType(pfields, IClone)
                            Dim pOUTfields As IFieldsEdit = CType(pFieldClone.Clone, IFieldsEdit)
                            Dim pNewFields As IFields = Nothing
                            ' Only two name classes are accepted: one converts the fields with
                            ' AsFields, the other checks Z and uses AsFieldsEdge; any other class
                            ' is an error on the output parameter that also ends the loop.
                            Select Case sTIN
                                Case EmbeddedResources.GetString(2614)
                                    pNewFields = WorkspaceTypeResolver.AsFields(CType(pOUTfields, IFields))
                                Case EmbeddedResources.GetString(2724)
                                    Dim zValue As Boolean = True
                                    ' A Z error is raised only when FCHasZ returns True and zValue
                                    ' comes back False; if the call returns False, the check is
                                    ' skipped and conversion continues.
                                    If FieldConverter.FCHasZ(sCap2, zValue) Then
                                        If zValue = False Then
                                            eMessages.ReplaceError(retValPass, 2, pGPParam.DisplayName & EmbeddedResources.GetString(51285))
                                            Exit For
                                        End If
                                    End If

                                    pNewFields = WorkspaceTypeResolver.AsFieldsEdge(CType(pOUTfields, IFields))

                                Case Else
                                    eMessages.ReplaceError(retValPass, 2, pGPParam.DisplayName & EmbeddedResources.GetString(51654))
                                    Exit For
                            End Select
                            ' If conversion returned Nothing, the cloned input fields are used
                            ' unchanged.
                            If pNewFields Is Nothing Then
                            Else
                                pOUTfields = CType(pNewFields, IFieldsEdit)
                            End If


                            ' Each block below adds a field only when FindField returns -1, so
                            ' re-running Validate never duplicates fields; the first is Integer
                            ' and the seven after it are Double.
                            Dim fIndex As Long = pOUTfields.FindField(EmbeddedResources.GetString(3967))
                            If fIndex = -1L Then
                                Dim pField3 As IFieldEdit = New Field()
                                pField3.Name = EmbeddedResources.GetString(3967)
                                pField3.Type = esriFieldType.esriFieldTypeInteger
                                pOUTfields.AddField(CType(pField3, IField))
                            End If
                            fIndex = pOUTfields.FindField(EmbeddedResources.GetString(11899))

                            If fIndex = -1L Then
                                Dim pField3 As IFieldEdit = New Field()
                                pField3.Name = EmbeddedResources.GetString(11899)
                                pField3.Type = esriFieldType.esriFieldTypeDouble
                                pOUTfields.AddField(CType(pField3, IField))
                            End If
                            fIndex = pOUTfields.FindField(EmbeddedResources.GetString(11916))
                            If fIndex = -1L Then
                                Dim pField3 As IFieldEdit = New Field()
                                pField3.Name = EmbeddedResources.GetString(11916)
                                pField3.Type = esriFieldType.esriFieldTypeDouble
                                pOUTfields.AddField(CType(pField3, IField))
                            End If
                            fIndex = pOUTfields.FindField(EmbeddedResources.GetString(11933))
                            If fIndex = -1 Then
                                Dim pField3 As IFieldEdit = New Field()
                                pField3.Name = EmbeddedResources.GetString(11933)
                                pField3.Type = esriFieldType.esriFieldTypeDouble
                                pOUTfields.AddField(CType(pField3, IField))
                            End If
                            fIndex = pOUTfields.FindField(EmbeddedResources.GetString(58296))
                            If fIndex = -1L Then
                                Dim pField3 As IFieldEdit = New Field()
                                pField3.Name = EmbeddedResources.GetString(58296)
                                pField3.Type = esriFieldType.esriFieldTypeDouble
                                pOUTfields.AddField(CType(pField3, IField))
                            End If
                            fIndex = pOUTfields.FindField(EmbeddedResources.GetString(12011))
                            If fIndex = -1L Then
                                Dim pField3 As IFieldEdit = New Field()
                                pField3.Name = EmbeddedResources.GetString(12011)
                                pField3.Type = esriFieldType.esriFieldTypeDouble
                                pOUTfields.AddField(CType(pField3, IField))
                            End If

                            fIndex = pOUTfields.FindField(EmbeddedResources.GetString(12047))
                            If fIndex = -1L Then
                                Dim pField3 As IFieldEdit = New Field()
                                pField3.Name = EmbeddedResources.GetString(12047)
                                pField3.Type = esriFieldType.esriFieldTypeDouble
                                pOUTfields.AddField(CType(pField3, IField))
                            End If
                            fIndex = pOUTfields.FindField(EmbeddedResources.GetString(12062))
                            If fIndex = -1L Then
                                Dim pField3 As IFieldEdit = New Field()
                                pField3.Name = EmbeddedResources.GetString(12062)
                                pField3.Type = esriFieldType.esriFieldTypeDouble
                                pOUTfields.AddField(CType(pField3, IField))
                            End If
                            ' Clones the output value so the user's entry is not edited in place,
                            ' then sets shape type and fields on the copy.
                            Dim pOutVariable As IClone = CType(_arg, IClone)
                            Dim pOutval As IGPValue = CType(pOutVariable.Clone, IGPValue)
                            Dim pOUTFeatureClass As IDEFeatureClass = CType(pOutval, IDEFeatureClass)
                            pOUTFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon

                            Dim pOutDETable As IDETable = CType(pOUTFeatureClass, IDETable)
                            ' Assigning the field list to the data element lets the output's
                            ' schema appear to later tools before Execute runs.
                            pOutDETable.Fields = pOUTfields
                            pOutval = CType(pOutDETable, IGPValue)

                            ' Writes the modified clone back into the output parameter in
                            ' paramvalues, which is how the framework receives the predicted
                            ' schema.
                            _gpUtils.PackGPValue(pOutval, pParam)
                        End If

                    End If
                End If
            Next
            Return eMessages
        Catch
            ' Any exception in the loop becomes one general error appended to whatever messages
            ' were already gathered.
            eMessages.AddError(2, "Error validating input values : " & Err.Description & ".")
            Return eMessages
        End Try
    End Function

    ''' <summary>
    ''' Runs the tool: parameters are read in index order, checks that can stop the run come before
    ''' any work, and CreateTIN is the only step that produces output.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim outSCreateTIN As IFeatureClass
        Dim inputPolyFeaturesForZ As IFeatureClass = Nothing
        Dim lzLimit, dzLimit As Double
        Dim eLayer As IGPParameter
        Dim templateFeatureClass As IFeatureClass = Nothing


        Try
            ' Holds the runtime values in paramvalues, not the definitions cached in the field of
            ' the same name.
            Dim _pParamsInfo As IArray = paramvalues

            ' Resets the flag that CanRunInBackground reports.
            ArcGisHelpers.ClearETBackground()
            eLayer = CType(_pParamsInfo.Element(0), IGPParameter)
            _arg = eLayer.Value
            '***********************************************
            If TypeOf (_arg) Is IGPVariable Then
                _arg = _gpUtils.UnpackGPValue(_arg)
            End If
            ' Model variables are unpacked first so DecodeFeatureLayer receives the concrete layer
            ' value and can fill inputPolyFeaturesForZ.
            _gpUtils.DecodeFeatureLayer(_arg, inputPolyFeaturesForZ, Nothing)

            eLayer = CType(_pParamsInfo.Element(1), IGPParameter)
            _arg = eLayer.Value
            '************************************************
            If TypeOf (_arg) Is IGPVariable Then
                _arg = _gpUtils.UnpackGPValue(_arg)
            End If

            'Output TIN
            Dim sFCpath As String
            ' The output path text is what CreateTIN receives; the GP value is kept only for the
            ' Exists and Delete calls below.
            sFCpath = _arg.GetAsText()
            Dim enviro As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' With overwrite on, an existing output is deleted after a warning; with it off, the
            ' run stops with an error before any other work.
            If _gpUtils.Exists(_arg) Then
                If enviro.OverwriteOutput = True Then
                    message.AddWarning(sFCpath & EmbeddedResources.GetString(50343))
                    _gpUtils.Delete(_arg)
                Else
                    message.AddError(2, sFCpath & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If
            'Light source azimuth
            eLayer = CType(_pParamsInfo.Element(2), IGPParameter)
            _arg = eLayer.Value
            '************************************************
            If TypeOf (_arg) Is IGPVariable Then
                _arg = _gpUtils.UnpackGPValue(_arg)
            End If

            ' Example: blank gives 315, "270.5" gives 270.5, and text that fails IsNumeric such as
            ' "a;b" also falls back to 315 instead of raising an error in CDbl.
            If _arg.IsEmpty Then
                lzLimit = 315 'Default value
            Else
                If IsNumeric(_arg.GetAsText) Then
                    lzLimit = CDbl(_arg.GetAsText)
                Else
                    lzLimit = 315 ' Otherwise will cause Error for multiple input text.
                End If
            End If

            'Light source altitude
            eLayer = CType(_pParamsInfo.Element(3), IGPParameter)
            _arg = eLayer.Value
            '************************************************
            If TypeOf (_arg) Is IGPVariable Then
                _arg = _gpUtils.UnpackGPValue(_arg)
            End If

            ' Same pattern as azimuth: blank or non-numeric text gives 45, so CreateTIN always
            ' receives a number.
            If _arg.IsEmpty Then
                dzLimit = 45 'Default value
            Else
                If (IsNumeric(_arg.GetAsText) = True) Then
                    dzLimit = CDbl(_arg.GetAsText)
                Else
                    dzLimit = 45 'Default value 'Otherwise will cause Error for multiple input text.
                End If
            End If
            '************************
            Dim backgroundSelected As Boolean
            ' When twice entry 5 plus entries 2 and 9 of LookupTables.SecondaryIndexes don't total
            ' 10, the run ends here without adding any message to message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                backgroundSelected = ArcGisHelpers.GPBackgroundSet(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' Second gate: the current license level must be allowed by LookupTables2, else the
            ' run also ends without output.
            If Not LookupTables2.IsLevelAllowed(LookupTables2.GetLicenseLevel()) Then
                ArcGisHelpers.GPBackgroundSet(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            '***************************
            ' Create the output features using the inputs as parameters

            Dim sStart As String

            Dim sMessage As String
            Dim sDescription1 As String
            Dim bAddToDisplay As Boolean
            Dim errString As String
            ' The log gets a start entry before CreateTIN and, on each path, closing entries after
            ' it.
            sStart = EmbeddedResources.GetString(50592)

            sDescription1 = EmbeddedResources.GetString(50647)
            sMessage = IGPFunction_DisplayName
            bAddToDisplay = True
            LogFile.ET_WriteLogEntry(sDescription1, sMessage, bAddToDisplay)

            ' Receives the input feature class, the output path and the two angles; the other
            ' flags are passed as fixed values, and a Nothing result is treated as failure.
            outSCreateTIN = ClassBreakTools.CreateTIN(inputPolyFeaturesForZ, sFCpath, True, True, True, True, lzLimit, dzLimit, True, Nothing, False)
            ' On failure the user gets an error, and two log entries are written: one shown with
            ' the version string, one not shown.
            If outSCreateTIN Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & IGPFunction_DisplayName & sStart)

                errString = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sStart
                sMessage = IGPFunction_DisplayName
                bAddToDisplay = True
                LogFile.ET_WriteLogEntry(errString, sMessage, bAddToDisplay)


                sDescription1 = EmbeddedResources.GetString(50712)
                sMessage = EmbeddedResources.GetString(3394)
                bAddToDisplay = False
                LogFile.ET_WriteLogEntry(sDescription1, sMessage, bAddToDisplay)

                Exit Sub
            End If
            ' On success two entries are logged: a completion entry with the tool name, then the
            ' same hidden closing entry the failure path writes.
            sDescription1 = EmbeddedResources.GetString(50781)
            sMessage = IGPFunction_DisplayName
            bAddToDisplay = True
            LogFile.ET_WriteLogEntry(sDescription1, sMessage, bAddToDisplay)

            sDescription1 = EmbeddedResources.GetString(50712)
            sMessage = EmbeddedResources.GetString(3394)
            bAddToDisplay = False
            LogFile.ET_WriteLogEntry(sDescription1, sMessage, bAddToDisplay)


        Catch
            ' Errors from any step, including decoding or CreateTIN throwing, become one error
            ' prefixed with the tool's display name.
            message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.GetString(51713) & Err.Description)
        End Try
    End Sub


    ''' <summary>
    ''' Factory used to obtain a new instance of the tool as an IGPFunction.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXAnalyzeTIN()
    End Function
End Class
End Namespace
