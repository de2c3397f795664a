' Wraps a raster-smoothing step as an ArcGIS geoprocessing tool with three parameters: an input
' raster (layer or dataset), an output raster path, and a choice between two coded smoothing
' methods. The framework calls ParameterInfo to learn the parameters, Validate while the user
' edits them, and Execute to run. Validate lazily caches the parameter definitions in a shared
' field and copies the input's extent and spatial reference onto the output description. Execute
' reopens the input, handles overwriting, maps the method choice to an integer and runs several
' gating checks. It then hands the dataset to ModuleFlags.CreateOutputRaster, builds pyramids and
' writes log entries, reporting problems through IGPMessages rather than by throwing.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF
Imports FenlaNia
Imports RasterTools
Namespace FenlaNia
''' <summary>
''' Besides IGPFunction, the class implements IGPToolBackground so the framework can ask whether the
''' tool may run as a background process.
''' </summary>
Public Class IXLABEXSmoothRaster

    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements IGPToolBackground

#Region "Object Variables"
    ''' <summary>
    ''' Scratch slot reused for whichever parameter value is being examined; Validate and Execute
    ''' both overwrite it parameter by parameter, so after a call it holds only the last value
    ''' touched.
    ''' </summary>
    Dim pInArrayRaster As IGPValue
    ''' <summary>
    ''' Holds the parameter definitions from ParameterInfo while Validate runs, but Execute replaces
    ''' it with the runtime values array; it is never reset to Nothing, so Validate does not rebuild
    ''' it afterwards.
    ''' </summary>
    Dim [paramArray] As IArray
    ''' <summary>
    ''' One GPUtilities instance serves every unpack, pack, open, exists and delete call in both
    ''' Validate and Execute.
    ''' </summary>
    Dim pGPUtilities As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass
#End Region

#Region "IGPFunction Members"

#Region "IGPFunction Properties"

    Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The answer is delegated to ArcGisHelpers; the setter below ignores any assigned
            ' value, so the property is effectively read-only.
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(Value As Boolean)
            Exit Property
        End Set
    End Property

    ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get

            Return EmbeddedResources.GetString(18583)

        End Get
    End Property

    ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get

            ' The number is passed straight to NameFactory.CreateGPToolFullName to build the name
            ' object that identifies this tool.
            Dim toolNum As Integer = 6 'This tool number, in the toolbox

            Return NameFactory.CreateGPToolFullName(toolNum)

        End Get
    End Property

    ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get

            Return 780

        End Get
    End Property

    ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get

            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)

        End Get
    End Property

    ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get

            Dim name As String = EmbeddedResources.GetString(62399)
            Return name

        End Get
    End Property

    ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get

            Return EmbeddedResources.GetString(12664)

        End Get
    End Property

    ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get

            ' Returning Nothing means no custom dialog class is supplied for this tool.
            Return Nothing

        End Get
    End Property

    Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As System.Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer

        ' No custom renderer is supplied for any parameter.
        Return Nothing

    End Function

    Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' Licensing is decided entirely by LookupTables2.IsLicensed.
        Return LookupTables2.IsLicensed()
    End Function

    ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get

            ' A new array and new parameter objects are built on every read, so callers get
            ' independent copies; any exception yields Nothing instead of a partial array.
            Try
                'Setup array of parameters
                Dim [paramArray] As IArray = New ESRI.ArcGIS.esriSystem.Array
                Dim Param As IGPParameterEdit

                'First parameter - Input Raster
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                Param.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                ' The second DataType assignment replaces the first, so this parameter ends up
                ' typed as a raster layer while its initial value is a raster dataset element.
                Param.DataType = New ESRI.ArcGIS.Geoprocessing.GPRasterLayerType
                Param.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Param.DisplayName = EmbeddedResources.GetString(62444)
                Param.Enabled = True
                Param.Name = EmbeddedResources.GetString(51888)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(Param)

                'Second Parameter - name of output raster
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                Param.DataType = New ESRI.ArcGIS.Geodatabase.DERasterDatasetType
                Param.Value = New ESRI.ArcGIS.Geodatabase.DERasterDataset
                ' Marked as output so the framework treats the path as something the tool will
                ' create; Validate later fills in its extent, spatial reference and band count.
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                Param.DisplayName = EmbeddedResources.GetString(51194)
                Param.Enabled = True
                Param.Name = EmbeddedResources.GetString(51221)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(Param)

                'Third Parameter - smoothing method
                Param = New ESRI.ArcGIS.Geoprocessing.GPParameterClass
                Param.DataType = New ESRI.ArcGIS.Geoprocessing.GPStringType
                Param.Value = New ESRI.ArcGIS.Geoprocessing.GPString
                Param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                Param.DisplayName = EmbeddedResources.GetString(62487)
                Param.Enabled = True
                Param.Name = EmbeddedResources.GetString(62487)
                Param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' The coded value domain restricts the method to two entries, each using the same
                ' resource string as both code name and value; Execute compares the chosen text
                ' with the second code to pick the method number.
                Dim domainOption As IGPCodedValueDomain
                domainOption = New ESRI.ArcGIS.Geoprocessing.GPCodedValueDomainClass

                domainOption.AddStringCode(EmbeddedResources.GetString(62512), EmbeddedResources.GetString(62512))
                domainOption.AddStringCode(EmbeddedResources.GetString(62519), EmbeddedResources.GetString(62519))

                Param.Domain = CType(domainOption, IGPDomain)
                [paramArray].Add(Param)

                Return [paramArray]

            Catch
                Return Nothing
            End Try

        End Get
    End Property


