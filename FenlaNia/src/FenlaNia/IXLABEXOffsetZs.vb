' Implements a geoprocessing tool that takes a polyline feature layer, an output feature class
' path and a numeric offset, and passes them to ZValueProcessing.ETS_MultiplyOffsetZs to create
' the output. ParameterInfo builds three parameter definitions in a fixed order, and Validate and
' Execute both read parameters by those positions: 0, 1 and 2. Validate rejects an input layer for
' which ArcGisHelpers.ET_FCHasZ returns False. For the output, it packs back a polyline schema
' made from the input's fields plus one field chosen by the output workspace type. Execute unpacks
' the values, applies the Overwrite Output setting and the licensing checks, runs the processing
' call and writes log entries around it.
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports RasterTools


Namespace FenlaNia
Public Class IXLABEXOffsetZs
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, IGPToolBackground

    ''' <summary>
    ''' Scratch value shared by Validate and Execute. Each parameter is unpacked into it in turn, so
    ''' it only holds the value of whichever parameter was handled last.
    ''' </summary>
    Private inputFLayer As IGPValue
    ''' <summary>
    ''' Cache of the parameter definitions. Validate fills it from ParameterInfo the first time it
    ''' runs, and then matches its element x against element x of the incoming values.
    ''' </summary>
    Private argArray As IArray
    ''' <summary>
    ''' A single GPUtilities instance used for all unpacking, packing, existence checks, decoding
    ''' and deletion in this class.
    ''' </summary>
    Private m_gp As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass()

    ''' <summary>
    ''' Reports whether the tool may run in the background, based on
    ''' ArcGisHelpers.BackgroundProcessingEnabled. Assigning the property has no effect.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.BackgroundProcessingEnabled()
        End Get
        Set(ByVal Value As Boolean)
            'N/A
        End Set
    End Property

#Region "IGPFunction Implementations"

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(27244)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.CreateFunctionName((35))
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 230
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' Builds the help file path by appending a resource string to the application's
            ' install directory. The result is only valid if that string begins with a path
            ' separator or the directory path ends with one.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(58956)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(14083)
        End Get
    End Property


    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.IsProductLicensed()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As esriSystem.IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                ' Builds a new array on every call, in the order input layer, output feature
                ' class, offset. The indexes used in Validate and Execute depend on this order. If
                ' any step throws, the property returns Nothing instead of a partial list.
                Dim [paramArray] As IArray = New esriSystem.Array
                ' For each of the parameters in the function, you can set a 
                ' whole bunch of things including the data type, default value, 
                ' whether it obtains its values from a list, and whether it is 
                ' for input or output. Also setting a default value automatically 
                ' sets the parameter to be optional.
                Dim surfaceInfoParam As IGPParameterEdit

                '0. Input line feature layer
                surfaceInfoParam = New GPParameter
                ' The domain limits the input to polyline feature classes, so layers with other
                ' geometry types are rejected before any custom check runs.
                Dim pFeatureClassDomain As IGPFeatureClassDomain = New GPFeatureClassDomain
                pFeatureClassDomain.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline)
                surfaceInfoParam.DataType = New GPFeatureLayerType
                surfaceInfoParam.Domain = pFeatureClassDomain
                surfaceInfoParam.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer
                surfaceInfoParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                surfaceInfoParam.DisplayName = EmbeddedResources.GetString(50849)
                surfaceInfoParam.Name = EmbeddedResources.GetString(50876)
                surfaceInfoParam.Enabled = True
                surfaceInfoParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(surfaceInfoParam)

                '1. Output feature class
                surfaceInfoParam = New GPParameter
                surfaceInfoParam.DataType = New DEFeatureClassType()
                surfaceInfoParam.Value = New DEFeatureClass()
                surfaceInfoParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                surfaceInfoParam.DisplayName = EmbeddedResources.GetString(49885)
                surfaceInfoParam.Enabled = True
                surfaceInfoParam.Name = EmbeddedResources.GetString(49926)
                surfaceInfoParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(surfaceInfoParam)


                '2. Z offset value
                surfaceInfoParam = New GPParameter
                surfaceInfoParam.DataType = New GPDoubleType
                ' The value starts as an empty GPDouble with no default. Together with the
                ' Required type, this makes the tool refuse to run until an offset is entered.
                surfaceInfoParam.Value = New GPDouble
                surfaceInfoParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                surfaceInfoParam.DisplayName = EmbeddedResources.GetString(58993)
                surfaceInfoParam.Enabled = True
                surfaceInfoParam.Name = EmbeddedResources.GetString(59016)
                surfaceInfoParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(surfaceInfoParam)

                IGPFunction_ParameterInfo = [paramArray]
            Catch
                IGPFunction_ParameterInfo = Nothing
            End Try

        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pMessages As IGPMessages = New GPMessages
        Dim pParamInfo As IGPParameter
        Dim pParam As IGPParameter
        Dim gpVal As IGPValue
        Dim pMsg As IGPMessage
        Dim fClass As IFeatureClass = Nothing 'ZFeatureclass
        Dim fields As IFieldsEdit = Nothing
        Dim NCField As IFieldEdit = Nothing
        Dim curField As String = String.Empty
        Dim valueText As String
        Dim x As Integer

        Try
            'make sure the argArray is initialized
            If argArray Is Nothing Then argArray = Me.IGPFunction_ParameterInfo
            'internally validate
            pMessages = m_gp.InternalValidate(argArray, paramvalues, updateValues, True, envMgr)
            'check for the valuelist
            For x = 0 To argArray.Count - 1

                'get the parameter information (from the 'paramvalues' array) to be used later
                pParamInfo = CType(argArray.Element(x), IGPParameter)
                ' The values array is indexed by the same x as the definitions, so both arrays
                ' must have the same length and order.
                pParam = CType(paramvalues.Element(x), IGPParameter)
                inputFLayer = m_gp.UnpackGPValue(pParam)
                pMsg = pMessages.GetMessage(x)
                ' Parameters without a value get no custom checks; the messages from
                ' InternalValidate stand for them.
                If inputFLayer.IsEmpty Then Continue For

                Select Case x
                    Case 0
                        ' When the layer does not exist, the Z check is skipped and the error is
                        ' left to the built-in validation.
                        If m_gp.Exists(inputFLayer) = True Then 'only if exists, otherwise there's no layername to check
                            valueText = inputFLayer.GetAsText
                            ' If the text contains the marker string,
                            ' WorkspaceTypeResolver.DecodePath rewrites it, and the result is
                            ' written back so that DecodeFeatureLayer receives the decoded path.
                            If valueText.Contains(EmbeddedResources.GetString(49799)) Then
                                valueText = WorkspaceTypeResolver.DecodePath(valueText)
                                inputFLayer.SetAsText(valueText)
                            End If
                            m_gp.DecodeFeatureLayer(inputFLayer, fClass, Nothing)

                            If ArcGisHelpers.ET_FCHasZ(fClass) = False Then
                                ' ReplaceError overwrites the message slot for parameter 0 with an
                                ' error. Exit For also skips parameter 1, so no output schema is
                                ' packed while the input is invalid.
                                pMessages.ReplaceError(x, 2, pParamInfo.DisplayName & EmbeddedResources.GetString(50903))
                                Exit For
                            End If

                        Else
                            Continue For
                        End If
                    Case 1
                        'check the output feature class
                        Dim shapeType As String
                        ' The output path text is used as the key for the type lookup below, not
                        ' as a geometry name.
                        shapeType = inputFLayer.GetAsText()
                        If shapeType.Contains(EmbeddedResources.GetString(49799)) Then
                            shapeType = WorkspaceTypeResolver.DecodePath(shapeType)
                        End If
                        Dim typeName As String 'variable to store this parameter's type
                        typeName = WorkspaceTypeResolver.GetOutputTypeName(shapeType)
                        ' An output type that cannot be resolved leaves the parameter without a
                        ' derived schema and without an added error.
                        If typeName = String.Empty Then Continue For
                        'Check whether the feature class has the correct fields
                        Dim useGPVal As IGPParameter = CType(paramvalues.Element(0), IGPParameter)
                        Dim pQGPval As IGPValue = m_gp.UnpackGPValue(useGPVal)
                        ' The schema is derived from the input, so it cannot be built until
                        ' parameter 0 has a value.
                        If pQGPval.IsEmpty Then Continue For
                        Dim deTable As IDETable = m_gp.DecodeDETable(pQGPval)
                        Dim inFC As IDEFeatureClass = CType(deTable, IDEFeatureClass)
                        Dim fieldsOrg As IFieldsEdit = CType(deTable.Fields, IFieldsEdit)
                        ' The field collection is cloned so that adding a field below does not
                        ' change the input table's own field definitions.
                        fields = CType(CType(fieldsOrg, IClone).Clone, IFieldsEdit) 'work with a cloned fieldsedit

                        Dim fieldNew As IFields = Nothing
                        Select Case typeName
                            ' Each recognised output type adds its own extra field through a
                            ' WorkspaceTypeResolver helper. Any other type name is reported as an
                            ' error for the output parameter.
                            Case EmbeddedResources.GetString(2614)
                                fieldNew = WorkspaceTypeResolver.AddNormalsField((fields))
                            Case EmbeddedResources.GetString(2724)
                                Dim isValid As Boolean = True
                                ' The error is raised only when CheckOutputPath returns True and
                                ' sets isValid to False. If it returns False, the field is added
                                ' without regard to isValid.
                                If FieldConverter.CheckOutputPath(shapeType, isValid) = True AndAlso isValid = False Then
                                    pMessages.ReplaceError(x, 2, pParamInfo.DisplayName & EmbeddedResources.GetString(51285))
                                    Exit For
                                Else
                                    fieldNew = WorkspaceTypeResolver.AddControlPointsField((fields))
                                End If
                            Case Else
                                pMessages.ReplaceError(x, 2, pParamInfo.DisplayName & EmbeddedResources.GetString(51654))
                                Exit For
                        End Select
                        ' If the helper returns Nothing, the cloned input fields are used without
                        ' an extra field.
                        If fieldNew IsNot Nothing Then fields = CType(fieldNew, IFieldsEdit)

                        ' The output value is cloned before editing and then packed back into the
                        ' parameter. This lets later validation and chained tools see a polyline
                        ' feature class with the prepared fields.
                        pQGPval = CType(inputFLayer, IClone).Clone
                        Dim fcGPoutput As IDEFeatureClass = CType(pQGPval, IDEFeatureClass)
                        fcGPoutput.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                        deTable = CType(fcGPoutput, IDETable)
                        deTable.Fields = fields
                        pQGPval = deTable
                        m_gp.PackGPValue(pQGPval, pParam)

                    ' The offset gets no custom check beyond the built-in type validation.
                    Case 2

                End Select

            Next 'parameters

            Return pMessages
        Catch
            ' Any exception during validation becomes one generic error that includes
            ' Err.Description, and the messages gathered so far are still returned.
            pMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return pMessages
        End Try
    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As esriSystem.IArray, ByVal trackcancel As esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim inFC As IFeatureClass = Nothing
        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim argArray As IArray = paramvalues

            ' When the extension check fails, the tool returns without adding any message.
            If ArcGisHelpers.CheckExtensionEnabled() = False Then Exit Sub
            Dim pParam As IGPParameter
            pParam = CType(argArray.Element(0), IGPParameter)
            inputFLayer = pParam.Value 'as selected by the user
            ' A parameter may hold a variable wrapper; unpacking it gives the actual value.
            ' Otherwise the value is used as it is.
            If TypeOf (inputFLayer) Is IGPVariable Then
                inputFLayer = m_gp.UnpackGPValue(inputFLayer) ' otherwise it's a value table
            End If
            Dim zFC As IFeatureClass = Nothing
            Dim tmpFC As IFeatureClass = Nothing
            Dim outString As String
            ' Only the feature class out-parameter is kept; the returned filter is discarded.
            m_gp.DecodeFeatureLayer(inputFLayer, tmpFC, Nothing) 'delivers feature class and eq. filter
            pParam = CType(argArray.Element(1), IGPParameter)
            inputFLayer = pParam.Value 'as selected by the user
            If TypeOf (inputFLayer) Is IGPVariable Then
                inputFLayer = m_gp.UnpackGPValue(inputFLayer) ' otherwise it's a value table
            End If

            outString = inputFLayer.GetAsText()  'get parameter 2
            Dim overwriteOutput As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings) 'read the Overwrite Output setting
            ' An existing output is deleted with a warning when Overwrite Output is on. Otherwise
            ' the run stops with an error before any processing or licensing check.
            If m_gp.Exists(inputFLayer) Then

                If overwriteOutput.OverwriteOutput = True Then
                    message.AddWarning(outString & EmbeddedResources.GetString(50343))
                    m_gp.Delete(inputFLayer)
                Else
                    message.AddError(2, outString & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If
            Dim dOffset As Double
            pParam = CType(argArray.Element(2), IGPParameter)
            inputFLayer = pParam.Value 'as selected by the user
            If TypeOf (inputFLayer) Is IGPVariable Then
                inputFLayer = m_gp.UnpackGPValue(inputFLayer) ' otherwise it's a value table
            End If
            ' The offset is parsed from its text form. Text that CDbl cannot convert raises an
            ' exception, which ends up in the Catch at the bottom.
            dOffset = CDbl(inputFLayer.GetAsText)

            ' The weighted sum 2*(index 5) + (index 2) + (index 9) is compared with 10. For any
            ' other value, only ConfirmLicenseLevel decides. For 10, HasFeatureAccess is tried
            ' first, and ConfirmLicenseLevel runs only when it returns False. A failed license
            ' check exits without adding a message here.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)    'check for advanced
                Case Is <> 10
                    If ArcGisHelpers.ConfirmLicenseLevel(EmbeddedResources.GetString(137)) = False Then Exit Sub
                Case Else
                    'get access from the enhanced offset
                    If LookupTables2.HasFeatureAccess(LookupTables2.EnhancedOffsetFeature()) = False Then
                        If ArcGisHelpers.ConfirmLicenseLevel(EmbeddedResources.GetString(137)) = False Then Exit Sub
                    End If
            End Select

            Dim processString As String
            processString = EmbeddedResources.GetString(50592)
            Dim partString As String = EmbeddedResources.GetString(50647)
            ' Marks the start of processing in the log under the tool's display name.
            LogFile.ET_WriteLogEntry(partString, Me.IGPFunction_DisplayName, True)
            ' The result is the created feature class. Nothing signals failure, and the branch
            ' below turns that into an error and log entries.
            zFC = ZValueProcessing.ETS_MultiplyOffsetZs(tmpFC, outString, EmbeddedResources.GetString(59039), dOffset)
            If zFC Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & Me.IGPFunction_DisplayName & processString)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + EmbeddedResources.GetString(50695) + processString, Me.IGPFunction_DisplayName, True)
                ' The failure path writes the same closing log entry as the success path before it
                ' exits, so every run that reaches processing ends its log with that entry.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub

            Else
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), Me.IGPFunction_DisplayName, True)
            End If
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)


        Catch
            ' Any exception in Execute, including a failed offset conversion, is reported as a
            ' single error made of the display name and Err.Description.
            message.AddError(2, Me.IGPFunction_DisplayName & EmbeddedResources.GetString(51713) & Err.Description)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Shared factory that returns a new instance, so no state in the instance fields is shared
    ''' between callers.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXOffsetZs()
    End Function
End Class
End Namespace
