' Defines an ArcGIS geoprocessing tool that builds a cost distance raster from a point feature
' layer and a base raster, with an optional maximum distance. The framework reads ParameterInfo to
' get four parameters in a fixed order: points, base raster, output raster, distance. Validate and
' Execute both index the value array by those positions, so that order must stay in step across
' all three. Validate copies the extent and spatial reference found on the inputs onto the output
' raster description. Execute opens the inputs, deals with any existing output, calls
' ModuleFlags.ETG_CostDistanceRasterFromPtCount and builds pyramids on the result.
Option Explicit On

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Serves as both the tool definition and its background-run switch; instances are handed out by
''' the shared IXLABEXTool factory at the end of the class.
''' </summary>
Public Class IXLABEXCostDistanceRaster
    Implements IGPFunction, IGPToolBackground


    ''' <summary>
    ''' Shared scratch slot: Validate and Execute each overwrite it with every parameter value they
    ''' unpack, so it holds only the most recently read value.
    ''' </summary>
    Private m_Value As IGPValue                           'used in processing
    ''' <summary>
    ''' Parameter definitions cached by Validate on its first call and reused on later calls.
    ''' </summary>
    Private m_pParamInfo As IArray                        'used in processing
    ''' <summary>
    ''' Single utilities object used for unpacking, existence tests, opening datasets and packing
    ''' the updated output description.
    ''' </summary>
    Private m_pGPUtil As GPUtilities = New GPUtilitiesClass 'used in processing

    ''' <summary>
    ''' The setter discards whatever is assigned, so background support depends only on the helper's
    ''' answer in the getter.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IsBackgroundProcessingEnabled()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

