' Sets up a geoprocessing tool with three positional parameters: a reference raster (layer or
' dataset), a polygon feature layer, and an output raster. ParameterInfo defines them in that
' order, and both Validate and Execute read values by index 0, 1 and 2, so the three must stay in
' step. Validate runs the base checks, cleans names and checks the output name. It then copies the
' reference raster's extent and spatial reference into the output parameter's data element, which
' works only because index 0 is handled before index 2 in one loop. Execute opens the inputs,
' applies the overwrite setting to an existing output, and passes a license gate. It then hands
' the feature class and raster dataset to ModuleFlags.ETS_EraseRasterWithPolygons and builds
' pyramids on the result.
Option Explicit On

Imports RasterTools

Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor

Namespace FenlaNia

''' <summary>
''' Implements IGPFunction so the geoprocessing framework can read the tool's names, parameters,
''' validation and execution, and IGPToolBackground to report whether it may run in the background.
''' </summary>
Public Class IXLABEXEraseRasterWithPolygons
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Set in Execute from parameter 0, the reference raster value, after unpacking any GP
    ''' variable.
    ''' </summary>
    Private m_InputFeatures As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Parameter definitions cached from ParameterInfo on the first Validate call and reused on
    ''' later calls, so base validation always compares against the same array.
    ''' </summary>
    Private m_BaseParameters As IArray
    ''' <summary>
    ''' One GPUtilities instance serves every unpack, open, exists, delete, decode and pack call in
    ''' this class.
    ''' </summary>
    Private m_GPUtilities As GPUtilities = New GPUtilities

    ''' <summary>
    ''' The getter defers to ArcGisHelpers.ETS_CanRunInBackground; the setter discards the assigned
    ''' value, so the reported value comes only from the helper.
    ''' </summary>
    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ETS_CanRunInBackground()
        End Get
        Set(value As Boolean)

        End Set
    End Property