#End Region

#Region "IGPFunction Methods"
    ''' <summary>
    ''' The messages object holds one entry per parameter, indexed like paramArray and paramvalues,
    ''' so ReplaceError(k, ...) targets parameter k.
    ''' </summary>
    Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim messages As IGPMessages = New GPMessagesClass
        Dim k As Integer
        Dim pEnvelope As IEnvelope = Nothing
        Dim pSpatialref As ISpatialReference = Nothing
        Dim pRasterDataset As IRasterDataset2 = Nothing
        Dim strLayerPath As String = String.Empty
        Dim pLayer As IRasterLayer = Nothing
        Dim pInRaster As IRaster = Nothing
        Dim pDEDataset As IDataset = Nothing
        Dim pDEGeoDataset As IDEGeoDataset
        Dim repairedPath As String

        Try

            'Initialize tool argument arrays, if needed
            If [paramArray] Is Nothing Then
                ' The definitions are only fetched on the first call; InternalValidate needs them
                ' to check the type, requirement and domain of each supplied value.
                [paramArray] = ParameterInfo
            End If

            'Do basic tool parameter validation
            messages = pGPUtilities.InternalValidate([paramArray], paramvalues, updateValues, True, envMgr)

            'Process each tool parameter - use extent, cell size etc from other params if not present
            'Get and store parameter values in object level variables
            For k = 0 To ([paramArray].Count - 1)

                'Send info parameter and value parameter to function which assigns the input value to the output parameter
                Dim inParam As IGPParameter = [paramArray].Element(k)
                Dim theParam As IGPParameter = paramvalues.Element(k)

                'Unpack parameter value
                pInArrayRaster = pGPUtilities.UnpackGPValue(theParam)
                Dim theMessage As IGPMessage = messages.GetMessage(k)

                'Test parameter value
                If pInArrayRaster.IsEmpty = True Then
                    Continue For
                End If


                ' Only indexes 0 and 1 have cases; the method parameter at index 2 relies solely
                ' on InternalValidate and its coded domain.
                Select Case CInt(k)

                    Case 0
                        'Get file path and check it exists
                        Dim strFilePath As String = pInArrayRaster.GetAsText

                        Dim testExists As Boolean = pGPUtilities.Exists(pInArrayRaster)
                        If testExists = True Then

                            'fix file path if needed
                            If strFilePath.Contains(EmbeddedResources.GetString(49799)) Then
                                repairedPath = WorkspaceTypeResolver.RepairPath(strFilePath)
                                pInArrayRaster.SetAsText(repairedPath)
                            End If

                            ' Two data type names are handled: a raster layer is opened and turned
                            ' into a raster, a raster dataset gets a full raster. If neither
                            ' matches, pInRaster stays Nothing and reading its extent below throws
                            ' into the Catch, which adds a generic error.
                            If pInArrayRaster.DataType.Name = EmbeddedResources.GetString(51975) Then

                                'Layer Extent and Spatial Reference
                                pLayer = CType(pGPUtilities.OpenDataset(pInArrayRaster), IRasterLayer)
                                pInRaster = RasterOperations.ETG_OpenRasterFromLayer(pLayer)

                            ElseIf pInArrayRaster.DataType.Name = EmbeddedResources.GetString(52002) Then

                                'File Extent and Spatial Reference
                                pRasterDataset = CType(pGPUtilities.OpenDataset(pInArrayRaster), IRasterDataset2)
                                pInRaster = pRasterDataset.CreateFullRaster

                            End If


                            'Raster Extent and Spatial Reference
                            Dim geoDataset As IGeoDataset = pInRaster
                            pEnvelope = geoDataset.Extent
                            pSpatialref = geoDataset.SpatialReference

                            ' Assigning Nothing to a Short gives 0, so if ETG_GetPixelType leaves
                            ' the band count unset it stays 0 and the check below flags the input.
                            Dim nBands As Short = Nothing
                            Dim strPixelType As String = RasterOperations.ETG_GetPixelType(pInRaster, nBands)

                            ' Or evaluates both sides; the input is rejected when the band value
                            ' is 9 or less, or exactly 99. For example 4 or 99 raises an error,
                            ' while 10 or 12 passes.
                            If nBands <= 9 Or nBands = 99 Then
                                messages.ReplaceError(k, 2, inParam.Name & EmbeddedResources.GetString(59665))
                            End If

                        Else

                            'Raster Environment - Extent
                            pDEGeoDataset = pInArrayRaster
                            pEnvelope = pDEGeoDataset.Extent
                            pSpatialref = pDEGeoDataset.SpatialReference

                        End If

                    Case 1
                        'output raster name, format, pyramid, mask
                        Dim outFolder As String = String.Empty
                        Dim Name As String = String.Empty
                        Dim newFilePath As String = String.Empty
                        Dim nameError As Boolean = False

                        'Get user specified name for output raster info
                        strLayerPath = pInArrayRaster.GetAsText

                        'Fix file path if needed
                        If strLayerPath.Contains(EmbeddedResources.GetString(49799)) Then
                            strLayerPath = WorkspaceTypeResolver.RepairPath(strLayerPath)
                            pInArrayRaster.SetAsText(strLayerPath)
                        End If

                        'Folder
                        'Check if folder is part of the name - if not, set current workspace as default save folder
                        Dim blnNameIsValid As Boolean = True
                        ' ETG_IsValidRasterName fills outFolder, Name, newFilePath, nameError and
                        ' blnNameIsValid through its arguments and returns a status string; only
                        ' the status, nameError and blnNameIsValid are used here.
                        Dim strNameStatus As String = TempRasterManager.ETG_IsValidRasterName(strLayerPath, outFolder, Name, newFilePath, nameError, blnNameIsValid)

                        ' The output is accepted when the status equals the expected resource
                        ' string, or when nameError is set but the name is still valid. Because of
                        ' this, inside the Else branch a set nameError always comes with an
                        ' invalid name.
                        If strNameStatus = EmbeddedResources.GetString(51280) Or (nameError = True And blnNameIsValid = True) Then

                            'Name root is ok
                            'Get extent and spatial reference from the input raster parameter to use as default values

                            'Update output raster
                            Dim pDEClone As IClone = pInArrayRaster
                            ' The value is cloned rather than edited in place, and PackGPValue
                            ' writes the changed clone back into the parameter so the framework
                            ' sees the derived extent, spatial reference and band count.
                            pDEGeoDataset = pDEClone.Clone
                            'save extent and spatial reference
                            pDEGeoDataset.Extent = pEnvelope
                            pDEGeoDataset.SpatialReference = pSpatialref

                            'Set number of bands
                            Dim pDERasterDataset As IDERasterDataset = pDEGeoDataset
                            ' The output is always described as single-band, whatever the input's
                            ' band count.
                            pDERasterDataset.BandCount = 1

                            Dim pDEDataElement As IDataElement = pDERasterDataset
                            Dim pOutRaster As IGPValue = pDEDataElement
                            pGPUtilities.PackGPValue(pOutRaster, theParam)

                        Else
                            'there is a problem with the output raster name - either not valid or something else is wrong with the output dataset
                            If nameError = True Then

                                If blnNameIsValid = False Then

                                    messages.ReplaceError(k, 2, inParam.DisplayName & EmbeddedResources.GetString(51285))
                                    ' Exit For stops the loop at the first output-name problem;
                                    ' since the output is parameter 1 and index 2 has no case, no
                                    ' further checks are skipped.
                                    Exit For

                                End If

                            Else

                                ' When no nameError was flagged, the status string itself is
                                ' appended as the error text.
                                messages.ReplaceError(k, 2, inParam.DisplayName & strNameStatus)
                                Exit For

                            End If

                        End If


                End Select
            Next

            Return messages

        Catch ex As Exception

            ' Err.Description holds the message of the exception just caught, so any failure in
            ' the loop becomes a single error added to the messages already collected.
            messages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))

            Return messages

        End Try

    End Function

    ''' <summary>
    ''' Values are read in fixed order (input, output, method), and each may arrive as a model
    ''' variable that is unpacked first. Any early problem adds an error or calls DoneErrorExit and
    ''' returns without creating output.
    ''' </summary>
    Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute



        Dim inParam As IGPParameter
        Dim pInRaster As IRaster = Nothing
        Dim pRaster_Dataset_MajFilt As IRasterDataset2 = Nothing
        Dim pLayerMajFilt As IRasterLayer = Nothing

        Try

            'Get tool parameters
            [paramArray] = paramvalues

            'Background Processing Log File - start time
            ArcGisHelpers.StampLog()

            'Get input raster
            inParam = [paramArray].Element(0)
            pInArrayRaster = inParam.Value

            'If the value is a variable then unpack it
            Dim pGPVariable As IGPVariable
            pGPVariable = TryCast(pInArrayRaster, IGPVariable)
            If Not pGPVariable Is Nothing Then
                pInArrayRaster = pGPUtilities.UnpackGPValue(pInArrayRaster)
            End If

            'If the value is a layer file then open it
            If pInArrayRaster.DataType.Name = EmbeddedResources.GetString(51975) Then

                pLayerMajFilt = pGPUtilities.OpenDataset(pInArrayRaster)
                pRaster_Dataset_MajFilt = RasterOperations.ETG_RasterDatasetFromLayer(CType(pLayerMajFilt, IRasterLayer))
                pInRaster = RasterOperations.ETG_OpenRasterFromLayer(pLayerMajFilt)

                'If the value is a dataset name and path then open it
            ElseIf pInArrayRaster.DataType.Name = EmbeddedResources.GetString(52002) Then

                pRaster_Dataset_MajFilt = pGPUtilities.OpenDataset(pInArrayRaster)
                pInRaster = pRaster_Dataset_MajFilt.CreateFullRaster

            Else
                ' Any other data type name stops the run here, before the output parameter is
                ' read.
                message.AddError(2, inParam.Name & EmbeddedResources.GetString(50284))
                Exit Sub

            End If

            'Get output raster
            inParam = [paramArray].Element(1)
            pInArrayRaster = inParam.Value

            'If the value is a variable then unpack it
            Dim pGPVariable_out As IGPVariable

            pGPVariable_out = TryCast(pInArrayRaster, IGPVariable)
            If Not pGPVariable_out Is Nothing Then
                pInArrayRaster = pGPUtilities.UnpackGPValue(pInArrayRaster)
            End If
            Dim outRasterFilename As String = pInArrayRaster.GetAsText()

            'Overwrite is allowed if environment variable "overwriteoutput = True"
            Dim geoProcessorSettings As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is deleted, with a warning, only when the environment's
            ' OverwriteOutput is true; otherwise the run stops with an error before any
            ' processing.
            If pGPUtilities.Exists(pInArrayRaster) = True Then
                If geoProcessorSettings.OverwriteOutput = True Then
                    message.AddWarning(outRasterFilename & EmbeddedResources.GetString(50343))
                    pGPUtilities.Delete(pInArrayRaster)
                Else
                    message.AddError(2, outRasterFilename & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            'Get the smoothing method
            inParam = [paramArray].Element(2)
            pInArrayRaster = inParam.Value

            'If the value is a variable then unpack it
            Dim pGPVariable_method As IGPVariable
            pGPVariable_method = TryCast(pInArrayRaster, IGPVariable)
            If Not pGPVariable_method Is Nothing Then
                pInArrayRaster = pGPUtilities.UnpackGPValue(pInArrayRaster)
            End If
            Dim strMethod As String = pInArrayRaster.GetAsText()
            Dim nFilt_method As Integer
            ' Only the second coded value maps to 5; the first code, or any other text, maps to 3.
            ' For example, choosing the second entry passes 5 to CreateOutputRaster.
            If strMethod = EmbeddedResources.GetString(62519) Then
                nFilt_method = 5
            Else
                nFilt_method = 3
            End If

            'Get pixel type - output raster will be set to match the input raster
            Dim nBands As Short = Nothing
            Dim strPixelType As String = RasterOperations.ETG_GetPixelType(pInRaster, nBands)
            ' This is the same band rule as in Validate, applied again because Execute reads the
            ' input afresh and does not depend on Validate having run.
            If nBands <= 9 Or nBands = 99 Then
                message.AddError(2, EmbeddedResources.GetString(62526))
                Return
            End If

            ' The sum weights SecondaryIndexes(5) twice and adds indexes 2 and 9; any total other
            ' than exactly 10 ends the run through DoneErrorExit with the same message as the
            ' check below.
            Dim filt9Check As Integer = 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)
            If filt9Check <> 10 Then
                Dim done As Boolean = ArcGisHelpers.DoneErrorExit(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            'Exit if no license 
            If LookupTables2.HasExtensionLicense(LookupTables2.GetExtensionLicense()) = False Then
                Dim done As Boolean = ArcGisHelpers.DoneErrorExit(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            'Create output raster name and location
            Dim strDefStorLoc As String = EmbeddedResources.GetString(50592)
            Dim pOutRaster As IRasterDataset2

            'Background Processing Log File - analysis started
            Dim LogMessage As String = EmbeddedResources.GetString(50647)
            Dim strDlgMessage As String = DisplayName
            Dim DlgType As Boolean = True
            LogFile.ET_WriteLogEntry(LogMessage, strDlgMessage, DlgType)

            ' CreateOutputRaster receives the input dataset, the output path, the method number (3
            ' or 5) and the location string; a Nothing result is treated as failure and logged
            ' twice before returning.
            pOutRaster = ModuleFlags.CreateOutputRaster(pRaster_Dataset_MajFilt, outRasterFilename, nFilt_method, strDefStorLoc)
            If pOutRaster Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & strDefStorLoc)

                'Background processing log file
                LogMessage = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & strDefStorLoc
                strDlgMessage = DisplayName
                DlgType = True
                LogFile.ET_WriteLogEntry(LogMessage, strDlgMessage, DlgType)

                LogMessage = EmbeddedResources.GetString(50712)
                strDlgMessage = EmbeddedResources.GetString(3394)
                DlgType = False
                LogFile.ET_WriteLogEntry(LogMessage, strDlgMessage, DlgType)
                Exit Sub
            End If

            ' The first two characters of ExtensionLevelString pick which pyramid interface is
            ' used; both branches only build pyramids when none are present, so an output that
            ' already has them is left as is.
            If Left(ArcGisHelpers.ExtensionLevelString(), 2) = EmbeddedResources.GetString(51486) Then

                'Create pyramids
                Dim pRasterPyramid As IRasterPyramid2 = pOutRaster
                If pRasterPyramid.Present = False Then
                    pRasterPyramid.Create()
                End If

            Else

                'Create pyramids
                Dim pRasterPyramid As IRasterPyramid = pOutRaster
                If pRasterPyramid.Present = False Then
                    pRasterPyramid.Create()
                End If

            End If

            'Background Processing Log File - finished
            LogMessage = EmbeddedResources.GetString(50781)
            strDlgMessage = DisplayName
            DlgType = True
            LogFile.ET_WriteLogEntry(LogMessage, strDlgMessage, DlgType)

            ' This second log entry has DlgType False, unlike the first; the same pair of entries
            ' is written on the failure path above.
            LogMessage = EmbeddedResources.GetString(50712)
            strDlgMessage = EmbeddedResources.GetString(3394)
            DlgType = False
            LogFile.ET_WriteLogEntry(LogMessage, strDlgMessage, DlgType)

        Catch ex As Exception

            ' Any exception ends the run with one error combining the tool's display name and the
            ' exception message from Err.Description.
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)

        End Try

    End Sub


#End Region

#End Region

    ''' <summary>
    ''' Each call returns a new tool instance, so every caller gets its own cached fields.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXSmoothRaster()
    End Function
End Class
End Namespace
