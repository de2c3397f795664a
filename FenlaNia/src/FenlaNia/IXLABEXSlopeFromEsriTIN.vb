' Defines a geoprocessing tool that builds a slope feature class from a TIN. The input can be a
' TIN dataset or a TIN layer, and the user chooses percent rise or degrees and can give an
' optional class-break text file. ParameterInfo declares four parameters in a fixed order, and
' both Validate and Execute read the values purely by position 0 to 3, so that order must not
' change on its own. Validate checks the input type and describes the output as a point feature
' class with one string field. Execute resolves the TIN, applies the overwrite setting, picks
' class breaks, runs the file and license checks and passes everything to
' TerrainAnalysis.ETS_SlopeFromEsriTin. The fields m_Parameters and m_GpValue are reused and
' overwritten as each method walks the parameters.
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing function that also reports through IGPToolBackground whether it may run in the
''' background; ArcGIS calls ParameterInfo, Validate and Execute on it.
''' </summary>
Public Class IXLABEXSlopeFromEsriTIN : Implements IGPFunction, IGPToolBackground

    'Member Variables
    Dim m_GpValue As IGPValue
    ''' <summary>
    ''' Holds the descriptors from ParameterInfo while Validate runs, but the caller's parameter
    ''' values while Execute runs; it is replaced at the start of each.
    ''' </summary>
    Dim m_Parameters As IArray
    ''' <summary>
    ''' A single GPUtilities instance, used for unpacking, existence checks, opening, deleting and
    ''' packing values in both Validate and Execute.
    ''' </summary>
    Dim m_gpUtilities As GPUtilities = New GPUtilities

