' Defines a geoprocessing tool that works out volumes for polygon features against an Esri TIN and
' writes the results to a new feature class. ParameterInfo declares five parameters, and both
' Validate and Execute read them by position: 0 is the polygon layer, 1 the TIN, 2 the output
' feature class, 3 the optional vertical-factor field and 4 the optional base value. Validate runs
' the standard checks first, then accepts only TIN inputs and builds the output schema by cloning
' the input's fields and adding four double fields. Execute unpacks the same positions, resolves
' an existing output against the overwrite setting, checks the extension and license, and hands
' everything to TinVolumeCalculator.ETS_VolumeOfPolygonsEsriTin. The field m_value is reused as
' scratch storage by every parameter step in both methods, so it only ever holds the value that
' was unpacked last.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports FenlaNia.ETS_AnalysisAndMgtTools
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXVolumeOfPolygonsEsriTIN
    Implements IGPFunction, IGPToolBackground

#Region "Class Variables"

    ''' <summary>
    ''' Scratch slot for the value most recently unpacked; each parameter step overwrites it before
    ''' reading it.
    ''' </summary>
    Dim m_value As IGPValue
    ''' <summary>
    ''' Template parameter array used by Validate, filled from ParameterInfo on the first call and
    ''' kept after that.
    ''' </summary>
    Dim m_paramvalues As IArray
    ''' <summary>
    ''' One GPUtilities instance per tool object, shared by Validate and Execute for packing,
    ''' unpacking, decoding and existence checks.
    ''' </summary>
    Dim m_pGPUtilities As GPUtilities = New GPUtilitiesClass()
#End Region

