' Implements an ArcGIS geoprocessing function that builds a new raster from an input raster, an
' optional filler raster and an optional numeric filler value. A shared processing routine does
' the pixel work, and this code then builds pyramids on the result. The framework reads
' ParameterInfo to learn the four parameters, calls Validate as they are edited, and calls Execute
' to run. All three depend on the same fixed parameter order: input, output, filler raster, filler
' value. Validate walks that order so the input's extent and spatial reference can be stamped on
' the output element and tested for overlap with the filler.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXReplaceNoData
Implements IGPFunction
Implements IGPToolBackground
    '********************************************************
    'Title         :IXLABEXReplaceNoData.vb
    'Description   :Checks for areas not covered by the input
    '               existing raster coverage and coverage extent.  Areas that
    '               are NoData in the inputs are assigned the filler value
    '               or filled with the values from the filler raster.
    '********************************************************
    Dim pInParamVal As IGPValue 'input parameter value
    ''' <summary>
    ''' Parameter definitions built by ParameterInfo on the first Validate call and cached for later
    ''' calls; Execute declares its own local of the same name for the incoming values, so it never
    ''' reads this field.
    ''' </summary>
    Dim pParamArr As IArray 'pParamArray as the name suggests
    ''' <summary>
    ''' One helper object, shared by Validate and Execute, that unpacks, tests for existence, opens,
    ''' packs and deletes geoprocessing values.
    ''' </summary>
    Dim pGP As GPUtilities = New GPUtilitiesClass 'Geoprocessing utilities object
    '
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The answer comes only from this shared helper; the setter below discards any
            ' assigned value, so this getter alone decides whether the tool may run in the
            ' background.
            Return ArcGisHelpers.ETS_IsBackgroundAllowed()
        End Get
        Set(value As Boolean)
            'dummy setting since only getting evaluation is important
        End Set
    End Property
    '
    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(38474)
        End Get
    End Property
    '
    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.ETS_GetGPToolName(67), IName)
        End Get
    End Property
    '
    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 830
        End Get
    End Property
    '
    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The resource string is appended with no separator added, so that string must supply
            ' any path separator between the application folder and the help file name.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property
    '
    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(60475)
        End Get
    End Property
    '
    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(15540)
        End Get
    End Property
    '
    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property
    '
    Private Function GetRenderer(pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        'Not implemented
        Return Nothing
    End Function
    '
    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing for the tool list is decided by a shared lookup; Execute still runs its own
        ' license gates before doing any processing.
        Return LookupTables2.ETS_IsToolLicensed()
    End Function
    '
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            'Assign function arguments and default values (if any)
            Try
                'Set up parameters, set values, and set dependencies
                Dim pParameters As IArray = New ArrayClass
                'Input Raster Dataset
                Dim pParameter As IGPParameterEdit = New GPParameterClass
                'Allow for both Dataset and layer parameters in Data Type
                pParameter.DataType = New DERasterDatasetTypeClass
                pParameter.DataType = New GPRasterLayerTypeClass
                ' An empty raster dataset element is the starting value; Validate treats an empty
                ' value as unset and skips all checks for it.
                pParameter.Value = New DERasterDatasetClass
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(51863)
                pParameter.Enabled = True
                'Allow geoprocessor object to use a unique parameter name
                pParameter.Name = EmbeddedResources.GetString(53174)
                ' This is index 0; Validate and Execute both read parameters by position, so
                ' changing the order of the Add calls would break both.
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pParameter)
                'Output raster dataset
                pParameter = New GPParameterClass
                pParameter.DataType = New DERasterDatasetTypeClass
                pParameter.Value = New DERasterDatasetClass
                ' Index 1, the output; Validate replaces its value with a clone that carries the
                ' input raster's extent and spatial reference.
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParameter.DisplayName = EmbeddedResources.GetString(51194)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.GetString(51221)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pParameter)
                'Input Filler Raster dataset layer or file
                pParameter = New GPParameterClass
                'Allow for both Dataset and layer parameters in Data Type
                pParameter.DataType = New DERasterDatasetTypeClass
                pParameter.DataType = New GPRasterLayerTypeClass
                pParameter.Value = New DERasterDatasetClass
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(60522)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.GetString(60551)
                ' Index 2, optional; Execute opens it only when its value is not empty, and when
                ' it is given the numeric filler value may be left blank.
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParameters.Add(pParameter)
                'Input filler value
                pParameter = New GPParameterClass
                ' Index 3, a double; optional here, but Execute stops with an error when its text
                ' is not numeric and no filler raster was supplied.
                pParameter.DataType = New GPDoubleTypeClass
                pParameter.Value = New GPDoubleClass
                pParameter.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParameter.DisplayName = EmbeddedResources.GetString(60580)
                pParameter.Enabled = True
                pParameter.Name = EmbeddedResources.GetString(60607)
                pParameter.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pParameters.Add(pParameter)
                Return pParameters
            Catch
                ' Any failure while building the definitions yields Nothing rather than a partly
                ' filled array.
                Return Nothing
            End Try
        End Get
    End Property
    '
    Private Function Validate(paramvalues As IArray, updateValues As Boolean, envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        'Validates the parameter values and prepares the output dataset element
        Dim iCount As Integer
        Dim iNumBands As Short
        Dim pMsgs As IGPMessages = New GPMessagesClass
        Dim pGPMsg As IGPMessage
        Dim pInParam, pOutParam As IGPParameter
        Dim pIDo As IDEGeoDataset
        Dim pGeoDS As IGeoDataset
        Dim pDS As IDataset = Nothing
        Dim pFC As IFeatureClass = Nothing
        Dim pLayer As IRasterLayer = Nothing
        Dim pInRasterDS As IRasterDataset2 = Nothing
        Dim pInRaster As IRaster = Nothing
        Dim pFillerEnv As IEnvelope = Nothing
        Dim pInRasterEnv As IEnvelope = Nothing
        Dim pReplaceEnv As IEnvelope = Nothing
        Dim pReplaceValueEnv As IEnvelope = Nothing
        Dim pVerifyEnv As IEnvelope = Nothing
        Dim pInRasterSR As ISpatialReference = Nothing
        Dim pFillerSR As ISpatialReference = Nothing
        Dim pReplaceValueSR As ISpatialReference = Nothing
        Dim pOutSR As ISpatialReference = Nothing
        Dim sReturnMessages As String = String.Empty
        Dim bInRasterGood As Boolean = False
        Dim bReplaceRasterGood As Boolean = False
        Dim bReplaceValueGood As Boolean = False
        Dim bPrecisionChangeNeeded As Boolean = False
        Dim pCL As IClone
        Dim pDERaster As IDERasterDataset
        Dim pDERasterDS As IDataElement
        Dim pOutVariable As IGPValue
        Dim sFType As String
        Try
            'Validate the values of the input parameters
            If pParamArr Is Nothing Then
                ' Built once and kept in the field so every later Validate call compares against
                ' the same definition objects.
                pParamArr = ParameterInfo
            End If
            'Update values if referenced source parameter exists
            pMsgs = pGP.InternalValidate(pParamArr, paramvalues, _
                updateValues, True, envMgr)
            ' InternalValidate has already produced one message per parameter; this loop refines
            ' them with ReplaceError at the same index. Cases 1 and 2 rely on the extent and
            ' spatial reference that case 0 leaves in locals earlier in this same loop, so the
            ' order cannot change.
            For iCount = 0 To pParamArr.Count - 1
                'Validate parameter value
                pInParam = CType(pParamArr.Element(iCount), IGPParameter)
                pOutParam = CType(paramvalues.Element(iCount), IGPParameter)
                ' Variables are unpacked to their underlying values, and the result is stored in
                ' the shared field, which Execute later overwrites.
                pInParamVal = pGP.UnpackGPValue(pOutParam)
                pGPMsg = pMsgs.GetMessage(iCount)
                ' Unset parameters get no checks beyond InternalValidate's; an unset input also
                ' leaves pInRasterEnv and pVerifyEnv Nothing for the later cases.
                If pInParamVal.IsEmpty Then
                    'Do not bother checking unset parameter values
                Else
                    Select Case iCount
                        Case 0 'Input raster or Layer
                            Dim strInput As String = pInParamVal.GetAsText()
                            ' Existing data is opened so the real raster supplies extent and
                            ' spatial reference; data that does not exist yet is read as a
                            ' geodataset element with its stored extent and spatial reference.
                            If pGP.Exists(pInParamVal) Then
                                'Replace any groups in the path name with defined for
                                'internal processing rules
                                If strInput.Contains(EmbeddedResources.GetString(49799)) Then
                                    'Replace start of group with internal definition
                                    strInput = WorkspaceTypeResolver.ETS_ConvertInputString( _
                                        strInput)
                                    ' The converted path is written back into the value, so later
                                    ' steps and the framework see the internal form.
                                    pInParamVal.SetAsText(strInput)
                                End If
                                ' Layers go through the layer helper and datasets through
                                ' CreateFullRaster; any other type opens nothing here and relies
                                ' on dialog checking.
                                Select Case pInParamVal.DataType.Name
                                    Case EmbeddedResources.GetString(51975)
                                        pLayer = CType(pGP.OpenDataset(pInParamVal), _
                                            IRasterLayer)
                                        pInRaster = RasterOperations.ETG_OpenRasterFromLayer( _
                                            pLayer)
                                    Case EmbeddedResources.GetString(52002)
                                        pInRasterDS = _
                                            CType(pGP.OpenDataset(pInParamVal), _
                                                    IRasterDataset2)
                                        pInRaster = pInRasterDS.CreateFullRaster
                                    Case Else
                                        'Do not handle, handled by dialog checking
                                End Select
                                'Check the extent
                                pGeoDS = CType(pInRaster, IGeoDataset)
                                ' The extent and spatial reference captured here feed the output
                                ' element in case 1 and the overlap test in case 2.
                                pInRasterEnv = pGeoDS.Extent
                                pInRasterSR = pGeoDS.SpatialReference
                                'Check the pixel type
                                sFType = RasterOperations.ETG_GetPixelType(pInRaster, iNumBands)
                                ' A band count of 99 returned through the pixel-type helper's
                                ' second argument is reported as an error on this parameter, but
                                ' the loop carries on.
                                If iNumBands = 99 Then
                                    pMsgs.ReplaceError(iCount, 2, pInParam.Name _
                                       & EmbeddedResources.GetString(53261))
                                End If
                            Else
                                pIDo = CType(pInParamVal, IDEGeoDataset)
                                pInRasterEnv = pIDo.Extent
                                pInRasterSR = pIDo.SpatialReference
                            End If
                            bInRasterGood = True
                            ' A missing or empty input extent returns at once, so the output and
                            ' filler parameters are not checked in that call.
                            If pInRasterEnv Is Nothing Then
                                pMsgs.ReplaceError(iCount, 2, _
                                pInParam.Name & EmbeddedResources.GetString(53310))
                                Return pMsgs
                            End If
                            If pInRasterEnv.IsEmpty Then
                                pMsgs.ReplaceError(iCount, 2, _
                                pInParam.Name & EmbeddedResources.GetString(53310))
                                Return pMsgs
                            End If
                            ' This assigns the same envelope object, not a copy, so the Intersect
                            ' in case 2 changes the envelope seen through pInRasterEnv as well.
                            pVerifyEnv = pInRasterEnv
                        Case 1 'Output raster
                            Dim sOutRast As String = String.Empty
                            Dim sOutPath As String = String.Empty
                            Dim sOutName As String = String.Empty
                            Dim bIsValidName As Boolean = False
                            Dim sValid As String = pInParamVal.GetAsText()
                            'Replace any groups in the path name defined
                            'for internal processing, if any
                            If sValid.Contains(EmbeddedResources.GetString(49799)) Then
                                'Replace start of group with internal definition
                                sValid = WorkspaceTypeResolver.ETS_ConvertInputString( _
                                    sValid)
                                pInParamVal.SetAsText(sValid)
                            End If
                            Dim bCanOverwrite As Boolean = True
                            ' The name check receives the text together with holders for raster,
                            ' path and name plus two flags; the flags decide which error, if any,
                            ' is raised below.
                            Dim sCheckResult As String = TempRasterManager.ETG_IsValidRasterName(sValid, _
                                sOutRast, sOutPath, sOutName, bIsValidName, bCanOverwrite)
                            ' A result other than the success text is only an error when the name
                            ' is invalid or overwrite is refused. Either error leaves the loop, so
                            ' the filler raster is not validated in that call.
                            If sCheckResult <> EmbeddedResources.GetString(51280) Then
                                If Not bIsValidName Then
                                    pMsgs.ReplaceError(iCount, 2, pInParam.DisplayName & sCheckResult)
                                    Exit For
                                ElseIf Not bCanOverwrite Then
                                    pMsgs.ReplaceError(iCount, 2, pInParam.DisplayName _
                                        & EmbeddedResources.GetString(51285))
                                    Exit For
                                End If
                            End If
                            'Give the output the extent and spatial reference of the input
                            pCL = CType(pInParamVal, IClone)
                            ' A clone is edited so the original value is not changed in place;
                            ' giving it the input's extent and spatial reference lets downstream
                            ' tools see the output's geometry before it exists.
                            pIDo = CType(pCL.Clone, IDEGeoDataset)
                            pIDo.Extent = pInRasterEnv
                            pIDo.SpatialReference = pInRasterSR
                            pDERaster = CType(pIDo, IDERasterDataset)
                            ' The output is described as single-band whatever the band count of
                            ' the input.
                            pDERaster.BandCount = 1
                            pDERasterDS = CType(pDERaster, IDataElement)
                            pOutVariable = CType(pDERasterDS, IGPValue)
                            ' Packing writes the described element back into the output parameter
                            ' the framework holds.
                            pGP.PackGPValue(pOutVariable, pOutParam)
                        Case 2 'Filler Raster
                            'Get extent for filler raster if dataset or layer
                            'Else use IDEGeodataset as usual
                            Dim sCheck As String = pInParamVal.GetAsText
                            ' Mirrors case 0 for the filler raster and reuses pLayer, pInRaster
                            ' and pInRasterDS, overwriting whatever case 0 left in them.
                            If pGP.Exists(pInParamVal) Then
                                If sCheck.Contains(EmbeddedResources.GetString(49799)) Then
                                    'Replace start of group with internal definition
                                    sCheck = WorkspaceTypeResolver.ETS_ConvertInputString( _
                                        sCheck)
                                    Dim pSetMsg As IGPMessage = pInParamVal.SetAsText(sCheck)
                                End If
                                Select Case pInParamVal.DataType.Name
                                    Case EmbeddedResources.GetString(51975)
                                        pLayer = CType(pGP.OpenDataset(pInParamVal), _
                                            IRasterLayer)
                                        pInRaster = RasterOperations.ETG_OpenRasterFromLayer( _
                                            pLayer)
                                    Case EmbeddedResources.GetString(52002)
                                        pInRasterDS = CType(pGP.OpenDataset(pInParamVal), _
                                            IRasterDataset2)
                                        pInRaster = pInRasterDS.CreateFullRaster
                                    Case Else
                                        'Do not handle, handled by dialog checking
                                End Select
                                pGeoDS = CType(pInRaster, IGeoDataset)
                                pReplaceEnv = pGeoDS.Extent
                                pFillerSR = pGeoDS.SpatialReference
                                sFType = RasterOperations.ETG_GetPixelType(pInRaster, _
                                    iNumBands)
                                If iNumBands = 99 Then
                                    pMsgs.ReplaceError(iCount, 2, pInParam.Name _
                                        & EmbeddedResources.GetString(53261))
                                End If
                            Else
                                pIDo = CType(pInParamVal, IDEGeoDataset)
                                pReplaceEnv = pIDo.Extent
                                pFillerSR = pIDo.SpatialReference
                            End If
                            bReplaceRasterGood = True
                            ' As with the input, a missing or empty filler extent returns at once
                            ' with an error on this parameter.
                            If pReplaceEnv Is Nothing Then
                                pMsgs.ReplaceError(iCount, 2, _
                                pInParam.Name & EmbeddedResources.GetString(60634))
                                Return pMsgs
                            End If
                            If pReplaceEnv.IsEmpty Then
                                pMsgs.ReplaceError(iCount, 2, _
                                pInParam.Name & EmbeddedResources.GetString(60634))
                                Return pMsgs
                            End If
                            'The filler raster must overlap the input raster
                            If pVerifyEnv IsNot Nothing Then
                                ' Intersect shrinks pVerifyEnv to the overlapping area. For
                                ' example, an input spanning x 0 to 100 and a filler spanning x
                                ' 150 to 200 leave it empty, so an error is set. When the input
                                ' was unset, pVerifyEnv is Nothing and the overlap test is
                                ' skipped.
                                pVerifyEnv.Intersect(pReplaceEnv)
                                If pVerifyEnv.IsEmpty Then
                                    pMsgs.ReplaceError(iCount, 2, _
                                    pInParam.Name & EmbeddedResources.GetString(60707))
                                End If
                            End If
                        Case 5
                    End Select
                End If
            Next iCount
            Return pMsgs
        Catch exc As Exception
            ' The error is attached to whichever parameter index the loop had reached when the
            ' exception was thrown, with text from the VB Err object.
            pMsgs.ReplaceError(iCount, 2, EmbeddedResources.GetString(50258) & Err.Description _
                & EmbeddedResources.GetString(50265))
            Return pMsgs
        End Try
    End Function
    '
    Private Sub Execute(paramvalues As IArray, _
        trackcancel As ITrackCancel, envMgr As IGPEnvironmentManager, _
        message As IGPMessages) Implements IGPFunction.Execute
        Dim dReplaceValue As Double
        Dim pOutRasterDS As IRasterDataset2
        Dim pInParam As IGPParameter
        Dim pInRasterDS As IRasterDataset2 = Nothing
        Dim pInFillerRasterDS As IRasterDataset2 = Nothing
        Dim pLayer As IRasterLayer = Nothing
        Try
            'Get input arguments
            Dim pParamArr As IArray = paramvalues
            ArcGisHelpers.ETS_IsLicensed()

            ' Parameters are read by the same fixed positions that ParameterInfo defines.
            pInParam = CType(pParamArr.Element(0), IGPParameter)
            pInParamVal = pInParam.Value
            ' Values that arrive as variables are unpacked to the actual data value before their
            ' type is checked.
            Dim pGPVar As IGPVariable = TryCast(pInParamVal, IGPVariable)
            If pGPVar IsNot Nothing Then
                pInParamVal = pGP.UnpackGPValue(pInParamVal)
            End If
            'Test for input
            Select Case pInParamVal.DataType.Name
                ' A layer is resolved to its underlying raster dataset and a dataset path is
                ' opened directly; any other type adds an error and stops before any output is
                ' touched.
                Case EmbeddedResources.GetString(51975)
                    pLayer = CType(pGP.OpenDataset(pInParamVal), IRasterLayer)
                    pInRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pLayer)
                Case EmbeddedResources.GetString(52002)
                    pInRasterDS = CType(pGP.OpenDataset(pInParamVal), _
                         IRasterDataset2)
                Case Else
                    message.AddError(2, pInParam.Name & EmbeddedResources.GetString(50284))
                    Exit Sub
            End Select

            pInParam = CType(pParamArr.Element(1), IGPParameter)
            pInParamVal = pInParam.Value
            pGPVar = TryCast(pInParamVal, IGPVariable)
            If Not pGPVar Is Nothing Then
                pInParamVal = pGP.UnpackGPValue(pInParamVal)
            End If
            Dim sOutputFile As String = pInParamVal.GetAsText
            Dim pGPEnv As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)
            ' An existing output is deleted only when the environment's overwrite setting is on,
            ' with a warning first; otherwise execution stops with an error and nothing is
            ' processed.
            If pGP.Exists(pInParamVal) Then
                If pGPEnv.OverwriteOutput Then
                    'Dataset exists but overwrite is true, so write messages before overwriting
                    message.AddWarning(sOutputFile & EmbeddedResources.GetString(50343))
                    pGP.Delete(pInParamVal)
                Else
                    'Dataset exists and overwrite is false, so write error message
                    message.AddError(2, sOutputFile & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            'Get other parameters
            pInParam = CType(pParamArr.Element(2), IGPParameter)
            pInParamVal = pInParam.Value

            ' An empty filler leaves pInFillerRasterDS Nothing, and the processing call receives
            ' it that way.
            If Not pInParamVal.IsEmpty Then
                pGPVar = TryCast(pInParamVal, IGPVariable)
                If Not pGPVar Is Nothing Then
                    pInParamVal = pGP.UnpackGPValue(pInParamVal)
                End If
                Select Case pInParamVal.DataType.Name
                    Case EmbeddedResources.GetString(51975)
                        pLayer = CType(pGP.OpenDataset(pInParamVal), IRasterLayer)
                        pInFillerRasterDS = RasterOperations.ETG_RasterDatasetFromLayer(pLayer)
                    Case EmbeddedResources.GetString(52002)
                        pInFillerRasterDS = CType(pGP.OpenDataset(pInParamVal), _
                            IRasterDataset2)
                    Case Else
                        message.AddError(2, pInParam.Name & EmbeddedResources.GetString(50284))
                        Exit Sub
                End Select
            End If
            'IF exists, get the fill value
            pInParam = CType(pParamArr.Element(3), IGPParameter)
            pInParamVal = pInParam.Value
            ' At least one filler source is required. A blank filler raster with value text "0"
            ' runs with 0.0. A filler raster with a blank value also runs, and dReplaceValue keeps
            ' the Double default 0.0. Both blank stops with an error.
            If Not IsNumeric(pInParamVal.GetAsText) And pInFillerRasterDS Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(60778))
                Exit Sub
            ElseIf IsNumeric(pInParamVal.GetAsText) Then
                dReplaceValue = CType(pInParamVal.GetAsText, Double)
            End If

            'Check the license before processing
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) _
                + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' The first gate requires twice entry 5 plus entries 2 and 9 of the secondary
                ' index table to total 10; any other total shows a license message and ends
                ' execution.
                Dim bShown As Boolean = ArcGisHelpers.ETS_ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' The second gate checks the spatial extension's capabilities and stops with the same
            ' message when the check fails.
            If Not LookupTables2.ETS_CheckExtensionCapabilities(LookupTables2.ETS_GetSpatialExtension()) Then
                ArcGisHelpers.ETS_ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            'Go to business
            Dim sCompressionType As String = EmbeddedResources.GetString(50592)
            Dim pIRPS As IRasterPyramid2
            Dim pIRP As IRasterPyramid
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), DisplayName, True)
            ' All pixel work happens in this shared routine, which receives the input dataset,
            ' output path, optional filler dataset, numeric filler and compression setting; this
            ' method treats a Nothing result as failure.
            pOutRasterDS = ModuleFlags.ETR_ReplaceNoDataProcessing(pInRasterDS, _
                sOutputFile, pInFillerRasterDS, dReplaceValue, sCompressionType)
            If pOutRasterDS Is Nothing Then
                ' On failure an error is added and log entries are written, then execution leaves
                ' before any pyramids are built.
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & _
                    EmbeddedResources.GetString(50592))
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() _
                    & EmbeddedResources.GetString(50695), DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If
            'After getting the output, create the image pyramids
            If Left(ArcGisHelpers.ETS_GetPyramidState(), 2) _
                = EmbeddedResources.GetString(51486) Then
                ' The first two characters of the pyramid state setting choose the interface: a
                ' match with the resource string uses IRasterPyramid2, anything else uses
                ' IRasterPyramid. Either way, pyramids are created only when not already present.
                pIRPS = CType(pOutRasterDS, IRasterPyramid2)
                If Not pIRPS.Present Then
                    pIRPS.Create()
                End If
            Else
                pIRP = CType(pOutRasterDS, IRasterPyramid)
                If Not pIRP.Present Then
                    pIRP.Create()
                End If
            End If

            'Log exit from function
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), DisplayName, True)
            ' These exit entries are written only on success; the failure path above writes its
            ' own pair before leaving.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

        Catch exc As Exception
            ' Any exception, including failed casts or opens of parameters, becomes a single error
            ' built from the display name and the VB Err description; nothing is rethrown to the
            ' framework.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) _
                & Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' A shared factory that returns a new instance on each call, so cached definitions and
    ''' parameter values are never shared between instances it creates.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXReplaceNoData()
    End Function
End Class
End Namespace