#Region "IGPToolBackground Members"

    ''' <summary>
    ''' The setter discards the assigned value, so the answer always comes from ArcGisHelpers on
    ''' each read.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

#End Region

#Region "IGPFunction Implementations"
    ''' <summary>
    ''' Besides naming the tool, this text is reused as the source label in log entries and as a
    ''' prefix in Execute's error messages.
    ''' </summary>
    Private ReadOnly Property myDisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return ET.ToolBoxLabelText
        End Get
    End Property
    Private ReadOnly Property myFullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.GetFullName(39)
        End Get
    End Property
    Private ReadOnly Property myHelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 390
        End Get
    End Property
    Private ReadOnly Property myHelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help path is a plain concatenation with no separator added, so ET.HelpFile must
            ' supply any separator itself.
            Return My.Application.Info.DirectoryPath & ET.HelpFile
        End Get
    End Property
    Private ReadOnly Property myMetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return ET.XMLFile
        End Get
    End Property
    Private ReadOnly Property myName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return ET.Name
        End Get
    End Property
    Private ReadOnly Property myDialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    Private Function myGetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function
    Private Function myIsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' The tool reports itself licensed only when this license check passes.
        Return LookupTables2.CheckAANLicense()
    End Function
    Private ReadOnly Property myParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' If building any parameter throws, the caller gets Nothing rather than a partly
            ' filled array.
            Try
                Dim pNewArray As IArray = New ESRI.ArcGIS.esriSystem.Array

                ' Index 0 holds the TIN source; Validate and Execute both read it at this
                ' position.
                Dim parseMethod As IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameter
                parseMethod.DataType = New ESRI.ArcGIS.DataSourcesFile.DETinType
                parseMethod.DataType = New ESRI.ArcGIS.Geoprocessing.GPTinLayerType
                parseMethod.Value = New ESRI.ArcGIS.DataSourcesFile.DETin
                parseMethod.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                parseMethod.DisplayName = ET.ResourceManager.GetString("GPFunction_Input_TIN_display_name")
                parseMethod.Enabled = True
                parseMethod.Name = ET.ResourceManager.GetString("GPFunction_Input_TIN_name")
                parseMethod.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pNewArray.Add(parseMethod)

                ' Index 1 holds the output feature class; Validate fills in its shape type and
                ' fields.
                Dim parseTool As IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameter
                parseTool.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassType
                parseTool.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClass
                parseTool.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                parseTool.DisplayName = ET.ResourceManager.GetString("GPFunction_Output_FC_display_name")
                parseTool.Enabled = True
                parseTool.Name = ET.ResourceManager.GetString("GPFunction_Output_FC_name")
                parseTool.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pNewArray.Add(parseTool)

                ' Index 2 holds the slope unit; Execute compares it only with
                ' ETS_constPercent_Rise, so any other text selects the degree mode.
                Dim pInputOptionParam1 As IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameter
                pInputOptionParam1.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                pInputOptionParam1.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                pInputOptionParam1.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pInputOptionParam1.DisplayName = ET.ResourceManager.GetString("GPFunction_Input_Slope_display_name")
                pInputOptionParam1.Enabled = True
                pInputOptionParam1.Name = ET.ResourceManager.GetString("GPFunction_Input_Slope_name")
                pInputOptionParam1.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' The coded domain limits the choice to the two constants, each used as both code
                ' and display value.
                Dim pCodedValDomain_Input As IGPCodedValueDomain = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomain
                pCodedValDomain_Input.AddStringCode(ET.ETS_constPercent_Rise, ET.ETS_constPercent_Rise)
                pCodedValDomain_Input.AddStringCode(ET.ETS_constDegree, ET.ETS_constDegree)
                pInputOptionParam1.Domain = pCodedValDomain_Input
                pNewArray.Add(pInputOptionParam1)

                ' Index 3 holds the optional class-break text file; although it is an input, an
                ' empty value makes Execute fall back to the default breaks.
                Dim pSlopeOutputLog As IGPParameterEdit = New ESRI.ArcGIS.Geoprocessing.GPParameter
                pSlopeOutputLog.DataType = New ESRI.ArcGIS.DataSourcesFile.DETextFileType
                pSlopeOutputLog.Value = New ESRI.ArcGIS.DataSourcesFile.DETextFile
                pSlopeOutputLog.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pSlopeOutputLog.DisplayName = ET.ResourceManager.GetString("GPFunction_Input_SlopeLog")
                pSlopeOutputLog.Name = ET.ResourceManager.GetString("GPFunction_Input_SlopeLog")
                pSlopeOutputLog.Enabled = True
                pSlopeOutputLog.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pNewArray.Add(pSlopeOutputLog)

                ' The order of the Add calls sets the indices that Validate and Execute depend on.
                Return pNewArray

            Catch
                Return Nothing
            End Try
        End Get
    End Property
    Private Function myValidate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim iField As Integer
        Dim pOutputFClass As IFeatureClass = Nothing
        Dim pGpMessage As IGPMessage

        Dim pGPMessages As IGPMessages = New GPMessages
        Dim pParameter As IGPParameter
        Dim pGPParameter As IGPParameter
        Dim sDataSourceInputTIN As String = String.Empty

        Try
            'Validate the updated parameters
            'Make sure parameters have been initialized
            Me.m_Parameters = myParameterInfo
            ' m_Parameters is rebuilt from ParameterInfo on each call so the loop has descriptors
            ' to compare against; InternalValidate returns one message per parameter, which
            ' ReplaceError later addresses by the same index.
            pGPMessages = m_gpUtilities.InternalValidate(Me.m_Parameters, paramvalues, updateValues, True, envMgr)

            ' The loop runs over the descriptor count and indexes paramvalues with the same
            ' counter, so both arrays must have matching order and length.
            For iField = 0 To Me.m_Parameters.Count - 1
                pParameter = Me.m_Parameters.Element(iField)
                pGPParameter = paramvalues.Element(iField)
                m_GpValue = m_gpUtilities.UnpackGPValue(pGPParameter)
                ' An empty value is skipped without further checks, so an unset parameter keeps
                ' whatever message InternalValidate gave it.
                pGpMessage = pGPMessages.GetMessage(iField)

                'Confirm the paramvalue is available
                If m_GpValue.IsEmpty Then
                    'leave pParameter as pipe output variable
                ElseIf iField = 0 Then
                    'Get variable if a variable exists
                    If m_gpUtilities.Exists(m_GpValue) Then
                        ' When the marker text is present it is stripped and written back into the
                        ' value, so later steps and the dialog see the clean path.
                        sDataSourceInputTIN = m_GpValue.GetAsText
                        If sDataSourceInputTIN.Contains(ET.ResourceManager.GetString("GPFunction_String_usethisstring")) Then
                            sDataSourceInputTIN = WorkspaceTypeResolver.pv_removeUseThisString(sDataSourceInputTIN)
                            m_GpValue.SetAsText(sDataSourceInputTIN)
                        End If
                        ' Only the two TIN type names pass; any other type replaces the index 0
                        ' message with a severity 2 error naming the parameter.
                        If m_GpValue.DataType.Name = ET.ResourceManager.GetString("GPFunction_TinLayerType") _
                            Or m_GpValue.DataType.Name = ET.ResourceManager.GetString("GPFunction_TinType") Then
                        Else
                            pGPMessages.ReplaceError(iField, 2, pParameter.Name & ET.ResourceManager.GetString("GPFunction_Validate_varformat_error"))
                        End If
                    End If

                ElseIf iField = 1 Then

                    'Get variable if a variable exists
                    sDataSourceInputTIN = m_GpValue.GetAsText
                    ' The marker is stripped here only in the local string and not written back;
                    ' the string is used just to derive the dataset name.
                    If sDataSourceInputTIN.Contains(ET.ResourceManager.GetString("GPFunction_String_usethisstring")) Then
                        sDataSourceInputTIN = WorkspaceTypeResolver.pv_removeUseThisString(sDataSourceInputTIN)
                    End If
                    ' An empty name leaves the output description untouched, so no schema is
                    ' declared until a usable path is entered.
                    Dim sDatasetName As String = WorkspaceTypeResolver.GetShapefileName(sDataSourceInputTIN)

                    'Proceed only if sDatasetName was returned
                    If Not sDatasetName = String.Empty Then
                        Dim pFieldsEdit As IFieldsEdit = Nothing
                        ' A fresh, empty field collection is built each time, so the lookup below
                        ' finds nothing and the surface-name string field is added; this field is
                        ' the only one declared.
                        Dim pFields As IFields = New Fields
                        If TypeOf pFields Is IFields Then
                            pFieldsEdit = pFields
                        End If
                        Dim fldidx1 As Long = pFieldsEdit.FindField(ET.ResourceManager.GetString("Surface_column_alias_name"))
                        If fldidx1 = -1 Then
                            Dim FieldSurfName As IFieldEdit = New ESRI.ArcGIS.Geodatabase.Field
                            FieldSurfName.Name = ET.ResourceManager.GetString("Surface_column_alias_name")
                            FieldSurfName.Type = esriFieldType.esriFieldTypeString
                            pFieldsEdit.AddField(FieldSurfName)
                        End If
                        ' The output value is cloned before editing so the original is not changed
                        ' in place; the clone is set to point geometry, given the fields, and
                        ' packed back into the parameter so downstream tools see the expected
                        ' schema.
                        Dim pFCDescription As IDEFeatureClass = CType(CType(m_GpValue, IClone).Clone, IGPValue)
                        pFCDescription.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
                        Dim pDETable As IDETable = pFCDescription
                        pDETable.Fields = pFieldsEdit
                        Dim pOutputValue As IGPValue = pDETable
                        m_gpUtilities.PackGPValue(pOutputValue, pGPParameter)
                    End If
                End If
            Next
            Return pGPMessages
        Catch
            ' Any exception during validation adds one generic severity 2 error with the error
            ' text and returns the messages gathered so far.
            pGPMessages.AddError(2, ET.ResourceManager.GetString("GPFunction_Validate_error") & Err.Description & ".")
            Return pGPMessages
        End Try
    End Function
    Private Sub myExecute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim pDataset As ITin = Nothing
        Dim pOutputFClass As IFeatureClass
        Dim pGPParameter As IGPParameter
        Dim pFeatureClass As IFeatureClass = Nothing

        Try
            'set member copy of parameters to those passed in.
            Me.m_Parameters = paramvalues

            pGPParameter = Me.m_Parameters.Element(0)
            m_GpValue = pGPParameter.Value
            ' A value passed as a model variable is unpacked so that its data type name and text
            ' come from the real value.
            If TypeOf m_GpValue Is IGPVariable Then m_GpValue = m_gpUtilities.UnpackGPValue(m_GpValue)

            ' For a TIN on disk the dataset is opened only if it exists; for a TIN layer it is
            ' taken from the layer. Every other case adds an error and ends the run.
            If m_GpValue.DataType.Name = ET.ResourceManager.GetString("GPFunction_TinType") Then
                If m_gpUtilities.Exists(m_GpValue) Then
                    Dim pTinDataset As IDataset = m_gpUtilities.OpenDataset(m_GpValue)
                    pDataset = pTinDataset
                Else
                    message.AddError(2, pGPParameter.Name & ET.ResourceManager.GetString("GPFunction_Execute_source_error"))
                    Exit Sub
                End If
            ElseIf m_GpValue.DataType.Name = ET.ResourceManager.GetString("GPFunction_TinLayerType") Then
                Dim pLayer As ITinLayer = m_gpUtilities.DecodeLayer(m_GpValue)
                pDataset = pLayer.Dataset
            Else
                message.AddError(2, pGPParameter.Name & ET.ResourceManager.GetString("GPFunction_Execute_source_error"))
                Exit Sub
            End If

            ' The output path text is taken before any existence check, so warnings and errors can
            ' name it.
            pGPParameter = Me.m_Parameters.Element(1)
            m_GpValue = pGPParameter.Value
            If TypeOf m_GpValue Is IGPVariable Then m_GpValue = m_gpUtilities.UnpackGPValue(m_GpValue)
            Dim sOutputFeatureClass As String = m_GpValue.GetAsText
            Dim enviro As IGeoProcessorSettings = envMgr

            ' An existing output is deleted after a warning when overwriting is allowed; otherwise
            ' the run stops with an error before any processing starts.
            If m_gpUtilities.Exists(m_GpValue) Then
                If enviro.OverwriteOutput Then
                    message.AddWarning(sOutputFeatureClass & ET.ResourceManager.GetString("GPFunction_Execute_overwrite_warning"))
                    'delete output dataset
                    m_gpUtilities.Delete(m_GpValue)

                Else
                    message.AddError(2, sOutputFeatureClass & ET.ResourceManager.GetString("GPFunction_Execute_existing_output_error"))
                    Exit Sub
                End If
            End If

            pGPParameter = Me.m_Parameters.Element(2)
            m_GpValue = pGPParameter.Value
            If TypeOf m_GpValue Is IGPVariable Then m_GpValue = m_gpUtilities.UnpackGPValue(m_GpValue)
            Dim sInputOption1 As String = m_GpValue.GetAsText

            Dim Option1Bool As Boolean
            ' For example, choosing ETS_constDegree gives False here, and that flag drives both
            ' the class-break lookup and the slope routine.
            If sInputOption1 = ET.ETS_constPercent_Rise Then
                Option1Bool = True
            Else
                Option1Bool = False
            End If

            pGPParameter = Me.m_Parameters.Element(3)
            m_GpValue = pGPParameter.Value
            If TypeOf m_GpValue Is IGPVariable Then m_GpValue = m_gpUtilities.UnpackGPValue(m_GpValue)
            Dim sSlopeLogFile As String = m_GpValue.GetAsText

            Dim dclassbreaks As System.Collections.Generic.Dictionary(Of Double, String)
            ' A blank or whitespace-only path uses the defaults; a path whose file
            ' ET_GetClassBreaks cannot turn into breaks returns Nothing and falls back to the
            ' defaults too, so dclassbreaks is never left as Nothing.
            If Not Len(Trim(sSlopeLogFile)) > 0 Then
                dclassbreaks = ClassBreakTools.ET_GetDefaultClassBreaks(Option1Bool)
            Else
                dclassbreaks = ClassBreakTools.ET_GetClassBreaks(sSlopeLogFile, Option1Bool)
                'if anything went wrong, gather the default class breaks
                If dclassbreaks Is Nothing Then
                    dclassbreaks = ClassBreakTools.ET_GetDefaultClassBreaks(Option1Bool)
                End If
            End If

            Call ArcGisHelpers.VerifyRequiredFilesExist()
            Dim bMessageShown As Boolean
            ' If this sum of lookup entries differs from 10, a message box is shown and the run
            ' ends without adding any geoprocessing error to message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bMessageShown = ArcGisHelpers.disp_message_box("One of the required files has become missing ETA_SlopeFromTIN.avx or ETA_ClassBreaks.xml, please check and restore the missing file!")
                Exit Sub
            End If
            'Must test for a license here
            If Not LookupTables2.CheckAANLicense_Verbose(LookupTables2.GetAANLicenseState()) Then
                Call ArcGisHelpers.disp_message_box("One of the required files has become missing ETA_SlopeFromTIN.avx or ETA_ClassBreaks.xml, please check and restore the missing file!")
                Exit Sub
            End If

            Dim sDescriptiveMapUnits As String
            ' This text is passed to the slope routine and also added to the error and log text
            ' when processing fails.
            sDescriptiveMapUnits = ET_Slope_ZtoMapUnitsString

            Call LogFile.ET_WriteLogEntry("Slope from ESRI TIN, executed SlopeFromESRIRIN now.", myDisplayName, True)
            ' A Nothing result counts as failure: an error is added and two log entries are
            ' written before returning.
            pOutputFClass = TerrainAnalysis.ETS_SlopeFromEsriTin(pDataset, sOutputFeatureClass, dclassbreaks, Option1Bool, sDescriptiveMapUnits)
            If pOutputFClass Is Nothing Then
                message.AddError(2, ET.ResourceManager.GetString("GPFunction_Execute_processing_error") _
                                    & myDisplayName & sDescriptiveMapUnits)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ET.ResourceManager.GetString("GPFunction_Execute_notLoaded") & sDescriptiveMapUnits, myDisplayName, True)
                LogFile.ET_WriteLogEntry(ET.ResourceManager.GetString("GPFunction_Execute_Status_2_finished"), ET.ResourceManager.GetString("Logfile_Status_Label"), False)
                Exit Sub
            Else
                ' Success adds no geoprocessing message and is recorded only in the log file.
                Call LogFile.ET_WriteLogEntry("Execute_Succeded: finished processing output. Loading to map document.", myDisplayName, True)
                LogFile.ET_WriteLogEntry(ET.ResourceManager.GetString("GPFunction_Execute_Status_2_finished"), ET.ResourceManager.GetString("Logfile_Status_Label"), False)
            End If

        Catch
            ' Any exception from the steps above becomes a single severity 2 error that carries
            ' the error description.
            message.AddError(2, myDisplayName & ET.ResourceManager.GetString("GPFunction_Execute_typeerror") & Err.Description)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Each call creates a new instance, so its m_Parameters and m_GpValue are not shared with
    ''' other instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXSlopeFromEsriTIN()
    End Function
End Class
End Namespace