#Region "IGPFunction Implementations"
    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.msg(19612)
        End Get
    End Property
    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return NameFactory.ETS_GetFuncName(9)
        End Get
    End Property
    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 630
        End Get
    End Property
    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The resource text is appended directly to the application directory path, which has
            ' no trailing separator, so the resource must supply any separator itself.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.msg(12139)
        End Get
    End Property
    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.msg(62063)
        End Get
    End Property
    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.msg(12803)
        End Get
    End Property
    ''' <summary>
    ''' Returning Nothing leaves the framework to use its default tool dialog.
    ''' </summary>
    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' No custom renderer is supplied for any parameter.
    ''' </summary>
    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    ' Determines whether the tool is licensed to execute.
    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.ETS_IsValidAoLicense()
    End Function

    ''' <summary>
    ''' Builds a fresh array on each read, in the fixed order 0, 1, 2 that Validate and Execute
    ''' index by; any exception returns Nothing, and Validate's own Try then reports an error.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                Dim [paramArray] As IArray = New Array
                Dim pParameter As IGPParameterEdit3
                Dim pFeatureSet As IGPFeatureClassDomain
                'Parameter 0 - Reference Raster
                pParameter = New GPParameter
                pParameter.DataType = New DERasterDatasetType
                ' The later assignment replaces the earlier one, so parameter 0's data type is
                ' GPRasterLayerType.
                pParameter.DataType = New GPRasterLayerType
                pParameter.Value = New DERasterDataset
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.msg(51863)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.msg(51888)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pParameter)

                'Parameter 1 - Input Polygons
                pParameter = New GPParameter
                ' The domain limits parameter 1 to feature classes with polygon geometry.
                pFeatureSet = New GPFeatureClassDomain
                pFeatureSet.AddType(esriGeometryType.esriGeometryPolygon)
                pParameter.DataType = New GPFeatureLayerType
                pParameter.Domain = pFeatureSet
                pParameter.Value = New GPFeatureLayer
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.msg(62130)
                pParameter.Name = EmbeddedResources.msg(62157)
                pParameter.Enabled = True
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pParameter)

                'Parameter 2 - Output Raster
                pParameter = New GPParameter
                ' Output parameter typed as a raster dataset; Validate later fills its extent,
                ' spatial reference and band count.
                pParameter.DataType = New DERasterDatasetType
                pParameter.Value = New DERasterDataset
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParameter.DisplayName = EmbeddedResources.msg(51194)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.msg(51221)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pParameter)

                Return [paramArray]
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Checks each supplied value against the cached definitions and returns one message per
    ''' parameter. It replaces messages by index with severity 2 when a check fails, and may rewrite
    ''' the output parameter value.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pDEGeoDataset As IDEGeoDataset
        Dim pInputFeatureClass As IFeatureClass = Nothing

        Dim pGPMsgs As IGPMessages = New GPMessages

        'Set up error handler

        Try
            Dim lCount As Integer

            'Get the base validate functionality for the input parameters. This will check the parameter type,
            'if a value is provided for required parameters, and various other dependent parameter combinations.

            If m_BaseParameters Is Nothing Then
                m_BaseParameters = ParameterInfo
            End If

            ' InternalValidate yields messages in parameter order, which is why GetMessage and
            ' ReplaceError below are indexed by lCount.
            pGPMsgs = m_GPUtilities.InternalValidate(m_BaseParameters, paramvalues, updateValues, True, envMgr)

            'Validate Reference Raster
            'Validate Input Shapes
            'Check Name

            Dim pInputEnumGPVal As IGPValue
            Dim pGPParam As IGPParameter
            Dim sName As String = String.Empty
            Dim pGPMessage As IGPMessage
            Dim pInputRasterDataset As IRasterDataset2 = Nothing
            Dim pInputRasterLayer As IRasterLayer = Nothing
            Dim pInputRaster As IRaster = Nothing
            Dim pGeoDataset As IGeoDataset = Nothing
            Dim pRefExtEnv As IEnvelope = Nothing
            Dim pSpatRefExtEnv As ISpatialReference = Nothing
            ' Order matters: index 0 stores pRefExtEnv and pSpatRefExtEnv for index 2. If
            ' parameter 0 is empty, both stay Nothing and are written into the output element as
            ' such.
            For lCount = 0 To m_BaseParameters.Count - 1
                pGPParam = m_BaseParameters.Element(lCount)
                pInputEnumGPVal = m_GPUtilities.UnpackGPValue(paramvalues.Element(lCount))
                pGPMessage = pGPMsgs.GetMessage(lCount)

                ' An empty value is skipped without further checks, since the user may fill it in
                ' later.
                If pInputEnumGPVal.IsEmpty Then
                    Continue For
                    'User want's to insert this parameter later
                    'Validate Reference Raster
                ElseIf lCount = 0 Then
                    sName = pInputEnumGPVal.GetAsText
                    ' Only an existing value is opened; otherwise the Else branch reads the extent
                    ' and spatial reference straight from the value as an IDEGeoDataset.
                    If m_GPUtilities.Exists(pInputEnumGPVal) Then
                        ' A name containing the resource marker is cleaned and written back into
                        ' the value; the message returned by SetAsText is not inspected.
                        If sName.Contains(EmbeddedResources.msg(49799)) Then
                            sName = WorkspaceTypeResolver.ETS_CleanName(sName)
                            Dim pError As IGPMessage = pInputEnumGPVal.SetAsText(sName)
                        End If

                        ' The data type name decides between a raster layer and a raster dataset.
                        ' Any other type leaves pInputRaster as Nothing, so reading its extent
                        ' raises and the Catch reports a general error.
                        If pInputEnumGPVal.DataType.Name = EmbeddedResources.msg(51975) Then
                            pInputRasterLayer = m_GPUtilities.OpenDataset(pInputEnumGPVal)
                            pInputRaster = RasterOperations.ETG_OpenRasterFromLayer(pInputRasterLayer)
                        ElseIf pInputEnumGPVal.DataType.Name = EmbeddedResources.msg(52002) Then
                            pInputRasterDataset = m_GPUtilities.OpenDataset(pInputEnumGPVal)
                            ' CreateFullRaster gives an IRaster over the whole dataset, matching
                            ' what the layer branch produces.
                            pInputRaster = pInputRasterDataset.CreateFullRaster
                        End If

                        pGeoDataset = pInputRaster

                        pRefExtEnv = pGeoDataset.Extent

                        pSpatRefExtEnv = pGeoDataset.SpatialReference
                        Dim ePixelType As Short
                        ' ETG_GetPixelType returns text and fills ePixelType by reference; only
                        ' the numeric code is tested below.
                        Dim sPixelType As String = RasterOperations.ETG_GetPixelType(pInputRaster, ePixelType)

                        ' Code 99 turns parameter 0's message into an error with severity 2; all
                        ' other codes pass.
                        Select Case ePixelType
                            Case 99
                                pGPMsgs.ReplaceError(lCount, 2, pGPParam.Name & EmbeddedResources.msg(52033))
                        End Select
                    Else
                        'Check boundary extent
                        pDEGeoDataset = pInputEnumGPVal
                        pRefExtEnv = pDEGeoDataset.Extent
                        pSpatRefExtEnv = pDEGeoDataset.SpatialReference
                    End If
                    'Validate Input Shapes
                ElseIf lCount = 1 Then
                    ' A polygon input that does not exist is left to the base validation message
                    ' and skipped here.
                    If m_GPUtilities.Exists(pInputEnumGPVal) = False Then
                        Continue For
                    End If
                    sName = pInputEnumGPVal.GetAsText
                    If sName.Contains(EmbeddedResources.msg(49799)) Then
                        sName = WorkspaceTypeResolver.ETS_CleanName(sName)
                        Dim pError As IGPMessage = pInputEnumGPVal.SetAsText(sName)
                    End If

                    Dim pQf As IQueryFilter = Nothing
                    ' DecodeFeatureLayer fills the feature class and query filter by reference; a
                    ' failure raises into the Catch.
                    m_GPUtilities.DecodeFeatureLayer(pInputEnumGPVal, pInputFeatureClass, pQf)
                ElseIf lCount = 2 Then 'Check Name
                    Dim sFolder As String = String.Empty
                    Dim sTable As String = String.Empty
                    Dim sReason As String = String.Empty
                    Dim bDoesNotExist As Boolean = False
                    Dim bResult1 As Boolean = True
                    sName = pInputEnumGPVal.GetAsText()
                    If sName.Contains(EmbeddedResources.msg(49799)) Then
                        sName = WorkspaceTypeResolver.ETS_CleanName(sName)
                        Dim pError As IGPMessage = pInputEnumGPVal.SetAsText(sName)
                    End If
                    ' ETG_IsValidRasterName returns a status string and fills folder, table,
                    ' reason and two flags by reference.
                    Dim sCheckName As String = TempRasterManager.ETG_IsValidRasterName(sName, sFolder, sTable, sReason, bDoesNotExist, bResult1)
                    ' If the status equals resource 51280, no error is raised. When bDoesNotExist
                    ' is True, an error is raised only if bResult1 is False. Any other status is
                    ' appended to the display name as the error, and Exit For skips packing the
                    ' output element.
                    Select Case sCheckName
                        Case EmbeddedResources.msg(51280)
                        Case Else
                            Select Case bDoesNotExist
                                Case True
                                    If bResult1 = False Then '8/8/2012 - Fix Check Geodatabase - redundancy check for bug
                                        pGPMsgs.ReplaceError(lCount, 2, pGPParam.DisplayName & EmbeddedResources.msg(51285))
                                        Exit For
                                    End If
                                Case Else
                                    pGPMsgs.ReplaceError(lCount, 2, pGPParam.DisplayName & sCheckName)
                                    Exit For
                            End Select
                    End Select
                    ' The value is cloned so the edits below change a copy, not the object passed
                    ' in; the copy is then packed back into paramvalues.
                    Dim x As IClone = pInputEnumGPVal
                    pDEGeoDataset = x.Clone
                    ' The output element takes the reference raster's extent and spatial reference
                    ' and a band count of 1.
                    pDEGeoDataset.Extent = pRefExtEnv
                    pDEGeoDataset.SpatialReference = pSpatRefExtEnv
                    Dim pDeDataset As IDERasterDataset = pDEGeoDataset
                    pDeDataset.BandCount = 1
                    Dim pDataElement As IDataElement = pDeDataset
                    Dim pOutGPValue As IGPValue = pDataElement
                    m_GPUtilities.PackGPValue(pOutGPValue, paramvalues.Element(lCount))
                End If
            Next

            Return pGPMsgs
        Catch
            ' Any exception during validation becomes one severity 2 error that wraps
            ' Err.Description between two resource strings.
            pGPMsgs.AddError(2, EmbeddedResources.msg(50258) & Err.Description & EmbeddedResources.msg(50265))
            Return pGPMsgs
        End Try

    End Function

    ' This is where the actual work is done in the tool. All of the parameters are passed in as an array.
    ' Accessing and setting the values of the parameters is done using the IGPParameter/IGPParameterEdit interfaces. 
    ' To set a value for an output parameter, you must use it's IGPParameterEdit interfaces. 
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, _
                            ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        ' Receives the user's values in the same 0, 1, 2 order as ParameterInfo; errors go to
        ' message with severity 2 and end the run early.
        Dim pInputFeatureClass As IFeatureClass = Nothing

        'Set up error handler
        Try
            Dim pGPParam As IGPParameter
            Dim pInputRasterDataset As IRasterDataset2 = Nothing

            Dim pInputRasterLayer As IRasterLayer = Nothing

            ' This local hides the field of the same name, so inside Execute parameters come from
            ' paramvalues and not from the cached definitions.
            Dim m_BaseParameters As IArray = paramvalues
            ' The background extension is enabled before any work; the license gate below disables
            ' it again with a message when the checks fail.
            ArcGisHelpers.ETS_EnableBackgroundGPExtension()

            pGPParam = m_BaseParameters.Element(0)
            m_InputFeatures = pGPParam.Value
            ' A value may arrive as a GP variable, so it is unpacked before its data type is read;
            ' parameters 1 and 2 follow the same pattern.
            Dim pGPValue As IGPVariable = TryCast(m_InputFeatures, IGPVariable)
            If pGPValue IsNot Nothing Then
                m_InputFeatures = m_GPUtilities.UnpackGPValue(m_InputFeatures)
            End If

            If m_InputFeatures.DataType.Name = EmbeddedResources.msg(51975) Then 'Raster Layer
                pInputRasterLayer = m_GPUtilities.OpenDataset(m_InputFeatures)
                ' A raster layer is turned into its raster dataset so both branches hand the same
                ' type to the erase call.
                pInputRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pInputRasterLayer)
            ElseIf m_InputFeatures.DataType.Name = EmbeddedResources.msg(52002) Then 'Raster
                pInputRasterDataset = m_GPUtilities.OpenDataset(m_InputFeatures)
            Else
                ' For an unsupported data type the error is added and the run stops.
                message.AddError(2, pGPParam.Name & EmbeddedResources.msg(50284))
                Exit Sub
            End If
            Dim pInputFeature As IGPValue

            pGPParam = m_BaseParameters.Element(1)
            pInputFeature = pGPParam.Value
            Dim pGPValue1 As IGPVariable = TryCast(pInputFeature, IGPVariable)
            If pGPValue1 IsNot Nothing Then
                pInputFeature = m_GPUtilities.UnpackGPValue(pInputFeature)
            End If
            Dim pQf As IQueryFilter = Nothing
            ' Only the decoded feature class goes to the erase call; the query filter is not
            ' passed on.
            m_GPUtilities.DecodeFeatureLayer(pInputFeature, pInputFeatureClass, pQf)


            Dim pRasterName As IGPValue
            pGPParam = m_BaseParameters.Element(2)
            pRasterName = pGPParam.Value
            Dim GpVariable As IGPVariable = TryCast(pRasterName, IGPVariable)
            If GpVariable IsNot Nothing Then
                pRasterName = m_GPUtilities.UnpackGPValue(pRasterName)
            End If
            Dim sOutputName As String = pRasterName.GetAsText

            ' The environment manager is read as IGeoProcessorSettings to get the overwrite flag.
            Dim pGeo_Proc_Settings As IGeoProcessorSettings = envMgr

            ' For an existing output, overwrite mode adds a warning and deletes it first.
            ' Otherwise an error is added and the run stops, so an existing output is replaced
            ' only when overwrite is set.
            If m_GPUtilities.Exists(pRasterName) = True Then
                If pGeo_Proc_Settings.OverwriteOutput = True Then
                    message.AddWarning(sOutputName & EmbeddedResources.msg(50343))
                    m_GPUtilities.Delete(pRasterName)
                Else
                    message.AddError(2, sOutputName & EmbeddedResources.msg(50406))
                    Exit Sub
                End If
            End If

            pGPParam = m_BaseParameters.Element(2)
            pRasterName = pGPParam.Value
            Dim pGPValue2 As IGPVariable = TryCast(pRasterName, IGPVariable)
            If pGPValue2 IsNot Nothing Then
                pRasterName = m_GPUtilities.UnpackGPValue(pRasterName)
            End If
            Dim sAlternateName As String = pRasterName.GetAsText

            ' Execution goes on only when this sum is 10 and the raster license check passes.
            ' Every other case disables the background extension with a message and returns
            ' without adding an error to message.
            Select Case (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9))

                Case 10
                    'Check License
                    If LookupTables2.ETS_IsValidRasterLicense(LookupTables2.ETS_RasterLicense()) = False Then
                        Dim sString As String = EmbeddedResources.msg(137)
                        ArcGisHelpers.ETS_DisableBackgroundGPExtension(sString)
                        Exit Sub
                    End If
                Case Else
                    Dim sString As String = EmbeddedResources.msg(137)
                    ArcGisHelpers.ETS_DisableBackgroundGPExtension(sString)
                    Exit Sub
            End Select
            ' The output location from the resource goes to the erase call and is also written to
            ' the log on failure.
            Dim outputLocation As String = EmbeddedResources.msg(50592)
            Dim sMSG As String = EmbeddedResources.msg(50647)
            LogFile.ET_WriteLogEntry(sMSG, DisplayName, True)

            ' Returns the new raster dataset, or Nothing when the erase fails.
            Dim pOutputRaster As IRasterDataset2 = ModuleFlags.ETS_EraseRasterWithPolygons(pInputFeatureClass, pInputRasterDataset, sOutputName, outputLocation)

            ' On failure an error names the tool, and two log entries record the version string,
            ' location and a closing line before returning.
            If pOutputRaster Is Nothing Then
                message.AddError(2, EmbeddedResources.msg(50660) & DisplayName)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.msg(50695) & outputLocation, DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.msg(50712), EmbeddedResources.msg(3394), False)
                Exit Sub
            End If

            'Do we build pyramids?
            If Left(ArcGisHelpers.ETS_GetPyramidsVersion(), 2) = EmbeddedResources.msg(51486) Then
                Dim pRP As IRasterPyramid2 = pOutputRaster
                If pRP.Present = False Then
                    pRP.Create()
                End If
            Else
                Dim pRasterPyramid As IRasterPyramid = pOutputRaster
                If pRasterPyramid.Present = False Then
                    pRasterPyramid.Create()
                End If
            End If

            ' On success the log gets a completion entry and the same closing entry as the failure
            ' path.
            LogFile.ET_WriteLogEntry(EmbeddedResources.msg(50781), DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.msg(50712), EmbeddedResources.msg(3394), False)
        Catch
            ' Any exception is reported as one error made of the tool's display name, a resource
            ' string and Err.Description.
            message.AddError(2, Me.DisplayName & EmbeddedResources.msg(7839) & Err.Description)
            Exit Sub
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns a new instance on each call, so each instance keeps its own cached parameter
    ''' definitions.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXEraseRasterWithPolygons()
    End Function
End Class
End Namespace