#Region "IGPFunction Members"

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "Cost Distance Raster"
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateName(63), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 610
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help file is looked up in the directory the application runs from, not the
            ' tool's own folder.
            Return My.Application.Info.DirectoryPath & "\CostSurface.chm"
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return "IXLABEXCostDistanceRaster"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the framework to show its default parameter dialog.
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed

        'Determine if the product is licensed
        Return LookupTables2.IsToolLicensed()

    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            ' Any exception while building the definitions makes the property return Nothing
            ' instead of a partial array.
            Try
                Dim paramArr As IArray = New ArrayClass()

                ' input point featureclass
                Dim InputFeatureLayer As IGPParameterEdit = New GPParameterClass()
                Dim FCdomain As IGPFeatureClassDomain = New GPFeatureClassDomainClass
                ' Only point geometry is accepted in this domain, so the framework rejects line or
                ' polygon layers for the first parameter.
                FCdomain.AddType(esriGeometryType.esriGeometryPoint)

                With InputFeatureLayer
                    .DataType = New GPFeatureLayerTypeClass

                    .Domain = FCdomain

                    .Value = New GPFeatureLayer
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Source Data"
                    .Name = "inputfc"
                    .Enabled = True
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                paramArr.Add(InputFeatureLayer)

                'input base raster (could be point count or cost distance)
                Dim InputRasterDataset As IGPParameterEdit = New GPParameterClass()
                With InputRasterDataset
                    .DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                    .DataType = New GPRasterLayerType
                    .Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Input raster (point count or cost distance)"
                    .Enabled = True
                    .Name = "inbaseras"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                paramArr.Add(InputRasterDataset)


                ' output raster
                Dim OutputRasterDataset As IGPParameterEdit = New GPParameterClass()
                With OutputRasterDataset
                    .DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                    .Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = "Output result dataset"
                    .Enabled = True
                    .Name = "outresras"
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                paramArr.Add(OutputRasterDataset)


                'search distance
                Dim SearchDist As IGPParameterEdit = New GPParameterClass()
                With SearchDist
                    .DataType = New GPDoubleType
                    .Value = New GPDouble
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = "Maximum distance (in map units)"
                    .Enabled = True
                    .Name = "maxdistance"
                    ' Being optional, this may arrive empty; Execute then passes a distance of 0.
                    .ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                End With
                paramArr.Add(SearchDist)

                Return paramArr
            Catch ex As System.Exception
                Return Nothing
            End Try
        End Get
    End Property

    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, _
            ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate

        Dim msgs As IGPMessages = New GPMessages()
        Dim errBasic As IGPMessage
        Dim param As IGPParameter
        Dim paramvar As IGPParameter
        Dim outResDataset As IDEGeoDataset
        Dim inDataset As IDataset
        Dim outExtent As IEnvelope = Nothing
        Dim outSpatialRef As ISpatialReference = Nothing
        Dim inputFeatureClass As IFeatureClass
        Dim inputGeoset As IGeoDataset
        Dim inputRasterDataset As IRaster
        Dim pRLayer As IRasterLayer
        Dim pRDataset2 As IRasterDataset2
        Dim sDatasetName As String = String.Empty
        Dim strPixelType As String
        Dim ptB4 As Short
        Dim sPathName As String
        pRDataset2 = Nothing
        pRLayer = Nothing
        inputRasterDataset = Nothing
        inDataset = Nothing
        outExtent = Nothing
        outSpatialRef = Nothing
        inputFeatureClass = Nothing


        Try

            ' Built once and kept, so later Validate calls compare values against the same
            ' definition objects.
            If (m_pParamInfo Is Nothing) Then
                m_pParamInfo = ParameterInfo
            End If

            'call internal validate
            msgs = m_pGPUtil.InternalValidate(m_pParamInfo, paramvalues, updateValues, True, envMgr)

            Dim j As Integer

            ' Position j picks the definition, the value and its message together, which relies on
            ' all three arrays sharing the ParameterInfo order.
            For j = 0 To m_pParamInfo.Count - 1

                param = m_pParamInfo.Element(j)
                paramvar = paramvalues.Element(j)
                m_Value = m_pGPUtil.UnpackGPValue(paramvar)
                errBasic = msgs.GetMessage(j)

                ' Empty values are skipped entirely, so an empty input contributes no extent or
                ' spatial reference.
                If Not m_Value.IsEmpty Then
                    Select Case j

                        Case 0      'input point layer
                            ' A point layer that does not exist leaves the extent and spatial
                            ' reference unset.
                            If Not m_pGPUtil.Exists(m_Value) Then Exit Select
                            sPathName = m_Value.GetAsText()
                            ' Paths containing this resource text are rewritten by DESQLPathName
                            ' and written back into the value, so later steps and the framework
                            ' see the rewritten path.
                            If sPathName.Contains(EmbeddedResources.GetString(49799)) Then
                                sPathName = WorkspaceTypeResolver.DESQLPathName(sPathName)
                                m_Value.SetAsText(sPathName)
                            End If
                            ' The decoded feature class supplies an extent and spatial reference
                            ' that become the output's defaults.
                            m_pGPUtil.DecodeFeatureLayer(m_Value, inputFeatureClass, Nothing)
                            inputGeoset = CType(inputFeatureClass, IGeoDataset)
                            outExtent = inputGeoset.Extent()
                            outSpatialRef = inputGeoset.SpatialReference

                        Case 1      'input base raster (could be point count or cost distance)
                            sDatasetName = m_Value.GetAsText()
                            ' When the raster does not exist yet, the value is read as a dataset
                            ' description and its own extent and spatial reference are taken
                            ' instead.
                            If Not m_pGPUtil.Exists(m_Value) Then
                                outResDataset = CType(m_Value, IDEGeoDataset)
                                outExtent = outResDataset.Extent
                                outSpatialRef = outResDataset.SpatialReference
                            Else
                                If sDatasetName.Contains(EmbeddedResources.GetString(49799)) Then
                                    sDatasetName = WorkspaceTypeResolver.DESQLPathName(sDatasetName)
                                    m_Value.SetAsText(sDatasetName)
                                End If
                                ' The value's data type name selects how to open it, as a raster
                                ' layer or as a raster dataset; if neither name matches,
                                ' inputRasterDataset stays Nothing and the following reads fall
                                ' through to the exception handler.
                                If m_Value.DataType.Name = EmbeddedResources.GetString(51975) Then
                                    pRLayer = CType(m_pGPUtil.OpenDataset(m_Value), IRasterLayer)
                                    inputRasterDataset = RasterOperations.ETG_OpenRasterFromLayer(pRLayer)
                                ElseIf m_Value.DataType.Name = EmbeddedResources.GetString(52002) Then
                                    pRDataset2 = CType(m_pGPUtil.OpenDataset(m_Value), IRasterDataset2)
                                    inputRasterDataset = pRDataset2.CreateFullRaster
                                End If
                                inputGeoset = CType(inputRasterDataset, IGeoDataset)
                                ' Case 1 runs after case 0, so when both inputs are present the
                                ' base raster's extent and spatial reference replace the point
                                ' layer's for the output.
                                outExtent = inputGeoset.Extent
                                outSpatialRef = inputGeoset.SpatialReference
                                strPixelType = RasterOperations.ETG_GetPixelType(inputRasterDataset, ptB4)
                                ' A pixel type code, returned through ptB4, at or below 9 or equal
                                ' to 99 marks the raster parameter with an error; any other code
                                ' passes.
                                If ptB4 <= 9 Or ptB4 = 99 Then
                                    msgs.ReplaceError(j, 2, param.Name & EmbeddedResources.GetString(59665))
                                End If
                            End If

                        Case 2      'output raster
                            Dim sErr As String = String.Empty
                            Dim sWarn As String = String.Empty
                            Dim sInfo As String = String.Empty
                            Dim bExist As Boolean = False

                            sPathName = m_Value.GetAsText
                            If sPathName.Contains(EmbeddedResources.GetString(49799)) Then
                                sPathName = WorkspaceTypeResolver.DESQLPathName(sPathName)
                                m_Value.SetAsText(sPathName)
                            End If
                            Dim bValidNameAndPath As Boolean = True
                            'Enter the variable with the full path name in the function
                            sDatasetName = TempRasterManager.ETG_IsValidRasterName(sPathName, sErr, sWarn, sInfo, bExist, bValidNameAndPath)
                            ' Only a returned value different from this resource text leads to the
                            ' checks below: an existing dataset with an invalid name or path gets
                            ' a fixed error, and a missing one gets the returned text itself as
                            ' the error.
                            If sDatasetName <> EmbeddedResources.GetString(51280) Then
                                If bExist Then
                                    If Not bValidNameAndPath Then
                                        msgs.ReplaceError(j, 2, param.DisplayName & EmbeddedResources.GetString(51285))
                                        ' Leaving the loop here skips the output description
                                        ' update below and any later parameters.
                                        Exit For
                                    End If
                                Else
                                    msgs.ReplaceError(j, 2, param.DisplayName & sDatasetName)
                                    Exit For
                                End If
                            End If

                            ' Edits go to a clone, so the value unpacked from the parameter is
                            ' left as it was until the clone is packed back.
                            Dim pClone As IClone = CType(m_Value, IClone)
                            outResDataset = CType(pClone.Clone, IDEGeoDataset)
                            outResDataset.Extent = outExtent
                            ' If neither input supplied an extent, both properties are set to
                            ' Nothing here.
                            outResDataset.SpatialReference = outSpatialRef

                            Dim outResRasDS As IDERasterDataset = CType(outResDataset, IDERasterDataset)
                            ' The result is described as a single band raster.
                            outResRasDS.BandCount = 1
                            Dim dERasterDataset As IDataElement = CType(outResRasDS, IDataElement)
                            Dim gpBase As IGPValue = CType(dERasterDataset, IGPValue)

                            ' Packing writes the updated description back into the parameter value
                            ' array, which is how the framework learns the output's extent and
                            ' spatial reference.
                            m_pGPUtil.PackGPValue(gpBase, paramvar)

                        ' Indexes 3 and 4 get no checks beyond the standard validation above.
                        Case 3

                        Case 4

                    End Select

                End If
            Next
            Return msgs

        Catch e As System.Exception
            ' Handle exceptions here...
            msgs.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return msgs
        End Try

    End Function

    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, _
            ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim param As IGPParameter
        Dim wfs As IFeatureClass = Nothing
        Dim rdPt As IRasterDataset2 = Nothing
        Dim pRlay As IRasterLayer = Nothing
        Dim rdBase As IRasterDataset2 = Nothing
        Dim costDistRaster As IRasterPyramid
        Dim cdFGDS As IRasterPyramid2

        Try
            ' Shadows the field: Execute reads the values handed to it here, not the cached
            ' definitions that Validate uses.
            Dim m_pParamInfo As IArray = paramvalues

            ArcGisHelpers.DisablePointandClick()

            'Warnings and errors
            ' pRasterDatasets stream in as IVariables and they need to be unpacked to get the dataset properties.
            param = m_pParamInfo.Element(0)
            m_Value = param.Value
            ' Values may arrive wrapped as variables; unpacking exposes the underlying dataset
            ' value.
            If TypeOf m_Value Is IGPVariable Then m_Value = m_pGPUtil.UnpackGPValue(m_Value)
            m_pGPUtil.DecodeFeatureLayer(m_Value, wfs, Nothing)

            param = m_pParamInfo.Element(1)
            m_Value = param.Value
            If TypeOf m_Value Is IGPVariable Then m_Value = m_pGPUtil.UnpackGPValue(m_Value)

            ' Same two-way choice as in Validate; any other data type adds an error and returns
            ' before the output is touched.
            If m_Value.DataType.Name = EmbeddedResources.GetString(51975) Then
                pRlay = CType(m_pGPUtil.OpenDataset(m_Value), IRasterLayer)
                rdPt = RasterOperations.ETG_RasterDatasetFromLayer(pRlay)
            ElseIf m_Value.DataType.Name = EmbeddedResources.GetString(52002) Then
                rdPt = CType(m_pGPUtil.OpenDataset(m_Value), IRasterDataset2)
            Else
                message.AddError(2, param.Name & EmbeddedResources.GetString(50284))
                Exit Sub
            End If

            param = m_pParamInfo.Element(2)
            m_Value = param.Value

            If TypeOf m_Value Is IGPVariable Then
                m_Value = m_pGPUtil.UnpackGPValue(m_Value)
            End If

            Dim strOutFile As String = m_Value.GetAsText()
            Dim outEnv As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted with a warning when overwriting is allowed, otherwise
            ' the run stops with an error. The deletion happens before the later checks, so a run
            ' that stops at one of them still leaves the old output removed.
            If (m_pGPUtil.Exists(m_Value)) Then
                If outEnv.OverwriteOutput Then
                    message.AddWarning(strOutFile & EmbeddedResources.GetString(50343))
                    m_pGPUtil.Delete(m_Value)
                Else
                    message.AddError(2, strOutFile & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            Dim lLevels As Double
            param = m_pParamInfo.Element(3)
            m_Value = param.Value
            If TypeOf m_Value Is IGPVariable Then
                m_Value = m_pGPUtil.UnpackGPValue(m_Value)
            End If

            ' Text that is not numeric, including an empty value, gives 0; for example "250"
            ' becomes 250.0.
            If IsNumeric(m_Value.GetAsText()) Then
                lLevels = CDbl(m_Value.GetAsText)
            Else
                lLevels = 0
            End If

            Dim bPtandClick As Boolean
            ' When this weighted sum of three SecondaryIndexes entries is anything other than 10,
            ' the run ends here with no output and no message added.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bPtandClick = ArcGisHelpers.GetPtandClick(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' A failed setting check also ends the run without adding a message.
            If Not LookupTables2.CheckGeoOp(LookupTables2.GetGeoOpSetting()) Then
                ArcGisHelpers.GetPtandClick(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim strTempWS As String = EmbeddedResources.GetString(50592)
            'Log the run time parameters before running tool
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), Me.DisplayName, True)
            ' Receives the point features, the base raster dataset, the output path, the distance
            ' and the temporary workspace text; a Nothing result signals failure.
            rdBase = ModuleFlags.ETG_CostDistanceRasterFromPtCount(wfs, rdPt, strOutFile, lLevels, strTempWS)

            ' On failure an error naming the tool is added and the version and workspace are
            ' logged before returning.
            If rdBase Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & Me.DisplayName & strTempWS)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & strTempWS, Me.DisplayName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            ' The first two characters of the version string choose between two pyramid
            ' interfaces; either way pyramids are built only when not already present.
            If Left(ArcGisHelpers.GetArcGisVersion(), 2) = EmbeddedResources.GetString(51486) Then
                cdFGDS = CType(rdBase, IRasterPyramid2)
                If Not cdFGDS.Present Then cdFGDS.Create()
            Else
                costDistRaster = CType(rdBase, IRasterPyramid)
                If Not costDistRaster.Present Then costDistRaster.Create()
            End If

            ' Reaching this point logs the successful run.
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), Me.DisplayName, True)
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

            Exit Sub
        Catch e As System.Exception
            ' Handle exceptions here...
            message.AddError(2, Me.DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
            Exit Sub
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Each call returns a fresh instance with its own cached definitions and scratch value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXCostDistanceRaster()
    End Function
End Class

End Namespace