#Region "IGPFunction Members"
    ''' <summary>
    ''' The setter discards whatever is assigned, so the answer always comes from
    ''' ArcGisHelpers.ET_CanRunInBackground.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ET_CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return GPToolNames.IXLABEXVolumeOfPolygonsEsriTIN
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            ' NameFactory turns this fixed tool number into the IName the framework uses to
            ' identify the tool.
            Dim intToolNum As Integer = 43
            Return NameFactory.GetToolName(intToolNum)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 430
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' Built from the application's install directory and the shared help file name, so the
            ' help file must sit beside the assembly.
            Return My.Application.Info.DirectoryPath & ETS_Current.ET_GPHelpFileName
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return GPToolNames.ETS_Metadata
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return GPToolNames.IXLABEXVolumeOfPolygonsEsriTIN
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function


    ''' <summary>
    ''' Licensing is decided for the whole toolset by LookupTables2 rather than by anything specific
    ''' to this tool.
    ''' </summary>
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.ET_IsToolLicensed()
    End Function


    ''' <summary>
    ''' A fresh array is built on every read, and the position of each Add fixes the index that
    ''' Validate and Execute use. If anything throws, the property returns Nothing.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim outArray As IArray
            Dim [paramArray] As IArray
            Dim newParam As IGPParameterEdit
            Dim FCDomain As IGPFeatureClassDomain
            Dim fldType As IGPFieldDomain
            Dim pLinkUID As UID = New ESRI.ArcGIS.esriSystem.UIDClass
            Try
                ' This UID is attached to the vertical-factor parameter below as its ControlCLSID,
                ' which sets the control used to edit that parameter.
                CType(pLinkUID, IUID).Value = ETS_Constants.TOOLBOX_COMMON_FIELDS
                [paramArray] = New ESRI.ArcGIS.esriSystem.ArrayClass

                newParam = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                FCDomain = New ESRI.ArcGIS.Geoprocessing.GPFeatureClassDomainClass
                ' Only polygon feature classes are accepted for parameter 0.
                FCDomain.AddType(esriGeometryType.esriGeometryPolygon)
                newParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerTypeClass
                newParam.Domain = FCDomain
                newParam.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerClass
                newParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                newParam.DisplayName = ETS_LocalizerConstants.FC_FeatureLayerDispName
                newParam.Name = ETS_LocalizerConstants.FC_FeatureLayer
                newParam.Enabled = True
                newParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(newParam)

                '1
                newParam = New GPParameterClass
                newParam.DataType = New DETinTypeClass
                ' This second DataType assignment replaces the DETinType set just above, so the
                ' parameter's effective type is a TIN layer type.
                newParam.DataType = New GPTinLayerTypeClass
                newParam.Value = New DETinClass
                newParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                newParam.DisplayName = ETS_LocalizerConstants.TIN_InputTIN
                newParam.Enabled = True
                newParam.Name = ETS_LocalizerConstants.TIN_InputTIN
                newParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(newParam)

                '2
                newParam = New GPParameterClass
                newParam.DataType = New DEFeatureClassTypeClass
                newParam.Value = New DEFeatureClassClass
                ' Marked as an output, so Validate can replace its value with one that describes
                ' the schema to be created.
                newParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                newParam.DisplayName = ETS_LocalizerConstants.FC_OutFC
                newParam.Enabled = True
                newParam.Name = ETS_LocalizerConstants.FC_OutFCFullName
                newParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(newParam)

                '3
                newParam = New GPParameterClass
                newParam.DataType = New FieldTypeClass
                fldType = New GPFieldDomainClass
                ' The field domain allows only the four numeric field types, so a text field
                ' cannot be picked as the vertical factor.
                fldType.AddType(esriFieldType.esriFieldTypeSmallInteger)
                fldType.AddType(esriFieldType.esriFieldTypeInteger)
                fldType.AddType(esriFieldType.esriFieldTypeSingle)
                fldType.AddType(esriFieldType.esriFieldTypeDouble)
                newParam.Domain = fldType
                newParam.Value = New FieldClass
                newParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                newParam.DisplayName = "Vertical Factor (Optional)"
                newParam.Enabled = True
                ' The dependency on parameter 0, looked up by its name, makes the field choices
                ' come from the selected polygon layer.
                newParam.AddDependency(ETS_LocalizerConstants.FC_FeatureLayer)
                newParam.Name = ETS_LocalizerConstants.Tool_OutFieldMult
                newParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                newParam.ControlCLSID = pLinkUID
                [paramArray].Add(newParam)

                '4
                newParam = New GPParameterClass
                newParam.DataType = New GPDoubleTypeClass
                ' Optional base value; when it is left empty, Execute uses 0.
                newParam.Value = New GPDoubleClass
                newParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                newParam.DisplayName = ETS_LocalizerConstants.Tool_OutFieldBase
                newParam.Enabled = True
                newParam.Name = ETS_LocalizerConstants.Tool_OutFieldBase
                newParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                [paramArray].Add(newParam)

                outArray = [paramArray]

            Catch
                outArray = Nothing
            End Try
            Return outArray
        End Get
    End Property

    ''' <summary>
    ''' InternalValidate runs the framework checks and returns one message per parameter. The loop
    ''' then adds tool-specific checks, reading values from paramvalues but names from the template
    ''' in m_paramvalues.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim i As Integer
        Dim pInputFC As IFeatureClass = Nothing
        Dim output As String

        Dim thisMess As IGPMessage
        Dim pGPMessages As IGPMessages = New GPMessagesClass
        Dim thisParam As IGPParameter
        Dim lngFieldIndex As Long
        Dim pFieldEdit As IFieldEdit

        Dim tempString As String = String.Empty

        Try
            ' The template is needed only for parameter names and the InternalValidate comparison,
            ' so it is built once and reused.
            If m_paramvalues Is Nothing Then m_paramvalues = Me.ParameterInfo
            pGPMessages = m_pGPUtilities.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

            For i = 0 To m_paramvalues.Count - 1
                thisParam = m_paramvalues.Element(i)
                Dim pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter = paramvalues.Element(i)
                m_value = m_pGPUtilities.UnpackGPValue(pParam)
                thisMess = pGPMessages.GetMessage(i)

                ' Empty parameters are skipped; required-parameter errors come from
                ' InternalValidate.
                If m_value.IsEmpty Then Continue For
                Select Case i
                    Case 0
                        If Not m_pGPUtilities.Exists(m_value) Then Continue For
                        output = m_value.GetAsText()
                        ' A value holding several layers joined by the multi-value separator is
                        ' reduced by FixMultiLayerInput, and the result is written back into the
                        ' value.
                        If output.Contains(ETS_Constants.MultiValueSeparator) Then
                            output = WorkspaceTypeResolver.FixMultiLayerInput(output)
                            m_value.SetAsText(output)
                        End If
                        Dim pQueryFilter As IQueryFilter = Nothing
                        m_pGPUtilities.DecodeFeatureLayer(m_value, pInputFC, pQueryFilter)
                    Case 1
                        If Not m_pGPUtilities.Exists(m_value) Then Continue For
                        output = m_value.GetAsText()
                        If output.Contains(ETS_Constants.MultiValueSeparator) Then
                            output = WorkspaceTypeResolver.FixMultiLayerInput(output)
                            m_value.SetAsText(output)
                        End If
                        ' The test is on the data type name alone, so both a TIN dataset and a TIN
                        ' layer pass, and anything else gets a severity-2 error that replaces the
                        ' message for this index.
                        If m_value.DataType.Name = ETS_Constants.GP_DTTinLayer Or m_value.DataType.Name = ETS_Constants.GP_DTTin Then

                        Else
                            pGPMessages.ReplaceError(i, 2, thisParam.Name & "This tool supports only Esri TIN as an input")
                        End If
                    Case 2
                        ' Output path text goes through the same multi-value fix before
                        ' FixOneFileName classifies it; an empty classification skips the schema
                        ' step.
                        Dim input3 As String = m_value.GetAsText()
                        If input3.Contains(ETS_Constants.MultiValueSeparator) Then input3 = WorkspaceTypeResolver.FixMultiLayerInput(input3)
                        Dim output3 As String = WorkspaceTypeResolver.FixOneFileName(input3)

                        If output3 = String.Empty Then Continue For

                        ' The schema is taken from the user's current polygon input at index 0,
                        ' not from the template, so the output tracks whichever layer is selected.
                        Dim pInParam As IGPParameter = paramvalues.Element(0)
                        Dim pInValue As IGPValue = m_pGPUtilities.UnpackGPValue(pInParam)
                        If pInValue.IsEmpty Then Continue For
                        Dim thisTin As IDETable = m_pGPUtilities.DecodeDETable(pInValue)
                        ' The same decoded object is viewed as a feature class so that its
                        ' ShapeType can be copied to the output below.
                        Dim thisFC As IDEFeatureClass = thisTin
                        Dim fldsEdit As IFieldsEdit = thisTin.Fields
                        Dim thisClone As IClone = fldsEdit
                        ' The fields are cloned, so the additions below change only the copy and
                        ' the input's schema stays as it is.
                        Dim thisFields As IFieldsEdit = thisClone.Clone
                        Dim fields As IFields = Nothing
                        Dim fieldsIn As IFields
                        ' The file kind chooses the helper that adds volume fields: the full-name
                        ' kind uses the non-Z variant, and the short-name kind first requires the
                        ' text to include a path.
                        Select Case output3
                            Case ET_File.FC_FULLNAME
                                fieldsIn = thisFields
                                fields = WorkspaceTypeResolver.ET_AddVolFieldsAsNoneZInFieldsAsIFields(fieldsIn)
                            Case ET_File.FC_SHORTNAME
                                Dim addRes As Boolean = True
                                If FieldConverter.ET_CreateFileName(input3, addRes) = True Then
                                    If addRes = False Then
                                        pGPMessages.ReplaceError(i, 2, String.Concat(thisParam.DisplayName, ETS_LocalizerConstants.ParamMustIncludePath))
                                        ' Exit For ends the whole parameter loop, so any
                                        ' parameters after index 2 get no custom checks in this
                                        ' pass.
                                        Exit For
                                    End If
                                End If
                                fieldsIn = thisFields
                                fields = WorkspaceTypeResolver.ET_AddVolFieldsAsIFields(fieldsIn)
                            Case Else
                                ' Any other classification is reported as an error and also ends
                                ' the loop.
                                pGPMessages.ReplaceError(i, 2, String.Concat(thisParam.DisplayName, "Unknown File Type"))
                                Exit For
                        End Select

                        ' If a helper returns Nothing, the cloned input fields are used unchanged
                        ' as the base schema.
                        If fields IsNot Nothing Then
                            thisFields = fields
                        End If

                        ' Each of the four double fields is added only when FindField returns -1,
                        ' so a schema that already has one of them, from the helpers or an earlier
                        ' pass, does not get it twice.
                        lngFieldIndex = thisFields.FindField(ETS_Constants.FN_NORM_VOLUME)
                        If lngFieldIndex = -1 Then
                            pFieldEdit = New FieldClass
                            pFieldEdit.Name_2 = ETS_Constants.FN_NORM_VOLUME
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            thisFields.AddField(pFieldEdit)
                        End If
                        lngFieldIndex = thisFields.FindField(ETS_Constants.FN_ADDED_VOLUME)
                        If lngFieldIndex = -1 Then
                            pFieldEdit = New FieldClass
                            pFieldEdit.Name_2 = ETS_Constants.FN_ADDED_VOLUME
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            thisFields.AddField(pFieldEdit)
                        End If
                        lngFieldIndex = thisFields.FindField(ETS_Constants.FN_PROJ_AREA)
                        If lngFieldIndex = -1 Then
                            pFieldEdit = New FieldClass
                            pFieldEdit.Name_2 = ETS_Constants.FN_PROJ_AREA
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            thisFields.AddField(pFieldEdit)
                        End If
                        lngFieldIndex = thisFields.FindField(ETS_Constants.FN_REAL_VOL)
                        If lngFieldIndex = -1 Then
                            pFieldEdit = New FieldClass
                            pFieldEdit.Name_2 = ETS_Constants.FN_REAL_VOL
                            pFieldEdit.Type_2 = esriFieldType.esriFieldTypeDouble
                            thisFields.AddField(pFieldEdit)
                        End If

                        ' The output value is cloned, given the input's shape type and the
                        ' extended fields, and then packed back into the output parameter so the
                        ' dialog and models see the schema the tool will create.
                        Dim thisFC2 As IClone = m_value
                        Dim thisOutput2 As ESRI.ArcGIS.Geodatabase.IGPValue = CType(thisFC2.Clone, ESRI.ArcGIS.Geodatabase.IGPValue)
                        Dim thisInputDETable As IDEFeatureClass = thisOutput2
                        thisInputDETable.ShapeType = thisFC.ShapeType
                        Dim thisDETable As IDETable = thisInputDETable
                        thisDETable.Fields = thisFields
                        thisOutput2 = thisDETable


                        m_pGPUtilities.PackGPValue(thisOutput2, pParam)

                End Select

            Next i

            Return pGPMessages

        Catch
            ' Any exception in validation becomes one severity-2 error that includes
            ' Err.Description. Messages already collected are still returned.
            pGPMessages.AddError(2, String.Concat(ETS_LocalizerConstants.CriticalError, Err.Description, ETS_LocalizerConstants.CheckSource))
            Return pGPMessages
        End Try
    End Function

    ''' <summary>
    ''' Parameters are read by the same positions ParameterInfo defines. Each value is unpacked
    ''' first when it arrives as a model variable (IGPVariable), and each early Exit Sub leaves the
    ''' messages already added as the only result.
    ''' </summary>
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pInFC As IFeatureClass = Nothing
        Dim pTIN As ITin = Nothing
        Dim pParam As IGPParameter
        Dim pOutFC As IFeatureClass = Nothing
        Dim pField As String
        Dim pBase As Double

        Dim strErrorMess As String

        Try

            Dim pLyr As ITinLayer
            Dim pDataset As IDataset
            Dim bToolStatus As Boolean


            '##########################################################################################################################################
            'Extract Parameters
            '##########################################################################################################################################
            'param 1
            Dim m_paramvalues As IArray = paramvalues
            ' Resets the shared tool status before any step that may set it to a failure value.
            ArcGisHelpers.ET_ResetToolStatus()

            pParam = m_paramvalues.Element(0)
            m_value = pParam.Value
            If TypeOf m_value Is IGPVariable Then
                m_value = m_pGPUtilities.UnpackGPValue(m_value)
            End If

            Dim pQueryFilter As IQueryFilter = Nothing
            ' The query filter output is discarded; only the decoded feature class is passed on.
            m_pGPUtilities.DecodeFeatureLayer(m_value, pInFC, pQueryFilter)

            'param 2
            pParam = m_paramvalues.Element(1)
            m_value = pParam.Value
            If TypeOf m_value Is IGPVariable Then
                m_value = m_pGPUtilities.UnpackGPValue(m_value)
            End If
            ' A TIN dataset is opened from its path and must exist. A TIN layer is decoded and its
            ' Dataset is taken. Any other type stops the run with an error.
            If m_value.DataType.Name = ETS_Constants.GP_DTTin Then
                If m_pGPUtilities.Exists(m_value) = True Then
                    pDataset = m_pGPUtilities.OpenDataset(m_value)
                    pTIN = pDataset
                Else
                    message.AddError(2, String.Concat(pParam.Name, " - This tool supports only Esri TIN as an input."))
                    Exit Sub
                End If
            ElseIf m_value.DataType.Name = ETS_Constants.GP_DTTinLayer Then
                pLyr = m_pGPUtilities.DecodeLayer(m_value)
                pTIN = pLyr.Dataset
            Else
                message.AddError(2, String.Concat(pParam.Name, " - This tool supports only Esri TIN as an input."))
                Exit Sub
            End If

            'param 3
            pParam = m_paramvalues.Element(2)
            m_value = pParam.Value
            If TypeOf m_value Is IGPVariable Then
                m_value = m_pGPUtilities.UnpackGPValue(m_value)
            End If
            ' The output path text is kept here because the existence messages and the volume
            ' calculator both use it as the output name.
            strErrorMess = m_value.GetAsText()
            Dim pEnv As IGeoProcessorSettings
            pEnv = envMgr
            ' An existing output is deleted and reported as a warning only when the overwrite
            ' environment setting is on; otherwise the run stops with an error.
            If m_pGPUtilities.Exists(m_value) = True Then
                If pEnv.OverwriteOutput = True Then
                    message.AddWarning(strErrorMess & " already exist! get OVERWRITTEN")
                    m_pGPUtilities.Delete(m_value)
                Else
                    message.AddError(2, strErrorMess & " already exist!")
                    Exit Sub
                End If
            End If

            'param 4
            pParam = m_paramvalues.Element(3)
            m_value = pParam.Value
            If TypeOf m_value Is IGPVariable Then
                m_value = m_pGPUtilities.UnpackGPValue(m_value)
            End If
            ' The vertical-factor field name is passed to the calculator as text.
            pField = m_value.GetAsText()

            'param 5
            pParam = m_paramvalues.Element(4)
            m_value = pParam.Value
            If TypeOf m_value Is IGPVariable Then
                m_value = m_pGPUtilities.UnpackGPValue(m_value)
            End If
            If m_value.IsEmpty Then
                pBase = 0
            Else
                ' The text is converted to Double implicitly, so text that is not numeric throws
                ' and is reported by the Catch at the end.
                pBase = m_value.GetAsText()
            End If

            '##########################################################################################################################################
            'Execute
            '##########################################################################################################################################
#Region "Extension Execute"

            ' The run stops, with tool status False_Execute and no message added, unless twice
            ' entry 5 plus entries 2 and 9 of SecondaryIndexes add up to exactly 10.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bToolStatus = ArcGisHelpers.ET_SetToolStatus("False_Execute")
                Exit Sub
            End If

            ' The run needs the 3D Analyst extension; without it the same status is set and the
            ' run returns without a message.
            If LookupTables2.ET_DoIHaveThis(LookupTables2.ET_DoIHave3DAnalyst()) = False Then
                ArcGisHelpers.ET_SetToolStatus("False_Execute")
                Exit Sub
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Declare local variables
            Dim strStepTitle As String
            Dim strMessage As String
            Dim strTitle As String
            Dim bLogOnlyToFile As Boolean

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            '2. Cal Sub-routine

            strStepTitle = "Calculate volume"
            strTitle = ""
            strMessage = DisplayName
            bLogOnlyToFile = True
            ' The file-only log entry records which tool started.
            LogFile.ET_WriteLogEntry(strTitle, strMessage, bLogOnlyToFile)

            ' The calculator returns the new feature class, or Nothing on failure; that return
            ' value is the only sign of success the tool checks.
            pOutFC = TinVolumeCalculator.ETS_VolumeOfPolygonsEsriTin(pInFC, pTIN, strErrorMess, pBase, pField, strStepTitle)

            ' On failure, a severity-2 error is added, followed by two log entries: the first is
            ' written only to the file, the second is not limited to the file.
            If (pOutFC Is Nothing) = True Then
                message.AddError(2, String.Concat("Failure of ", DisplayName, strStepTitle))
                strMessage = String.Concat(ArcGisHelpers.ET_GetVerString(), " Failure of ", strStepTitle)
                strTitle = DisplayName
                bLogOnlyToFile = True
                LogFile.ET_WriteLogEntry(strMessage, strTitle, bLogOnlyToFile)
                strMessage = "Failure"
                strTitle = "Tool"
                bLogOnlyToFile = False
                LogFile.ET_WriteLogEntry(strMessage, strTitle, bLogOnlyToFile)
                Exit Sub
            Else
                ' Success is logged the same two ways, once to the file and once more widely.
                strMessage = "Successful"
                strTitle = DisplayName
                bLogOnlyToFile = True
                LogFile.ET_WriteLogEntry(strMessage, strTitle, bLogOnlyToFile)

                strMessage = "Successful"
                strTitle = "Tool"
                bLogOnlyToFile = False
                LogFile.ET_WriteLogEntry(strMessage, strTitle, bLogOnlyToFile)
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
#End Region '(Extension) Execute

        Catch
            ' Any exception thrown during execution, including a failed base conversion, becomes
            ' one error message that carries Err.Description.
            message.AddError(2, String.Concat(DisplayName, " failed with EXCEPTION problem", Err.Description))
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Factory that returns a new, independent tool instance with its own GPUtilities and cleared
    ''' fields.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXVolumeOfPolygonsEsriTIN()
    End Function
End Class
End Namespace
