' Defines a geoprocessing tool that reads a Z-enabled polyline feature layer and passes it to
' ZValueProcessing.ET_CreatePolylineCenterPoint to write a new feature class, together with two
' whole-number settings, a smoothing distance and a keep-fields choice. ParameterInfo builds six
' parameter definitions. Validate caches them on its first call, checks that the input has Z
' values, and builds an output schema preview from the input fields plus up to twelve double
' fields. Execute reads the same six values by position, so the parameter order in ParameterInfo,
' Validate and Execute must stay in step. Validate and Execute both reuse the enValue1 field as
' scratch.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports RasterTools
Namespace FenlaNia
''' <summary>
''' The host reaches the tool through IGPFunction and IGPToolBackground. IXLABEXTool at the end is
''' the factory, so each instance holds its own cached definitions and scratch value.
''' </summary>
Public Class IXLABEXPolylineZChars
    Implements IGPFunction
    Implements IGPToolBackground
    ''' <summary>
    ''' Scratch holder for the parameter value being examined right now. Validate and Execute
    ''' overwrite it at each step, so its content between calls means nothing.
    ''' </summary>
    Private enValue1 As IGPValue
    ''' <summary>
    ''' Parameter definitions built from ParameterInfo the first time Validate runs and reused after
    ''' that. Execute does not read this field.
    ''' </summary>
    Private gpParameters As IArray
    ''' <summary>
    ''' Helper used for unpacking, decoding, validating, packing, checking existence and deleting GP
    ''' values in both Validate and Execute.
    ''' </summary>
    Private m_gpUtilities As GPUtilities = New GPUtilitiesClass
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' ArcGisHelpers decides background support. The setter discards any assigned value, so
            ' the host cannot change this answer.
            Return ArcGisHelpers.ET_CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return My.Resources.mcGPPolylineZChars
        End Get
    End Property
    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            ' The tool's IName is looked up from NameFactory by the fixed index 31.
            Return NameFactory.getName(31)
        End Get
    End Property
    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            ' Topic id used together with the help file path below.
            Return 340
        End Get
    End Property
    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The path is built from the application's directory, one level up and then into docs,
            ' so it depends on the install layout and not on the working directory.
            Return My.Application.Info.DirectoryPath & "\..\docs\toolHelp.chm"
        End Get
    End Property
    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return My.Resources.GPPolylineZChars_Metadata
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return My.Resources.GPPolylineZChars_Name
        End Get
    End Property
    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the host to use its default dialog.
            Return Nothing
        End Get
    End Property
    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        ' No custom renderer is supplied for any parameter.
        Return Nothing
    End Function
    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Design-time licensing is delegated to LookupTables2. Execute checks the license again
        ' when it runs.
        Return LookupTables2.ET_HasLicense()
    End Function
    ''' <summary>
    ''' Each read builds a fresh array of six definitions. Their positions 0 to 5 are the indices
    ''' that Validate and Execute use, so inserting or reordering one shifts every consumer. If any
    ''' step throws, the property returns Nothing rather than a partial list.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim parameters As IArray = New ESRI.ArcGIS.esriSystem.Array

                ' One edit variable is reused. Each New GPParameterClass starts the next
                ' definition, and the earlier one stays in the array because Add already holds it.
                Dim enGPParam As IGPParameterEdit
                Dim enFeaturLayerDomain As IGPFeatureClassDomain

                enGPParam = New GPParameterClass
                enFeaturLayerDomain = New GPFeatureClassDomainClass
                ' Only polyline feature classes are admitted by this domain.
                enFeaturLayerDomain.AddType(esriGeometryType.esriGeometryPolyline)
                ' feature layer in: (Polyline)
                enGPParam.DataType = New GPFeatureLayerTypeClass
                enGPParam.Domain = enFeaturLayerDomain
                enGPParam.Value = New GPFeatureLayerClass
                enGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                enGPParam.DisplayName = My.Resources.GPPolylineZChars_In  'In Polyline Feature Class
                enGPParam.Name = My.Resources.GPPolylineZChars_In_Name
                enGPParam.Enabled = True
                enGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(enGPParam)

                ' table out
                enGPParam = New GPParameterClass
                ' The output is described as a feature class data element, so Validate can later
                ' fill in its shape type and fields for the preview.
                enGPParam.DataType = New DEFeatureClassTypeClass
                enGPParam.Value = New DEFeatureClassClass
                enGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                enGPParam.DisplayName = My.Resources.GPPolylineZChars_Out
                enGPParam.Enabled = True
                enGPParam.Name = My.Resources.GPPolylineZChars_Out_Name
                enGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(enGPParam)

                ' Segment length
                enGPParam = New GPParameterClass
                enGPParam.DataType = New GPLongTypeClass
                enGPParam.Value = New GPLong
                enGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                enGPParam.DisplayName = My.Resources.GPPolylineZChars_minSegmentDistance
                enGPParam.Enabled = True
                enGPParam.Name = My.Resources.GPPolylineZChars_minSegmentDistance_Name
                ' Optional and allowed to be empty. When it is left blank, Execute falls back to
                ' 2.
                enGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Dim enValueDomain As IGPCodedValueDomain
                Dim enSegmentLengthDomain As IGPNumericDomain
                enSegmentLengthDomain = New GPNumericDomainClass
                enSegmentLengthDomain.AllowEmpty = True
                enSegmentLengthDomain.LowLimit = 0
                enSegmentLengthDomain.LowLimitInclusive = True
                ' With the inclusive low limit, accepted values run from 0 through 8 inclusive.
                enSegmentLengthDomain.SetHighLimit(True, 8)
                enGPParam.Domain = enSegmentLengthDomain
                parameters.Add(enGPParam)

                ' Minimum Number in Intervall
                enGPParam = New GPParameterClass
                enGPParam.DataType = New GPLongTypeClass
                enGPParam.Value = New GPLong
                enGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                enGPParam.DisplayName = My.Resources.GPPolylineZChars_minIntervalCount
                enGPParam.Enabled = True
                enGPParam.Name = My.Resources.GPPolylineZChars_minIntervalCount_Name
                ' Optional as well. Execute uses 2 when it is blank, and the domain below limits
                ' it to 0 through 8.
                enGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Dim enIntervallDomain As IGPNumericDomain
                enIntervallDomain = New GPNumericDomainClass
                enIntervallDomain.AllowEmpty = True
                enIntervallDomain.LowLimit = 0
                enIntervallDomain.LowLimitInclusive = True
                enIntervallDomain.SetHighLimit(True, 8)
                enGPParam.Domain = enIntervallDomain
                parameters.Add(enGPParam)

                ' smoothing distance
                enGPParam = New GPParameterClass
                ' No domain is attached, so any double or a blank is accepted. Execute substitutes
                ' -1000000000 when the text is not numeric.
                enGPParam.DataType = New GPDoubleTypeClass
                enGPParam.Value = New GPDouble
                enGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                enGPParam.DisplayName = My.Resources.GPPolylineZChars_maxSmoothDistance
                enGPParam.Enabled = True
                enGPParam.Name = My.Resources.GPPolylineZChars_maxsmoothDistance_Name
                enGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                parameters.Add(enGPParam)

                ' keep width field name
                enGPParam = New GPParameterClass
                enGPParam.DataType = New GPStringTypeClass
                enGPParam.Value = New GPString
                enGPParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                enGPParam.DisplayName = My.Resources.GPPolylineZChars_keepFields
                enGPParam.Enabled = True
                enGPParam.Name = My.Resources.GPPolylineZChars_keepFields_Name
                ' Required, and limited to the two coded strings. Execute treats only the
                ' trueSource text as true.
                enGPParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                enValueDomain = New GPCodedValueDomainClass
                enValueDomain.AddStringCode(trueSource, trueSource)
                enValueDomain.AddStringCode(falseSource, falseSource)
                enGPParam.Domain = enValueDomain
                parameters.Add(enGPParam)

                ' Assigning to the property name sets the value that the Get returns.
                ParameterInfo = parameters

            Catch
                ' Any failure while building yields Nothing instead of a partly filled array.
                ParameterInfo = Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Runs the standard internal validation first, then adds checks keyed by parameter index: the
    ''' input must carry Z values, and the output receives a derived schema. Messages are indexed by
    ''' parameter, so ReplaceError at paramCount attaches the error to that parameter. After the
    ''' first tool-specific error, Exit For skips the remaining parameters.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim paramCount As Integer
        Dim featClass As IFeatureClass = Nothing

        Dim errMessage As IGPMessage
        Dim returnMessages As IGPMessages
        returnMessages = New GPMessagesClass
        Dim InGPParameter As IGPParameter

        Dim paramvalue As IGPParameter
        Dim cachedValue As String = String.Empty

        Try
            ' Definitions are built once per instance and reused across the many Validate calls
            ' the host makes while the dialog is edited.
            If gpParameters Is Nothing Then
                gpParameters = ParameterInfo
            End If

            ' InternalValidate handles required values, domains and data types. The loop below
            ' only refines the messages it returns.
            returnMessages = m_gpUtilities.InternalValidate(gpParameters, paramvalues, updateValues, True, envMgr)

            For paramCount = 0 To gpParameters.Count - 1
                InGPParameter = gpParameters.Element(paramCount)
                paramvalue = paramvalues.Element(paramCount)
                enValue1 = m_gpUtilities.UnpackGPValue(paramvalue)
                errMessage = returnMessages.GetMessage(paramCount)

                ' Empty values are skipped, so optional or not-yet-filled parameters get no custom
                ' checks.
                If Not enValue1.IsEmpty() Then

                    If paramCount = 0 Then ' input

                        ' Custom checks run only when the input exists. A missing input is left to
                        ' the messages from InternalValidate.
                        If m_gpUtilities.Exists(enValue1) = True Then

                            ' check for syntax like d:\tmp\raw.shp
                            ' The IDataset Name is only raw in this case, but for gdb data we get
                            ' the viewname back. A shp folder as input the parameter enValue1.GetAsText
                            ' is returning a value d:\tmp\raw.shp
                            Dim enDataSource As String = enValue1.GetAsText
                            ' When the text contains the separator, it is unquoted and written
                            ' back into the value, so DecodeFeatureLayer works on the plain path.
                            If enDataSource.Contains(validFileSeparator) Then
                                enDataSource = WorkspaceTypeResolver.unQoute(enDataSource)
                                enValue1.SetAsText(enDataSource)
                            End If

                            ' featClass is filled by reference. The third output is not needed
                            ' here.
                            m_gpUtilities.DecodeFeatureLayer(enValue1, featClass, Nothing)
                            ' An input without Z values becomes an error on parameter 0, and the
                            ' output parameter is then not processed.
                            If ArcGisHelpers.ET_FCHasZ(featClass) = False Then
                                returnMessages.ReplaceError(paramCount, esriGPMessageSeverity.esriGPMessageSeverityError, InGPParameter.DisplayName & My.Resources.GPPolylineZChars_InParamHasNoZ)
                                Exit For
                            End If
                        End If


                    ElseIf paramCount = 1 Then ' out
                        ' The output text is unquoted the same way as the input before its
                        ' workspace is resolved.
                        Dim outDataSet As String = enValue1.GetAsText
                        If outDataSet.Contains(validFileSeparator) Then
                            outDataSet = WorkspaceTypeResolver.unQoute(outDataSet)
                        End If

                        ' The workspace name decides how the preview is built. An empty name needs
                        ' no preview, two recognised kinds get their fields adjusted, and any
                        ' other kind is reported as an error.
                        Dim DEWorkspaceName As String = WorkspaceTypeResolver.getWorkspaceName(outDataSet)
                        Select Case DEWorkspaceName
                            Case String.Empty ' everything is ok
                            Case Else
                                Dim inParameter As IGPParameter = paramvalues.Element(0)
                                Dim inValue As IGPValue = m_gpUtilities.UnpackGPValue(inParameter)
                                ' Without an input value there is no field list to copy, so the
                                ' output is left unchanged and the loop moves on.
                                If inValue.IsEmpty Then Continue For
                                Dim deTable As IDETable = m_gpUtilities.DecodeDETable(inValue)
                                Dim inFeatureClass As IDEFeatureClass = CType(deTable, IDEFeatureClass)
                                Dim inFields As IFieldsEdit = CType(deTable.Fields, IFieldsEdit)
                                Dim cloner As IClone = CType(inFields, IClone)
                                ' The fields are cloned, so adding preview fields never alters the
                                ' input's own schema.
                                Dim outFields As IFieldsEdit = CType(cloner.Clone(), IFieldsEdit)
                                Dim convertedFields As IFields = Nothing

                                ' This workspace kind has its fields adjusted without checking the
                                ' output name.
                                If DEWorkspaceName = EmbeddedResources.GetString(2614) Then
                                    convertedFields = WorkspaceTypeResolver.AdjustFields(CType(outFields, IFields))
                                ElseIf DEWorkspaceName = EmbeddedResources.GetString(2724) Then
                                    Dim isValid As Boolean
                                    isValid = True
                                    ' The isValid flag decides only when CheckOutputName returns
                                    ' True. A False flag then ends validation with an error on the
                                    ' output parameter.
                                    If FieldConverter.CheckOutputName(outDataSet, isValid) Then
                                        If Not isValid Then
                                            returnMessages.ReplaceError(paramCount, esriGPMessageSeverity.esriGPMessageSeverityError, InGPParameter.DisplayName & EmbeddedResources.GetString(51285))
                                            Exit For
                                        End If
                                    End If
                                    convertedFields = WorkspaceTypeResolver.AdjustFieldsChecked(CType(outFields, IFields))
                                Else
                                    ' Any other workspace kind is rejected as an error on the
                                    ' output parameter.
                                    returnMessages.ReplaceError(paramCount, esriGPMessageSeverity.esriGPMessageSeverityError, InGPParameter.DisplayName & EmbeddedResources.GetString(51654))
                                    Exit For
                                End If

                                ' If the adjustment returns Nothing, the unadjusted clone is kept.
                                If convertedFields IsNot Nothing Then
                                    outFields = CType(convertedFields, IFieldsEdit)
                                End If

                                ' Each block below adds one double field, named by an
                                ' EmbeddedResources id, only when FindField returns -1. This means
                                ' a schema that already has some of these names gets no
                                ' duplicates.
                                Dim fieldIndex As Long
                                Dim newField As IFieldEdit

                                ' For example, if the copied fields already contain this first
                                ' name, FindField returns its index and only the eleven other
                                ' fields can still be added.
                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9626))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9626)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9652))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9652)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9671))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9671)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9682))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9682)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9693))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9693)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9706))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9706)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9723))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9723)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9732))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9732)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9745))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9745)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9762))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9762)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9783))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9783)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                fieldIndex = outFields.FindField(EmbeddedResources.GetString(9798))
                                If fieldIndex = -1 Then
                                    newField = New FieldClass
                                    newField.Name = EmbeddedResources.GetString(9798)
                                    newField.Type = esriFieldType.esriFieldTypeDouble
                                    outFields.AddField(newField)
                                End If

                                ' The host's output value is cloned before it is changed, so the
                                ' packed value is a new object.
                                cloner = CType(enValue1, IClone)
                                Dim outValue As IGPValue = CType(cloner.Clone(), IGPValue)
                                Dim outFeatureClass As IDEFeatureClass = CType(outValue, IDEFeatureClass)
                                ' The preview declares polygon geometry and the extended field
                                ' list. PackGPValue then writes it back into the output parameter
                                ' for the host.
                                outFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon
                                deTable = CType(outFeatureClass, IDETable)
                                deTable.Fields = outFields
                                outValue = CType(deTable, IGPValue)
                                m_gpUtilities.PackGPValue(outValue, paramvalue)
                        End Select

                    ElseIf paramCount = 2 Then
                    ElseIf paramCount = 3 Then

                    End If
                End If
            Next

            Return returnMessages
        Catch ex As Exception
            ' Any exception becomes one error that wraps the exception text. Messages gathered
            ' before the failure are still returned.
            returnMessages.AddError(esriGPMessageSeverity.esriGPMessageSeverityError, My.Resources.GPPolylineZChars_ValidateRoutineFailed & Err.Description & My.Resources.GPPolylineZChars_ValidateRoutineFailed1)
            Return returnMessages
        End Try
    End Function
    ''' <summary>
    ''' Reads the six values by position, unpacking model variables where they occur. It applies
    ''' defaults, removes an existing output if overwriting is on, repeats the license checks, and
    ''' then calls ZValueProcessing.ET_CreatePolylineCenterPoint. Failures are reported through
    ''' message with severity code 2, not thrown to the host.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        ' Filled from parameter 4, or set to the fixed fallback when that text is not numeric.
        Dim SmoothDistance As Double
        Dim iMinRec As Integer ' minimal zChar per segment
        Dim iMinDist As Integer ' minimal segment distance in points

        Dim featureClass As IFeatureClass = Nothing
        Dim outFeatureClass As IFeatureClass
        Dim enGPParam As ESRI.ArcGIS.Geoprocessing.IGPParameter

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim gpParameters As IArray = paramvalues

            '==================================================================================
            ' set license
            ArcGisHelpers.ET_CheckInitializeLicenses()

            ' IN Polyline features
            enGPParam = paramvalues.Element(0)
            enValue1 = enGPParam.Value
            ' A value bound to a model variable arrives as IGPVariable and must be unpacked to
            ' reach the actual data.
            If TypeOf (enValue1) Is IGPVariable Then
                enValue1 = m_gpUtilities.UnpackGPValue(enValue1)
            End If

            ' in
            m_gpUtilities.DecodeFeatureLayer(enValue1, featureClass, Nothing)

            ' out
            enGPParam = paramvalues.Element(1)
            enValue1 = enGPParam.Value

            ' check if gpVar or real string
            Dim gpVar As IGPVariable = TryCast(enValue1, IGPVariable)
            If Not gpVar Is Nothing Then
                enValue1 = m_gpUtilities.UnpackGPValue(enValue1)
            End If

            ' The output's text form is both the path given to the processing routine and the name
            ' shown in messages.
            Dim asString As String = enValue1.GetAsText

            ' The environment manager is cast so the overwrite setting can be read.
            Dim enGeoProcessorSettings As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' delete output table
            If m_gpUtilities.Exists(enValue1) = True Then
                ' With overwriting allowed, an existing output is deleted after a warning.
                ' Otherwise the tool stops with an error before doing any processing.
                If enGeoProcessorSettings.OverwriteOutput Then
                    message.AddWarning(asString & My.Resources.GPPolylineZChars_OverWrite)
                    m_gpUtilities.Delete(enValue1)
                Else
                    message.AddError(2, asString & My.Resources.ErrorExists)
                    Exit Sub
                End If
            End If

            '
            enGPParam = paramvalues.Element(2) ' minimal segment distance
            enValue1 = enGPParam.Value
            gpVar = TryCast(enValue1, IGPVariable)
            If Not gpVar Is Nothing Then
                enValue1 = m_gpUtilities.UnpackGPValue(enValue1)
            End If
            ' Blank text selects the default 2. Other text goes through CInt, which rounds
            ' fractions and throws on non-numeric text, landing in the outer Catch.
            If Len(enValue1.GetAsText) = 0 Then
                iMinDist = 2
            Else
                iMinDist = CInt(enValue1.GetAsText)
            End If

            enGPParam = paramvalues.Element(3) ' minimal interval count
            enValue1 = enGPParam.Value
            gpVar = TryCast(enValue1, IGPVariable)
            If Not gpVar Is Nothing Then
                enValue1 = m_gpUtilities.UnpackGPValue(enValue1)
            End If
            ' Same rule as the segment distance: blank gives 2, otherwise CInt of the text.
            If Len(enValue1.GetAsText) = 0 Then
                iMinRec = 2
            Else
                iMinRec = CInt(enValue1.GetAsText)
            End If

            enGPParam = paramvalues.Element(4) ' smoothing distance
            enValue1 = enGPParam.Value
            gpVar = TryCast(enValue1, IGPVariable)
            If Not gpVar Is Nothing Then
                enValue1 = m_gpUtilities.UnpackGPValue(enValue1)
            End If
            ' Any non-numeric text, blank included, yields -1000000000, which is passed on to the
            ' processing routine unchanged.
            If IsNumeric(enValue1.GetAsText) Then
                SmoothDistance = CDbl(enValue1.GetAsText)
            Else
                SmoothDistance = -1000000000
            End If

            '
            enGPParam = paramvalues.Element(5) ' keep fields
            enValue1 = enGPParam.Value
            If TypeOf (enValue1) Is IGPVariable Then
                enValue1 = m_gpUtilities.UnpackGPValue(enValue1)
            End If
            Dim keepFields As Boolean
            ' Only an exact match with trueSource sets keepFields. Any other text, blank included,
            ' gives False.
            Select Case enValue1.GetAsText
                Case trueSource
                    keepFields = True
                Case Else
                    keepFields = False
            End Select

            Dim bMessageShown As Boolean
            ' The weighted sum of three SecondaryIndexes entries must equal 10. For any other
            ' result, a license message is shown and the tool returns without adding an error
            ' message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bMessageShown = ArcGisHelpers.ET_ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' A second check validates the code from ET_GetLicenseCode, and it also returns
            ' without an error message when the check fails.
            If Not LookupTables2.ET_IsValidLicense(LookupTables2.ET_GetLicenseCode()) Then
                ArcGisHelpers.ET_ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim toolName As String = DisplayName
            Dim sErrorText As String = My.Resources.ErrorCantCreateFC

            ' The start of the run is logged before processing. The success path later logs stop
            ' and done, while the failure path logs a failure entry and done.
            Call LogFile.ET_WriteLogEntry(My.Resources.logMessageStartTool, DisplayName, True)
            '==================================================================================

            Dim bDeleteFeatureClass As Boolean

            outFeatureClass = Nothing
            ' The routine creates the output at asString and returns it by reference through
            ' outFeatureClass. Success is judged only by whether outFeatureClass was set.
            bDeleteFeatureClass = ZValueProcessing.ET_CreatePolylineCenterPoint(featureClass, True, asString, outFeatureClass, toolName, iMinDist, iMinRec, SmoothDistance, keepFields)

            ' A Nothing output counts as failure. An error is reported, and the failure and done
            ' entries are logged instead of the stop entry.
            If outFeatureClass Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & sErrorText)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & My.Resources.logMessageCantcreateFC & sErrorText, DisplayName, True)
                LogFile.ET_WriteLogEntry(My.Resources.logProcessingDone, EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            LogFile.ET_WriteLogEntry(My.Resources.logMessageStopTool, DisplayName, True)
            LogFile.ET_WriteLogEntry(My.Resources.logProcessingDone, EmbeddedResources.GetString(3394), False)
        Catch
            ' Any exception becomes an error message holding the tool name and the exception text.
            ' Nothing is rethrown to the host.
            message.AddError(2, DisplayName & My.Resources.logMessageToolFailed & Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Factory that returns a new tool instance, each with its own cached parameter definitions and
    ''' scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPolylineZChars()
    End Function
End Class
End Namespace
