' Defines a geoprocessing tool with two polygon input layers, an output feature class, an optional
' numeric field and an optional elevation shift. It passes these to
' TinVolumeCalculator.ETS_VolumeOfPolygonsETTin to produce the output feature class, and the
' second input must carry Z values. The framework reads ParameterInfo to build the five
' parameters, calls Validate again and again as the user edits values, and then calls Execute
' once. Validate checks the user's values against a template array cached in m_paramvalues,
' rejects a second layer without Z, and builds the output schema from the first input's fields
' plus four added double fields. Execute unpacks the same five positions, handles an existing
' output, checks licensing, runs the calculation and writes log entries. The field m_student is
' reused as scratch space for whichever parameter value is being read.
Imports ETSCommonApp
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports RasterTools


Namespace FenlaNia
''' <summary>
''' Implements IGPFunction so the geoprocessing framework can list, validate and run the tool, and
''' IGPToolBackground so it can report whether it may run as a background process.
''' </summary>
Public Class IXLABEXVolumeOfPolygonsPolygonZTIN
    Implements IGPFunction, IGPToolBackground
    ''' <summary>
    ''' Scratch holder for the GP value being inspected; Validate and Execute overwrite it for each
    ''' parameter, so its content only means something within the step that just set it.
    ''' </summary>
    Private m_student As IGPValue
    ''' <summary>
    ''' Parameter template built on the first Validate call from ParameterInfo and kept for later
    ''' calls, so every InternalValidate pass compares against the same definitions; Execute
    ''' declares a local of the same name and does not use this field.
    ''' </summary>
    Private m_paramvalues As IArray
    ''' <summary>
    ''' Created with the instance and shared by Validate and Execute for unpacking, packing,
    ''' existence checks and decoding layers.
    ''' </summary>
    Private m_gpUtil As IGPUtilities = New GPUtilitiesClass
    ' Implementation of the IGPToolBackground interface.
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter ignores its argument, so the answer always comes from
            ' ArcGisHelpers.RunsInBackground and the framework cannot change it.
            Return ArcGisHelpers.RunsInBackground()
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' The display name of the tool, as it appears in the GeoProcessor.
    Private ReadOnly Property ET_Name() As String Implements IGPFunction.DisplayName
        Get
            ' Execute also uses this display name in its log entries and error messages.
            Return EmbeddedResources.GetString(66981)
        End Get
    End Property

    ' The programmatic name of the tool.  
    Private ReadOnly Property ETF_Name() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateFunctionName(44), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property
    Private ReadOnly Property ETF_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help path is the running application's folder joined with a resource string, so
            ' the help file has to sit relative to that folder.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property ETF_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 430
        End Get
    End Property
    ' Location of .xml metadata to be displayed in the Commands
    ' properties dialog.
    Private ReadOnly Property ETF_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(67048)
        End Get
    End Property

    ' Name of the tool as it would be called on the command line.
    Private ReadOnly Property ETF_Name1() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(14498)
        End Get
    End Property

    ' CLSID of a custom dialog, if used.
    Private ReadOnly Property ETF_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework to use its standard generated dialog.
            Return Nothing
        End Get
    End Property
    Private Function ETF_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        'nothing to do here as GPValue already has a renderer
        Return Nothing
    End Function
    Private Function ETF_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing gate the framework checks before offering the tool; Execute performs its own
        ' separate license checks before running.
        Return LookupTables2.IsLicensedForGeoprocessing()
    End Function

    ' Build the UI for your Geoprocessing tool.
    ' Parameters are the things that the user sees.
    Private ReadOnly Property ETF_ParamArray() As IArray Implements IGPFunction.ParameterInfo
        Get
            ' A new array and new parameter objects are built on every read, which is why Validate
            ' caches one copy in m_paramvalues.
            Dim pArrayOfParameters As IArray
            Dim pParam As IGPParameterEdit
            'Control CLSID - ComboBox
            Dim clsidFieldCBox As UID = New UID
            ' Any failure while building the parameters makes the property return Nothing instead
            ' of throwing.
            Try
                Dim paramValueTableFC As IGPFeatureClassDomain
                Dim pFieldTypeDomain As IGPFieldDomain
                ' Set up a variety of different parameters.
                ' Be certain that the order in which they are added to the
                ' pArrayOfParams variable is the order in which they will
                ' appear on the dialog box.

                clsidFieldCBox.Value = EmbeddedResources.GetString(52145)

                pArrayOfParameters = New ArrayClass  ' IArray

                ' Param 0: Feature Layer 
                pParam = New GPParameter
                ' The domain restricts position 0 to polygon feature classes.
                paramValueTableFC = New GPFeatureClassDomain
                paramValueTableFC.AddType(esriGeometryType.esriGeometryPolygon)
                pParam.DataType = New GPFeatureLayerType
                pParam.Domain = paramValueTableFC
                pParam.Value = New GPFeatureLayer
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(50849)
                ' This name is also the dependency target of position 3, so the field choices come
                ' from this first layer.
                pParam.Name = EmbeddedResources.GetString(50876)
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArrayOfParameters.Add(pParam)

                ' Param 1: Feature Layer 
                pParam = New GPParameter
                ' Position 1 is also limited to polygons; Validate further requires it to have Z
                ' values.
                paramValueTableFC = New GPFeatureClassDomain
                paramValueTableFC.AddType(esriGeometryType.esriGeometryPolygon)
                pParam.DataType = New GPFeatureLayerType
                pParam.Domain = paramValueTableFC
                pParam.Value = New GPFeatureLayer
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(49847)
                pParam.Name = EmbeddedResources.GetString(65579)
                pParam.Enabled = True
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArrayOfParameters.Add(pParam)

                ' Param 2: Feature Class 
                pParam = New GPParameter
                ' Output position; Validate replaces its value with a schema cloned from position
                ' 0 plus added fields.
                pParam.DataType = New DEFeatureClassType
                pParam.Value = New DEFeatureClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = EmbeddedResources.GetString(49885)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.GetString(49926)
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArrayOfParameters.Add(pParam)

                'Parameter 3: Field
                pParam = New GPParameter
                pParam.DataType = New FieldType
                pFieldTypeDomain = New GPFieldDomain
                ' Only small integer, integer, single and double fields are allowed, so text
                ' fields are not offered for this parameter.
                pFieldTypeDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldTypeDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pFieldTypeDomain.AddType(esriFieldType.esriFieldTypeSingle)
                pFieldTypeDomain.AddType(esriFieldType.esriFieldTypeDouble)
                pParam.Domain = pFieldTypeDomain
                pParam.Value = New Field
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(63166)
                pParam.Enabled = True
                ' Depends on position 0 by name, so the field list fills from the first input
                ' layer once validation binds it.
                pParam.AddDependency(EmbeddedResources.GetString(50876))
                pParam.Name = EmbeddedResources.GetString(63189)
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParam.ControlCLSID = clsidFieldCBox
                pArrayOfParameters.Add(pParam)

                ' Param 4: Double 
                pParam = New GPParameter
                pParam.DataType = New GPDoubleType
                pParam.Value = New GPDouble
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(65363)
                pParam.Enabled = True
                pParam.Name = EmbeddedResources.GetString(63351)
                ' Optional; Execute treats an empty value as a shift of 0.0.
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pArrayOfParameters.Add(pParam)

                ' The order of the Add calls fixes positions 0 to 4, which Validate and Execute
                ' read by index, so reordering here breaks both.
                ETF_ParamArray = pArrayOfParameters
            Catch
                ETF_ParamArray = Nothing
            End Try
        End Get
    End Property

    ' Validate
    ' Called after returned variables are bound to
    ' field names set by "dependency" property (optional)
    Private Function ETF_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, _
        ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim index As Integer
        Dim gpMessages As IGPMessages
        Dim inputFeatureLayer As IFeatureClass = Nothing
        Dim gpMessage As IGPMessage
        gpMessages = New GPMessages
        Dim m_Parameter As IGPParameter
        Dim m_gpParamLayer As IGPParameter
        Dim pGxFile As String = String.Empty
        Try
            ' The parameter template is built only once.
            If m_paramvalues Is Nothing Then
                m_paramvalues = ETF_ParamArray
            End If

            ' InternalValidate runs the standard checks and returns one message per parameter; the
            ' loop below adds its own checks and may replace those messages by position.
            gpMessages = m_gpUtil.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)
            Dim queryFilter As IQueryFilter
            ' Template and user arrays are paired by index, so both must list parameters in the
            ' same order.
            For index = 0 To m_paramvalues.Count - 1

                m_Parameter = CType(m_paramvalues.Element(index), IGPParameter)
                m_gpParamLayer = CType(paramvalues.Element(index), IGPParameter)
                m_student = m_gpUtil.UnpackGPValue(m_gpParamLayer)
                gpMessage = gpMessages.GetMessage(index)


                ' Empty values skip all custom checks for that position.
                If (m_student.IsEmpty()) Then
                    Continue For
                End If

                If index = 0 Then
                    ' When the dataset does not exist, no custom check runs for this position.
                    If Not m_gpUtil.Exists(m_student) Then
                        Continue For
                    End If
                    pGxFile = m_student.GetAsText()
                    ' the value is a catalog layer, convert it to a file path
                    If pGxFile.Contains(EmbeddedResources.GetString(49799)) Then
                        pGxFile = WorkspaceTypeResolver.SplitFileName(pGxFile)
                        Dim mPrefix As IGPMessage = m_student.SetAsText(pGxFile)
                    End If
                    queryFilter = Nothing
                    m_gpUtil.DecodeFeatureLayer(m_student, inputFeatureLayer, queryFilter)
                    Continue For
                End If

                If index = 1 Then
                    If Not m_gpUtil.Exists(m_student) Then
                        Continue For
                    End If
                    pGxFile = m_student.GetAsText()
                    ' the value is a catalog layer, convert it to a file path
                    If pGxFile.Contains(EmbeddedResources.GetString(49799)) Then
                        pGxFile = WorkspaceTypeResolver.SplitFileName(pGxFile)
                        Dim mPrefix As IGPMessage = m_student.SetAsText(pGxFile)
                    End If
                    queryFilter = Nothing
                    m_gpUtil.DecodeFeatureLayer(m_student, inputFeatureLayer, queryFilter)
                    ' A second layer without Z gets an error of severity 2 in place of its
                    ' message, and the loop exits, so the output schema at position 2 is not
                    ' rebuilt on this pass.
                    If Not ArcGisHelpers.ET_FCHasZ(inputFeatureLayer) Then
                        gpMessages.ReplaceError(index, 2, _
                                                m_Parameter.DisplayName & EmbeddedResources.GetString(50903))
                        Exit For
                    End If
                    Continue For
                End If


                ' Output feature class
                If index = 2 Then
                    ' The output path is reduced the same way as the inputs, but here the reduced
                    ' text is only used for classification and is not written back.
                    Dim gSField As String = m_student.GetAsText()
                    If gSField.Contains(EmbeddedResources.GetString(49799)) Then
                        gSField = WorkspaceTypeResolver.SplitFileName(gSField)
                    End If
                    ' GetFieldLayerType classifies the output path; an empty result means no
                    ' schema is built and the output value is left as entered.
                    Dim gType As String = WorkspaceTypeResolver.GetFieldLayerType(gSField)
                    If Not gType = String.Empty Then
                        ' DE Feature class from dependent parameter 
                        Dim paramIn As IGPParameter = CType(paramvalues.Element(0), IGPParameter)
                        Dim gpTableValue As IGPValue = m_gpUtil.UnpackGPValue(paramIn)
                        If gpTableValue.IsEmpty Then Continue For
                        Dim opTable As IDETable = m_gpUtil.DecodeDETable(gpTableValue)
                        Dim pDEFeatClass As IDEFeatureClass = CType(opTable, IDEFeatureClass)

                        Dim featureFields As IFields
                        Dim fieldsEdit As IFieldsEdit
                        featureFields = opTable.Fields
                        fieldsEdit = CType(featureFields, IFieldsEdit)

                        Dim newFields As IFieldsEdit
                        ' Cloning keeps the added fields out of the input's own field collection.
                        newFields = CType(CType(fieldsEdit, IClone).Clone, IFieldsEdit)
                        Dim inField As IFields = Nothing
                        ' The type string selects the extra field: one kind adds a string field,
                        ' the other adds a double field after a name check, and any other kind is
                        ' reported as an error that ends the loop.
                        If gType = EmbeddedResources.GetString(2614) Then ' for text
                            inField = WorkspaceTypeResolver.AddStringField(CType(newFields, IFields))
                        ElseIf gType = EmbeddedResources.GetString(2724) Then ' for numeric
                            Dim TypeNum As Boolean = True
                            ' CheckFieldName sets TypeNum by reference; an error is raised only
                            ' when it returns True and TypeNum comes back False, otherwise a
                            ' double field is added.
                            If FieldConverter.CheckFieldName(gSField, TypeNum) Then
                                If TypeNum Then
                                Else
                                    gpMessages.ReplaceError(index, 2, _
                                                            m_Parameter.DisplayName & EmbeddedResources.GetString(51285))
                                    Exit For
                                End If
                            End If

                            inField = WorkspaceTypeResolver.AddDoubleField(CType(newFields, IFields))
                        Else
                            gpMessages.ReplaceError(index, 2, _
                                                    m_Parameter.DisplayName & EmbeddedResources.GetString(51654))
                            Exit For
                        End If

                        ' If the helper returns Nothing, the cloned fields are kept as they are.
                        If Not inField Is Nothing Then
                            newFields = CType(inField, IFieldsEdit)
                        End If

                        Dim field As IFieldEdit
                        Dim fieldIndex As Long
                        ' Each of the four double fields is added only when no field of that name
                        ' exists, so a name already present in the input is not added twice.
                        fieldIndex = newFields.FindField(EmbeddedResources.GetString(66943))
                        If fieldIndex = -1 Then
                            ' Create a Field Object to add
                            field = New Field
                            field.Name = EmbeddedResources.GetString(66943)
                            field.Type = esriFieldType.esriFieldTypeDouble
                            newFields.AddField(field)
                        End If
                        fieldIndex = newFields.FindField(EmbeddedResources.GetString(66962))
                        If fieldIndex = -1 Then
                            ' Create a Field Object to add
                            field = New Field
                            field.Name = EmbeddedResources.GetString(66962)
                            field.Type = esriFieldType.esriFieldTypeDouble
                            newFields.AddField(field)
                        End If
                        fieldIndex = newFields.FindField(EmbeddedResources.GetString(65503))
                        If fieldIndex = -1 Then
                            ' Create a Field Object to add
                            field = New Field
                            field.Name = EmbeddedResources.GetString(65503)
                            field.Type = esriFieldType.esriFieldTypeDouble
                            newFields.AddField(field)
                        End If
                        fieldIndex = newFields.FindField(EmbeddedResources.GetString(52544))
                        If fieldIndex = -1 Then
                            ' Create a Field Object to add
                            field = New Field
                            field.Name = EmbeddedResources.GetString(52544)
                            field.Type = esriFieldType.esriFieldTypeDouble
                            newFields.AddField(field)
                        End If
                        ' The output value is cloned, given the input's shape type and the new
                        ' fields, and packed back into the parameter so the dialog and Execute see
                        ' the derived schema.
                        Dim pClone As IClone = CType(m_student, IClone)
                        Dim gpValueOut As IGPValue = CType(pClone.Clone, IGPValue)
                        Dim pDEFSQL As IDEFeatureClass = CType(gpValueOut, IDEFeatureClass)
                        pDEFSQL.ShapeType = pDEFeatClass.ShapeType
                        Dim pDETSQL As IDETable = CType(pDEFSQL, IDETable)
                        pDETSQL.Fields = CType(newFields, IFields)
                        gpValueOut = CType(pDETSQL, IGPValue)
                        m_gpUtil.PackGPValue(gpValueOut, m_gpParamLayer)

                    End If
                End If
            Next index
            Return gpMessages
        Catch e As Exception
            ' Any exception ends validation with one error holding Err.Description between two
            ' resource strings, added to the messages already gathered.
            gpMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            ETF_Validate = gpMessages
        End Try
    End Function

    ' Execution    
    Private Sub ETF_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, _
    ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim inputFeatureLayer As IFeatureClass = Nothing
        Dim outputFeatureLayer As IFeatureClass
        Dim m_gpParamLayer As IGPParameter
        Dim inputTinLayer As IFeatureClass = Nothing
        Dim inputTinFeatureClass As IFeatureClass = Nothing
        Try
            ' This local shadows the class field, so Execute reads only the array the framework
            ' passes in.
            Dim m_paramvalues As IArray = paramvalues
            ' The license is initialized before any parameter is decoded.
            ArcGisHelpers.InitializeLicense()

            ' Get parameters
            m_gpParamLayer = CType(m_paramvalues.Element(0), IGPParameter)
            m_student = m_gpParamLayer.Value
            ' Model variables are unpacked to their underlying values; the same pattern repeats
            ' for every position.
            If (TypeOf (m_student) Is IGPVariable) Then m_student = m_gpUtil.UnpackGPValue(m_student)
            Dim queryFilter As IQueryFilter = Nothing
            m_gpUtil.DecodeFeatureLayer(m_student, inputFeatureLayer, queryFilter)

            m_gpParamLayer = CType(m_paramvalues.Element(1), IGPParameter)
            m_student = m_gpParamLayer.Value
            If (TypeOf (m_student) Is IGPVariable) Then m_student = m_gpUtil.UnpackGPValue(m_student)
            queryFilter = Nothing
            ' The second layer is decoded into inputTinFeatureClass, which is what the calculator
            ' receives as its second input.
            m_gpUtil.DecodeFeatureLayer(m_student, inputTinFeatureClass, queryFilter)

            m_gpParamLayer = CType(m_paramvalues.Element(2), IGPParameter)
            m_student = m_gpParamLayer.Value
            If (TypeOf (m_student) Is IGPVariable) Then
                m_student = m_gpUtil.UnpackGPValue(m_student)
            End If
            ' The output path text serves both as the target passed to the calculator and as the
            ' prefix of the overwrite messages.
            Dim sOutFileClass As String = m_student.GetAsText()

            Dim pEnv As IGeoProcessorSettings
            pEnv = CType(envMgr, IGeoProcessorSettings)

            ' If the output already exists, it is deleted with a warning when overwrite is
            ' enabled; otherwise an error of severity 2 is added and Execute returns before any
            ' work.
            If m_gpUtil.Exists(m_student) Then
                If (pEnv.OverwriteOutput) Then
                    message.AddWarning(sOutFileClass & EmbeddedResources.GetString(50343))
                    m_gpUtil.Delete(m_student)
                Else
                    message.AddError(2, sOutFileClass & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            m_gpParamLayer = CType(m_paramvalues.Element(3), IGPParameter)
            m_student = m_gpParamLayer.Value
            If (TypeOf (m_student) Is IGPVariable) Then
                m_student = m_gpUtil.UnpackGPValue(m_student)
            End If
            ' The field name goes to the calculator as text, exactly as the value renders it.
            Dim strUnqIDField As String = m_student.GetAsText()

            m_gpParamLayer = CType(m_paramvalues.Element(4), IGPParameter)
            m_student = m_gpParamLayer.Value
            If (TypeOf (m_student) Is IGPVariable) Then
                m_student = m_gpUtil.UnpackGPValue(m_student)
            End If
            Dim dElevationShift As Double
            If m_student.IsEmpty() Then
                dElevationShift = 0.0
            Else
                ' CDbl parses with the current culture; text it cannot parse throws and ends in
                ' the Catch block.
                dElevationShift = CDbl(m_student.GetAsText())
            End If

            ' authorize execution
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bLeave As Boolean = ArcGisHelpers.WriteVerLevError(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            If Not LookupTables2.IsGoodLicense(LookupTables2.GetLicenseLevel()) Then
                ArcGisHelpers.WriteVerLevError(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' OK to execute
            Dim sFcn As String = EmbeddedResources.GetString(50592)
            ' The opening log entry is written before the calculation, so a failure still leaves a
            ' started entry in the log.
            Dim bSuccess As Boolean = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), ET_Name, True)
            ' sFcn is passed to the calculator and also appended to the failure message and log
            ' entry below; a result of Nothing is treated as failure.
            outputFeatureLayer = TinVolumeCalculator.ETS_VolumeOfPolygonsETTin(inputFeatureLayer, inputTinFeatureClass, sOutFileClass, _
                                dElevationShift, strUnqIDField, sFcn)

            ' On failure an error is added, a version-tagged log entry and the closing log entry
            ' are written, and Execute returns.
            If outputFeatureLayer Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & ET_Name & sFcn)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & _
                EmbeddedResources.GetString(50695) & sFcn, ET_Name, True)
                bSuccess = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), ET_Name, True)
            ' The same closing log entry ends both the success and failure paths.
            bSuccess = LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

        Catch
            ' Any exception becomes one error of severity 2 with the display name and
            ' Err.Description, and no closing log entry is written on this path.
            message.AddError(2, ET_Name & EmbeddedResources.GetString(51713) & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Each call returns a new instance, which has its own template cache and scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXVolumeOfPolygonsPolygonZTIN()
    End Function
End Class
End Namespace
