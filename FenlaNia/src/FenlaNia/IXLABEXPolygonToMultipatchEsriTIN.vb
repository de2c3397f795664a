' Defines a geoprocessing tool that takes a polygon feature class or layer and a TIN, given as a
' dataset or a TIN layer, and writes a multipatch feature class. ParameterInfo builds three
' parameters in a fixed order (polygons, TIN, output), and both Validate and Execute find each
' value by that index. Validate caches the definitions, runs the framework's internal validation,
' then cleans the input text, checks the TIN type and builds the output schema from a cloned copy
' of the polygon fields plus added double fields. Execute decodes the same three values, handles
' an existing output against the overwrite setting, runs two license checks and hands the work to
' TinVolumeCalculator.ETS_PolygonToMultipatchEsriTIN, logging the start and the end. The
' paramsToGPValue field is scratch state that both methods overwrite as they go.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports RasterTools


Namespace FenlaNia
    ''' <summary>
    ''' Instances are returned by the shared IXLABEXTool factory at the end of the class, and each
    ''' instance keeps its own cached parameter definitions and utility object.
    ''' </summary>
    Public Class IXLABEXPolygonToMultipatchEsriTIN
        Implements IGPFunction
        Implements IGPToolBackground

        ''' <summary>
        ''' Scratch value that is overwritten on every loop pass in Validate and for each input in
        ''' Execute; it carries nothing between calls, so read it only right after it is assigned.
        ''' </summary>
        Private paramsToGPValue As IGPValue

        ''' <summary>
        ''' This holds the parameter definitions while Validate runs.
        ''' </summary>
        Private [paramArray] As IArray

        ''' <summary>
        ''' One utility instance serves every unpack, decode, exists, open and delete call for the
        ''' life of this tool object.
        ''' </summary>
        Private _gpUtilities As GPUtilities = New GPUtilitiesClass

        ''' <summary>
        ''' The setter is empty, so the flag is always whatever ETS_CanRunInBackground returns and
        ''' assigning a value has no effect.
        ''' </summary>
        Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
            Get
                Return ArcGisHelpers.ETS_CanRunInBackground()
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        ' For a GP Function this method is the Display Name
        Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
            Get
                ' The same display name is reused in Execute as the label for log entries and as
                ' part of its error messages.
                Return ETS_Res_Strings.ResString_ToolName_PolygonToMultipatch
            End Get
        End Property

        ' This is the full name of your GP Function class (Namespace.Class)
        Private ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
            Get
                Return CType(NameFactory.IXLABEXToolNameObject(25), IName)
            End Get
        End Property

        ' The is an ID for the context sensitive help
        Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
            Get
                Return 320
            End Get
        End Property

        ' Path and file name of your context sensitive help
        Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
            Get
                ' The help path is the application directory joined directly to the resource
                ' string, so that string supplies any separator between the two.
                Return My.Application.Info.DirectoryPath & ETS_Res_Strings.ResString_ToolHelpDirectory_PolygonToMultipatch
            End Get
        End Property

        ' XML Metadata file name for your toolbox
        Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
            Get
                Return ETS_Res_Strings.ResString_ToolMetadataFile_PolygonToMultipatch
            End Get
        End Property

        ' For a GP Function this method is the Alias Name
        Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
            Get
                Return ETS_Res_Strings.ResString_ToolAlias_PolygonToMultipatch
            End Get
        End Property

        ' If your tool has a custom dialog then return the UID of that dialog
        ' or return a Nothing for the default dialog
        Private ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
            Get
                Return Nothing
            End Get
        End Property

        ' Specify if your GPFunction has a separate renderer
        Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
            Return Nothing
        End Function

        ' Checks the license level for this tool
        Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed

            ' A False result makes the framework treat the tool as unlicensed; Execute still runs
            ' its own separate license checks before any conversion.
            Return LookupTables2.ETS_CheckForLicenseLevel()

        End Function

        ' This method returns an array of parameter information, when implemented it defines the 
        ' parameter to the GP Function
        Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
            Get
                ' Any failure while building the definitions returns Nothing instead of throwing;
                ' Validate then caches Nothing and ends in its own Catch on that pass, and it
                ' calls this property again on the next pass.
                Try
                    ' Initialize the array of Parameters
                    Dim parameters As IArray = New ArrayClass()

                    ' ESRI.ArcGIS.Geoprocessing.GPParameter
                    Dim param As IGPParameterEdit = New GPParameterClass

                    ' first parameter is Input Feature Class or Layer -----------------------
                    Dim paramDomain As IGPFeatureClassDomain = New GPFeatureClassDomainClass
                    ' Restricting the domain to polygon geometry lets the internal validation
                    ' reject point or line inputs before the checks in Validate run.
                    paramDomain.AddType(esriGeometryType.esriGeometryPolygon)
                    param.DataType = New GPFeatureLayerTypeClass
                    param.Domain = paramDomain
                    param.Value = New GPFeatureLayerClass
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = ETS_Res_Strings.tcParamDisplay1_PolygonSourceLayer
                    param.Name = ETS_Res_Strings.tcParamName1_PolygonSourceLayer
                    param.Enabled = True
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    ' The order of the Add calls fixes indices 0, 1 and 2, which Validate and
                    ' Execute use to pick out the polygon, TIN and output values.
                    parameters.Add(param)

                    ' second parameter is the Input TIN ----------------------------
                    param = New GPParameterClass()
                    param.DataType = New DETinTypeClass
                    param.DataType = New GPTinLayerTypeClass
                    param.Value = New DETinClass
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = ETS_Res_Strings.tcParamDisplay2_TIN
                    param.Enabled = True
                    param.Name = ETS_Res_Strings.tcParamName2_TIN
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    parameters.Add(param)

                    ' third parameter is  Output Multipatch Feature Class ----------------------------
                    param = New GPParameterClass()
                    ' The output starts as an empty feature class element; Validate later replaces
                    ' it with a clone that carries the multipatch shape and the derived field
                    ' list.
                    param.DataType = New DEFeatureClassTypeClass
                    param.Value = New DEFeatureClassClass
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    param.DisplayName = ETS_Res_Strings.tcParamDisplay3_MultiPatchOutput
                    param.Enabled = True
                    param.Name = ETS_Res_Strings.tcParamName3_MultiPatchOutput
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    parameters.Add(param)

                    Return parameters
                Catch
                    Return Nothing
                End Try
            End Get
        End Property


        'Allows the function to validate the given parameter values
        Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

            Dim fc As IFeatureClass = Nothing
            Dim gpMessage As IGPMessage
            Dim gpMessages As IGPMessages = New GPMessagesClass
            Dim inputParam As IGPParameter

            Dim gpParameter As IGPParameter
            Dim layerName As String = String.Empty
            Try

                ' store the paramArray the first time through
                If [paramArray] Is Nothing Then
                    ' ParameterInfo builds new objects on every call, so caching keeps one set of
                    ' definitions across repeated Validate calls on this instance.
                    [paramArray] = ParameterInfo
                End If

                ' Call the default internal validation method first
                gpMessages = _gpUtilities.InternalValidate([paramArray], paramvalues, updateValues, True, envMgr)

                ' The messages from InternalValidate are addressed by parameter position, so index
                ' i picks out the definition, the value and its message together.
                For i As Integer = 0 To [paramArray].Count - 1

                    'get the parameter and value that you are checking
                    gpParameter = [paramArray].Element(i)
                    inputParam = paramvalues.Element(i)
                    ' UnpackGPValue resolves a model variable to its underlying value, so the
                    ' checks below see the actual data element.
                    paramsToGPValue = _gpUtilities.UnpackGPValue(inputParam)

                    gpMessage = gpMessages.GetMessage(i)

                    ' -----Check the Feature Class Parameter------------------------------
                    If (Not paramsToGPValue.IsEmpty()) Then

                        ' get user name of parameter
                        Select Case i
                            ' Polygon input: the text is cleaned and decoded only when the data
                            ' exists, and a missing dataset keeps whatever message
                            ' InternalValidate produced.
                            Case 0
                                If (_gpUtilities.Exists(paramsToGPValue) = True) Then

                                    layerName = paramsToGPValue.GetAsText
                                    ' Text that contains the assembly name is passed through
                                    ' StripETColumnNames and written back, so on later passes the
                                    ' stored value no longer carries that text.
                                    If layerName.Contains(ETS_Res_Strings.ResString_AssemblyName) Then
                                        layerName = WorkspaceTypeResolver.StripETColumnNames(layerName)
                                        paramsToGPValue.SetAsText(layerName)
                                    End If

                                    _gpUtilities.DecodeFeatureLayer(paramsToGPValue, fc, Nothing)
                                End If

                            Case 1


                                ' get user name of parameter
                                If (_gpUtilities.Exists(paramsToGPValue) = True) Then
                                    layerName = paramsToGPValue.GetAsText
                                    If layerName.Contains(ETS_Res_Strings.ResString_AssemblyName) Then
                                        layerName = WorkspaceTypeResolver.StripETColumnNames(layerName)
                                        paramsToGPValue.SetAsText(layerName)
                                    End If

                                    ' Both the TIN layer type and the TIN dataset type are
                                    ' accepted; any other type, for example a feature layer placed
                                    ' in this slot, replaces message i with the not-a-TIN error.
                                    If paramsToGPValue.DataType.Name = ETS_Res_Strings.ResString_GPTinLayerType Or paramsToGPValue.DataType.Name = ETS_Res_Strings.ResString_GPTinType Then

                                        Exit Select
                                    Else
                                        gpMessages.ReplaceError(i, 2, gpParameter.Name & ETS_Res_Strings.tcWarningGPToolResultNotTIN)
                                    End If
                                    Exit Select

                                End If

                            ' Output parameter: the typed name is cleaned, and when the cleaned
                            ' name is empty the whole block is skipped and the output value keeps
                            ' what was entered.
                            Case 2

                                ' Check the Output Name for Valid Characters and Cross National Letters of any kind
                                Dim newLayerName As String = paramsToGPValue.GetAsText
                                If newLayerName.Contains(ETS_Res_Strings.ResString_AssemblyName) Then
                                    newLayerName = WorkspaceTypeResolver.StripETColumnNames(newLayerName)
                                End If
                                Dim ValidName As String = WorkspaceTypeResolver.ReplaceForValidCharMultiCultureString8(newLayerName)
                                If ValidName <> String.Empty Then

                                    ' The output schema is built from the fields of the polygon
                                    ' source, which is read again from the values array. While
                                    ' parameter 0 is empty the output value is left as entered.
                                    Dim gpParameter1 As IGPParameter = paramvalues.Element(0)
                                    Dim inputvalue1 As IGPValue = _gpUtilities.UnpackGPValue(gpParameter1)
                                    If inputvalue1.IsEmpty Then Continue For
                                    Dim polyTable As IDETable = _gpUtilities.DecodeDETable(inputvalue1)
                                    Dim polyFC As IDEFeatureClass = CType(polyTable, IDEFeatureClass)


                                    ' Make a copy of the User Fields
                                    Dim fieldsEdit As IFieldsEdit = CType(polyTable.Fields, IFieldsEdit) ' Explicit Cast
                                    ' Cloning the field collection means that the fields added
                                    ' below change only the output schema and never the field list
                                    ' of the polygon source.
                                    Dim fieldsClone As IClone = CType(fieldsEdit, IClone)
                                    Dim fieldsEditClone As IFieldsEdit = CType(fieldsClone.Clone, IFieldsEdit)
                                    ' The cleaned output name also acts as a mode selector: it
                                    ' must equal one of the two output-field resource strings, and
                                    ' any other name turns message i into an error and ends the
                                    ' loop.
                                    Dim outputFields As IFields = Nothing

                                    ' then if user option 2 or 3 test the Output Fields Are Present
                                    If ValidName = ETS_Res_Strings.ResString_OF_OutputFields2 Then
                                        outputFields = WorkspaceTypeResolver.CreateOutputFields2(CType(fieldsEditClone, IFields))

                                    ElseIf ValidName = ETS_Res_Strings.ResString_OF_OutputFields3 Then
                                        Dim bolDisplayMessage As Boolean = True
                                        ' The locked-schema error is raised only when this test
                                        ' passes and bolDisplayMessage comes back False; in that
                                        ' case the loop ends without building a schema.
                                        Dim oKTest As Boolean = FieldConverter.ValidateOutputMessage(newLayerName, bolDisplayMessage)
                                        If oKTest = True Then
                                            If bolDisplayMessage = False Then

                                                gpMessages.ReplaceError(i, 2, gpParameter.DisplayName & ETS_Res_Strings.ResString_NoOutputSchemaLocked)
                                                Exit For

                                            End If
                                        End If
                                        ' For mode 3 the field list is built whenever the
                                        ' locked-schema error was not raised, which includes the
                                        ' case where the test itself returned False.
                                        outputFields = WorkspaceTypeResolver.CreateOutputFields3(CType(fieldsEditClone, IFields))
                                    Else
                                        gpMessages.ReplaceError(i, 2, gpParameter.DisplayName & ETS_Res_Strings.sToolErrOFieldMustSelMode)
                                        Exit For
                                    End If

                                    ' Add the ET Values or Replace them with Previous Values
                                    If Not outputFields Is Nothing Then
                                        ' When either Create call returns Nothing, the plain clone
                                        ' of the source fields is kept and the five checks below
                                        ' run on it instead.
                                        fieldsEditClone = CType(outputFields, IFieldsEdit) ' Always reset the field list to edited one has been found
                                    End If

                                    ' Each of the five fields below is added as a double only when
                                    ' FindField returns -1, so a name already present, from the
                                    ' source or from the Create call, keeps its existing
                                    ' definition and is never added twice. For example, a source
                                    ' that already has the area field gains only the other four.
                                    Dim lngUserFieldsPos As Long = fieldsEditClone.FindField(ETS_Res_Strings.ResString_Field_Elev)
                                    If lngUserFieldsPos = -1 Then
                                        Dim newFieldEdit As IFieldEdit = New Field
                                        newFieldEdit.Name = ETS_Res_Strings.ResString_Field_Elev
                                        newFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                                        fieldsEditClone.AddField(newFieldEdit)
                                    End If
                                    lngUserFieldsPos = fieldsEditClone.FindField(ETS_Res_Strings.ResString_Physical_ID)
                                    If lngUserFieldsPos = -1 Then
                                        Dim newFieldEdit As IFieldEdit = New Field
                                        newFieldEdit.Name = ETS_Res_Strings.ResString_Physical_ID
                                        newFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                                        fieldsEditClone.AddField(newFieldEdit)
                                    End If

                                    lngUserFieldsPos = fieldsEditClone.FindField(ETS_Res_Strings.ResString_Field_Area)
                                    If lngUserFieldsPos = -1 Then
                                        Dim newFieldEdit As IFieldEdit = New Field
                                        newFieldEdit.Name = ETS_Res_Strings.ResString_Field_Area
                                        newFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                                        fieldsEditClone.AddField(newFieldEdit)
                                    End If

                                    lngUserFieldsPos = fieldsEditClone.FindField(ETS_Res_Strings.ResString_Field_Perim)
                                    If lngUserFieldsPos = -1 Then
                                        Dim newFieldEdit As IFieldEdit = New Field
                                        newFieldEdit.Name = ETS_Res_Strings.ResString_Field_Perim
                                        newFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                                        fieldsEditClone.AddField(newFieldEdit)
                                    End If

                                    lngUserFieldsPos = fieldsEditClone.FindField(ETS_Res_Strings.ResString_Field_Extra)
                                    If lngUserFieldsPos = -1 Then
                                        Dim newFieldEdit As IFieldEdit = New Field
                                        newFieldEdit.Name = ETS_Res_Strings.ResString_Field_Extra
                                        newFieldEdit.Type = esriFieldType.esriFieldTypeDouble
                                        fieldsEditClone.AddField(newFieldEdit)
                                    End If


                                    ' Implement clone as a dataset (deep clone). If this is not done a change in the output will effect the input
                                    Dim clone As IClone = CType(paramsToGPValue, IClone)
                                    Dim newValue As IGPValue = CType(clone.Clone, IGPValue)

                                    Dim Outputfc As IDEFeatureClass = CType(newValue, IDEFeatureClass)
                                    ' Setting the shape type on the cloned element marks the
                                    ' output as multipatch, whatever geometry the cloned value
                                    ' held before.
                                    Outputfc.ShapeType = esriGeometryType.esriGeometryMultiPatch

                                    Dim Outputtable As IDETable = CType(Outputfc, IDETable)
                                    ' Assigning the edited clone here means the output schema
                                    ' already lists the added double fields before Execute runs.
                                    Outputtable.Fields = fieldsEditClone


                                    newValue = CType(Outputtable, IGPValue)

                                    ' Packing writes the new value into the caller's parameter
                                    ' inside paramvalues, so the updated output description is
                                    ' returned to the framework, while the cached definitions in
                                    ' paramArray are left untouched.
                                    _gpUtilities.PackGPValue(newValue, inputParam)
                                End If
                        End Select
                    End If

                Next

                Return gpMessages

            Catch
                ' Any exception in the loop appends one general error with the exception text, and
                ' the messages gathered up to that point are still returned.
                gpMessages.AddError(2, ETS_Res_Strings.ResString_Error_ & Err.Description & ETS_Res_Strings.ResString_Failed_Validate)
                Return gpMessages
            End Try

        End Function

        ' this is the method where your main GP Function body lies.
        ' paramValues method array.Element(i) is the order in which the parameters 
        ' are  listed ( ie. parametervalues.Element(2) is the third parameter )
        Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

            Dim pInputFeatureClass As IFeatureClass = Nothing
            Dim pTIN As ITin = Nothing

            Try
                ' This local paramArray hides the field, so Execute reads only the values passed
                ' in and never the definitions cached by Validate.
                Dim [paramArray] As IArray = paramvalues
                ArcGisHelpers.ETS_PrepareExecute()


                ' get the Input Polygon Feature Class
                Dim gpParameter1 As IGPParameter = CType([paramArray].Element(0), IGPParameter) ' Explicit Cast
                paramsToGPValue = gpParameter1.Value
                ' Values can arrive as model variables; only those are unpacked, and any other
                ' value is used as it is.
                If TypeOf paramsToGPValue Is IGPVariable Then paramsToGPValue = _gpUtilities.UnpackGPValue(paramsToGPValue)
                ' decode the input feature class
                Dim pFcPoly As IFeatureClass = Nothing
                ' Decoding writes the feature class into pFcPoly through its reference argument,
                ' and that object is what the conversion call later receives.
                _gpUtilities.DecodeFeatureLayer(paramsToGPValue, pFcPoly, Nothing)


                ' Decode TIN Type or TIN Layer Type from GP Value
                gpParameter1 = CType([paramArray].Element(1), IGPParameter) ' Explicit Cast
                paramsToGPValue = gpParameter1.Value
                If TypeOf paramsToGPValue Is IGPVariable Then paramsToGPValue = _gpUtilities.UnpackGPValue(paramsToGPValue)
                ' A TIN dataset value must exist and is opened as a dataset, while a TIN layer
                ' value yields its dataset through the layer; any other type adds an error and
                ' returns before the output is touched.
                If paramsToGPValue.DataType.Name = (ETS_Res_Strings.ResString_GPTinType) Then


                    If _gpUtilities.Exists(paramsToGPValue) Then
                        Dim pDataset As IDataset = _gpUtilities.OpenDataset(paramsToGPValue)
                        pTIN = CType(pDataset, ITin)
                    Else
                        message.AddError(2, gpParameter1.Name & ETS_Res_Strings.tcErrNopTinFoundtcErrNopTinFound)
                        Return
                    End If
                ElseIf paramsToGPValue.DataType.Name = ETS_Res_Strings.ResString_GPTinLayerType Then
                    Dim pTinLayer As ITinLayer = CType(_gpUtilities.DecodeLayer(paramsToGPValue), ITinLayer)
                    pTIN = pTinLayer.Dataset
                Else
                    message.AddError(2, gpParameter1.Name & ETS_Res_Strings.tcErrNopTinFoundtcErrNopTinFound)
                    Return
                End If

                Dim gpParameterOut As IGPParameter = [paramArray].Element(2)
                Dim gpValue As IGPValue = gpParameterOut.Value
                ' The output value is unpacked only when it is a model variable, so outputPath
                ' below is the text of the real output element.
                Dim gpVarbl As IGPVariable = TryCast(gpValue, IGPVariable)

                If gpVarbl IsNot Nothing Then
                    gpValue = _gpUtilities.UnpackGPValue(gpValue)
                End If

                Dim outputPath As String = gpValue.GetAsText
                Dim geoprocessorSettings As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

                ' An existing output is deleted only when the overwrite setting is on, with a
                ' warning added first; otherwise an error is added and Execute returns without
                ' writing anything.
                If _gpUtilities.Exists(gpValue) Then
                    If geoprocessorSettings.OverwriteOutput Then
                        message.AddWarning(outputPath & ETS_Res_Strings.tcWarningOveriteOff)
                        _gpUtilities.Delete(gpValue)
                    Else
                        message.AddError(2, outputPath & ETS_Res_Strings.tcErrRExistOveriteIsOff)
                        Return
                    End If
                End If

                ' Execute stops with a license report unless this weighted sum of three
                ' SecondaryIndexes entries equals 10, and again below unless CheckLicense accepts
                ' the product code. Both checks run after the overwrite step, so a run that stops
                ' here may already have deleted an existing output.
                If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)) <> 10 Then
                    Dim licenseReported As Boolean = ArcGisHelpers.ETS_ReportLicenseError(ETS_Res_Strings.ResString_LicenseMessage)
                    Return
                End If

                If LookupTables2.CheckLicense(LookupTables2.GetProductCode()) = False Then
                    Dim licenseReported As Boolean = ArcGisHelpers.ETS_ReportLicenseError(ETS_Res_Strings.ResString_LicenseMessage)
                    Return
                End If

                ' This value is passed to the conversion and is also appended to the failure
                ' message and to the error entry in the log.
                Dim changeDirectoryPath As String = ETS_Res_Strings.ResString_ChangePath

                ' Write Log File And Start Execute Section
                LogFile.ET_WriteLogEntry(ETS_Res_Strings.ResString_GeoProcessing, DisplayName, True)

                ' Convert the Input Polygons Into a Output Multipatch Feature Class
                pInputFeatureClass = TinVolumeCalculator.ETS_PolygonToMultipatchEsriTIN(pFcPoly, pTIN, outputPath, changeDirectoryPath)

                ' The conversion result is the only failure signal checked here: Nothing adds an
                ' error, writes the error entry and the end-section entry to the log, and returns,
                ' while any other result writes the finished entry and the end-section entry.
                If pInputFeatureClass Is Nothing Then
                    message.AddError(2, ETS_Res_Strings.ResString_ToolError_PolySouceGeoprocessingFeatureClass_NoExecute & DisplayName & changeDirectoryPath)
                    LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ETS_Res_Strings.ResString_ToolLogFileEndErrorEntry & changeDirectoryPath, DisplayName, True)
                    LogFile.ET_WriteLogEntry(ETS_Res_Strings.ResString_LogFileEndEntry, ETS_Res_Strings.ResString_LogFileEndSection, False)
                    Return
                Else

                    ' Write Log File and Exit Section
                    LogFile.ET_WriteLogEntry(ETS_Res_Strings.ResString_ToolLogFileFinishedEntry, DisplayName, True)
                    LogFile.ET_WriteLogEntry(ETS_Res_Strings.ResString_LogFileEndEntry, ETS_Res_Strings.ResString_LogFileEndSection, False)
                End If

            Catch
                ' Exceptions from any step above, including a failed cast of the TIN or output
                ' value, become one error that carries the exception text, and no end-section log
                ' entry is written on this path.
                message.AddError(2, DisplayName & ETS_Res_Strings.ResString_ErrDuringExecution & Err.Description)
            End Try

        End Sub


    ''' <summary>
    ''' Shared factory that returns a new tool instance on each call, so every caller gets its own
    ''' cached paramArray and scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPolygonToMultipatchEsriTIN()
    End Function
    End Class


End Namespace
