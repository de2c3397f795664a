' Defines a geoprocessing tool that takes an input raster, given as a layer or a dataset at index
' 0, and an output raster path at index 1, and builds the output with
' ModuleFlags2.FlowDirectionD8. Validate builds the parameter definitions once, checks the input's
' pixel type and the output name, and copies the input's extent and spatial reference into a
' single-band description of the output. Execute rereads both values, deals with an existing
' output according to the overwrite setting, runs the computation, adds pyramids and writes log
' entries. Both Validate and Execute overwrite the field pGPValue, so it holds whichever value was
' unpacked last. All user-facing text comes from EmbeddedResources by number.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXFlowDirectionD8
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Scratch value shared by Validate and Execute; each parameter step unpacks into it, so it is
    ''' only meaningful right after it is set.
    ''' </summary>
    Private pGPValue As IGPValue
    ''' <summary>
    ''' Validate fills this with the parameter definitions only when it is Nothing.
    ''' </summary>
    Private pParameters As IArray
    ''' <summary>
    ''' Created in the constructor and used for validating, unpacking, packing, opening, checking
    ''' and deleting parameter values.
    ''' </summary>
    Private m_gpUtilities As GPUtilities
    Public Sub New()
        m_gpUtilities = New GPUtilities
    End Sub
    Public Property CanRunInBackground As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' Read from ArcGisHelpers on every get, so a change made through
            ' RefreshRunInBackground in Execute shows up on the next read.
            CanRunInBackground = ArcGisHelpers.GetRunInBackground()
        End Get
        Set(value As Boolean)

            '** Do nothing
            '   Present for compatibility with ESRI.ArcGIS.Geoprocessing.IGPToolBackground
        End Set

    End Property

    Private ReadOnly Property DisplayName As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            DisplayName = EmbeddedResources.GetString(42249)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName As IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            IGPFunction_FullName = CType(NameFactory.CreateToolName(82), IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            IGPFunction_HelpContext = 1020
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The application directory and the resource string are joined as they are, with no
            ' separator added between them.
            IGPFunction_HelpFile = MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            IGPFunction_MetadataFile = EmbeddedResources.GetString(54613)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            IGPFunction_Name = EmbeddedResources.GetString(42908)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID As UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            IGPFunction_DialogCLSID = Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer

        IGPFunction_GetRenderer = Nothing

    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed

        ' Licensing is decided entirely by LookupTables2.IsLicensed.
        IGPFunction_IsLicensed = LookupTables2.IsLicensed()

    End Function

    Private ReadOnly Property ParameterInfo As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                ' A new array is built on every get, so each caller receives its own definitions.
                ' The order is fixed: input surface at index 0 and output raster at index 1, and
                ' Validate and Execute read values by those positions.
                Dim LAC_Parameter As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim LAC_Param As IGPParameterEdit

                '   Processing Surface 
                LAC_Param = New GPParameter
                LAC_Param.DataType = New DERasterDatasetType
                LAC_Param.DataType = New GPRasterLayerType
                LAC_Param.Value = New DERasterDataset
                LAC_Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                LAC_Param.DisplayName = EmbeddedResources.GetString(53671)
                LAC_Param.Enabled = True
                LAC_Param.Name = EmbeddedResources.GetString(51888)
                LAC_Param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                LAC_Parameter.Add(LAC_Param)

                '   Output Flow Direction  Raster
                LAC_Param = New GPParameter
                LAC_Param.DataType = New DERasterDatasetType
                ' An empty raster dataset element; Validate later clones the user's value and
                ' fills in the extent, spatial reference and band count.
                LAC_Param.Value = New DERasterDataset
                LAC_Param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                LAC_Param.DisplayName = EmbeddedResources.GetString(51194)
                LAC_Param.Enabled = True
                LAC_Param.Name = EmbeddedResources.GetString(51221)
                LAC_Param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                LAC_Parameter.Add(LAC_Param)

                '   Final Assignments
                ParameterInfo = LAC_Parameter

            Catch ex As Exception
                ' On any failure this returns Nothing. Validate then keeps its field empty, so
                ' pParameters.Count throws, the catch there reports an error, and the next
                ' Validate call tries again.
                ParameterInfo = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's standard checks first and then adds tool-specific errors per parameter.
    ''' Parameter 0 must be read before parameter 1, because its extent and spatial reference are
    ''' carried in locals to the output description. Any exception becomes a single generic error.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim ERR_Returned As String = String.Empty
        Dim LAV_Parameter_ID As Integer

        Dim LAV_Messages As IGPMessages = New GPMessages
        Dim LAV_Message As IGPMessage

        Dim LAV_Parameter As IGPParameter
        Dim LAV_ObjectParam As IGPParameter

        Dim LAV_IN_Raster As IRaster = Nothing
        Dim LAV_IN_DEDataset As IDEGeoDataset
        Dim LAV_IN_RasterDatasets As IRasterDataset2 = Nothing
        Dim LAV_IN_RasterLayer As IRasterLayer = Nothing

        Dim LAV_IN_Dataset As IDataset = Nothing

        Dim LAV_IN_GeoDataset As IGeoDataset
        Dim LAV_IN_Extent As IEnvelope = Nothing
        Dim LAV_SpatialReference As ISpatialReference = Nothing

        Dim LAV_IO_FeatureClass As IFeatureClass = Nothing

        Dim LAV_Pixel_Type As Short

        Dim LAV_IN_Raster_Name As String
        Dim LAV_Path_Name As String
        Dim LAV_Default_Path As String
        Dim LAV_File_Name As String
        Dim LAV_Workspace_Type As String
        Dim LAV_Valid_Name As String
        Dim LAB_Valid_File_Name As Boolean
        Dim LAB_Flag_Value As Boolean
        Dim LAV_Clone As ESRI.ArcGIS.esriSystem.IClone
        Dim LAV_OUT_DERasterDataset As IDERasterDataset
        Dim LAV_OUT_DataElement As IDataElement
        Dim LAV_OUT_GPValue As IGPValue

        Try

            ' The definitions are built once and kept in the field for later Validate calls;
            ' Execute uses a local of the same name, so it never replaces them.
            If pParameters Is Nothing Then

                pParameters = CType(ParameterInfo, IArray)

            End If

            ' The per-parameter checks below read and replace the message at the same index as the
            ' parameter.
            LAV_Messages = m_gpUtilities.InternalValidate(pParameters, paramvalues, updateValues, True, envMgr)

            ' Runs 0 then 1. An Exit For in the output branch ends validation early, and the
            ' messages gathered so far are returned.
            For LAV_Parameter_ID = 0 To pParameters.Count - 1

                LAV_Parameter = CType(pParameters.Element(LAV_Parameter_ID), IGPParameter)
                LAV_ObjectParam = CType(paramvalues.Element(LAV_Parameter_ID), IGPParameter)

                pGPValue = m_gpUtilities.UnpackGPValue(LAV_ObjectParam)

                LAV_Message = LAV_Messages.GetMessage(LAV_Parameter_ID)

                ' Empty values get no tool-specific checks. If the input is empty, the extent and
                ' spatial reference stay Nothing and are copied to the output as Nothing.
                If Not pGPValue.IsEmpty Then

                    Select Case LAV_Parameter_ID

                        Case 0

                            LAV_IN_Raster_Name = pGPValue.GetAsText

                            If m_gpUtilities.Exists(pGPValue) Then

                                ' When the text contains this resource string, RemoveQuotes cleans
                                ' it and the cleaned text is written back into the value.
                                If LAV_IN_Raster_Name.Contains(EmbeddedResources.GetString(49799)) Then

                                    LAV_IN_Raster_Name = WorkspaceTypeResolver.RemoveQuotes(LAV_IN_Raster_Name)

                                    Dim LAV_Extra_Message As IGPMessage = pGPValue.SetAsText(LAV_IN_Raster_Name)

                                End If

                                ' The data type name decides whether the value opens as a raster
                                ' layer or as a raster dataset. If neither name matches,
                                ' LAV_IN_Raster stays Nothing, the Extent read throws, and the
                                ' outer catch reports the generic error.
                                Select Case pGPValue.DataType.Name

                                    Case EmbeddedResources.GetString(51975)

                                        LAV_IN_RasterLayer = m_gpUtilities.OpenDataset(pGPValue)
                                        LAV_IN_Raster = RasterOperations.ETG_OpenRasterFromLayer(LAV_IN_RasterLayer)

                                    Case EmbeddedResources.GetString(52002)

                                        LAV_IN_RasterDatasets = m_gpUtilities.OpenDataset(pGPValue)
                                        LAV_IN_Raster = LAV_IN_RasterDatasets.CreateFullRaster

                                End Select

                                LAV_IN_GeoDataset = CType(LAV_IN_Raster, IGeoDataset)
                                LAV_IN_Extent = LAV_IN_GeoDataset.Extent
                                LAV_SpatialReference = LAV_IN_GeoDataset.SpatialReference

                                ERR_Returned = RasterOperations.ETG_GetPixelType(LAV_IN_Raster, LAV_Pixel_Type)

                                ' Pixel type codes 0 through 4 and exactly 99 pass. For example, 5
                                ' replaces this parameter's message with an error, while 99 does
                                ' not.
                                If LAV_Pixel_Type > 4 And LAV_Pixel_Type <> 99 Then

                                    '   Only Low Res Pixel Types are OK
                                    LAV_Messages.ReplaceError(LAV_Parameter_ID, 2, LAV_Parameter.Name & EmbeddedResources.GetString(53704))

                                End If


                            Else

                                ' When Exists reports false, nothing is opened; the extent and
                                ' spatial reference are read from the value itself as a data
                                ' element.
                                LAV_IN_DEDataset = CType(pGPValue, IDEGeoDataset)

                                LAV_IN_Extent = LAV_IN_DEDataset.Extent
                                LAV_SpatialReference = LAV_IN_DEDataset.SpatialReference

                            End If


                        Case 1

                            ' Reset on each pass because these locals go to ETG_IsValidRasterName
                            ' and must not carry values from an earlier call.
                            LAV_Default_Path = String.Empty
                            LAV_File_Name = String.Empty
                            LAV_Workspace_Type = String.Empty
                            LAB_Valid_File_Name = False

                            LAV_Path_Name = pGPValue.GetAsText

                            If LAV_Path_Name.Contains(EmbeddedResources.GetString(49799)) Then

                                LAV_Path_Name = WorkspaceTypeResolver.RemoveQuotes(LAV_Path_Name)
                                Dim LAV_Extra_Message As IGPMessage = pGPValue.SetAsText(LAV_Path_Name)

                            End If

                            ' Starts True before the call; the checks below read it after the
                            ' call.
                            LAB_Flag_Value = True
                            LAV_Valid_Name = TempRasterManager.ETG_IsValidRasterName(LAV_Path_Name, LAV_Default_Path, LAV_File_Name, LAV_Workspace_Type, LAB_Valid_File_Name, LAB_Flag_Value)

                            ' When the returned text equals this resource string, the name checks
                            ' are skipped and the output description is built straight away.
                            If LAV_Valid_Name <> EmbeddedResources.GetString(51280) Then    '   String Compare

                                If LAB_Valid_File_Name Then

                                    If Not LAB_Flag_Value Then
                                        LAV_Messages.ReplaceError(LAV_Parameter_ID, 2, LAV_Parameter.DisplayName & EmbeddedResources.GetString(51285))
                                        ' Leaves the loop, so the output description below is not
                                        ' packed for an invalid name.
                                        Exit For
                                    End If

                                Else
                                    LAV_Messages.ReplaceError(LAV_Parameter_ID, 2, LAV_Parameter.DisplayName & LAV_Valid_Name)
                                    Exit For
                                End If

                            End If

                            '   Set Output Dataset for ArcCatalog and ModelBuilder
                            LAV_Clone = CType(pGPValue, ESRI.ArcGIS.esriSystem.IClone)
                            ' The clone is edited so the parameter's value changes only when
                            ' PackGPValue stores the copy.
                            LAV_IN_DEDataset = CType(LAV_Clone.Clone, IDEGeoDataset)

                            ' Takes the extent and spatial reference captured while handling
                            ' parameter 0.
                            LAV_IN_DEDataset.Extent = LAV_IN_Extent
                            LAV_IN_DEDataset.SpatialReference = LAV_SpatialReference
                            LAV_OUT_DERasterDataset = CType(LAV_IN_DEDataset, IDERasterDataset)
                            ' The output is described as one band whatever the input's band count
                            ' is.
                            LAV_OUT_DERasterDataset.BandCount = 1
                            LAV_OUT_DataElement = CType(LAV_OUT_DERasterDataset, IDataElement)
                            LAV_OUT_GPValue = CType(LAV_OUT_DataElement, IGPValue)
                            ' Writes the described output back into the parameter from
                            ' paramvalues, where other tools and dialogs can read it before the
                            ' tool runs.
                            m_gpUtilities.PackGPValue(LAV_OUT_GPValue, LAV_ObjectParam)

                    End Select
                End If

            Next LAV_Parameter_ID

            IGPFunction_Validate = LAV_Messages


        Catch ex As Exception
            ' Any exception in validation ends up here as one error that includes Err.Description,
            ' and the messages gathered so far are still returned.
            LAV_Messages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            IGPFunction_Validate = LAV_Messages
        End Try

    End Function

    ''' <summary>
    ''' Reads the input and output values in order, stops with an error or a log entry at the first
    ''' failed check, and only then computes the surface. Every failure path leaves the method with
    ''' Exit Sub instead of throwing, and unexpected exceptions become a single error.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        '   Process Arguments
        Dim LAV_Layer As IRasterLayer = Nothing
        Dim LAV_IN_Raster_Dataset As IRasterDataset2 = Nothing
        Dim LAV_OUT_Raster_Dataset As IRasterDataset2
        Dim LAV_Parameter As IGPParameter

        Dim LAV_Message As String
        Dim LAV_Calling_Name As String
        Dim LAS_Success As Boolean

        Try

            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pParameters As IArray = paramvalues
            '    Surface 
            ArcGisHelpers.RefreshRunInBackground()

            ' Index 0 is the input surface, following the order set in ParameterInfo.
            LAV_Parameter = CType(pParameters.Element(0), IGPParameter)
            pGPValue = LAV_Parameter.Value

            If TypeOf pGPValue Is IGPVariable Then

                '   An IGPVariable is defined as a parameter that has been chained
                '   to the output of a previously executed tool in ModelBuilder
                pGPValue = m_gpUtilities.UnpackGPValue(pGPValue)

            End If

            ' Any data type other than a layer or a dataset adds an error and ends the run.
            Select Case pGPValue.DataType.Name

                Case EmbeddedResources.GetString(51975)

                    LAV_Layer = m_gpUtilities.OpenDataset(pGPValue)
                    LAV_IN_Raster_Dataset = RasterOperations.ETG_RasterDatasetFromLayer(LAV_Layer)

                Case EmbeddedResources.GetString(52002)

                    LAV_IN_Raster_Dataset = m_gpUtilities.OpenDataset(pGPValue)

                Case Else

                    ' Other data types cannot be opened as a raster here, so the run ends before
                    ' the output is touched.
                    message.AddError(2, LAV_Parameter.Name & EmbeddedResources.GetString(50284))
                    Exit Sub

            End Select

            '   Design Surface
            LAV_Parameter = CType(pParameters.Element(1), IGPParameter)
            pGPValue = LAV_Parameter.Value

            Dim LAV_GPVariable As IGPVariable
            LAV_GPVariable = TryCast(pGPValue, IGPVariable)

            If LAV_GPVariable IsNot Nothing Then

                '   An IGPVariable is defined as a parameter that has been chained
                '   to the output of a previously executed tool in ModelBuilder
                pGPValue = m_gpUtilities.UnpackGPValue(pGPValue)

            End If
            ' This text is used both in the existing-output messages and as the name passed to
            ' FlowDirectionD8.
            Dim LAV_Design_Surface As String = pGPValue.GetAsText

            Dim LAV_GeoProc_Settings As IGeoProcessorSettings
            ' The environment manager is cast to read the OverwriteOutput setting.
            LAV_GeoProc_Settings = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted with a warning when overwriting is on. Otherwise the
            ' run ends with an error before anything is computed.
            If m_gpUtilities.Exists(pGPValue) Then

                If LAV_GeoProc_Settings.OverwriteOutput Then

                    message.AddWarning(LAV_Design_Surface & EmbeddedResources.GetString(50343))
                    m_gpUtilities.Delete(pGPValue)

                Else
                    message.AddError(2, LAV_Design_Surface & EmbeddedResources.GetString(50406))
                    Exit Sub

                End If
            End If

            ' The run continues only when twice element 5 plus elements 2 and 9 of
            ' SecondaryIndexes sums to 10. Otherwise it logs a failed operation and ends without
            ' adding to message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then

                LAS_Success = ArcGisHelpers.LogOperationFailed(EmbeddedResources.GetString(137))
                Exit Sub

            End If

            ' Without the extension returned by GetRequiredExtension, the run is logged as failed
            ' and ends, again without adding to message.
            If Not LookupTables2.IsExtensionAvailable(LookupTables2.GetRequiredExtension()) Then

                '   Extension is needed for GP tool
                LAS_Success = ArcGisHelpers.LogOperationFailed(EmbeddedResources.GetString(137))             '   Log Failed Operation
                Exit Sub

            Else

                '   Create a New Surface
                Dim LAV_Pixel_Type As String = EmbeddedResources.GetString(50592)

                LAV_Message = EmbeddedResources.GetString(50647)
                LAV_Calling_Name = DisplayName
                LogFile.ET_WriteLogEntry(LAV_Message, LAV_Calling_Name, True)

                LAV_OUT_Raster_Dataset = ModuleFlags2.FlowDirectionD8(LAV_IN_Raster_Dataset, LAV_Design_Surface, LAV_Pixel_Type)

                ' A Nothing result adds an error, writes a failure log entry, then writes the same
                ' closing pair of entries as the success path, and ends.
                If LAV_OUT_Raster_Dataset Is Nothing Then

                    message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & LAV_Pixel_Type)
                    LAV_Message = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & LAV_Pixel_Type
                    LAV_Calling_Name = DisplayName
                    LAS_Success = LogFile.ET_WriteLogEntry(LAV_Message, LAV_Calling_Name, True)

                    '   Final Log File Entries
                    LAV_Message = EmbeddedResources.GetString(50712)
                    LAV_Calling_Name = EmbeddedResources.GetString(3394)

                    LAS_Success = LogFile.ET_WriteLogEntry(LAV_Message, LAV_Calling_Name, False)
                    Exit Sub

                End If

                '   Build the pyramids
                If Left(ArcGisHelpers.GetCompressionLevel(), 2) = EmbeddedResources.GetString(51486) Then

                    Dim LAV_Raster_Pyramids As IRasterPyramid2
                    LAV_Raster_Pyramids = CType(LAV_OUT_Raster_Dataset, IRasterPyramid2)

                    ' Pyramids are created only when none are present, so existing ones are kept.
                    If Not LAV_Raster_Pyramids.Present Then

                        LAV_Raster_Pyramids.Create()

                    End If

                Else

                    Dim LAV_Raster_Pyramids As IRasterPyramid

                    LAV_Raster_Pyramids = CType(LAV_OUT_Raster_Dataset, IRasterPyramid)

                    If Not LAV_Raster_Pyramids.Present Then

                        LAV_Raster_Pyramids.Create()

                    End If

                End If


                ' Logs completion, then writes the same closing entry as the failure path, with
                ' the same False flag.
                LAV_Message = EmbeddedResources.GetString(50781)
                LAV_Calling_Name = DisplayName

                LAS_Success = LogFile.ET_WriteLogEntry(LAV_Message, LAV_Calling_Name, True)
                LAV_Message = EmbeddedResources.GetString(50712)
                LAV_Calling_Name = EmbeddedResources.GetString(3394)

                '   Write current Default WorkSpace before program exit
                LAS_Success = LogFile.ET_WriteLogEntry(LAV_Message, LAV_Calling_Name, False)

            End If

        Catch ex As Exception
            ' Any exception, including one from opening a dataset or building pyramids, becomes
            ' one error made of the display name and Err.Description.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
            Exit Sub
        End Try

    End Sub

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        ' Returns a new instance on each call, so each tool gets its own fields, including its own
        ' copy of the parameter definitions and pGPValue.
        Return New IXLABEXFlowDirectionD8()
    End Function
End Class
End Namespace
