' Implements a geoprocessing tool that clips a raster to a rectangular envelope and writes the
' result as a new raster dataset. ParameterInfo defines four parameters: input raster, output
' raster, an optional geodataset layer and a required envelope. Validate runs each time the user
' edits a value. It reads the input's spatial reference and checks the output name. If the user
' has not set the envelope, it fills it from the layer's extent, and it stamps the envelope onto
' the output's extent. Execute reads the values again, handles overwrite and extension checks,
' calls the clipping helper, builds pyramids and writes log entries. The fields carry state
' between Validate calls: the cached parameter definitions and the last layer value seen.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Each instance keeps its own validation state in the fields below, so state from one tool dialog
''' does not leak into another instance.
''' </summary>
Public Class IXLABEXClipRasterWithEnvelope
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch slot shared by Validate and Execute; every pass overwrites it before reading, so it
    ''' carries nothing meaningful from one call to the next.
    ''' </summary>
    Private value As IGPValue       '' Temporary variable used to store parameter value
    ''' <summary>
    ''' Filled on the first Validate call from ParameterInfo and reused afterwards; Execute declares
    ''' a local of the same name, so this field keeps holding the definitions.
    ''' </summary>
    Private parameters As IArray      '' Array used in the ParameterInfo and Execute methods
    Private gp As New GPUtilities                               '' Geoprocessing engine used for carrying out various tasks
    Private pDEUtil As IDEUtilities = New DEUtilities           '' ArcObjects utility methods for data elements
    ''' <summary>
    ''' Compared by reference with Is, so a new value object counts as a change even when its text
    ''' matches the old one, and that triggers an envelope refill.
    ''' </summary>
    Private pOldValue2 As IGPValue = Nothing                    '' Variable used to store the previously validated layer value

    '' In the geoprocessing function you can disallow the script from running in the background
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter ignores what is assigned, so the answer always comes from the helper.
            Return ArcGisHelpers.IsGPBackgroundOn()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(20561)
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Dim nameType As Integer = 12
            Return CType(NameFactory.CreateFunctionName(nameType), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 550
        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The resource string is appended to the directory path with no separator added, so it
            ' has to supply its own.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(61242)
        End Get
    End Property

    Friend ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(12940)
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    ' Expose tool within a Toolbox or Menubar (less any licensing restrictions)
    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Only affects whether the tool is offered; Execute separately checks out the extension
        ' before clipping.
        Return LookupTables2.IsExtensionLicensed()
    End Function

    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                ' Array order is the index order that Validate's Select Case and Execute's Element
                ' calls rely on: 0 input, 1 output, 2 layer, 3 envelope. Reordering these blocks
                ' breaks both methods.
                Dim pParamArray As IArray = New ESRI.ArcGIS.esriSystem.Array

                '' First parameter
                Dim pInRaster As IGPParameterEdit = New GPParameter
                pInRaster.DataType = New DERasterDatasetType
                pInRaster.DataType = New GPRasterLayerType
                pInRaster.Value = New DERasterDataset
                pInRaster.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pInRaster.DisplayName = EmbeddedResources.GetString(51863)
                pInRaster.Enabled = True
                pInRaster.Name = EmbeddedResources.GetString(51888)
                pInRaster.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pInRaster)

                ' Second parameter
                Dim pOutRaster As IGPParameterEdit = New GPParameter
                pOutRaster.DataType = New DERasterDatasetType
                pOutRaster.Value = New DERasterDataset
                pOutRaster.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pOutRaster.DisplayName = EmbeddedResources.GetString(51194)
                pOutRaster.Enabled = True
                pOutRaster.Name = EmbeddedResources.GetString(51221)
                pOutRaster.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pOutRaster)

                ' Third parameter 
                Dim pFCParameter As IGPParameterEdit = New GPParameter
                pFCParameter.DataType = New DEGeoDatasetType
                pFCParameter.Value = New DELayer
                pFCParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pFCParameter.DisplayName = EmbeddedResources.GetString(61307)
                pFCParameter.Enabled = True
                pFCParameter.Name = EmbeddedResources.GetString(61352)
                ' The only optional parameter; when it is left empty Validate never fills the
                ' envelope, so the user must type one.
                pFCParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParamArray.Add(pFCParameter)

                ' Fourth parameter 
                Dim pEnvelopeParameter As IGPParameterEdit = New GPParameter
                pEnvelopeParameter.DataType = New GPEnvelopeType
                pEnvelopeParameter.Value = New GPEnvelope
                pEnvelopeParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pEnvelopeParameter.DisplayName = EmbeddedResources.GetString(61395)
                pEnvelopeParameter.Enabled = True
                pEnvelopeParameter.Name = EmbeddedResources.GetString(61395)
                pEnvelopeParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' The dependency is given by parameter name, so this string must match the Name of
                ' another parameter in this array.
                pEnvelopeParameter.AddDependency(EmbeddedResources.GetString(61408))
                pParamArray.Add(pEnvelopeParameter)

                ' On any failure Nothing is returned, which leaves the parameters field unset so
                ' the next Validate call builds the array again.
                Return pParamArray
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs InternalValidate for the basic checks, then walks the parameters in index order and
    ''' replaces message i in place. Order matters: case 0 sets pInSpatialReference, which case 2
    ''' compares against, and case 1 sets pData and pOutParam, which case 3 needs. An Exit For in
    ''' case 1 ends the pass before cases 2 and 3.
    ''' </summary>
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim pixelType As Short
        Dim i As Integer
        Dim pSpatialReference As ISpatialReference
        Dim pData As IDEGeoDataset
        Dim pEnv As IEnvelope
        Dim pGeoData As IGeoDataset
        Dim pGPEnvelope As IGPEnvelope
        Dim pValue As IGPValue
        Dim pInSpatialReference As ISpatialReference
        Dim pMessage As IGPMessage
        Dim validateMsgs As IGPMessages = New GPMessages
        Dim pOutValue As IGPValue
        Dim param As IGPParameter
        Dim pParam2 As IGPParameter
        Dim varValue As IGPParameter
        Dim pOutParam As IGPParameter
        Dim pInRaster As IRaster
        Dim pInRasterDataset As IRasterDataset2 = Nothing
        Dim pRasterLayer As IRasterLayer = Nothing

        ' Locals start empty on every call; anything that must survive between calls lives in the
        ' fields.
        pInRaster = Nothing                         '' Stores the raster opened from the input data
        pSpatialReference = Nothing
        pOutParam = Nothing
        pEnv = Nothing
        pInSpatialReference = Nothing
        pData = Nothing
        Dim sPixType As String

        Try
            '' Create parameters
            If parameters Is Nothing Then parameters = Me.ParameterInfo

            '' First Step: Check all basic parameters
            validateMsgs = gp.InternalValidate(parameters, paramvalues, updateValues, True, envMgr)

            '' Second step: Check each parameter value
            For i = 0 To parameters.Count - 1
                ' param is the definition and varValue is the caller's current value at the same
                ' index; both arrays share the same ordering.
                param = parameters.Element(i)
                varValue = paramvalues.Element(i)

                '' Make temporary variable values to help streamline validation code
                value = gp.UnpackGPValue(varValue)

                ' Make temporary variable values for Messages
                pMessage = validateMsgs.GetMessage(i)

                ' An empty parameter skips its case entirely. An empty output, for example, leaves
                ' pOutParam as Nothing, so case 3 does nothing.
                If Not value.IsEmpty Then           '' If there's something in the parameter transfer box
                    Select Case i
                        Case 0
                            Dim sInRaster As String = value.GetAsText()

                            ' When the value exists as stored data it is opened to read pixel type
                            ' and spatial reference; otherwise it is treated as an in-memory
                            ' dataset element, and its extent and spatial reference are read
                            ' directly.
                            If gp.Exists(value) Then
                                If sInRaster.Contains(EmbeddedResources.GetString(49799)) Then                     ' Add quotation marks if there's a space in the path
                                    sInRaster = WorkspaceTypeResolver.AddQuotesToString(sInRaster)
                                    ' The quoted text is written back onto the value so later
                                    ' steps and the dialog see it; the returned message is not
                                    ' used.
                                    Dim pSetMessage As IGPMessage = value.SetAsText(sInRaster)
                                End If

                                ' Dimension a raster variable depending on the data type
                                Select Case value.DataType.Name
                                    ' The case labels compare DataType.Name with resource strings.
                                    ' A layer is opened through the layer helper and a dataset
                                    ' through CreateFullRaster; any other type leaves pInRaster as
                                    ' Nothing.
                                    Case EmbeddedResources.GetString(51975)
                                        pRasterLayer = DirectCast(gp.OpenDataset(value), IRasterLayer)
                                        pInRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)
                                    Case EmbeddedResources.GetString(52002)
                                        pInRasterDataset = DirectCast(gp.OpenDataset(value), IRasterDataset2)
                                        pInRaster = pInRasterDataset.CreateFullRaster()
                                End Select

                                ' pixelType is filled through the by-reference argument; when it
                                ' comes back as 99, the input's message becomes an error with code
                                ' 2.
                                sPixType = RasterOperations.ETG_GetPixelType(pInRaster, pixelType)
                                ' TryCast means a raster without IRasterProps leaves
                                ' pInSpatialReference as Nothing, and that Nothing is then what
                                ' case 2 compares.
                                Dim pInProps As IRasterProps = TryCast(pInRaster, IRasterProps)
                                If pInProps IsNot Nothing Then pInSpatialReference = pInProps.SpatialReference
                                If pixelType = 99 Then
                                    validateMsgs.ReplaceError(i, 2, param.Name & EmbeddedResources.GetString(52033))
                                End If
                            Else
                                '' If in Memory, then Properties 
                                pData = DirectCast(value, IDEGeoDataset)
                                pEnv = pData.Extent
                                pInSpatialReference = pData.SpatialReference
                            End If
                        Case 1
                            ' Holds the caller's own parameter object rather than the unpacked
                            ' value, so packing into it in case 3 changes what the framework sees
                            ' for the output.
                            pOutParam = paramvalues.Element(i)
                            Dim sName As String = String.Empty
                            Dim sPath As String = String.Empty
                            Dim sComplete As String = String.Empty
                            Dim bIsFGDB As Boolean = False
                            Dim sOutput As String = value.GetAsText()

                            If sOutput.Contains(EmbeddedResources.GetString(49799)) Then        ' Add quotation marks if there's a space in the path.
                                sOutput = WorkspaceTypeResolver.AddQuotesToString(sOutput)
                                Dim pSetMessage As IGPMessage = value.SetAsText(sOutput)
                            End If

                            Dim bCheckType As Boolean = True
                            ' Returns text and fills name, path, full name, the file geodatabase
                            ' flag and the type flag through by-reference arguments. A return
                            ' equal to the resource string means the name is accepted. For file
                            ' geodatabase output, an error is raised only when bCheckType came
                            ' back False. For other workspaces, the returned text itself becomes
                            ' the error, appended to the parameter's display name.
                            Dim sReturn As String = TempRasterManager.ETG_IsValidRasterName(sOutput, sName, sPath, sComplete, bIsFGDB, bCheckType)
                            If sReturn <> EmbeddedResources.GetString(51280) Then
                                If bIsFGDB Then
                                    If Not bCheckType Then
                                        validateMsgs.ReplaceError(i, 2, param.DisplayName & EmbeddedResources.GetString(51285))
                                        ' Leaving the loop here means case 3 never packs an extent
                                        ' onto a rejected output name.
                                        Exit For
                                    End If
                                Else
                                    validateMsgs.ReplaceError(i, 2, param.DisplayName & sReturn)
                                    Exit For
                                End If
                            End If

                            ' The clone lets case 3 change Extent and BandCount without touching
                            ' the object the framework holds until PackGPValue writes the result
                            ' back.
                            Dim pClone As IClone = value
                            pData = DirectCast(pClone.Clone, IDEGeoDataset)
                        ' Fills the envelope from the layer's extent only while the envelope's
                        ' Altered flag is False; once the user edits the envelope, changing the
                        ' layer no longer overwrites it.
                        Case 2
                            Dim sLayer As String = value.GetAsText()

                            If gp.Exists(value) Then
                                If sLayer.Contains(EmbeddedResources.GetString(49799)) Then                     ' Add quotation marks if there's a space in the path
                                    sLayer = WorkspaceTypeResolver.AddQuotesToString(sLayer)
                                    Dim pSetMessage As IGPMessage = value.SetAsText(sLayer)
                                End If
                                '' Compare this pointer to the one stored over multiple
                                '' iterations of the Validate function.
                                If pOldValue2 Is value Then Exit Select
                                pOldValue2 = value

                                ' Index 3 is hard-wired as the envelope, matching the order in
                                ' ParameterInfo.
                                pParam2 = paramvalues.Element(3)                      '' Get the envelope parameter.
                                If pParam2.Altered = False Then                             '' If not already set, populate it.
                                    ' A value that is not a dataset type cannot be opened for its
                                    ' extent, so the layer's message becomes an error instead.
                                    If gp.IsDatasetType(value) Then
                                        pGeoData = DirectCast(gp.OpenDataset(value), IGeoDataset)
                                        pGPEnvelope = New GPEnvelope
                                        pGPEnvelope.Extent = pGeoData.Extent
                                        pValue = pGPEnvelope
                                        gp.PackGPValue(pValue, pParam2)
                                        ' Validation runs again after the envelope is packed, so
                                        ' the messages reflect the new extent. This replaces
                                        ' validateMsgs, and errors set earlier in this loop are
                                        ' copied into the new object.
                                        Dim pPrevMsgs As IGPMessages = validateMsgs
                                        validateMsgs = gp.InternalValidate(parameters, paramvalues, updateValues, True, envMgr)
                                        ' Only messages for indices before i are carried over;
                                        ' later indices keep the fresh results from the rerun, and
                                        ' case 3 still runs on this pass.
                                        For j As Integer = 0 To i - 1
                                            If pPrevMsgs.GetMessage(j).IsError() Then validateMsgs.ReplaceError(j, pPrevMsgs.GetMessage(j).ErrorCode, pPrevMsgs.GetMessage(j).Description)
                                        Next
                                        ' A spatial reference mismatch between the input raster
                                        ' and the layer is only a warning on the layer, so the
                                        ' tool can still run.
                                        If Not ArcGisHelpers.ET_CompareSrefs(pInSpatialReference, pGeoData.SpatialReference) Then
                                            validateMsgs.ReplaceWarning(i, EmbeddedResources.GetString(61441))
                                        End If
                                    Else
                                        validateMsgs.ReplaceError(i, 2, param.Name & EmbeddedResources.GetString(61655))
                                    End If
                                End If
                            Else
                                ' Values that do not exist as stored data get the same reference
                                ' check inline; the value is unpacked to read the in-memory
                                ' geodataset's extent and spatial reference.
                                If Not pOldValue2 Is value Then
                                    pOldValue2 = value

                                    pParam2 = paramvalues.Element(3)        '' Get the envelope parameter.
                                    If pParam2.Altered = False Then        '' If not already set, populate it.

                                        ' Unpack the Geodataset and convert to a GP Envelope and set it at the output
                                        Dim pIEnv As IDEGeoDataset = DirectCast(gp.UnpackGPValue(value), IDEGeoDataset)

                                        pGPEnvelope = New GPEnvelope
                                        pGPEnvelope.Extent = pIEnv.Extent
                                        pValue = pGPEnvelope
                                        gp.PackGPValue(pValue, pParam2)

                                        Dim pPrevMsgs As IGPMessages = validateMsgs
                                        validateMsgs = gp.InternalValidate(parameters, paramvalues, updateValues, True, envMgr)
                                        For j As Integer = 0 To i - 1
                                            If pPrevMsgs.GetMessage(j).IsError() Then validateMsgs.ReplaceError(j, pPrevMsgs.GetMessage(j).ErrorCode, pPrevMsgs.GetMessage(j).Description)
                                        Next
                                        ' Same warning as the stored-data branch, but compared
                                        ' against the in-memory element's spatial reference.
                                        If Not ArcGisHelpers.ET_CompareSrefs(pInSpatialReference, pIEnv.SpatialReference) Then
                                            validateMsgs.ReplaceWarning(i, EmbeddedResources.GetString(61441))
                                        End If
                                    End If
                                End If
                            End If
                        ' Works only when case 1 on this pass produced both pData and pOutParam.
                        ' For example, an envelope from (0,0) to (100,50) becomes the output
                        ' element's extent with one band. That element is packed back into the
                        ' output parameter, so the output advertises the clipped extent.
                        Case 3
                            ' If not empty.
                            If pData IsNot Nothing AndAlso pOutParam IsNot Nothing Then
                                pGPEnvelope = DirectCast(value, IGPEnvelope)
                                If Not pGPEnvelope Is Nothing Then
                                    If Not pGPEnvelope.Extent.IsEmpty Then
                                        pData.Extent = pGPEnvelope.Extent
                                        Dim pRDData As IDERasterDataset = DirectCast(pData, IDERasterDataset)
                                        pRDData.BandCount = 1
                                        Dim pOutElement As IDataElement = DirectCast(pRDData, IDataElement)
                                        pOutValue = DirectCast(pOutElement, IGPValue)

                                        gp.PackGPValue(pOutValue, pOutParam)

                                    End If
                                End If
                            End If
                        Case Else
                            Dim dValue As Double = CDbl(value.GetAsText())
                            Dim dMin As Double = 0
                            If dValue < dMin Then
                                validateMsgs.ReplaceError(i, 2, param.DisplayName & EmbeddedResources.GetString(58450))
                            End If
                    End Select
                End If
            Next i
        Catch ex As Exception
            Dim sMsg As MsgBoxResult = MsgBox(Err.Description)
            ' Any exception adds one general error with code 2 wrapped around Err.Description. The
            ' messages collected so far in this pass are returned with it.
            validateMsgs.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return validateMsgs
        End Try
        Return validateMsgs
    End Function

    '' This is where tool scripting code goes. We use "Try-Catch" blocks to trap errors.
    '' If there is an error, redirect to the "Catch" section.
    Private Sub Execute(ByVal paramvalues As IArray, ByVal TrackCancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        ' Reads parameters 0, 1 and 3 only; the layer at index 2 is not read here, so the envelope
        ' alone drives the clip. The steps run in order: open input, overwrite check, read
        ' envelope, extension checks, log, clip, pyramids, log.
        Dim pSpatialRef As ISpatialReference = Nothing
        Dim pEnvelope As IEnvelope = Nothing                    '' ArcObjects envelope
        Dim pRasterDS As IRasterDataset2
        Dim param As IGPParameter
        Dim pInRasterDS As IRasterDataset2 = Nothing
        Dim pInRasterLayer As IRasterLayer = Nothing            '' Dimension a raster layer as an option for a raster input.

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim parameters As IArray = paramvalues
            ' The environment is initialized before any dataset is opened.
            ArcGisHelpers.InitializeEnvironment()

            '' Dimension a raster variable depending on the data type.
            param = parameters.Element(0)                         '' Dimension a parameter variable.
            value = param.Value
            ' Values that arrive wrapped as IGPVariable are unpacked first, so the DataType.Name
            ' test sees the underlying value.
            If TypeOf value Is IGPVariable Then value = gp.UnpackGPValue(value)
            Select Case value.DataType.Name
                Case EmbeddedResources.GetString(51975)
                    pInRasterLayer = DirectCast(gp.OpenDataset(value), IRasterLayer)
                    pInRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pInRasterLayer)
                Case EmbeddedResources.GetString(52002)
                    pInRasterDS = DirectCast(gp.OpenDataset(value), IRasterDataset2)
                ' An unrecognised input type reports an error and returns before anything at the
                ' output path is deleted.
                Case Else
                    message.AddError(2, param.Name & EmbeddedResources.GetString(50284))
                    Exit Sub
            End Select

            param = parameters.Element(1)                         '' Dimension a parameter variable.
            value = param.Value
            Dim ptemp As IGPVariable = TryCast(value, IGPVariable)
            If ptemp IsNot Nothing Then value = gp.UnpackGPValue(value)

            ' Overwrite checks
            Dim sOutput As String = value.GetAsText
            Dim pEnvGP As IGeoProcessorSettings = DirectCast(envMgr, IGeoProcessorSettings)
            ' If the output exists and overwrite is on, it is deleted with a warning before the
            ' clip. A later failure therefore leaves nothing at that path. With overwrite off, the
            ' tool stops with an error.
            If gp.Exists(value) Then
                If pEnvGP.OverwriteOutput Then
                    message.AddWarning(sOutput & EmbeddedResources.GetString(50343))
                    gp.Delete(value)
                Else
                    message.AddError(2, sOutput & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            '' Get the envelope parameter
            param = parameters.Element(3)                         '' Dimension a parameter variable.
            value = param.Value
            Dim vtemp2 As IGPVariable = TryCast(value, IGPVariable)
            If vtemp2 IsNot Nothing Then value = gp.UnpackGPValue(value)

            ' An empty envelope leaves pEnvelope as Nothing, and that Nothing is passed to the
            ' clip helper as is.
            If Not value.IsEmpty Then
                Dim pGPEnvelope As IGPEnvelope = DirectCast(value, IGPEnvelope)
                pEnvelope = pGPEnvelope.Extent
            End If

            ' When this check fails, a message is shown and the method returns without adding
            ' anything to the message list.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bShown As Boolean = ArcGisHelpers.ShowMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            ' Returns the same way, showing the same message, when the extension cannot be checked
            ' out.
            If Not LookupTables2.CheckOutExtension(LookupTables2.GetExtensionCode()) Then
                Dim bShown As Boolean = ArcGisHelpers.ShowMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim sTempName As String = EmbeddedResources.GetString(50592)
            Dim sLogEntry As String = EmbeddedResources.GetString(50647)
            Dim sLogContext As String = DisplayName
            Dim bLog As Boolean = True
            ' The start entry is written before the clip, so it appears in the log whether or not
            ' the clip succeeds.
            Dim bAdd As Boolean = LogFile.ET_WriteLogEntry(sLogEntry, sLogContext, bLog)

            '' Do the clip
            pRasterDS = ModuleFlags.ClipRasterToEnvelope(pInRasterDS, sOutput, pEnvelope, sTempName)

            ' Nothing from the clip helper means failure. The error names the tool and the
            ' temporary name. The log gets a failure entry and then a closing entry written with
            ' bLog False, mirroring the success path below.
            If pRasterDS Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & sTempName)
                sLogEntry = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sTempName
                sLogContext = DisplayName
                bLog = True
                bAdd = LogFile.ET_WriteLogEntry(sLogEntry, sLogContext, bLog)

                sLogEntry = EmbeddedResources.GetString(50712)
                sLogContext = EmbeddedResources.GetString(3394)
                bLog = False
                LogFile.ET_WriteLogEntry(sLogEntry, sLogContext, bLog)
                Exit Sub
            Else
                ' The first two characters of the version string choose between IRasterPyramid2
                ' and IRasterPyramid; either way, pyramids are built only when none are present.
                If Left(ArcGisHelpers.GetArcGisVersion(), 2) = EmbeddedResources.GetString(51486) Then
                    Dim pPyramid As IRasterPyramid2 = DirectCast(pRasterDS, IRasterPyramid2)
                    If pPyramid.Present = False Then
                        pPyramid.Create()
                    End If
                Else
                    Dim pPyramid As IRasterPyramid = DirectCast(pRasterDS, IRasterPyramid)
                    If pPyramid.Present = False Then
                        pPyramid.Create()
                    End If
                End If
            End If

            '' Write message entries to the log file about ending the tool.
            sLogEntry = EmbeddedResources.GetString(50781)
            sLogContext = DisplayName
            bLog = True
            LogFile.ET_WriteLogEntry(sLogEntry, sLogContext, bLog)
            ' Closing pair of entries, the same one written on the failure path, with bLog False
            ' for the second.
            sLogEntry = EmbeddedResources.GetString(50712)
            sLogContext = EmbeddedResources.GetString(3394)
            bLog = False
            LogFile.ET_WriteLogEntry(sLogEntry, sLogContext, bLog)

        Catch
            ' Any exception becomes one error prefixed with the tool's display name. An output
            ' deleted or partly written before the failure is left as it is.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Shared factory that returns a fresh instance each time, so validation state held in the
    ''' fields is never shared between callers.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXClipRasterWithEnvelope()
    End Function
End Class
End Namespace
