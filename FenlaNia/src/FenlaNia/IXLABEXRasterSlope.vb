' Wraps a raster operation as an ArcGIS geoprocessing tool: it reads an input raster layer or
' dataset plus a two-choice unit string and writes a new raster through ModuleFlags.ETG_Slopes.
' The host reads ParameterInfo first, calls Validate repeatedly while the user edits values, and
' calls Execute once with the final values. Validate opens the input to capture its extent and
' spatial reference, then stamps them onto a single-band copy of the output parameter so the
' output is described before anything runs. Execute reopens the input, deletes or rejects an
' existing output, checks licensing, produces the raster and builds pyramids on it. Both methods
' overwrite the shared pInGPValue field at each parameter they read.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Carto

Imports ESRI.ArcGIS.DataSourcesRaster
Imports System.Windows.Forms
Imports RasterTools

Namespace FenlaNia
Public Class IXLABEXRasterSlope
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch slot for the unpacked value of whichever parameter is being handled; Validate and
    ''' Execute both overwrite it, so it holds nothing meaningful between calls.
    ''' </summary>
    Private pInGPValue As IGPValue
    ''' <summary>
    ''' Validate fills this with the parameter definitions only when it is Nothing.
    ''' </summary>
    Private pInParamArray As IArray
    ''' <summary>
    ''' One GPUtilities instance, created in the constructor, does all unpacking, packing, opening,
    ''' existence checks and deletes for both Validate and Execute.
    ''' </summary>
    Private pGPUtils As GPUtilities

    Sub New()
        pGPUtils = New GPUtilitiesClass
    End Sub

#Region "IGPToolBackground"
    ''' <summary>
    ''' The setter discards its value, so the answer always comes from
    ''' ArcGisHelpers.IsBackgroundEnabled at the moment it is read.
    ''' </summary>
    Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IsBackgroundEnabled()
        End Get
        Set(value As Boolean)
        End Set
    End Property
#End Region

#Region "IGPFunction Implementation"

#Region "HelpInfo"
    Private ReadOnly Property DisplayName As String Implements IGPFunction.DisplayName
        Get
            Return EmbeddedResources.GetString(30701)
        End Get
    End Property

    Private ReadOnly Property FullName As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.FullName(49), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext As Integer Implements IGPFunction.HelpContext
        Get
            Return 750
        End Get
    End Property

    Private ReadOnly Property HelpFile As String Implements IGPFunction.HelpFile
        Get
            ' Joins the application's install directory directly to a resource string, so that
            ' string must supply any path separator.
            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)
        End Get
    End Property

    Private ReadOnly Property MetadataFile As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.GetString(63263)
        End Get
    End Property

    Private ReadOnly Property Name As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.GetString(14757)
        End Get
    End Property
#End Region

#Region "Parameters"
    Private ReadOnly Property DialogCLSID As UID Implements IGPFunction.DialogCLSID
        Get
            'not used since we have the metadata file defined
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        'not used
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing for the host is decided only by whether the extension is checked out; Execute
        ' runs its own extra license checks later.
        Return LookupTables2.IsExtensionCheckedOut()
    End Function

    ''' <summary>
    ''' Builds fresh parameter objects on every read, in a fixed order that Validate and Execute
    ''' index by position: 0 input raster, 1 output raster, 2 unit string. Any exception yields
    ''' Nothing instead of a partial array.
    ''' </summary>
    Private ReadOnly Property ParameterInfo As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim [paramArray] As IArray = New ESRI.ArcGIS.esriSystem.ArrayClass
                Dim inputParam As IGPParameterEdit = _
                    New GPParameter
                With inputParam
                    .DataType = New DERasterDatasetType
                    .DataType = New GPRasterLayerType
                    .Value = New DERasterDataset
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.GetString(62444)
                    .Enabled = True
                    .Name = EmbeddedResources.GetString(51888)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                [paramArray].Add(inputParam)
                inputParam = New GPParameter
                With inputParam
                    .DataType = New DERasterDatasetType
                    .Value = New DERasterDataset
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    .DisplayName = EmbeddedResources.GetString(51194)
                    .Enabled = True
                    .Name = EmbeddedResources.GetString(51221)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                End With
                [paramArray].Add(inputParam)
                inputParam = New GPParameter
                With inputParam
                    .DataType = New GPStringType
                    .Value = New GPString
                    .Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    .DisplayName = EmbeddedResources.GetString(58673)
                    .Enabled = True
                    .Name = EmbeddedResources.GetString(58696)
                    .ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    ' The coded domain limits parameter 2 to two strings, each used as both code
                    ' and label; Execute tests only for the first one.
                    Dim domain As IGPCodedValueDomain = _
                        New GPCodedValueDomain
                    With domain
                        .AddStringCode(EmbeddedResources.GetString(58719), EmbeddedResources.GetString(58719))
                        .AddStringCode(EmbeddedResources.GetString(58734), EmbeddedResources.GetString(58734))
                    End With
                    .Domain = CType(domain, IGPDomain)
                End With
                [paramArray].Add(inputParam)
                Return [paramArray]
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
#End Region

