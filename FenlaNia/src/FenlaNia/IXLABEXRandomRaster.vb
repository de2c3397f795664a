Imports System.Text
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports RasterTools


Namespace FenlaNia
''' <summary>
''' Geoprocessing tool that writes a single-band random raster. Validate and Execute both read
''' parameters by position, so the order built in ParameterInfo is a contract: 0 output raster, 1
''' spatial reference, 2 mask layer, 3 extent, 4 cell size, 5 randomizer, 6 scaling constant.
''' </summary>
Public Class IXLABEXRandomRaster
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground
    ''' <summary>
    ''' Scratch value shared by Validate and Execute. Each step reassigns it before use, so it holds
    ''' nothing meaningful between calls.
    ''' </summary>
    Private pGPValues As IGPValue
    ''' <summary>
    ''' Built from ParameterInfo on the first Validate call.
    ''' </summary>
    Private pGPParameters As IArray

    Private pGPUtils As GPUtilities = New GPUtilitiesClass
    Private pDEUtils As IDEUtilities = New DEUtilitiesClass
    ''' <summary>
    ''' Last mask layer value seen by Validate. It is compared by reference, so the extent is
    ''' derived again only when a different value object arrives, not on every validation pass.
    ''' </summary>
    Private prevInput As IGPValue = Nothing

    'Added for ArcMap Background Processing.
    'This function can be processed in the background
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The host asks this before each run. Assigning the property has no effect because the
            ' setter ignores the value.
            CanRunInBackground = ArcGisHelpers.IsBackgroundAllowed()
        End Get
        Set(ByVal value As Boolean)
            'Nothing to do here
        End Set
    End Property


    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(20310)
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_fullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.CreateName(11), IName)
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_helpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 690
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_helpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_metadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(62229)
        End Get
    End Property

    Private ReadOnly Property esri_system_igpFunction_name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(12903)
        End Get
    End Property


    Private ReadOnly Property esri_system_igpFunction_dialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            'not implemented
            Return Nothing
        End Get
    End Property

    Private Function esri_system_igpFunction_getRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        'Not implemented
        Return Nothing
    End Function

    Private Function esri_system_igpFunction_isLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return (LookupTables2.IsGPExtensionLicensed())
    End Function

    ''' <summary>
    ''' A new array is built on every call. Any exception returns Nothing instead of a partial list.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Dim pArray As IArray
            Dim pGpParam As IGPParameterEdit

            Try

                pArray = New ArrayClass

                'Output raster
                pGpParam = New GPParameterClass
                pGpParam.DataType = New DERasterDatasetType
                pGpParam.Value = New DERasterDataset
                pGpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pGpParam.DisplayName = EmbeddedResources.GetString(51194)
                pGpParam.Enabled = True
                pGpParam.Name = EmbeddedResources.GetString(51221)
                pGpParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArray.Add(pGpParam)


                'Output Spatial Reference
                pGpParam = New GPParameterClass
                pGpParam.DataType = New GPSpatialReferenceType
                pGpParam.Value = New GPSpatialReference
                pGpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGpParam.DisplayName = EmbeddedResources.GetString(61862)
                pGpParam.Enabled = True
                pGpParam.Name = EmbeddedResources.GetString(61911)
                pGpParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pArray.Add(pGpParam)


                'Mask Input
                pGpParam = New GPParameterClass
                pGpParam.DataType = New DEGeoDatasetType
                pGpParam.Value = New ESRI.ArcGIS.DataSourcesFile.DELayer
                pGpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGpParam.DisplayName = EmbeddedResources.GetString(61307)
                pGpParam.Enabled = True
                pGpParam.Name = EmbeddedResources.GetString(61352)
                pGpParam.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                pArray.Add(pGpParam)


                'Extent
                pGpParam = New GPParameterClass
                pGpParam.DataType = New GPEnvelopeType
                pGpParam.Value = New GPEnvelope
                pGpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGpParam.DisplayName = EmbeddedResources.GetString(61395)
                pGpParam.Enabled = True
                pGpParam.Name = EmbeddedResources.GetString(61395)
                pGpParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Ties the extent to the parameter named by this resource string, so the dialog
                ' can offer that dataset's extent.
                pGpParam.AddDependency(EmbeddedResources.GetString(61408))
                pArray.Add(pGpParam)

                'Cell Size Input
                pGpParam = New GPParameterClass
                pGpParam.DataType = New GPDoubleType
                pGpParam.Value = New GPDouble
                pGpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGpParam.DisplayName = EmbeddedResources.GetString(51242)
                pGpParam.Enabled = True
                pGpParam.Name = EmbeddedResources.GetString(51261)
                pGpParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArray.Add(pGpParam)

                'Randomizer constant
                pGpParam = New GPParameterClass
                pGpParam.DataType = New GPLongType
                pGpParam.Value = New GPLong
                pGpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGpParam.DisplayName = EmbeddedResources.GetString(62274)
                pGpParam.Enabled = True
                pGpParam.Name = EmbeddedResources.GetString(62293)
                pGpParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArray.Add(pGpParam)

                'Scaling Constant
                pGpParam = New GPParameterClass
                pGpParam.DataType = New GPLongType
                pGpParam.Value = New GPLong
                pGpParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pGpParam.DisplayName = EmbeddedResources.GetString(62312)
                pGpParam.Enabled = True
                pGpParam.Name = EmbeddedResources.GetString(62331)
                pGpParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pArray.Add(pGpParam)

                Return pArray

            Catch
                Return Nothing
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Runs the framework's internal validation first, then per-index checks that replace its
    ''' messages. Empty parameters get no custom checks.
    ''' </summary>
    Private Function esri_system_igpFunction_validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, _
    ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate

        Dim pOutMessages As IGPMessages = New GPMessagesClass
        Dim pParam As IGPParameter
        Dim pFeatureParam As IGPParameter = Nothing
        Dim pExtentParam As IGPParameter
        Dim pGPValue As Object
        Dim i As Integer
        Dim pCloneValue As IClone
        Dim pOutPutDS As IDEGeoDataset = Nothing
        Dim pGeoDS As IGeoDataset
        Dim pGPEnv As IGPEnvelope
        Dim pGPSpatialRef As IGPSpatialReference
        Dim pGPResultValue As IGPValue
        Dim pOutPutRasterDS As IDERasterDataset
        Dim pOutMessage As IGPMessage

        Dim pSref As ISpatialReference = New UnknownCoordinateSystem


        Try

            pOutMessages = New GPMessagesClass

            'get the gp parameters 
            If pGPParameters Is Nothing Then pGPParameters = ParameterInfo
            ' This must come first. Later ReplaceError and ReplaceWarning calls overwrite the
            ' messages it creates.
            pOutMessages = pGPUtils.InternalValidate(pGPParameters, paramvalues, updateValues, True, envMgr)

            '****************************
            'CUSTOM Validation
            ' STEP THROUGH EACH PARAMETER AND 'DO CUSTOM VALIDATION STYLE STUFF
            '****************************

            For i = 0 To pGPParameters.Count - 1
                pParam = pGPParameters.Element(i)
                pGPValue = paramvalues.Element(i)
                pGPValues = pGPUtils.UnpackGPValue(pGPValue)
                ' Fetched for parity with the parameter index; ReplaceError and ReplaceWarning
                ' take i directly.
                pOutMessage = pOutMessages.GetMessage(i)

                If Not pGPValues.IsEmpty Then

                    Select Case i

                        ' This case must run before case 3 in the same pass. Case 3 reuses
                        ' pFeatureParam and pOutPutDS set here.
                        Case 0      'Output raster
                            pFeatureParam = paramvalues.Element(i)

                            Dim sTempName As String = String.Empty
                            Dim sTempWS As String = String.Empty
                            Dim sTempType As String = String.Empty
                            Dim bTempValid As Boolean = False
                            Dim sTempText As String = pGPValues.GetAsText()

                            'strip any quotes from the path so validation functions get a clear path
                            If sTempText.Contains(EmbeddedResources.GetString(49799)) Then
                                sTempText = WorkspaceTypeResolver.ReplaceBadPathChars(sTempText)
                                pGPValues.SetAsText(sTempText)
                            End If

                            'Changed to True for Raster Catalogs
                            'input can be any type of existing raster type
                            Dim bIsExistingResult = True

                            ' sResult is compared to a fixed resource string below. Only a
                            ' different result leads on to the validity flags.
                            Dim sResult = TempRasterManager.ETG_IsValidRasterName(sTempText, sTempName, sTempWS, sTempType, bTempValid, bIsExistingResult)

                            If sResult <> EmbeddedResources.GetString(51280) Then
                                If bTempValid = True Then
                                    If bIsExistingResult <> True Then
                                        'New name only is allowed for output only
                                        pOutMessages.ReplaceError(i, 2, pParam.DisplayName & EmbeddedResources.GetString(51285))
                                        ' Leaving the loop skips the checks on parameters 1 to 6,
                                        ' so their errors appear only after the output name is
                                        ' accepted.
                                        Exit For
                                    End If
                                Else
                                    pOutMessages.ReplaceError(i, 2, pParam.DisplayName & sResult)
                                    Exit For
                                End If
                            End If

                            'create a IGeoDataset object that just contains the extent of the input layer
                            pCloneValue = DirectCast(pGPValues, IClone)
                            ' A clone is edited in case 3 and packed back, so the user's value
                            ' object is not changed in place.
                            pOutPutDS = DirectCast(pCloneValue.Clone, IDEGeoDataset)

                        Case 1      'Output spatial reference
                            If pGPValues.IsEmpty Then
                                'no user-specified output so create an 'Unknown' spatial reference that can be examined later
                                pSref = New UnknownCoordinateSystem
                            Else
                                'We actually have a user-specified spatial reference!
                                pGPSpatialRef = DirectCast(pGPValues, IGPSpatialReference)
                                pSref = pGPSpatialRef.SpatialReference
                            End If


                        Case 2      'Default Layer to set extent encompassing all datasets in the input surface

                            Dim pName As String = pGPValues.GetAsText

                            'Changed to True for Raster Catalogs
                            'input can be any type of existing layer (it is a layer input)
                            If pGPUtils.Exists(pGPValues) = True Then

                                'strip any quotes from the path so validation functions get a clear path
                                If pName.Contains(EmbeddedResources.GetString(49799)) Then
                                    pName = WorkspaceTypeResolver.ReplaceBadPathChars(pName)
                                    pGPValues.SetAsText(pName)
                                End If

                                ' Reference inequality also holds the first time, when prevInput
                                ' is Nothing.
                                If prevInput IsNot pGPValues Then

                                    ' If the GP Values input does not equal what was set as the previous input
                                    ' Update the previous input to equal the current GP Value input.
                                    prevInput = pGPValues
                                    pExtentParam = paramvalues.Element(3)

                                    ' Check to see if altered is False.  Altered will
                                    ' return true after a value is stored into the 
                                    ' parameter (paramvalues). 
                                    If pExtentParam.Altered = False Then

                                        If pGPUtils.IsDatasetType(pGPValues) Then ' -- check to see if the input is a valid dataset.
                                            pGeoDS = pGPUtils.OpenDataset(pGPValues)
                                            'Create a Geo DS to store into the default query
                                            'GP Parameter.  This GP Parameter will be validated with
                                            'snoop values (layer or catalog path).
                                            pGPEnv = New GPEnvelope
                                            pGPEnv.Extent = pGeoDS.Extent
                                            pGPResultValue = pGPEnv
                                            'Pack and validate GP Value (this will make the 
                                            'parameter valid)
                                            pGPUtils.PackGPValue(pGPResultValue, pExtentParam)
                                            ' Validation is rerun after packing so the extent
                                            ' parameter shows as valid. This rebuilds the message
                                            ' list, which is why earlier custom messages do not
                                            ' survive it. Checks on parameters 3 to 6 come later,
                                            ' so their errors are kept.
                                            pOutMessages = pGPUtils.InternalValidate(pGPParameters, paramvalues, updateValues, True, envMgr)
                                            ' pSref was set by case 1 in this same pass. A
                                            ' mismatch between it and the layer's reference is
                                            ' only a warning, not an error.
                                            If Not ArcGisHelpers.ET_CompareSrefs(pSref, pGeoDS.SpatialReference) Then pOutMessages.ReplaceWarning(i, EmbeddedResources.GetString(61441))
                                        Else
                                            ' Not a valid dataset.
                                            ' Error on this parameter field.
                                            pOutMessages.ReplaceError(i, 2, pParam.Name & EmbeddedResources.GetString(61655))
                                        End If

                                    End If
                                End If    '  GP Values input and previously set value are the same.

                            Else
                                'Again the fall-back for the default layer (this is needed
                                'so that the default layer in the layer catalog can be changed by the user)
                                If prevInput IsNot pGPValues Then

                                    prevInput = pGPValues
                                    pExtentParam = paramvalues.Element(3)
                                    If pExtentParam.Altered = False Then

                                        Dim pGPio As IDEGeoDataset = CType(pGPUtils.UnpackGPValue(pGPValues), IDEGeoDataset)
                                        pGPEnv = New GPEnvelope
                                        pGPEnv.Extent = pGPio.Extent
                                        pGPResultValue = pGPEnv

                                        pGPUtils.PackGPValue(pGPResultValue, pExtentParam)
                                        pOutMessages = pGPUtils.InternalValidate(pGPParameters, paramvalues, updateValues, True, envMgr)
                                        If Not ArcGisHelpers.ET_CompareSrefs(pSref, pGPio.SpatialReference) Then pOutMessages.ReplaceWarning(i, EmbeddedResources.GetString(61441))

                                    End If
                                End If
                            End If

                        Case 3      'Output extent, check to see if any output mask was previously provided
                            ' pOutPutDS stays Nothing when the output parameter was empty or
                            ' failed its checks, and then the output value is left untouched.
                            If pOutPutDS IsNot Nothing Then
                                pGPEnv = DirectCast(pGPValues, IGPEnvelope)
                                If pGPEnv IsNot Nothing Then
                                    If Not pGPEnv.Extent.IsEmpty Then
                                        pOutPutDS.Extent = pGPEnv.Extent
                                        ' pSref keeps its unknown default here if parameter 1
                                        ' was empty, because empty parameters skip case 1.
                                        pOutPutDS.SpatialReference = pSref
                                        pOutPutRasterDS = DirectCast(pOutPutDS, IDERasterDataset)
                                        ' The tool always declares one band on the output
                                        ' description.
                                        pOutPutRasterDS.BandCount = 1

                                        Dim pDataEl As IDataElement = DirectCast(pOutPutRasterDS, IDataElement)
                                        pGPResultValue = pDataEl
                                        ' The output parameter now carries the chosen extent,
                                        ' spatial reference and band count.
                                        pGPUtils.PackGPValue(pGPResultValue, pFeatureParam)
                                    End If
                                End If
                            End If

                        Case 4      'Cell Size
                            'don't need to unpack but need to test for Numeric Value
                            If Not IsNumeric(pGPValues.GetAsText) Then
                                pOutMessages.ReplaceError(i, 2, pParam.Name & EmbeddedResources.GetString(51437))
                            End If


                        Case 5      'Randomizer constant
                            'don't need to unpack but need to test for Numeric Value
                            If Not IsNumeric(pGPValues.GetAsText) Then
                                pOutMessages.ReplaceError(i, 2, pParam.Name & EmbeddedResources.GetString(51437))
                            End If

                        Case 6      'Scaling constant
                            'don't need to unpack but need to test for Numeric Value and then value >=0
                            If Not IsNumeric(pGPValues.GetAsText) Then
                                pOutMessages.ReplaceError(i, 2, pParam.Name & EmbeddedResources.GetString(51437))
                            Else
                                ' Zero passes this check; only negative values are rejected.
                                If CDbl(pGPValues.GetAsText) < 0.0# Then
                                    pOutMessages.ReplaceError(i, 2, pParam.DisplayName & EmbeddedResources.GetString(58450))
                                End If
                            End If

                    End Select 'case
                End If
            Next


            Return pOutMessages

        Catch ex As Exception
            MsgBox(Err.Description)
            ' Errors raised during validation become a tool error, so the tool cannot run until
            ' they are resolved.
            pOutMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            Return pOutMessages
        End Try

    End Function

    ''' <summary>
    ''' Reads parameters by the same indices as Validate, then builds the raster and its pyramids,
    ''' logging start and end.
    ''' </summary>
    Private Sub esri_system_igpFunction_execute(ByVal paramvalues As IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute


        Dim pGPParam As IGPParameter
        Dim pOutPutSref As ISpatialReference2 = Nothing
        Dim pOutPutEnvelope As IEnvelope = Nothing
        Dim pGPExtents As IGPEnvelope
        Dim pGPSpatialRef As IGPSpatialReference
        Dim pOutPutRasterDS As IRasterDataset2
        Dim pInRaster As IRaster = Nothing
        Dim pTmpOutPutRasterDS As IRasterDataset2 = Nothing


        'Elements required for processing
        Dim sTempRaster As String
        Dim dScale As Double
        Dim iMultiplier As Integer
        Dim iConstant As Integer

        pGPExtents = Nothing
        pOutPutSref = Nothing
        pInRaster = Nothing
        pTmpOutPutRasterDS = Nothing

        Try

            Dim pGPParameters As IArray = paramvalues

            'first make sure that the extension is available again
            ArcGisHelpers.CheckGPExtensionLicense()

            '*******************
            'make sure that a dataset of the same name does not exist
            '******************

            '*******************
            'GET THE INPUT PARAMETERS
            '*******************

            'Collect the parameters from the ones that are set
            'in the UI or set by the "Set Parameters" Interface
            'use any of the methods

            'get the output raster
            pGPParam = DirectCast(pGPParameters.Element(0), IGPParameter)
            pGPValues = pGPParam.Value
            ' Model variables wrap the real value and must be unpacked before GetAsText or a cast.
            ' The same applies to each parameter below.
            If TypeOf pGPValues Is IGPVariable Then
                pGPValues = pGPUtils.UnpackGPValue(pGPValues)
            End If
            Dim pOutText0 As String = pGPValues.GetAsText

            Dim pGPSettings As IGeoProcessorSettings = DirectCast(envMgr, IGeoProcessorSettings)

            'If the output already exists, overwrite it only when the environment allows it
            If pGPUtils.Exists(pGPValues) Then
                If pGPSettings.OverwriteOutput = True Then
                    message.AddWarning(pOutText0 & EmbeddedResources.GetString(50343))
                    ' Deleted before creation, so an existing output is removed even if the later
                    ' raster creation fails.
                    pGPUtils.Delete(pGPValues)
                Else
                    message.AddError(2, pOutText0 & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If


            'get the output spatial reference
            pGPParam = DirectCast(pGPParameters.Element(1), IGPParameter)
            pGPValues = pGPParam.Value
            If TypeOf pGPValues Is IGPVariable Then
                pGPValues = pGPUtils.UnpackGPValue(pGPValues)
            End If
            ' An empty reference becomes an unknown coordinate system rather than Nothing.
            If pGPValues.IsEmpty Then
                'no user-specified output so create an 'Unknown' spatial reference that can be examined later
                pOutPutSref = New UnknownCoordinateSystem
            Else
                'We actually have a user-specified spatial reference!
                pGPSpatialRef = DirectCast(pGPValues, IGPSpatialReference)
                pOutPutSref = DirectCast(pGPSpatialRef.SpatialReference, ISpatialReference2)
            End If

            'get the output extent
            pGPParam = DirectCast(pGPParameters.Element(3), IGPParameter)
            pGPValues = pGPParam.Value
            If TypeOf pGPValues Is IGPVariable Then
                pGPValues = pGPUtils.UnpackGPValue(pGPValues)
            End If
            ' With an empty extent parameter, pOutPutEnvelope stays Nothing and is passed as
            ' Nothing to CreateRandomRaster.
            If Not pGPValues.IsEmpty Then
                pGPExtents = DirectCast(pGPValues, IGPEnvelope)
                pOutPutEnvelope = pGPExtents.Extent
            End If

            'get the cell size
            pGPParam = DirectCast(pGPParameters.Element(4), IGPParameter)
            pGPValues = pGPParam.Value
            If TypeOf pGPValues Is IGPVariable Then
                pGPValues = pGPUtils.UnpackGPValue(pGPValues)
            End If
            ' Non-numeric text makes CDbl throw. The outer Catch then reports it as a tool error.
            dScale = CDbl(pGPValues.GetAsText)

            'get the randomizer constant
            pGPParam = DirectCast(pGPParameters.Element(5), IGPParameter)
            pGPValues = pGPParam.Value
            If TypeOf pGPValues Is IGPVariable Then
                pGPValues = pGPUtils.UnpackGPValue(pGPValues)
            End If
            ' CInt rounds halves to even and throws outside the Int32 range. For example, "2.5"
            ' gives 2, "3.5" gives 4, and "3000000000" raises OverflowException.
            iMultiplier = CInt(pGPValues.GetAsText)

            'get the scaling constant
            pGPParam = DirectCast(pGPParameters.Element(6), IGPParameter)
            pGPValues = pGPParam.Value
            If TypeOf pGPValues Is IGPVariable Then
                pGPValues = pGPUtils.UnpackGPValue(pGPValues)
            End If
            iConstant = CInt(pGPValues.GetAsText)

            '**************
            'DO THE PROCESS
            '**************

            'Check out the Spatial Analyst Extension License
            'if not available, report it and exit this code
            If Not LookupTables2.CheckOutExtension(LookupTables2.SpatialAnalystExtensionCode()) Then
                ArcGisHelpers.ShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            'Now call the appropriate function in the GPTools module to create the surfaces
            'Send in the full path to the temp layer so that the function in the module can
            'set the workspace.
            sTempRaster = EmbeddedResources.GetString(50592)

            ' Log the beginning of this process
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), Me.DisplayName, True)

            ' A return of Nothing is the only failure signal checked here; exceptions fall to the
            ' outer Catch.
            pOutPutRasterDS = ModuleFlags.CreateRandomRaster(pOutText0, dScale, pOutPutEnvelope, iMultiplier, iConstant, pOutPutSref, sTempRaster)

            If pOutPutRasterDS Is Nothing Then

                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & sTempRaster)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sTempRaster, DisplayName, True)
                ' This closing log entry is written on both the failure path and the success path.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If


            ' The first two characters of the version string choose between the IRasterPyramid2
            ' and IRasterPyramid interfaces for building pyramids.
            If Left(ArcGisHelpers.GetArcGisVersion(), 2) = EmbeddedResources.GetString(51486) Then

                Dim pOutPutPyramid = DirectCast(pOutPutRasterDS, IRasterPyramid2)
                ' Pyramids are built only when absent, so any already present are kept.
                If pOutPutPyramid.Present = False Then
                    pOutPutPyramid.Create()
                End If
            Else
                Dim pOutPutPyramid = DirectCast(pOutPutRasterDS, IRasterPyramid)
                If pOutPutPyramid.Present = False Then
                    pOutPutPyramid.Create()
                End If
            End If

            ' Log the end of this process
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), Me.DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)


        Catch ex As Exception
            ' Exceptions are reported as tool errors and not rethrown. On this path the
            ' end-of-process log entries are not written.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try

    End Sub

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXRandomRaster()
    End Function
End Class
End Namespace
