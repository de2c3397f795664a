' Defines a geoprocessing tool that removes spikes from Z-enabled polylines, using an azimuth
' threshold and an optional Z change threshold, and writes the result to a new feature class
' through ZValueProcessing.ETS_CleanSpikes. The framework reads ParameterInfo, calls Validate as
' the user edits parameters, and then calls Execute. All three address the five parameters by
' index in the order input, output, Z field, azimuth, Z threshold. Validate checks that the input
' carries Z values, derives the output schema from the input fields and packs it back into the
' output parameter. Execute unpacks each value, handles an existing output according to the
' overwrite setting, runs licence checks and logging, and then does the work.
Imports System
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports FenlaNia
Imports RasterTools
Namespace FenlaNia
'*
'* Clean spikes from polylines
'* Arguments:
'*  Input (layer):                   Input feature layer
'*  Output (feature class):          Output feature class
'*  Z Value Field Name (string):     Field containing z values
'*  Azimuth Degrees (double):        Azimuthal threshold
'*  Maximum Z Change (double):       Remove vertices if z threshold is exceeded. Optional.
'*

Public Class IXLABEXCleanPolylineZSpikes
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch holder for whichever parameter value is being unpacked. Validate and Execute both
    ''' overwrite it at every step, so it carries no meaning between calls.
    ''' </summary>
    Private m_inputValue As IGPValue
    ''' <summary>
    ''' Filled lazily from ParameterInfo in Validate and kept; Execute reads its own paramvalues.
    ''' Both methods address parameters by index, so this array must keep the order 0 input, 1
    ''' output, 2 z field, 3 azimuth, 4 z threshold.
    ''' </summary>
    Private m_paramvalues As IArray
    ''' <summary>
    ''' One GPUtilities instance serves unpacking, packing, existence checks, layer decoding and
    ''' deletion for both Validate and Execute.
    ''' </summary>
    Private m_gpUtilities As GPUtilities = New GPUtilitiesClass


#Region "IGPToolBackground Members"

    '* Report whether this tool can run in a background (asynchronous) geoprocess
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter ignores its value, so ArcGisHelpers decides background support at each
            ' read.
            Return ArcGisHelpers.CanSupportBackgroundProcessing()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


#End Region

#Region "IGPFunction Members"


    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            ' Resolved from embedded resources at each read. Execute also uses this name in its
            ' log entries and error messages.
            Return EmbeddedResources.GetString(27041)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateName(34), IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 220
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The resource text is appended directly to the application directory, so that text
            ' must supply any path separator.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(58612)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(14030)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.IsGeoprocessingLicensed()
    End Function

    '* Return a list of parameters.
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                ' A new array of fresh parameter objects is built on every read. An exception
                ' anywhere returns Nothing instead of a partial list.
                Dim parameters As IArray = New ArrayClass()
                Dim domain As IGPFeatureClassDomain
                Dim parameter As IGPParameterEdit = New GPParameterClass()

                ' The domain limits the input layer to polyline geometry. Whether the layer has Z
                ' values is checked separately in Validate.
                domain = New GPFeatureClassDomainClass()
                domain.AddType(esriGeometryType.esriGeometryPolyline)
                parameter.DataType = New GPFeatureLayerType
                parameter.Domain = domain
                parameter.Value = New GPFeatureLayer
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = EmbeddedResources.GetString(50849)
                parameter.Name = "in_fc"
                parameter.Enabled = True
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(parameter)

                parameter = New GPParameterClass()
                ' The output is declared as a DEFeatureClass so that Validate can later fill in
                ' its shape type and fields.
                parameter.DataType = New DEFeatureClassType()
                parameter.Value = New DEFeatureClass()
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                parameter.DisplayName = EmbeddedResources.GetString(49885)
                parameter.Enabled = True
                parameter.Name = "out_fc"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(parameter)

                parameter = New GPParameterClass
                parameter.DataType = New GPStringType
                parameter.Value = New GPString
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = "Z Value Field Name"
                parameter.Enabled = True
                parameter.Name = "zfieldname"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                Dim domainZFieldList As IGPCodedValueDomain
                domainZFieldList = New GPCodedValueDomain
                ' The coded-value domain limits the field choice to these two strings. Execute
                ' treats exactly "Z" as using Z values and anything else, including "Log_Z", as
                ' not.
                domainZFieldList.AddStringCode("Z", "Z")
                domainZFieldList.AddStringCode("Log_Z", "Log_Z")

                '*Set list of fields on our parameter
                parameter.Domain = domainZFieldList
                parameters.Add(parameter)

                parameter = New GPParameterClass()
                parameter.DataType = New GPDoubleType()
                parameter.Value = New GPDouble()
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = EmbeddedResources.GetString(58749)
                parameter.Enabled = True
                parameter.Name = "azimuthdegrees"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameters.Add(parameter)

                ' Only this Z threshold parameter is optional. When it is left unset, Execute
                ' substitutes a large negative default.
                parameter = New GPParameterClass()
                parameter.DataType = New GPDoubleType()
                parameter.Value = New GPDouble()
                parameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                parameter.DisplayName = EmbeddedResources.GetString(58811)
                parameter.Enabled = True
                parameter.Name = "zthreshold"
                parameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                parameters.Add(parameter)

                Return parameters
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    '* Called after returning from the internal Validate routine.
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim i As Integer
        Dim inputFeat As IFeatureClass = Nothing '* to hold the layer being decoded
        Dim fieldsEdit As IFieldsEdit = Nothing
        Dim message As IGPMessage

        '* Create the messages to return
        Dim validateMsgs As IGPMessages = New GPMessages

        Dim responseParameter As IGPParameter
        Dim userParameter As IGPParameter

        Try
            '* Set arrays to be used in internal validate
            If (m_paramvalues Is Nothing) Then
                ' ParameterInfo is read once and cached, then reused as the template for
                ' InternalValidate on later calls.
                m_paramvalues = Me.ParameterInfo
            End If

            '* Let ArcGIS do basic validation for us
            validateMsgs = m_gpUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            Dim pName As String
            Dim outFieldPath As String

            Dim fieldsIn As IFieldsEdit
            Dim inputClass As IDETable
            Dim inputDeFeatureClass As IDEFeatureClass
            Dim inputParameter As IGPParameter
            Dim inputGPValue As IGPValue

            Dim clone As IClone
            Dim outputGPValue As IGPValue
            Dim outputDETable As IDETable
            Dim outputFields As IFields
            Dim outputDeFeatureClass As IDEFeatureClass

            Dim fieldPathValid As Boolean

            '* Loop through parameters
            Dim paramCount As Integer = m_paramvalues.Count - 1

            ' Messages are indexed in the same order as the parameters, so ReplaceError(i, ...)
            ' attaches each error to the parameter currently being checked.
            For i = 0 To paramCount

                '* Retrieve the specified function parameter
                responseParameter = CType(m_paramvalues.Element(i), IGPParameter)
                '* Retrieve the parameter value provided by the user
                userParameter = CType(paramvalues.Element(i), IGPParameter)
                '* Decode the parameter to get its value
                m_inputValue = m_gpUtilities.UnpackGPValue(userParameter)
                '* Retrieve the validate message associated with the input parameter
                message = validateMsgs.GetMessage(i)

                '* Skip parameters without a value
                If m_inputValue.IsEmpty() Then
                    ' Empty parameters keep whatever message InternalValidate produced for them.
                    Continue For
                End If

                If i = 0 Then
                    ' The Z check runs only when the input exists. A missing dataset is left to
                    ' the messages InternalValidate already produced.
                    If m_gpUtilities.Exists(m_inputValue) Then

                        pName = m_inputValue.GetAsText()
                        ' Paths in the in_memory workspace are rewritten by WorkspaceTypeResolver
                        ' and written back into the value before the layer is decoded.
                        If pName.Contains("in_memory") Then
                            pName = WorkspaceTypeResolver.ResolveInMemoryPath(pName)
                            m_inputValue.SetAsText(pName)
                        End If

                        Dim queryFilter As IQueryFilter = Nothing
                        m_gpUtilities.DecodeFeatureLayer(m_inputValue, inputFeat, queryFilter)

                        ' An input without Z values is an error and ends the loop, so the later
                        ' parameters are not checked on this pass.
                        If Not ArcGisHelpers.ET_FCHasZ(inputFeat) Then
                            validateMsgs.ReplaceError(i, 2, userParameter.DisplayName & EmbeddedResources.GetString(50903))
                            Exit For
                        End If
                    End If

                ElseIf i = 1 Then
                    'output field
                    pName = m_inputValue.GetAsText()
                    ' Unlike the input, the resolved output path is not written back into the
                    ' value. It is used only to choose how the output fields are built.
                    If pName.Contains("in_memory") Then
                        pName = WorkspaceTypeResolver.ResolveInMemoryPath(pName)
                    End If
                    outFieldPath = WorkspaceTypeResolver.GetOutFieldPath(pName)
                    ' An empty result from GetOutFieldPath skips all schema work and leaves the
                    ' output parameter as the user gave it.
                    If outFieldPath <> String.Empty Then
                        inputParameter = CType(paramvalues.Element(0), IGPParameter)
                        inputGPValue = m_gpUtilities.UnpackGPValue(inputParameter)
                        ' Without an input value there is no schema to copy, so the output
                        ' parameter is left untouched.
                        If inputGPValue.IsEmpty Then Continue For

                        inputClass = m_gpUtilities.DecodeDETable(inputGPValue)
                        inputDeFeatureClass = CType(inputClass, IDEFeatureClass)
                        fieldsIn = CType(inputClass.Fields, IFieldsEdit)
                        clone = CType(fieldsIn, IClone)
                        ' The input fields are cloned so that the template edits below never alter
                        ' the input table's own field collection.
                        fieldsEdit = CType(clone.Clone, IFieldsEdit)

                        outputFields = Nothing

                        ' The path kind picks how the fields are adapted. Any value other than the
                        ' two resource-named cases is reported as an error and ends the loop.
                        Select Case outFieldPath
                            Case EmbeddedResources.GetString(2614)
                                outputFields = WorkspaceTypeResolver.CreateTemplateFields(CType(fieldsEdit, IFields))

                            Case EmbeddedResources.GetString(2724)
                                fieldPathValid = True
                                ' fieldPathValid is set to True before the check and is consulted
                                ' only when CheckFieldPath returns True.
                                If FieldConverter.CheckFieldPath(pName, fieldPathValid) Then
                                    If Not fieldPathValid Then
                                        validateMsgs.ReplaceError(i, 2, userParameter.DisplayName & EmbeddedResources.GetString(51285))
                                        Exit For
                                    End If
                                End If
                                outputFields = WorkspaceTypeResolver.LoadWorkspaceDefaultFields(CType(fieldsEdit, IFields))

                            Case Else
                                validateMsgs.ReplaceError(i, 2, userParameter.DisplayName & EmbeddedResources.GetString(51654))
                                Exit For
                        End Select

                        ' If the resolver returns Nothing, the unadapted clone of the input fields
                        ' is used as the output schema.
                        If Not outputFields Is Nothing Then
                            fieldsEdit = CType(outputFields, IFieldsEdit)
                        End If

                        '* Basic geodatabase setup for DEFeatureClass
                        '* Set the feature class shape type
                        clone = CType(m_inputValue, IClone)
                        ' The output value is cloned before it is cast and edited. That clone, now
                        ' carrying polyline shape type and the derived fields, is packed back into
                        ' the user's parameter.
                        outputGPValue = CType(clone.Clone, IGPValue)
                        outputDeFeatureClass = CType(outputGPValue, IDEFeatureClass)
                        outputDeFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline
                        '* Set the output fields
                        outputDETable = CType(outputDeFeatureClass, IDETable)
                        outputDETable.Fields = fieldsEdit
                        outputGPValue = CType(outputDETable, IGPValue)

                        '* Repackage the output value into the parameter's value
                        m_gpUtilities.PackGPValue(outputGPValue, userParameter)
                    End If

                ElseIf i = 2 Then

                ElseIf i = 3 Then
                    ' A negative azimuth is rejected: for example, -5 flags an error while 0
                    ' passes. Unlike the earlier errors this does not exit the loop. Text that
                    ' CDbl cannot convert throws and lands in the Catch below.
                    If CDbl(m_inputValue.GetAsText()) < 0 Then
                        validateMsgs.ReplaceError(i, 2, userParameter.DisplayName & EmbeddedResources.GetString(58450))
                    End If
                End If

            Next

            Return validateMsgs
        Catch
            ' Any exception, including a failed number conversion, ends validation with one
            ' general error added to the messages gathered so far.
            validateMsgs.AddError(2, "Error in parameters: " & Err.Description & " Setting empty output field values.")
            Return validateMsgs
        End Try

    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim zThreshold As Double
        Dim inputFeatureClass As IFeatureClass = Nothing
        Dim outputClass As IFeatureClass
        Dim parameter As IGPParameter
        Try
            ' This local shadows the cached field of the same name, so Execute reads only the
            ' array the framework passes in.
            Dim m_paramvalues As IArray = paramvalues

            '* Check user licensing
            ArcGisHelpers.CheckUserLicensed()

            '* Get values from each of the parameters
            '* input feature layer
            parameter = CType(m_paramvalues.Element(0), IGPParameter)
            ' A parameter value may arrive as a variable, so it is unpacked to the underlying
            ' value before use. The same pattern repeats for each parameter below.
            m_inputValue = parameter.Value

            If TypeOf m_inputValue Is IGPVariable Then
                m_inputValue = m_gpUtilities.UnpackGPValue(m_inputValue)
            End If

            Dim outputLayerName As String
            Dim bUseZ As Boolean
            Dim azimuthDegrees As Double
            Dim envIn As IGeoProcessorSettings
            Dim messageSuffix As String
            Dim fieldName As String 'Z or Log_Z
            Dim bSuccess As Boolean
            Dim whereClause As IQueryFilter = Nothing
            ' The decode fills inputFeatureClass by reference. Only the feature class is used
            ' further on, not the returned filter.
            m_gpUtilities.DecodeFeatureLayer(m_inputValue, inputFeatureClass, whereClause)

            '* Output feature class
            parameter = CType(m_paramvalues.Element(1), IGPParameter)
            m_inputValue = parameter.Value
            If TypeOf m_inputValue Is IGPVariable Then
                m_inputValue = m_gpUtilities.UnpackGPValue(m_inputValue)
            End If

            'output name
            outputLayerName = m_inputValue.GetAsText()

            ' The environment manager is cast to reach the overwrite-output setting.
            envIn = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted with a warning when overwriting is allowed. Otherwise
            ' execution stops with an error before any processing.
            If m_gpUtilities.Exists(m_inputValue) Then
                '* Layer exists. Overwrite?
                If envIn.OverwriteOutput Then
                    message.AddWarning(outputLayerName & EmbeddedResources.GetString(50343))
                    m_gpUtilities.Delete(m_inputValue)
                Else
                    message.AddError(2, outputLayerName & EmbeddedResources.GetString(50406))
                    Return
                End If
            End If

            '   Get value from field name
            parameter = CType(m_paramvalues.Element(2), IGPParameter)
            m_inputValue = parameter.Value
            If TypeOf m_inputValue Is IGPVariable Then
                m_inputValue = m_gpUtilities.UnpackGPValue(m_inputValue)
            End If
            fieldName = m_inputValue.GetAsText()

            If fieldName = "Z" Then
                bUseZ = True
            Else
                bUseZ = False
            End If

            '   Get value from azimuth degrees
            parameter = CType(m_paramvalues.Element(3), IGPParameter)
            m_inputValue = parameter.Value
            If TypeOf m_inputValue Is IGPVariable Then
                m_inputValue = m_gpUtilities.UnpackGPValue(m_inputValue)
            End If
            ' This conversion is not guarded here. A non-numeric value throws and is reported by
            ' the Catch at the end of the method.
            azimuthDegrees = CDbl(m_inputValue.GetAsText())

            '   Get value from cutoff
            '* Use default of -1000000000 if optional value is not provided
            parameter = CType(m_paramvalues.Element(4), IGPParameter)
            m_inputValue = parameter.Value
            If TypeOf m_inputValue Is IGPVariable Then
                m_inputValue = m_gpUtilities.UnpackGPValue(m_inputValue)
            End If
            ' An unset or non-numeric threshold falls back to the default. For example, text "2.5"
            ' gives 2.5, while an unset optional value gives -1000000000.0.
            If IsNumeric(m_inputValue.GetAsText()) Then
                zThreshold = CDbl(m_inputValue.GetAsText())
            Else
                zThreshold = -1000000000.0
            End If

            ' If either licence check fails, the same licence message is logged and the method
            ' returns without adding an error to the tool messages.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bSuccess = ArcGisHelpers.LogLicenceMessage(EmbeddedResources.GetString(137))
                Return
            End If
            If Not LookupTables2.IsLicenceValid(LookupTables2.GetLicenceInfo()) Then
                bSuccess = ArcGisHelpers.LogLicenceMessage(EmbeddedResources.GetString(137))
                Return
            End If

            '* Set up log
            messageSuffix = EmbeddedResources.GetString(50592)
            ' A start entry is written before processing. The success and failure branches below
            ' each write their own completion entries.
            bSuccess = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)

            'This is where we perform the work the tool intends to do.

            outputClass = ZValueProcessing.ETS_CleanSpikes(inputFeatureClass, outputLayerName, azimuthDegrees, bUseZ, zThreshold)

            ' A Nothing result is how ETS_CleanSpikes signals failure here. It becomes a tool
            ' error plus log entries, while a returned class is left where ETS_CleanSpikes wrote
            ' it under outputLayerName.
            If outputClass Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & messageSuffix)
                'completion report
                bSuccess = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & messageSuffix, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Return
            Else
                'output will be returned to the GP framework by the execute method.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), DisplayName, True)
                'completion report
                bSuccess = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
            End If

        Catch
            ' Any exception raised in Execute, including failed conversions, becomes one tool
            ' error carrying the exception description.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(51713) & Err.Description)
        End Try

    End Sub

#End Region

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        ' Factory that returns a fresh instance, so each caller gets its own cached parameter
        ' array and scratch value.
        Return New IXLABEXCleanPolylineZSpikes()
    End Function
End Class
End Namespace
