' Provides a geoprocessing tool that takes a point feature layer, an input raster and an integer
' grid-code field, and writes a single-band output raster through
' ModuleFlags.GPCostAllocationRaster. ParameterInfo defines five parameters in a fixed order, and
' Validate and Execute both read them by index 0 to 4, so all three must change together. Validate
' works through the parameters in order, carrying the extent and spatial reference forward from
' the inputs to the output description. Execute unpacks the same values, handles an existing
' output, runs two gating checks and logs, then builds the raster and its pyramids. The class
' field pInValue is overwritten by both Validate and Execute.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Registered as a geoprocessing function through IGPFunction, with background execution reported
''' through IGPToolBackground.
''' </summary>
Public Class IXLABEXCostAllocationRaster
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground

    ''' <summary>
    ''' Scratch value shared by Validate and Execute; each call overwrites it for every parameter it
    ''' reads, so it holds no state that lasts between calls.
    ''' </summary>
    Private pInValue As IGPValue
    ''' <summary>
    ''' Cached parameter definitions built on the first Validate call and reused afterwards; inside
    ''' Validate it is reached as Me.paramvalues because the method's argument has the same name.
    ''' </summary>
    Private paramvalues As IArray
    Private pGPUtil As GPUtilities

    ''' <summary>
    ''' A single GPUtilities instance serves all unpacking, existence checks, dataset opening and
    ''' packing done by this tool.
    ''' </summary>
    Public Sub New()
        pGPUtil = New GPUtilitiesClass
    End Sub

    ''' <summary>
    ''' The getter defers to ArcGisHelpers, and the setter discards the value, so a caller cannot
    ''' change what the tool reports.
    ''' </summary>
    Public Property CanRunInBackground As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ETG_CanRunInBackground()
        End Get
        Set(value As Boolean)
            ' Do nothing
        End Set
    End Property

