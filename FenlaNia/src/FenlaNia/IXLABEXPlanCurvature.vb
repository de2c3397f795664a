' Defines a geoprocessing tool that takes an input raster (a layer or a dataset) and produces an
' output raster dataset. ParameterInfo builds the two parameter definitions, and Validate caches
' them. Validate then checks the input in the first pass of its loop and the output in the second,
' because the output check reuses the extent and spatial reference the input check left behind.
' Execute opens the input, deals with an existing output, runs two license checks, creates the
' output dataset through ETG_CreateDataset, builds its pyramids and writes log entries. The shared
' IXLABEXTool factory hands out new instances.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXPlanCurvature
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch value shared by Validate and Execute, holding whichever parameter value is being
    ''' processed at the moment.
    ''' </summary>
    Private m_GPValue As IGPValue
    ''' <summary>
    ''' Parameter definitions cached by the first Validate call on this instance; it stays Nothing
    ''' until then.
    ''' </summary>
    Private m_paramvarient As IArray
    ''' <summary>
    ''' One utilities object per instance, used to unpack and pack values, open and delete datasets,
    ''' and run system validation.
    ''' </summary>
    Private m_gp As GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass()

    ''' <summary>
    ''' The getter passes through whatever ArcGisHelpers reports, and the setter throws away the
    ''' value it is given.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IsBackgroundProcessing()
        End Get
        Set(value As Boolean)

        End Set
    End Property

#Region "IGPFunction Members"

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetSTR(39097)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.GetATool(70), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 850
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetSTR(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetSTR(62950)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetSTR(15663) ' 'ET_PlanCurvature'
        End Get
    End Property

    ''' <summary>
    ''' Returning Nothing leaves the framework to build its default parameter dialog.
    ''' </summary>
    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.Is3dSafeLicensed()
    End Function

    ''' <summary>
    ''' Builds a new array on each call, with the input at index 0 and the output at index 1.
    ''' Validate and Execute both read parameters by these indexes.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements IGPFunction.ParameterInfo
        Get
            ' This function defines the input and output parameters of this function
            Try

                Dim pParamarray As IArray = New ESRI.ArcGIS.esriSystem.Array()
                Dim pRasterParamEdit As IGPParameterEdit

                ' First parameter - Input raster
                pRasterParamEdit = New ESRI.ArcGIS.Geoprocessing.GPParameter()
                pRasterParamEdit.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType()
                ' This assignment replaces the dataset type set on the line above, so the input
                ' parameter ends up typed as a raster layer.
                pRasterParamEdit.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerType()
                pRasterParamEdit.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset()
                pRasterParamEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pRasterParamEdit.DisplayName = EmbeddedResources.GetSTR(62444)  'Input raster
                pRasterParamEdit.Enabled = True
                pRasterParamEdit.Name = EmbeddedResources.GetSTR(51888)
                pRasterParamEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamarray.Add(pRasterParamEdit)


                ' second parameter - output raster
                pRasterParamEdit = New ESRI.ArcGIS.Geoprocessing.GPParameter()
                pRasterParamEdit.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType()
                pRasterParamEdit.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset()
                pRasterParamEdit.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pRasterParamEdit.DisplayName = EmbeddedResources.GetSTR(51194)   ' Output raster
                pRasterParamEdit.Enabled = True
                pRasterParamEdit.Name = EmbeddedResources.GetSTR(51221)
                pRasterParamEdit.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamarray.Add(pRasterParamEdit)

                ' return the parameters
                IGPFunction_ParameterInfo = pParamarray
            Catch
                ' If any step above throws, the caller gets Nothing instead of a partial array. A
                ' first Validate would then cache Nothing and fail on Count inside its own Catch.
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the framework's own messages, with the entry for parameter j replaced wherever a
    ''' custom check fails. Values are written back into paramvalues only for a valid output name.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        ' This function performs validation on all the parameters to make sure they are in the correct format/type
        Dim j As Integer
        Dim pDeGeoDataset As IDEGeoDataset
        Dim pDataset As IDataset = Nothing ' IDataset
        Dim pEnvelope As IEnvelope = Nothing ' Envelope corresponding to input raster file

        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference = Nothing 'SpatialReference of the input layer
        Dim pMsg As IGPMessage
        Dim pMsgs As IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessages()
        Dim pParam As IGPParameter
        Dim pInRaster As IRaster
        Dim pInRasterDataset As IRasterDataset2 = Nothing
        Dim pInRasterLayer As IRasterLayer = Nothing
        Dim pInFeatureClass As IFeatureClass = Nothing
        Dim sPixelType As String = [String].Empty

        Dim strPixelType As String
        Dim lPixelType As Short

        Try
            ' If first time, copy parameter information and create a variable
            ' value object which will later store the parameter values entered by the user
            ' See ESRI ArcGIS Help topic "Using a variable parameter to store the values for successive tools"
            If m_paramvarient Is Nothing Then
                ' ParameterInfo builds a new array on each call. Caching it lets every later
                ' Validate call reuse the same parameter definitions.
                m_paramvarient = Me.IGPFunction_ParameterInfo
            End If

            ' get the messages from the system validation
            pMsgs = m_gp.InternalValidate(m_paramvarient, paramvalues, updateValues, True, envMgr)

            ' Loop through every parameter is the parameter array and do validation
            For j = 0 To m_paramvarient.Count - 1
                pParam = CType(m_paramvarient.Element(j), IGPParameter)
                ' A parameter value may arrive wrapped in a variable, so it is unpacked before its
                ' text or data type is read.
                m_GPValue = m_gp.UnpackGPValue(paramvalues.Element(j))
                pMsg = pMsgs.GetMessage(j)

                ' Empty parameters are skipped. If the input is empty, pEnvelope and
                ' pSpatialReference stay Nothing, and a valid output is then packed with those
                ' Nothing values.
                If Not m_GPValue.IsEmpty Then
                    If j = 0 Then ' check first parameter = input raster dataset
                        Dim Layername As String = m_GPValue.GetAsText()
                        If m_gp.Exists(m_GPValue) Then
                            ' Text that contains the resource marker is cut down with ET_Left and
                            ' written back, so the dataset opened below matches the trimmed name.
                            If Layername.Contains(EmbeddedResources.GetSTR(49799)) Then
                                Layername = WorkspaceTypeResolver.ET_Left(Layername)
                                m_GPValue.SetAsText(Layername)
                            End If
                            ' A raster layer is turned into a raster through its layer, and a
                            ' raster dataset through CreateFullRaster. Any other type gets an
                            ' error, and GoTo skips straight to the next parameter.
                            Select Case (m_GPValue.DataType.Name)
                                Case EmbeddedResources.GetSTR(51975) ' Raster
                                    pInRasterLayer = m_gp.OpenDataset(m_GPValue)
                                    pInRaster = RasterOperations.ETG_OpenRasterFromLayer(pInRasterLayer)
                                Case EmbeddedResources.GetSTR(52002)  'RasterDataset
                                    pInRasterDataset = m_gp.OpenDataset(m_GPValue)
                                    pInRaster = pInRasterDataset.CreateFullRaster
                                Case Else
                                    pMsgs.ReplaceError(j, 2, pParam.Name & EmbeddedResources.GetSTR(50284))
                                    GoTo CreateOutput
                            End Select
                            ' Extent and spatial reference are kept in locals that outlive this
                            ' pass, so the output pass (j = 1) can copy them onto the output data
                            ' element.
                            pGeoDataset = pInRaster
                            pEnvelope = pGeoDataset.Extent
                            pSpatialReference = pGeoDataset.SpatialReference
                            strPixelType = RasterOperations.ETG_GetPixelType(pInRaster, lPixelType)
                            ' Pixel type codes of 9 or less, or exactly 99, replace this
                            ' parameter's message with an error. Validation still goes on to the
                            ' output parameter afterwards.
                            If lPixelType <= 9 Or lPixelType = 99 Then
                                pMsgs.ReplaceError(j, 2, pParam.Name & EmbeddedResources.GetSTR(59665)) ' PixelType Integer
                            End If
                        Else ' setting first parameter to a Dataset
                            ' A value that does not exist yet is treated as a geodataset data
                            ' element, and its declared extent and spatial reference are used in
                            ' place of those of an opened raster.
                            pDeGeoDataset = m_GPValue
                            pEnvelope = pDeGeoDataset.Extent
                            pSpatialReference = pDeGeoDataset.SpatialReference
                        End If
                    ElseIf j = 1 Then ' check the output raster
                        Dim outName As String = [String].Empty
                        Dim outWorkspace As String = [String].Empty
                        Dim outRaster As String = [String].Empty
                        Dim pathchanged As Boolean = False ' set when the path was changed
                        Dim Reportstring As String = m_GPValue.GetAsText()
                        ' The same marker trimming as for the input is applied. The message
                        ' returned by SetAsText is not inspected.
                        If Reportstring.Contains(EmbeddedResources.GetSTR(49799)) Then
                            Reportstring = WorkspaceTypeResolver.ET_Left(Reportstring)
                            Dim msg As IGPMessage = m_GPValue.SetAsText(Reportstring)
                        End If
                        Dim bextendedWorkspaceCheck = True ' do extended check for workspace
                        ' The call returns a status string and fills in the workspace, raster and
                        ' name parts. A match with resource 51280 counts as a valid name, and any
                        ' other text is appended to the parameter's display name as the error.
                        Dim validName As String = TempRasterManager.ETG_IsValidRasterName(Reportstring, outWorkspace, outRaster, outName, pathchanged, bextendedWorkspaceCheck)
                        If validName = EmbeddedResources.GetSTR(51280) Then
                            If pathchanged Then
                                ' If the validity check leaves bextendedWorkspaceCheck True, the
                                ' changed path is accepted without an error and nothing is packed
                                ' back. Otherwise the path-changed error is set.
                                If bextendedWorkspaceCheck = True Then
                                    GoTo CreateOutput
                                End If
                                pMsgs.ReplaceError(j, 2, pParam.DisplayName & EmbeddedResources.GetSTR(51285)) '51285 path changed
                            Else
                                ' The value is cloned before it is changed. Only the packed clone
                                ' reaches paramvalues, and it carries the input's extent, its
                                ' spatial reference and one band, so later tools can see the
                                ' output's schema.
                                Dim newDataElement As IClone = m_GPValue
                                pDeGeoDataset = newDataElement.Clone
                                pDeGeoDataset.Extent = pEnvelope
                                pDeGeoDataset.SpatialReference = pSpatialReference
                                Dim pRasterDataset As IDERasterDataset = pDeGeoDataset
                                pRasterDataset.BandCount = 1
                                Dim pDataElement As IDataElement = pRasterDataset
                                Dim pGPValue As IGPValue = pDataElement
                                m_gp.PackGPValue(pGPValue, paramvalues.Element(j))
                            End If
                        Else
                            pMsgs.ReplaceError(j, 2, pParam.DisplayName & validName)
                        End If
                    End If
                End If