#Region "Validate/Execute"
    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim pixelType As Short
        Dim paramID As Integer
        Dim msgToBeReplaced As IGPMessage
        Dim extent As IEnvelope
        Dim fClass As IFeatureClass = Nothing
        Dim outpath As String = String.Empty
        Dim gpMessages As IGPMessages = New GPMessages
        Dim param As IGPParameter
        Dim gpParam As IGPParameter
        Dim rds2 As IRasterDataset2 = Nothing
        Dim rLayer As IRasterLayer = Nothing
        Dim inRaster As IRaster = Nothing
        Dim pDEGeoDataset As IDEGeoDataset
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pDEDataset As IDataset
        Dim pDEDataElement As IDataElement
        Dim pixelTypeName As String
        pDEDataset = Nothing
        extent = Nothing
        pSpatialReference = Nothing
        Try
            ' The definitions are built once and kept, so later Validate calls reuse the same
            ' array; InternalValidate needs them to check the user's values against types and
            ' domains.
            If (pInParamArray Is Nothing) Then pInParamArray = ParameterInfo
            ' The generic checks run first and produce one message per parameter; the loop below
            ' overrides only the messages for the parameters it inspects.
            gpMessages = CType(pGPUtils, IGPUtilities).InternalValidate(pInParamArray, paramvalues, updateValues, True, envMgr)
            'PRECONDITION
            For paramID = 0 To pInParamArray.Count - 1
                param = CType(pInParamArray.Element(paramID), IGPParameter)
                gpParam = CType(paramvalues.Element(paramID), IGPParameter)
                pInGPValue = CType(pGPUtils, IGPUtilities).UnpackGPValue(gpParam)
                msgToBeReplaced = gpMessages.GetMessage(paramID)
                ' Empty values are skipped, so an empty input leaves extent and pSpatialReference
                ' as Nothing when the output case copies them.
                If (Not pInGPValue.IsEmpty) Then
                    'Process input
                    Select Case paramID
                        Case 0 'will be grid always
                            Dim surfaceDEG As String
                            surfaceDEG = pInGPValue.GetAsText
                            ' An existing input is opened to read its real extent; one that does
                            ' not exist yet, such as a model's intermediate output, supplies its
                            ' extent and spatial reference from its own data element.
                            If (pGPUtils.Exists(pInGPValue)) Then
                                If (surfaceDEG.Contains(EmbeddedResources.GetString(49799))) Then
                                    surfaceDEG = WorkspaceTypeResolver.ET_Left(surfaceDEG)
                                    pInGPValue.SetAsText(surfaceDEG)
                                End If
                                ' Only the layer and dataset type names open a raster. Any other
                                ' type gets an error on this parameter.
                                Select Case pInGPValue.DataType.Name
                                    Case EmbeddedResources.GetString(51975)
                                        rLayer = CType(pGPUtils.OpenDataset(pInGPValue), IRasterLayer)
                                        inRaster = RasterOperations.ETG_OpenRasterFromLayer(rLayer)
                                    Case EmbeddedResources.GetString(52002)
                                        rds2 = CType(pGPUtils.OpenDataset(pInGPValue), IRasterDataset2)
                                        inRaster = rds2.CreateFullRaster
                                    Case Else
                                        ' Continue For skips the extent lookup, so extent stays
                                        ' Nothing for the output parameter on the same pass.
                                        gpMessages.ReplaceError(paramID, 2, param.Name & EmbeddedResources.GetString(50284))
                                        Continue For
                                End Select
                                ' Both branches above leave an IRaster, so the extent, spatial
                                ' reference and pixel type are read the same way for either input
                                ' kind.
                                pGeoDataset = CType(inRaster, IGeoDataset)
                                extent = pGeoDataset.Extent
                                pSpatialReference = pGeoDataset.SpatialReference
                                pixelTypeName = RasterOperations.ETG_GetPixelType(inRaster, pixelType)
                                ' The code returned through pixelType decides acceptance: 9 or
                                ' lower, or exactly 99, puts an error on the input; for example 9
                                ' is rejected and 10 passes.
                                If (pixelType <= 9 Or pixelType = 99) Then
                                    gpMessages.ReplaceError(paramID, 2, param.Name & EmbeddedResources.GetString(59665))
                                End If
                            Else
                                pDEGeoDataset = CType(pInGPValue, IDEGeoDataset)
                                extent = pDEGeoDataset.Extent
                                pSpatialReference = pDEGeoDataset.SpatialReference
                            End If
                        ' Relies on parameter 0 being handled earlier in the same loop, since it
                        ' reuses the extent and spatial reference captured there.
                        Case 1 'output raster
                            Dim output As String = String.Empty
                            Dim outputFeatureDataset As String = String.Empty
                            Dim rname As String = String.Empty
                            Dim isGDBFeatureClass As Boolean = False
                            Dim outputraster As String
                            outputraster = pInGPValue.GetAsText
                            If (outputraster.Contains(EmbeddedResources.GetString(49799))) Then
                                'there was an explorer object dug down to get the full path
                                outputraster = WorkspaceTypeResolver.ET_Left(outputraster)
                                pInGPValue.SetAsText(outputraster)
                            End If
                            Dim rterror As Boolean = True
                            ' The result is both a type tag and, when it is not the accepted tag,
                            ' the error text shown to the user; isGDBFeatureClass and rterror are
                            ' read as left by the call.
                            Dim rasterType As String = TempRasterManager.ETG_IsValidRasterName(outputraster, output, outputFeatureDataset, rname, isGDBFeatureClass, rterror)
                            If (rasterType = EmbeddedResources.GetString(51280)) Then
                                ' Works on a clone, so the value held by the parameter is only
                                ' replaced when the stamped copy is packed back in.
                                Dim clonedDEDataset As IClone = CType(pInGPValue, IClone)
                                pDEGeoDataset = CType(clonedDEDataset.Clone, IDEGeoDataset)
                                pDEGeoDataset.Extent = extent
                                pDEGeoDataset.SpatialReference = pSpatialReference
                                With pDEGeoDataset
                                    Dim pDERasterDataset As IDERasterDataset = CType(pDEGeoDataset, IDERasterDataset)
                                    pDERasterDataset.BandCount = 1
                                    pDEDataElement = CType(pDERasterDataset, IDataElement)
                                    Dim gpVal As IGPValue = CType(pDEDataElement, IGPValue)
                                    ' Packing the described single-band dataset into the parameter
                                    ' lets the host and downstream tools see the output's extent
                                    ' and spatial reference before Execute runs.
                                    pGPUtils.PackGPValue(gpVal, gpParam)
                                End With
                            ElseIf (isGDBFeatureClass) Then
                                If (rterror) Then
                                    Dim clonedDEDataset As IClone = CType(pInGPValue, IClone)
                                    pDEGeoDataset = CType(clonedDEDataset.Clone, IDEGeoDataset)
                                    pDEGeoDataset.Extent = extent
                                    pDEGeoDataset.SpatialReference = pSpatialReference
                                    With pDEGeoDataset
                                        Dim pDERasterDataset As IDERasterDataset = CType(pDEGeoDataset, IDERasterDataset)
                                        pDERasterDataset.BandCount = 1
                                        pDEDataElement = CType(pDERasterDataset, IDataElement)
                                        Dim gpVal As IGPValue = CType(pDEDataElement, IGPValue)
                                        pGPUtils.PackGPValue(gpVal, gpParam)
                                    End With
                                Else
                                    gpMessages.ReplaceError(paramID, 2, param.DisplayName & EmbeddedResources.GetString(51285))
                                    ' Exit For ends checking at the first bad output name; no
                                    ' later parameter gets tool-specific checks.
                                    Exit For
                                End If
                            Else
                                ' The returned string is appended as the message itself, for
                                ' example display name followed by whatever reason the name check
                                ' produced.
                                gpMessages.ReplaceError(paramID, 2, param.DisplayName & rasterType)
                                Exit For
                            End If
                    End Select
                End If
            Next paramID
            Return gpMessages
        Catch ex As Exception
            ' Any exception during validation becomes one extra error wrapped around
            ' Err.Description, and the messages gathered so far are still returned.
            gpMessages.AddError(2, String.Concat(EmbeddedResources.GetString(50258), Err.Description, EmbeddedResources.GetString(50265)))
            Return gpMessages
        End Try
    End Function
    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, _
                        ByVal envMgr As IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim rDataset As IRasterDataset2
        Dim param As IGPParameter
        Dim rds As IRasterDataset2 = Nothing
        Dim rl As IRasterLayer = Nothing
        'Create output raster directly
        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pInParamArray As IArray = paramvalues
            'Precondition
            ArcGisHelpers.ETA_Ping()
            'PRECONDITIONS
            param = CType(pInParamArray.Element(0), IGPParameter)
            ' Values may arrive as variables, for example from a model, so each one is unpacked
            ' before its data type or text is read.
            pInGPValue = param.Value
            If (TypeOf (pInGPValue) Is IGPVariable) Then
                pInGPValue = CType(pGPUtils, IGPUtilities).UnpackGPValue(pInGPValue)
            End If
            ' The same two type names as in Validate: a layer is turned into its raster dataset
            ' through a helper, a dataset is opened directly, and any other type ends the run with
            ' an error.
            Select Case pInGPValue.DataType.Name
                Case EmbeddedResources.GetString(51975)
                    rl = CType(pGPUtils.OpenDataset(pInGPValue), IRasterLayer)
                    rds = RasterOperations.ETG_RasterDatasetFromLayer(rl)
                Case EmbeddedResources.GetString(52002)
                    rds = CType(pGPUtils.OpenDataset(pInGPValue), IRasterDataset2)
                Case Else
                    message.AddError(2, param.Name & EmbeddedResources.GetString(50284))
                    Exit Sub
            End Select
            param = CType(pInParamArray.Element(1), IGPParameter)
            pInGPValue = param.Value
            If (TypeOf (pInGPValue) Is IGPVariable) Then
                pInGPValue = CType(pGPUtils, IGPUtilities).UnpackGPValue(pInGPValue)
            End If
            Dim output As String
            output = pInGPValue.GetAsText
            Dim percentRise As Boolean
            Dim gpSettings As IGeoProcessorSettings
            gpSettings = CType(envMgr, IGeoProcessorSettings)
            ' An existing output is deleted with a warning only when the environment allows
            ' overwriting; otherwise the run stops with an error before any work starts.
            If (pGPUtils.Exists(pInGPValue)) Then
                If (gpSettings.OverwriteOutput = True) Then
                    message.AddWarning(output & EmbeddedResources.GetString(50343))
                    pGPUtils.Delete(pInGPValue)
                Else
                    message.AddError(2, output & EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If
            param = CType(pInParamArray.Element(2), IGPParameter)
            pInGPValue = param.Value
            If (TypeOf (pInGPValue) Is IGPVariable) Then
                pInGPValue = CType(pGPUtils, IGPUtilities).UnpackGPValue(pInGPValue)
            End If
            Dim pyramidType As String
            Dim units As String = pInGPValue.GetAsText
            ' Only an exact match with the first coded value gives percentRise False; the second
            ' code, or any other text, gives True.
            Select Case units
                Case EmbeddedResources.GetString(58719)
                    percentRise = False
                Case Else
                    percentRise = True
            End Select

            ' Stops unless twice entry 5 plus entries 2 and 9 of LookupTables.SecondaryIndexes
            ' equal 10; a failure is reported through ArcGisHelpers rather than through message.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                ArcGisHelpers.ReportLicenseFailure(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' A second, independent gate on the session; either check failing ends the run with
            ' the same report.
            If (Not (LookupTables2.ETP_IsValidLicensedSession(LookupTables2.ETP_GetMAC()))) Then
                ArcGisHelpers.ReportLicenseFailure(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            pyramidType = EmbeddedResources.GetString(50592)
            Dim rPyramid2 As IRasterPyramid2
            Dim rPyramid As IRasterPyramid
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), Me.DisplayName, True)
            ' A Nothing result is the only failure signal here: an error plus log entries are
            ' written and the run stops before pyramids are attempted.
            rDataset = ModuleFlags.ETG_Slopes(rds, output, percentRise, pyramidType)
            If (rDataset Is Nothing) Then
                message.AddError(2, EmbeddedResources.GetString(50660) & Me.DisplayName & pyramidType)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & pyramidType, Me.DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If
            ' The first two characters of the version string pick which pyramid interface to use;
            ' in both branches pyramids are built only when none are present.
            If (Left(ArcGisHelpers.ETG_GetVerString(), 2) = EmbeddedResources.GetString(51486)) Then
                rPyramid2 = CType(rDataset, IRasterPyramid2)
                If (Not rPyramid2.Present) Then
                    rPyramid2.Create()
                End If
            Else
                rPyramid = CType(rDataset, IRasterPyramid)
                If (Not rPyramid.Present) Then
                    rPyramid.Create()
                End If
            End If
            ' The closing log pair mirrors the one written on failure, so the log shows an end
            ' entry either way.
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), Me.DisplayName, True)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
        Catch ex As Exception
            ' Exceptions from any step, including the license helpers and pyramid creation, end
            ' the run as one error built from the display name and Err.Description.
            message.AddError(2, Me.DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Shared factory that gives the host a new, independent tool instance on each call.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXRasterSlope()
    End Function
End Class
End Namespace