#Region "IGPFunction Members"

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return MyConst.IXLABEXCostAllocationRaster_DISPLAY_NAME
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateToolboxName(62), IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 590
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The help file constant is joined straight onto the application directory path, with
            ' no path separator added between them.
            Return MyServicesModule.Application.Info.DirectoryPath & MyConst.IXLABEXCostAllocationRaster_HELP_FILE
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return MyConst.IXLABEXCostAllocationRaster_METADATA_FILE
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return MyConst.IXLABEXCostAllocationRaster_NAME
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        Return Nothing
    End Function

    ''' <summary>
    ''' Licensing for the tool as a whole is decided entirely by
    ''' LookupTables2.IsLicensedForGeoprocessing.
    ''' </summary>
    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        Return LookupTables2.IsLicensedForGeoprocessing()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            ' Builds the five parameters in the index order that Validate and Execute assume: 0
            ' point layer, 1 input raster, 2 output raster, 3 grid-code field, 4 optional cell
            ' size. Any exception returns Nothing instead of a partial list.
            Try
                Dim FCDomain As IGPFeatureClassDomain

                ' The UID built here is used only as the custom control of the grid-code field
                ' parameter.
                Dim pUid As UID = New UIDClass
                pUid.Value = MyConst.STR_ET_CREATECOLUMN_DIALOG

                Dim parameters As IArray = New ArrayClass
                Dim pParameter As IGPParameterEdit

                Dim pFieldDomain As IGPFieldDomain

                ' Create the parameters that are needed for this tool
                ' Input Feature layer; required; 
                pParameter = New GPParameterClass
                ' The feature-class domain admits only point geometry, so line or polygon layers
                ' are rejected as input.
                FCDomain = New GPFeatureClassDomainClass
                FCDomain.AddType(esriGeometryType.esriGeometryPoint)

                pParameter.DataType = New GPFeatureLayerTypeClass
                pParameter.Domain = FCDomain
                pParameter.Value = New GPFeatureLayerClass
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = MyConst.IXLABEXCostAllocationRaster_IN_DISPLAY_NAME
                pParameter.Name = MyConst.IXLABEXCostAllocationRaster_IN_NAME
                pParameter.Enabled = True
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                parameters.Add(pParameter)

                ' Input raster surface; required; 
                pParameter = New GPParameterClass
                ' DataType is assigned twice; the second assignment, the raster layer type, is the
                ' one that stays on the parameter.
                pParameter.DataType = New DERasterDatasetType
                pParameter.DataType = New GPRasterLayerType
                pParameter.Value = New DERasterDataset
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = MyConst.IXLABEXCostAllocationRaster_IN_RAS_DISPLAY_NAME
                pParameter.Enabled = True
                pParameter.Name = MyConst.IXLABEXCostAllocationRaster_IN_RAS_NAME
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                parameters.Add(pParameter)

                ' Output raster datasets; required
                pParameter = New GPParameterClass
                ' Only the output is declared as a raster dataset, so Validate can later cast its
                ' value to IDEGeoDataset and IDERasterDataset.
                pParameter.DataType = New DERasterDatasetType
                pParameter.Value = New DERasterDataset
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParameter.DisplayName = MyConst.IXLABEXCostAllocationRaster_OUT_RAS_DISPLAY_NAME
                pParameter.Enabled = True
                pParameter.Name = MyConst.IXLABEXCostAllocationRaster_OUT_RAS_NAME
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                parameters.Add(pParameter)

                ' Select the field where the grid code is stored
                ' Create a field type parameter and pick the field domain
                pParameter = New GPParameterClass
                pParameter.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                pFieldDomain = New GPFieldDomain
                ' Only small-integer and integer fields pass the domain, so the grid-code field
                ' always holds whole numbers.
                pFieldDomain.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFieldDomain.AddType(esriFieldType.esriFieldTypeInteger)
                pParameter.Domain = pFieldDomain
                pParameter.Value = New Field
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = MyConst.IXLABEXCostAllocationRaster_IN_GRID_CODE_DISPLAY_NAME
                pParameter.Enabled = True
                ' add a dependency relationship between the field and the input layer 
                pParameter.AddDependency(MyConst.IXLABEXCostAllocationRaster_IN_NAME)
                ' The field list depends on the parameter named IN_NAME, so the choices come from
                ' the fields of whichever point layer is picked at index 0.
                pParameter.Name = MyConst.IXLABEXCostAllocationRaster_IN_GRID_CODE_NAME
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameter.ControlCLSID = pUid

                parameters.Add(pParameter)

                pParameter = New GPParameterClass
                ' The cell size is an optional double; when it is left empty, Execute passes 0.0
                ' in its place.
                pParameter.DataType = New GPDoubleType
                pParameter.Value = New GPDouble
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = MyConst.IXLABEXCostAllocationRaster_IN_RASTER_CELL_SIZE_DISPLAY_NAME
                pParameter.Enabled = True
                pParameter.Name = MyConst.IXLABEXCostAllocationRaster_IN_RASTER_CELL_SIZE_NAME
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional

                parameters.Add(pParameter)

                Return parameters

            Catch
                Return Nothing
            End Try

        End Get
    End Property


    ''' <summary>
    ''' Runs the standard internal validation first and then adds checks for each parameter. Later
    ''' indexes rely on earlier ones: the output at index 2 is stamped with the extent and spatial
    ''' reference found at index 0 or 1. Any exception is turned into a single error message rather
    ''' than being raised.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim GPMessages As IGPMessages
        Dim UpdateMessages As IGPMessage

        GPMessages = New GPMessagesClass

        Dim i As Integer
        Dim pTmpInValue As IGPMessage
        Dim pUpdatedParam, pInParam As IGPParameter

        Dim sLevelText As String = String.Empty
        Dim pNewDataElement As IDataElement
        Dim pNewGPValue As IGPValue
        Dim pClone As IClone

        Dim pDEGeoDataset As IDEGeoDataset = Nothing
        Dim pDERasterDataset3 As IDERasterDataset
        Dim pDataset As IDataset = Nothing
        Dim pGeoDataset As IGeoDataset
        Dim pQueryFilter As IQueryFilter = Nothing

        Dim pExtent As IEnvelope
        Dim pSpatRef As ISpatialReference
        Dim pFeatClass As IFeatureClass

        Dim pInputRasterLayer As IRasterLayer
        Dim pInputRasterDataset2 As IRasterDataset2
        Dim pInRaster As IRaster
        Dim sNoDataType As String = String.Empty
        Dim nNoDataType As Short

        pInputRasterDataset2 = Nothing
        pInputRasterLayer = Nothing
        pInRaster = Nothing
        pDataset = Nothing
        pExtent = Nothing
        pSpatRef = Nothing
        pFeatClass = Nothing

        Try
            ' Get the parameter info of the tool
            If Me.paramvalues Is Nothing Then
                ' Builds the definitions only once; if ParameterInfo returned Nothing, the Count
                ' call below throws and the Catch block reports it.
                Me.paramvalues = IGPFunction_ParameterInfo
            End If

            ' InternalValidate compares the cached definitions with the values passed in and
            ' returns one message per parameter, and those are the messages replaced by index
            ' below.
            GPMessages = pGPUtil.InternalValidate(Me.paramvalues, paramvalues, updateValues, True, envMgr)

            For i = 0 To Me.paramvalues.Count - 1

                pInParam = CType(Me.paramvalues.Element(i), IGPParameter)
                pUpdatedParam = CType(paramvalues.Element(i), IGPParameter)
                ' Unpacking resolves model variables to their underlying values, so the checks
                ' below see the real dataset or text.
                pInValue = pGPUtil.UnpackGPValue(pUpdatedParam)

                UpdateMessages = GPMessages.GetMessage(i)

                ' Empty parameters are skipped, so an output with no inputs before it gets an
                ' extent and spatial reference of Nothing.
                If Not pInValue.IsEmpty Then
                    Select Case i
                        Case 0 ' Input Feature Layer
                            ' If exists get the extent of every layer
                            If pGPUtil.Exists(pInValue) Then
                                ' Layer names that contain ETG_RIGHT_TICK are cleaned and written
                                ' back before the layer is decoded.
                                Dim sLayerName As String = pInValue.GetAsText
                                If sLayerName.Contains(MyConst.ETG_RIGHT_TICK) Then
                                    sLayerName = WorkspaceTypeResolver.getCleanGPLayerName(sLayerName)
                                    pTmpInValue = pInValue.SetAsText(sLayerName)
                                End If

                                ' DecodeFeatureLayer fills pFeatClass and pQueryFilter through
                                ' their ByRef arguments; the extent and spatial reference are then
                                ' taken from the feature class.
                                pGPUtil.DecodeFeatureLayer(pInValue, pFeatClass, pQueryFilter)

                                pGeoDataset = CType(pFeatClass, IGeoDataset)
                                pExtent = pGeoDataset.Extent
                                pSpatRef = pGeoDataset.SpatialReference

                            End If
                        Case 1 ' Input Raster Surface
                            ' When the raster exists, its extent and spatial reference overwrite
                            ' those taken from the point layer, so the output follows the raster
                            ' whenever both are set.
                            Dim sRasterName As String = pInValue.GetAsText
                            ' If exists check the pixel type of the raster
                            If pGPUtil.Exists(pInValue) Then

                                If sRasterName.Contains(MyConst.ETG_RIGHT_TICK) Then
                                    sRasterName = WorkspaceTypeResolver.getCleanGPLayerName(sRasterName)
                                    pInValue.SetAsText(sRasterName)

                                End If
                                ' The raster is opened in a way that depends on the value's data
                                ' type name; for any other type pInRaster stays Nothing and the
                                ' cast and Extent call below throw into the Catch block.
                                If pInValue.DataType.Name = MyConst.STR_RASTER_LAYER_TYPE Then
                                    pInputRasterLayer = CType(pGPUtil.OpenDataset(pInValue), IRasterLayer)
                                    pInRaster = RasterOperations.ETG_OpenRasterFromLayer(pInputRasterLayer)
                                ElseIf pInValue.DataType.Name = MyConst.STR_RASTER_DATASET_TYPE Then
                                    pInputRasterDataset2 = CType(pGPUtil.OpenDataset(pInValue), IRasterDataset2)
                                    pInRaster = pInputRasterDataset2.CreateFullRaster
                                End If

                                pGeoDataset = CType(pInRaster, IGeoDataset)
                                pExtent = pGeoDataset.Extent
                                pSpatRef = pGeoDataset.SpatialReference

                                ' ETG_GetPixelType reports a numeric code through nNoDataType as
                                ' well as returning text.
                                sNoDataType = RasterOperations.ETG_GetPixelType(pInRaster, nNoDataType)
                                ' Any code above 9 is rejected unless it equals 99. For example, 5
                                ' passes, 99 passes and 12 gets an error on this parameter.
                                If nNoDataType > 9 And nNoDataType <> 99 Then
                                    GPMessages.ReplaceError(i, 2, pInParam.Name & MyConst.ERR_NOT_VALID_RASTER)
                                End If

                            Else

                                ' Take extent and spatial reference from the data element
                                pDEGeoDataset = CType(pInValue, IDEGeoDataset)
                                ' For a raster that does not yet exist, the extent and spatial
                                ' reference come from its data element description instead of an
                                ' opened dataset.
                                pExtent = pDEGeoDataset.Extent
                                pSpatRef = pDEGeoDataset.SpatialReference

                            End If

                        Case 2 ' Output raster
                            Dim sRasterCellSizeOut As String = String.Empty
                            Dim sRasterNameOut As String = String.Empty
                            Dim sRasterExtOut As String = String.Empty
                            Dim bFolderExists = False
                            Dim bValidRaster As Boolean
                            Dim sValidRaster As String
                            Dim sRasterName As String

                            ' Get the raster name
                            sRasterName = pInValue.GetAsText
                            If sRasterName.Contains(MyConst.ETG_RIGHT_TICK) Then
                                sRasterName = WorkspaceTypeResolver.getCleanGPLayerName(sRasterName)
                                pInValue.SetAsText(sRasterName)

                            End If

                            ' Validate inputs
                            bValidRaster = True
                            ' ETG_IsValidRasterName returns CON_STR_VALID on success; otherwise it
                            ' sets bFolderExists and bValidRaster through ByRef arguments, which
                            ' decide whether an error is reported.
                            sValidRaster = TempRasterManager.ETG_IsValidRasterName(sRasterName, sRasterNameOut, sRasterExtOut, sRasterCellSizeOut, bFolderExists, bValidRaster)

                            ' Report a message tailored to this tool if the output raster is not valid
                            If sValidRaster <> CON_STR_VALID Then
                                ' Either failure replaces the output's message and returns at
                                ' once, so later parameters are not checked on that pass.
                                If Not bFolderExists Then
                                    GPMessages.ReplaceError(i, 2, pInParam.DisplayName & sValidRaster)
                                    Return GPMessages
                                End If
                                If Not bValidRaster Then
                                    GPMessages.ReplaceError(i, 2, pInParam.DisplayName & sValidRaster)
                                    Return GPMessages
                                End If
                            End If

                            ' The output value is cloned before its extent, spatial reference and
                            ' band count of 1 are set, so the object held in the parameter is not
                            ' edited in place.
                            pClone = CType(pInValue, IClone)
                            pDEGeoDataset = CType(pClone.Clone, IDEGeoDataset)
                            pDEGeoDataset.Extent = pExtent
                            pDEGeoDataset.SpatialReference = pSpatRef
                            pDERasterDataset3 = CType(pDEGeoDataset, IDERasterDataset)
                            pDERasterDataset3.BandCount = 1
                            pNewDataElement = CType(pDERasterDataset3, IDataElement)
                            pNewGPValue = pNewDataElement
                            ' Packing the changed description back into the updated parameter is
                            ' what passes the output's extent and spatial reference on to the
                            ' framework.
                            pGPUtil.PackGPValue(pNewGPValue, pUpdatedParam)
                        ' The grid-code field and the cell size get no checks beyond
                        ' InternalValidate.
                        Case 3 ' LevelText

                        Case 4
                            ' nothing to do
                        Case Else

                    End Select
                End If
            Next i

            Return GPMessages

        Catch
            ' Err.Description is set by the exception caught here, so the message names the actual
            ' failure.
            GPMessages.AddError(2, MyConst.ET_ERR_VALIDATE & Err.Description & MyConst.STR_ERR_CTACT_ADMIN)
            Return GPMessages
        End Try
    End Function

    ''' <summary>
    ''' Reads parameters 0 to 4 in the same order ParameterInfo declares them, and every step that
    ''' fails adds a severity-2 error or sets a return message and then stops. The raster is built
    ''' only after the overwrite check, both gating checks and the start log entry have run.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pInFeatClass As IFeatureClass = Nothing
        Dim pGPParam As IGPParameter
        Dim pInputPyramid2 As IRasterPyramid2
        Dim ppPyramid As IRasterPyramid
        Dim pQueryFilter As IQueryFilter = Nothing

        Dim pGPVar As IGPVariable
        Dim pRasterDataset2 As IRasterDataset2 = Nothing
        Dim pTempRasterDataset2 As IRasterDataset2 = Nothing
        Dim pInputRasterLayer As IRasterLayer = Nothing
        Dim sOutputRaster As String
        Dim dLevelText As Double
        Dim pGPEnvMgr As IGeoProcessorSettings
        Dim bExists As Boolean
        Dim bLogEntry As Boolean
        Dim sFuncName As String
        Dim sDestVar As String
        Dim sVal As String
        Dim sErrMsg As String

        Try
            ' SetTool62PassFlags runs before anything else, ahead of every parameter read.
            ArcGisHelpers.SetTool62PassFlags()
            pGPParam = paramvalues.Element(0)
            pInValue = pGPParam.Value

            ' Model-builder variables wrap their values, so each parameter is unwrapped before it
            ' is used.
            If TypeOf pInValue Is IGPVariable Then
                pGPVar = pInValue
                pInValue = pGPUtil.UnpackGPValue(pInValue)
            End If

            ' Only the feature class is kept from the point layer; the query filter that is filled
            ' in here is not used again in this method.
            pGPUtil.DecodeFeatureLayer(pInValue, pInFeatClass, pQueryFilter)

            pGPParam = paramvalues.Element(1)

            pInValue = pGPParam.Value
            If TypeOf pInValue Is IGPVariable Then
                pGPVar = pInValue
                pInValue = pGPUtil.UnpackGPValue(pInValue)
            End If
            ' A raster layer is resolved to its dataset through ETG_RasterDatasetFromLayer; any
            ' data type other than a layer or a dataset stops the tool with an error.
            If pInValue.DataType.Name = MyConst.STR_RASTER_LAYER_TYPE Then
                pInputRasterLayer = pGPUtil.OpenDataset(pInValue)
                pRasterDataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pInputRasterLayer)
            ElseIf pInValue.DataType.Name = MyConst.STR_RASTER_DATASET_TYPE Then
                pRasterDataset2 = pGPUtil.OpenDataset(pInValue)
            Else
                message.AddError(2, pGPParam.Name & MyConst.ERR_INVALID_DATASET_OBJECT)
                Exit Sub
            End If

            pGPParam = paramvalues.Element(2)
            pInValue = pGPParam.Value

            If TypeOf pInValue Is IGPVariable Then
                pInValue = pGPUtil.UnpackGPValue(pInValue)
            End If
            sOutputRaster = pInValue.GetAsText
            pGPEnvMgr = CType(envMgr, IGeoProcessorSettings)

            ' When the output exists, it is deleted only if the environment allows overwriting;
            ' otherwise the tool stops before any computation.
            bExists = pGPUtil.Exists(pInValue)

            If bExists Then 'workspace or data set exists
                If pGPEnvMgr.OverwriteOutput Then
                    message.AddWarning(sOutputRaster & MyConst.WARN_DS_EXISTS_OVERWRITE)
                    pGPUtil.Delete(pInValue)
                Else
                    message.AddError(2, sOutputRaster & MyConst.WARN_DS_EXISTS)
                    Exit Sub
                End If
            End If

            pGPParam = paramvalues.Element(3)
            pInValue = pGPParam.Value

            If TypeOf pInValue Is IGPVariable Then
                pGPVar = pInValue
                pInValue = pGPUtil.UnpackGPValue(pInValue)
            End If

            ' The grid-code field is passed on as plain text, the field name, rather than as a
            ' field object.
            sVal = pInValue.GetAsText

            pGPParam = paramvalues.Element(4)
            pInValue = pGPParam.Value

            If TypeOf pInValue Is IGPVariable Then
                pInValue = pGPUtil.UnpackGPValue(pInValue)
            End If

            ' Text that is not numeric, including an empty optional value, becomes 0.0; "12.5"
            ' becomes 12.5 through implicit conversion.
            If IsNumeric(pInValue.GetAsText) Then
                dLevelText = pInValue.GetAsText
            Else
                dLevelText = 0.0
            End If

            ' The tool continues only when twice SecondaryIndexes(5) plus SecondaryIndexes(2) plus
            ' SecondaryIndexes(9) equals exactly 10; any other total sets the ERR_NOT_LICENSED_ADV
            ' message and returns.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + _
                LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
                Case 10
                Case Else
                    bLogEntry = ArcGisHelpers.setReturnMessage(MyConst.ERR_NOT_LICENSED_ADV)
                    Return
            End Select

            ' A second check through LookupTables2 must also pass, and it sets the same message
            ' when it fails.
            If Not LookupTables2.IsAvailable(LookupTables2.GetLicenseCode()) Then
                bLogEntry = ArcGisHelpers.setReturnMessage(MyConst.ERR_NOT_LICENSED_ADV)
                Exit Sub
            End If
            ' sErrMsg starts as the tool name and is passed ByRef to GPCostAllocationRaster, which
            ' can replace it with error text used below.
            sErrMsg = MyConst.STR_TOOL_NAME
            sFuncName = MyConst.STR_TOOL_DISPLAY_NAME
            sDestVar = IGPFunction_DisplayName
            bLogEntry = True
            bLogEntry = LogFile.ET_WriteLogEntry(sFuncName, sDestVar, bLogEntry)

            ' The computation receives the point feature class, the input raster dataset, the
            ' output path, the grid-code field name and the cell size, and returns Nothing on
            ' failure.
            pTempRasterDataset2 = ModuleFlags.GPCostAllocationRaster(pInFeatClass, pRasterDataset2, sOutputRaster, sVal, dLevelText, sErrMsg)

            ' On failure, an error is added and two log entries are written, one with the version
            ' string and the error text and a finishing entry, before the method leaves.
            If pTempRasterDataset2 Is Nothing Then
                'raise an error.
                message.AddError(2, MyConst.ERR_RASTER_NOT_CREATED & IGPFunction_DisplayName & sErrMsg)
                sFuncName = ArcGisHelpers.ET_GetVerString() & MyConst.ERR_RASTER_CREATE_FAILED & sErrMsg
                sDestVar = IGPFunction_DisplayName
                bLogEntry = True
                bLogEntry = LogFile.ET_WriteLogEntry(sFuncName, sDestVar, bLogEntry)
                sFuncName = MyConst.STR_TOOL_FINISHED
                sDestVar = MyConst.STR_ESRI_DEBUG_WINDOW
                bLogEntry = False
                bLogEntry = LogFile.ET_WriteLogEntry(sFuncName, sDestVar, bLogEntry)
                Exit Sub
            End If

            ' build pyramids if necessary
            If Left(ArcGisHelpers.getMDVersion(), 2) = getMDVer10b Then
                ' The first two characters of the version string choose the pyramid interface;
                ' either way, pyramids are created only when none are present.
                pInputPyramid2 = CType(pTempRasterDataset2, IRasterPyramid2)
                If Not pInputPyramid2.Present Then
                    pInputPyramid2.Create()
                End If

            Else
                ppPyramid = CType(pTempRasterDataset2, IRasterPyramid)
                If Not ppPyramid.Present Then
                    ppPyramid.Create()
                End If
            End If


            ' Success is logged with the create-raster message, followed by the same finishing
            ' entry as the failure path.
            sFuncName = MyConst.STR_CREATE_RASTER_MESSAGE
            sDestVar = IGPFunction_DisplayName
            bLogEntry = True
            bLogEntry = LogFile.ET_WriteLogEntry(sFuncName, sDestVar, bLogEntry)
            sFuncName = MyConst.STR_TOOL_FINISHED
            sDestVar = MyConst.STR_ESRI_DEBUG_WINDOW
            bLogEntry = False
            bLogEntry = LogFile.ET_WriteLogEntry(sFuncName, sDestVar, bLogEntry)
        Catch
            ' Any unexpected exception, including one from a cast or a pyramid build, becomes a
            ' single error that carries Err.Description.
            message.AddError(2, IGPFunction_DisplayName & MyConst.ERR_CA_EXECUTE & Err.Description)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Factory that returns a new instance of the tool as an IGPFunction.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXCostAllocationRaster()
    End Function
End Class
End Namespace
