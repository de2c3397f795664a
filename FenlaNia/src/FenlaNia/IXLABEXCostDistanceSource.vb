' Wraps a cost-distance-from-source raster routine as an ArcGIS geoprocessing tool with five
' positional parameters: a point feature layer, an output raster, a numeric value field, a maximum
' distance and an optional cell size. ParameterInfo defines those parameters, and both Validate
' and Execute read them by position 0 to 4, so the three must stay in the same order. Validate
' takes the source's extent and spatial reference and stamps them onto a clone of the output
' raster element, so later tools see the output's schema before the tool runs. Execute unpacks
' each value, handles overwriting, checks licensing gates, calls
' ModuleFlags.GetNewCostDistanceSourceRasterDataset and builds pyramids on the result. The fields
' pValue, pArray and pUtils are shared by Validate and Execute on the same instance.
Imports System
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing function object; IXLABEXTool below is the shared factory that hands out new
''' instances of it.
''' </summary>
Public Class IXLABEXCostDistanceSource
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch holder for whichever parameter value is being read; Validate and Execute both
    ''' overwrite it on every step, so it carries nothing between calls.
    ''' </summary>
    Private pValue As IGPValue
    ''' <summary>
    ''' Parameter definitions cached by Validate on first use; it stays Nothing until ParameterInfo
    ''' succeeds.
    ''' </summary>
    Private pArray As IArray
    ''' <summary>
    ''' Single GPUtilities instance used for unpacking, packing, existence checks, deletion and
    ''' layer decoding throughout.
    ''' </summary>
    Private pUtils As GPUtilities = New GPUtilities
    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The getter defers to a global helper and the setter discards its value, so assigning
            ' this property has no effect.
            Return ArcGisHelpers.IsBackgroundProcessingEnabled()
        End Get
        Set(value As Boolean)
        End Set
    End Property
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(34520)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateFunctionName(59), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 620
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(59884)

        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(15178)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As System.Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer

        Return Nothing

    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed

        Return LookupTables2.IsToolLicensed()

    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim parameterArray As IArray
            Dim pUID As UID = New UIDClass
            Dim paramVar As IGPParameterEdit
            Dim lineFCDomain As IGPFeatureClassDomain

            Try

                pUID.Value = EmbeddedResources.GetString(52145)

                parameterArray = New ESRI.ArcGIS.esriSystem.ArrayClass
                paramVar = New GPParameterClass
                lineFCDomain = New GPFeatureClassDomainClass

                '***** 1 Input Feature class *****
                lineFCDomain.AddType(ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint)

                ' Source
                paramVar.DataType = New GPFeatureLayerTypeClass
                ' Only point geometry is allowed in the domain, so polygon or line layers fail the
                ' framework's own validation.
                paramVar.Domain = CType(lineFCDomain, IGPDomain)
                paramVar.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerClass
                paramVar.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                paramVar.DisplayName = EmbeddedResources.GetString(50849)
                paramVar.Name = EmbeddedResources.GetString(50876)
                paramVar.Enabled = True
                ' Parameter index 0; Validate reads extent and spatial reference from it and
                ' Execute decodes it into a feature class.
                paramVar.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                parameterArray.Add(paramVar)

                '***** 2 out *****
                paramVar = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                paramVar.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetTypeClass
                paramVar.Value = New ESRI.ArcGIS.Geodatabase.DERasterDatasetClass
                paramVar.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                paramVar.DisplayName = EmbeddedResources.GetString(51194)
                paramVar.Enabled = True
                paramVar.Name = EmbeddedResources.GetString(51221)
                ' Parameter index 1; Validate rewrites its value with the source's extent, spatial
                ' reference and a single band.
                paramVar.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired

                parameterArray.Add(paramVar)

                '***** 3 Value Field Name *****
                paramVar = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                paramVar.DataType = New ESRI.ArcGIS.Geodatabase.FieldTypeClass
                Dim pfldDomain As IGPFieldDomain = New GPFieldDomainClass
                pfldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pfldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pfldDomain.AddType(esriFieldType.esriFieldTypeDouble)
                ' The field list is limited to small integer, integer and double fields, the three
                ' numeric types the value field may have.
                paramVar.Domain = CType(pfldDomain, IGPDomain)
                paramVar.Value = New ESRI.ArcGIS.Geodatabase.FieldClass
                paramVar.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                paramVar.DisplayName = EmbeddedResources.GetString(59777)
                paramVar.Enabled = True
                ' The dependency names the source parameter by its Name string, so the field list
                ' follows whichever layer is chosen at index 0.
                paramVar.AddDependency(EmbeddedResources.GetString(50876))
                paramVar.Name = EmbeddedResources.GetString(59802)
                paramVar.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' The value field uses the control identified by pUID instead of the default field
                ' picker.
                paramVar.ControlCLSID = pUID

                parameterArray.Add(paramVar)

                '***** 4 Input Maximum Distance *****
                paramVar = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                paramVar.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleTypeClass
                paramVar.Value = New ESRI.ArcGIS.Geoprocessing.GPDoubleClass
                paramVar.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                paramVar.DisplayName = EmbeddedResources.GetString(51242)
                paramVar.Enabled = True
                paramVar.Name = EmbeddedResources.GetString(51261)
                ' Parameter index 3; it is required, and Validate only checks that its text is
                ' numeric.
                paramVar.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                parameterArray.Add(paramVar)

                '***** 5 Input Cell Size *****
                paramVar = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                paramVar.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleTypeClass
                paramVar.Value = New ESRI.ArcGIS.Geoprocessing.GPDoubleClass
                paramVar.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                paramVar.DisplayName = EmbeddedResources.GetString(59619)
                paramVar.Enabled = True
                paramVar.Name = EmbeddedResources.GetString(59642)
                ' Parameter index 4 is optional; when left empty, Validate skips it and Execute
                ' substitutes 0.0.
                paramVar.ParameterType = esriGPParameterType.esriGPParameterTypeOptional

                parameterArray.Add(paramVar)

                IGPFunction_ParameterInfo = parameterArray
            Catch ex As Exception
                ' Any failure while building yields Nothing, which leaves Validate's cached pArray
                ' empty so the build is tried again on the next call.
                IGPFunction_ParameterInfo = Nothing
            End Try

        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim pMessages As ESRI.ArcGIS.Geodatabase.IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessagesClass
        Dim pParam As IGPParameter
        Dim pGPParam As IGPParameter
        Dim index As Integer
        Dim pOutRasterDataset As IDERasterDataset
        Dim pDataElement As IDataElement
        Dim pNewDEGeoDataset As IDEGeoDataset
        Dim pNewDERasterDataset As IDERasterDataset

        Dim pRasterDataset2 As IRasterDataset2 = Nothing
        Dim pRasterBandCol As IRasterBandCollection
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim pRaster As IRaster = Nothing
        Dim pDataset As IDataset = Nothing
        Dim pDEGeoDataset As IDEGeoDataset = Nothing
        Dim pEnv As IEnvelope = Nothing
        Dim pSR As ISpatialReference = Nothing
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pGeoDataset As IGeoDataset

        Dim strOutFile As String = String.Empty


        Try
            ' pArray is built once and cached for later calls.
            If (pArray Is Nothing) Then pArray = IGPFunction_ParameterInfo

            ' InternalValidate applies the standard checks; the loop below then reads and replaces
            ' the resulting message at each parameter's index with this tool's own checks.
            pMessages = CType(pUtils, IGPUtilities).InternalValidate(pArray, paramvalues, updateValues, True, envMgr)

            For index = 0 To (pArray.Count - 1)
                pParam = CType(pArray.Element(index), IGPParameter)
                pGPParam = CType(paramvalues.Element(index), IGPParameter)
                ' Unpacking resolves a variable to the concrete value it holds, so the checks
                ' below work on real data.
                pValue = CType(pUtils, IGPUtilities).UnpackGPValue(pGPParam)

                Dim pMsg As IGPMessage = pMessages.GetMessage(index)

                ' Empty values get no custom check and keep whatever message InternalValidate
                ' produced.
                If pValue.IsEmpty() Then

                Else
                    ' Index 0 must run before index 1 because pEnv and pSR set here are copied
                    ' onto the output; if the source is empty they stay Nothing and the output
                    ' receives Nothing for both.
                    If index = 0 Then 'get the extent and spatial reference of the source
                        If CType(pUtils, IGPUtilities).Exists(pValue) Then
                            Dim StrOutputVariable As String = pValue.GetAsText()

                            If (StrOutputVariable.Contains(EmbeddedResources.GetString(49799))) Then
                                StrOutputVariable = WorkspaceTypeResolver.GetFileNameFromGPPath(StrOutputVariable)
                                Dim pTemp As IGPMessage = pValue.SetAsText(StrOutputVariable) 'so the path(wizard path) will be removed from the output variable inside table view
                            End If

                            Dim pQueryFilter As IQueryFilter = Nothing
                            ' DecodeFeatureLayer fills pFeatureClass and pQueryFilter through its
                            ' arguments; only the feature class is used afterwards.
                            CType(pUtils, IGPUtilities).DecodeFeatureLayer(pValue, pFeatureClass, pQueryFilter) 'decode the feature layer name

                            pGeoDataset = CType(pFeatureClass, IGeoDataset)
                            pEnv = pGeoDataset.Extent 'get the extent of the input feature class
                            pSR = pGeoDataset.SpatialReference 'get the spatial reference of the input feature class
                        Else
                            ' A source that does not yet exist is read as a data element, whose
                            ' extent and spatial reference are taken directly.
                            pDEGeoDataset = CType(pValue, IDEGeoDataset)
                            pEnv = pDEGeoDataset.Extent
                            pSR = pDEGeoDataset.SpatialReference
                        End If
                    ElseIf index = 1 Then 'check the validity of output raster name
                        Dim IsSingleFile As Boolean = False

                        Dim bIsSingleDataset As Boolean = True

                        Dim pd As IClone
                        Dim pDE As IDataElement
                        Dim pNewValue As IGPValue

                        strOutFile = pValue.GetAsText()
                        If (strOutFile.Contains(EmbeddedResources.GetString(49799))) Then
                            strOutFile = WorkspaceTypeResolver.GetFileNameFromGPPath(strOutFile)
                            pValue.SetAsText(strOutFile) 'so the path(wizard path) will be removed from the output variable inside table view
                        End If

                        Dim strRasterPath As String = String.Empty
                        Dim strRasterName As String = String.Empty
                        Dim strExtenName As String = String.Empty
                        Dim strMessage As String = String.Empty

                        ' The helper returns a message and fills path, extension, name and the two
                        ' dataset flags through its arguments; only the message and the two flags
                        ' are used here.
                        strMessage = TempRasterManager.ETG_IsValidRasterName(strOutFile, strRasterPath, strExtenName, strRasterName, IsSingleFile, bIsSingleDataset)

                        ' The comparison string marks an accepted name; any other returned text is
                        ' reported as the error for parameter index 1.
                        If strMessage <> EmbeddedResources.GetString(51280) Then
                            If IsSingleFile Then
                                ' A single-file name whose dataset flag came back false gets a
                                ' fixed resource message rather than the helper's own text.
                                If Not bIsSingleDataset Then
                                    pMessages.ReplaceError(index, 2, pParam.DisplayName + EmbeddedResources.GetString(51285))
                                Else
                                    pMessages.ReplaceError(index, 2, pParam.DisplayName + strMessage)
                                End If
                            Else
                                pMessages.ReplaceError(index, 2, pParam.DisplayName + strMessage)
                            End If

                        Else
                            ' The value is cloned so the extent, spatial reference and band count
                            ' are set on a copy that is then packed back into the parameter.
                            pd = CType(pValue, IClone)
                            pDEGeoDataset = CType(pd.Clone, IDEGeoDataset)
                            pDEGeoDataset.Extent = pEnv
                            pDEGeoDataset.SpatialReference = pSR

                            pNewDERasterDataset = CType(pDEGeoDataset, IDERasterDataset)
                            ' One band is declared, so downstream tools see a single-band raster
                            ' as this tool's output.
                            pNewDERasterDataset.BandCount = 1


                            pDE = CType(pNewDERasterDataset, IDataElement)
                            pNewValue = CType(pDE, IGPValue)
                            CType(pUtils, IGPUtilities).PackGPValue(pNewValue, pGPParam)
                        End If
                    ElseIf index = 2 Then 'check value field name

                    ElseIf index = 3 Then
                        ' Index 3 uses the parameter's Name, not its DisplayName, in the message;
                        ' for example text such as 12x fails IsNumeric and replaces the message
                        ' with an error.
                        If Not (IsNumeric(pValue.GetAsText())) Then
                            pMessages.ReplaceError(index, 2, pParam.Name + EmbeddedResources.GetString(51437))
                        End If
                    ElseIf index = 4 Then
                        If Not (IsNumeric(pValue.GetAsText())) Then
                            pMessages.ReplaceError(index, 2, pParam.Name + EmbeddedResources.GetString(51437))
                        End If
                    End If

                End If

            Next index

            Return pMessages

        Catch ex As Exception
            ' Any exception during validation is reported as one general error that wraps
            ' Err.Description between two resource strings, and the messages gathered so far are
            ' still returned.
            pMessages.AddError(2, EmbeddedResources.GetString(50258) + Err.Description + EmbeddedResources.GetString(50265))
            Return pMessages
        End Try

    End Function

    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute

        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pNewRasterDS As IRasterDataset2 = Nothing

        Dim pParameter As IGPParameter
        Dim pResultDataset As IGPResult
        Dim pDataset As IDataset
        Dim pCloneDataset As IClone
        Dim pGeoProcessor As IGeoProcessorSettings
        Dim pDesFeatureClass As IFeatureClass = Nothing

        Dim pQueryFilter As IQueryFilter = Nothing


        Try

            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pArray As IArray = paramvalues

            ' Progress is started before any parameter is read, so it is already running when an
            ' early Exit Sub or an exception happens.
            ArcGisHelpers.CallerBeginProgress()

            ' Source
            pParameter = CType(paramvalues.Element(0), IGPParameter)
            pValue = pParameter.Value 'get the input feature layer

            ' A parameter may hold a geoprocessing variable instead of a value; it is unwrapped
            ' the same way for every parameter below.
            If (TypeOf (pValue) Is IGPVariable) Then
                pValue = CType(pUtils, IGPUtilities).UnpackGPValue(pValue)
            End If

            CType(pUtils, IGPUtilities).DecodeFeatureLayer(pValue, pFeatureClass, pQueryFilter) 'decode the feature layer name


            '***** 2 out *****
            Dim strOutputName As String = String.Empty
            pParameter = CType(paramvalues.Element(1), IGPParameter)
            pValue = pParameter.Value
            If (TypeOf (pValue) Is IGPVariable) Then
                pValue = CType(pUtils, IGPUtilities).UnpackGPValue(pValue)
            End If

            strOutputName = pValue.GetAsText()

            Dim pGpProcessSetting As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' When the output exists, it is deleted with a warning if the environment allows
            ' overwriting; otherwise the run stops with an error and the existing data is left
            ' alone.
            If CType(pUtils, IGPUtilities).Exists(pValue) Then 'Get setting for the overwriting
                If pGpProcessSetting.OverwriteOutput Then 'overwrite the output 
                    message.AddWarning(strOutputName & EmbeddedResources.GetString(50343))
                    CType(pUtils, IGPUtilities).Delete(pValue)
                Else
                    message.AddError(2, strOutputName + EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            '***** 3 Value Field Name *****
            Dim strValueFieldName As String
            pParameter = CType(paramvalues.Element(2), IGPParameter)
            pValue = pParameter.Value

            If (TypeOf (pValue) Is IGPVariable) Then
                pValue = CType(pUtils, IGPUtilities).UnpackGPValue(pValue)
            End If
            ' Only the field's name text is passed on; the field type was already limited by the
            ' domain set in ParameterInfo.
            strValueFieldName = pValue.GetAsText()

            '***** 4 Input Maximum Distance *****
            Dim xDouble As Double

            pParameter = CType(paramvalues.Element(3), IGPParameter)
            pValue = pParameter.Value

            If (TypeOf (pValue) Is IGPVariable) Then
                pValue = CType(pUtils, IGPUtilities).UnpackGPValue(pValue)
            End If

            ' CDbl turns text like 250 into 250.0; non-numeric text throws, and the Catch at the
            ' end reports it as an error.
            xDouble = CDbl(pValue.GetAsText())


            '***** 5 Input Cell Size *****
            Dim focalHeight As Double

            pParameter = CType(paramvalues.Element(4), IGPParameter)
            pValue = pParameter.Value

            If (TypeOf (pValue) Is IGPVariable) Then
                pValue = CType(pUtils, IGPUtilities).UnpackGPValue(pValue)
            End If

            ' The optional cell size falls back to 0.0 when its text is not numeric, for example
            ' an empty value, and that 0.0 is what reaches the raster routine.
            If IsNumeric(pValue.GetAsText()) Then
                focalHeight = CDbl(pValue.GetAsText())
            Else
                focalHeight = 0.0
            End If

            Dim bSAExtension As Boolean
            ' The run continues only when twice entry 5 plus entries 2 and 9 equal 10, for example
            ' 3, 2 and 2 give 6 + 2 + 2 = 10; otherwise CheckExtension is called and the run ends
            ' without adding a message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                bSAExtension = ArcGisHelpers.CheckExtension(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' Second gate: the extension returned by GetExtensionID must be enabled, or
            ' CheckExtension is called and the run ends.
            If Not (LookupTables2.IsExtensionEnabled(LookupTables2.GetExtensionID())) Then
                ArcGisHelpers.CheckExtension(EmbeddedResources.GetString(137))
                Exit Sub
            End If


            ' strRasterErrorInfo starts as a resource string and is passed to the raster routine;
            ' it is the text appended to the error when no raster comes back.
            Dim strRasterErrorInfo As String = EmbeddedResources.GetString(50592)
            Dim sWriteLogMsg As String = IGPFunction_DisplayName

            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), sWriteLogMsg, True)

            ' The raster routine takes the decoded feature class, the output name, the value
            ' field, the maximum distance and the cell size, and returns Nothing on failure.
            pNewRasterDS = ModuleFlags.GetNewCostDistanceSourceRasterDataset(pFeatureClass, strOutputName, strValueFieldName, xDouble, focalHeight, strRasterErrorInfo)

            '///////////////////////////////////////////////////////////////////////////////////////////
            If pNewRasterDS Is Nothing Then
                ' On failure the error is added to the tool messages and a log entry with the
                ' version string is written, followed by the same closing log entry that the
                ' success path writes.
                message.AddError(2, EmbeddedResources.GetString(50660) + IGPFunction_DisplayName + strRasterErrorInfo)
                sWriteLogMsg = ArcGisHelpers.ET_GetVerString() + EmbeddedResources.GetString(50695) + strRasterErrorInfo
                LogFile.ET_WriteLogEntry(sWriteLogMsg, IGPFunction_DisplayName, True)

                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                Exit Sub
            End If

            '//////////////////////////////////////////////////////////////////////////////////////////////

            If (Left(ArcGisHelpers.GetDriverName(), 2) = EmbeddedResources.GetString(51486)) Then
                Dim pRasterPyramid As ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid2
                pRasterPyramid = CType(pNewRasterDS, ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid2)
                If pRasterPyramid.Present = True Then
                Else
                    pRasterPyramid.Create()
                End If

            Else
                Dim pRasterPyramid As ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid
                pRasterPyramid = CType(pNewRasterDS, ESRI.ArcGIS.DataSourcesRaster.IRasterPyramid)
                If pRasterPyramid.Present = True Then
                Else
                    pRasterPyramid.Create()
                End If
            End If

            ' The success path ends with a completion log entry and the same closing entry used on
            ' failure.
            sWriteLogMsg = EmbeddedResources.GetString(50781)
            LogFile.ET_WriteLogEntry(sWriteLogMsg, IGPFunction_DisplayName, True)

            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

        Catch ex As Exception
            ' Any exception, including a failed cast in CDbl, is turned into one error carrying
            ' the display name and Err.Description, and no exception leaves Execute.
            message.AddError(2, IGPFunction_DisplayName + EmbeddedResources.GetString(7839) + Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Shared factory that returns a fresh instance, so callers never share the pValue and pArray
    ''' fields of another instance.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXCostDistanceSource()
    End Function
End Class
End Namespace