CreateOutput:
                Next

        Catch ex As Exception
            ' Any exception ends validation. The messages collected so far are returned with one
            ' extra error that carries Err.Description.
            pMsgs.AddError(2, EmbeddedResources.GetSTR(50258) & Err.Description & EmbeddedResources.GetSTR(50265))
            Return pMsgs
        End Try
            Return pMsgs
    End Function

    ''' <summary>
    ''' The steps run in a fixed order: open the input, resolve the output name and any overwrite,
    ''' check licenses, create the output, build pyramids, then log. Each failure adds an error or
    ''' shows a message and leaves the Sub before the later steps run.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim pGPParam As IGPParameter  ' parameter object
        Dim pInRasterDataset As IRasterDataset2 = Nothing
        Dim InputRasterLayer As IRasterLayer = Nothing


        Try
            ' Set the empty variable value as the paramvalue which will be returned to the user in GUI
            Dim m_paramvarient As IArray = paramvalues

            ' Initialize the time keeping and get start time
            ArcGisHelpers.Is3dSafeRuntimeStartTimer()

            ' get parameters as variables
            pGPParam = paramvalues.Element(0)
            ' Reads the parameter's Value directly and unpacks it only when it is a variable.
            ' Validate, by contrast, always calls UnpackGPValue.
            m_GPValue = pGPParam.Value
            If TypeOf m_GPValue Is IGPVariable Then
                m_GPValue = m_gp.UnpackGPValue(m_GPValue)
            End If
            ' For any other data type an error is added and the run ends.
            Select Case (m_GPValue.DataType.Name)
                Case EmbeddedResources.GetSTR(51975) ' Raster
                    InputRasterLayer = m_gp.OpenDataset(m_GPValue)
                    ' A raster layer is resolved to its underlying dataset, so both branches end
                    ' with pInRasterDataset set for ETG_CreateDataset.
                    pInRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(InputRasterLayer)
                Case EmbeddedResources.GetSTR(52002)  'RasterDataset
                    pInRasterDataset = m_gp.OpenDataset(m_GPValue)
                Case Else
                    message.AddError(2, pGPParam.Name & EmbeddedResources.GetSTR(50284))
                    Exit Sub
            End Select

            ' get output path and File
            pGPParam = paramvalues.Element(1)
            m_GPValue = pGPParam.Value
            If TypeOf m_GPValue Is IGPVariable Then
                m_GPValue = m_gp.UnpackGPValue(m_GPValue)
            End If

            Dim pOutFileName As String
            pOutFileName = m_GPValue.GetAsText()

            ' Check for overwriting the output data (as defined by user in options)
            Dim pGPEnviroment As ESRI.ArcGIS.Geoprocessing.IGeoProcessorSettings = envMgr
            ' With OverwriteOutput set, the existing output is deleted before creation and a
            ' warning is added. Otherwise an error is added and the run ends.
            If m_gp.Exists(m_GPValue) Then
                If pGPEnviroment.OverwriteOutput Then
                    message.AddWarning(pOutFileName & EmbeddedResources.GetSTR(50343))
                    m_gp.Delete(m_GPValue)
                Else
                    message.AddError(2, pOutFileName & EmbeddedResources.GetSTR(50406)) ' "Output file already exists! Use 'Overwrite' option to overwrite output file" )
                    Exit Sub
                End If
            End If

            ' check license
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)) <> 10 Then
                ArcGisHelpers.ShowMessage(EmbeddedResources.GetSTR(137))
                Exit Sub
            End If

            ' A second license check stops the run in the same way, through ShowMessage, so
            ' neither license failure appears in the tool's messages.
            If Not LookupTables2.CheckSpatialAnalystLicense(LookupTables2.GeodatabaseExtension) = True Then
                ArcGisHelpers.ShowMessage(EmbeddedResources.GetSTR(137))
                Exit Sub
            End If
            ' =====================================================================================================
            '          'START TOOL CODE HERE
            ' =====================================================================================================
            Dim pOutFilePath As String = EmbeddedResources.GetSTR(50592)

            ' Log entry
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetSTR(50647), Me.IGPFunction_DisplayName, True)

            Dim ptrOutRaster As IRasterDataset2 ' output raster
            ' parse the outputFile
            ptrOutRaster = ModuleFlags.ETG_CreateDataset(pInRasterDataset, pOutFileName, EmbeddedResources.GetSTR(62997), pOutFilePath)
            ' On failure, an error is added and two log entries are written, the first headed by
            ' the version string, before the run ends.
            If ptrOutRaster Is Nothing Then
                message.AddError(2, EmbeddedResources.GetSTR(50660) & Me.IGPFunction_DisplayName & pOutFilePath)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString & EmbeddedResources.GetSTR(50695) & pOutFilePath, Me.IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetSTR(50712), EmbeddedResources.GetSTR(3394), False)
                Exit Sub
            End If

            ' build the pyramids if they are not present
            If Left(ArcGisHelpers.ET_GetIniValue(), 2) = EmbeddedResources.GetSTR(51486) Then
                Dim pRasterPyramid As IRasterPyramid2 = ptrOutRaster
                If Not pRasterPyramid.Present Then
                    pRasterPyramid.Create()
                End If
            Else
                Dim pRasterPyramid As IRasterPyramid = ptrOutRaster
                If Not pRasterPyramid.Present Then
                    pRasterPyramid.Create()
                End If
            End If

            ' The closing pair of log entries is written only on success. The failure path above
            ' writes its own pair.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetSTR(50781), Me.IGPFunction_DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetSTR(50712), EmbeddedResources.GetSTR(3394), False)

        Catch ex As Exception
            ' Any exception, including a failed cast of the output to a pyramid interface, becomes
            ' one error made of the display name and Err.Description. No closing log entries are
            ' written.
            message.AddError(2, Me.IGPFunction_DisplayName & EmbeddedResources.GetSTR(7839) & Err.Description)
            Exit Sub
            End Try
    End Sub

#End Region
    ''' <summary>
    ''' Returns a fresh instance on each call, so every instance keeps its own parameter cache and
    ''' scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXPlanCurvature()
    End Function
End Class
End Namespace
