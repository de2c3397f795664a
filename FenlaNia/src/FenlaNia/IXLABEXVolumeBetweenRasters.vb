' Defines a geoprocessing tool that takes two surface rasters and a rounding-units choice and
' writes one volume raster through ModuleFlags.FenlaNiaVolumeBetweenRasters. The framework reads
' ParameterInfo for four parameters in a fixed order, calls Validate while values are edited, and
' calls Execute to run. Validate caches the definitions in a field, runs InternalValidate, checks
' each surface's pixel type, and stamps the first surface's extent, spatial reference and a single
' band onto the output value. Execute opens both surfaces as raster datasets, handles an existing
' output, checks a lookup-table sum and an installed build, calls the volume function and then
' builds pyramids on the result. Both methods reuse one scratch field for the parameter being
' handled.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing tool that computes a volume raster between two surface rasters.
''' </summary>
Public Class IXLABEXVolumeBetweenRasters
    Implements IGPFunction
    Implements IGPToolBackground
    ''' <summary>
    ''' Created once per tool instance and shared by Validate and Execute to unpack, open, test for
    ''' existence, pack and delete parameter values.
    ''' </summary>
    Private pGPUtilities As IGPUtilities = New GPUtilities
    ''' <summary>
    ''' Holds the unpacked value of whichever parameter is being handled; Validate and Execute
    ''' overwrite it for each parameter, so it carries nothing meaningful from one call to the next.
    ''' </summary>
    Private m_pGPParam As IGPValue
    ''' <summary>
    ''' Filled on the first Validate call from ParameterInfo and reused on later calls; Execute
    ''' declares a local of the same name that shadows this field.
    ''' </summary>
    Private pParams As IArray

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' Support is decided by ArcGisHelpers each time the property is read; the setter
            ' discards the assigned value, so assigning it changes nothing.
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    'This is the name that will be displayed in the GUI
    Private ReadOnly Property IGPFunction_DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            ' The name comes from an embedded resource; Execute also puts it into log entries and
            ' error messages.
            Return EmbeddedResources.GetString(48816)
        End Get
    End Property

    'Name will seen by developers.
    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Return CType(NameFactory.getEditorName(94), ESRI.ArcGIS.esriSystem.IName)
        End Get
    End Property

    'Context number to pull up the correct HTML page
    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            ' Topic id inside the help file that HelpFile returns.
            Return 770
        End Get
    End Property

    'html help file.
    Private ReadOnly Property IGPFunction_HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' The path is built from the application's directory, so the help file has to sit
            ' beside the running assembly.
            Return My.Application.Info.DirectoryPath & "\ETGProclib.chm"
        End Get
    End Property

    'This should be the same as the base name in the Toolbox.
    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "IXLABEXVolumeBetweenRasters.xml"
        End Get
    End Property

    'This should be the name that is set in the Toolbox. 
    Private ReadOnly Property IGPFunction_Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "IXLABEXVolumeBetweenRasters"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing lets the geoprocessing framework use its standard dialog built
            ' from ParameterInfo.
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer

        'This function is called for each parameter that has the 
        'HasCustomSymbology property set to True.
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        ' The tool reports itself licensed only when LookupTables2.CheckLicense returns True.
        Return LookupTables2.CheckLicense()
    End Function

    ''' <summary>
    ''' Builds a new array of four definitions on every read; their order fixes indexes 0 to 3,
    ''' which Validate's Select Case and Execute's Element calls depend on. Any exception returns
    ''' Nothing rather than a partial list.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                'Create the parameters and set the data types.
                Dim pParams As IArray = New ESRI.ArcGIS.esriSystem.Array

                'Set the Input raster dataset parameter.
                Dim pParam As IGPParameterEdit

                ' Parameter #1 Input surface raster (init surf)
                pParam = New GPParameter
                pParam.DataType = New DERasterDatasetType
                ' This assignment replaces the one above, so the parameter ends up typed as a
                ' raster layer; Validate and Execute still branch on both type names.
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(63993)
                pParam.Enabled = True
                pParam.Name = "Input_surface_file"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParams.Add(pParam)

                'Parameter #2 Output volume raster
                pParam = New GPParameter
                ' The output is a raster dataset element; Validate later fills in its extent,
                ' spatial reference and band count.
                pParam.DataType = New DERasterDatasetType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = EmbeddedResources.GetString(51194)
                pParam.Enabled = True
                pParam.Name = "Output_volume_raster"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParams.Add(pParam)

                'Parameter #3 Input surface 
                pParam = New GPParameter
                pParam.DataType = New DERasterDatasetType
                ' As for the first surface, only this last type assignment takes effect.
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(64063)
                pParam.Enabled = True
                pParam.Name = "Surface_file"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParams.Add(pParam)

                ' Parameter #4 Rounding units 
                pParam = New GPParameter
                pParam.DataType = New GPStringType
                pParam.Value = New GPString
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = EmbeddedResources.GetString(63362)
                pParam.Enabled = True
                pParam.Name = "Rounding_units"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                Dim pGPCodedValueDomain As IGPCodedValueDomain
                pGPCodedValueDomain = New GPCodedValueDomain
                ' Each code uses the same resource string as both name and value, so the text the
                ' user picks is exactly what Execute reads and lowercases.
                pGPCodedValueDomain.AddStringCode(EmbeddedResources.GetString(63416), EmbeddedResources.GetString(63416))
                pGPCodedValueDomain.AddStringCode(EmbeddedResources.GetString(63427), EmbeddedResources.GetString(63427))
                pGPCodedValueDomain.AddStringCode(EmbeddedResources.GetString(63438), EmbeddedResources.GetString(63438))
                pParam.Domain = CType(pGPCodedValueDomain, IGPDomain)
                pParams.Add(pParam)

                Return pParams
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
        Dim pTmpGPParam As IGPParameter
        Dim pGPMessage As IGPMessage
        Dim pData As IDEGeoDataset
        Dim pDataset As IDataset
        Dim pEnvelope As IEnvelope
        Dim pFClass As IFeatureClass = Nothing
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pMessages As IGPMessages = New GPMessages
        Dim pGPParam As IGPParameter
        Dim pRaster As IRaster
        Dim pRasterDataset2 As IRasterDataset2
        Dim pRasterLayer As IRasterLayer
        Dim iLoop As Integer
        Dim sRasterName As String = String.Empty
        Dim pClone As IClone
        Dim sResult As String
        Dim sInputRasterName As String
        Dim bIsAcceptableSize As Boolean
        Dim pDERasterDataset As IDERasterDataset
        Dim pDataElement As IDataElement
        Dim pGPValue As IGPValue
        Dim bPixelType As Short

        pRasterDataset2 = Nothing
        pRasterLayer = Nothing
        pRaster = Nothing
        pDataset = Nothing
        pEnvelope = Nothing
        pSpatialReference = Nothing

        Try

            'Initialize the GP tool.
            If pParams Is Nothing Then
                ' The parameter list is built once and kept in the field.
                pParams = IGPFunction_ParameterInfo
            End If

            'Call InternalValidate which will check all of the parameters and then return the messages.
            pMessages = pGPUtilities.InternalValidate(pParams, paramvalues, updateValues, True, envMgr)

            ' Definitions and values are walked in step by index, so message i, definition i and
            ' value i all belong to the same parameter.
            For iLoop = 0 To pParams.Count - 1
                pTmpGPParam = pParams.Element(iLoop)
                pGPParam = paramvalues.Element(iLoop)
                m_pGPParam = pGPUtilities.UnpackGPValue(pGPParam)
                pGPMessage = pMessages.GetMessage(iLoop)

                ' Empty values get no extra checks here and keep only what InternalValidate
                ' reported for them.
                If Not m_pGPParam.IsEmpty Then
                    Select Case iLoop

                        Case 0 ' surface raster

                            sInputRasterName = m_pGPParam.GetAsText

                            If pGPUtilities.Exists(m_pGPParam) Then

                                ' *** sometimes get ""C:/users/...

                                If sInputRasterName.Contains(EmbeddedResources.GetString(49799)) Then
                                    ' When the text contains the marker resource string it is
                                    ' trimmed by WorkspaceTypeResolver and written back into the
                                    ' value, so later steps and the stored parameter see the
                                    ' trimmed path.
                                    sInputRasterName = WorkspaceTypeResolver.ETG_TrimStringValue(sInputRasterName)
                                    pGPMessage = m_pGPParam.SetAsText(sInputRasterName)
                                End If

                                ' A layer is resolved to its raster through RasterOperations, a
                                ' dataset element is opened and CreateFullRaster gives the raster,
                                ' and any other type marks this parameter with an error and moves
                                ' to the next index.
                                If m_pGPParam.DataType.Name = "GPRasterLayerType" Then

                                    pRasterLayer = pGPUtilities.OpenDataset(m_pGPParam)
                                    pRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)

                                Else

                                    Select Case m_pGPParam.DataType.Name

                                        Case "DERasterDatasetType"

                                            pRasterDataset2 = pGPUtilities.OpenDataset(m_pGPParam)
                                            pRaster = pRasterDataset2.CreateFullRaster

                                        Case Else
                                            pMessages.ReplaceError(iLoop, 2, pTmpGPParam.Name & EmbeddedResources.GetString(50284))
                                            Continue For
                                    End Select

                                End If

                                ' *** Validate the input surface pixel type

                                pGeoDataset = pRaster
                                ' The extent and spatial reference kept here carry over to the
                                ' next iteration, where the output case stamps them onto the
                                ' output value; because index 2 is visited after the output, the
                                ' output takes this surface's frame.
                                pEnvelope = pGeoDataset.Extent
                                pSpatialReference = pGeoDataset.SpatialReference

                                sResult = RasterOperations.ETG_GetPixelType(pRaster, bPixelType)
                                ' ETG_GetPixelType fills bPixelType; codes up to 9 or exactly 99
                                ' pass, and anything else marks this parameter with an error while
                                ' the loop goes on.
                                bIsAcceptableSize = bPixelType <= 9 Or (bPixelType = 99)    ' 1-bit to 64-bit
                                If Not bIsAcceptableSize Then
                                    pMessages.ReplaceError(iLoop, 2, pTmpGPParam.Name & EmbeddedResources.GetString(59665))
                                End If

                            Else ' raster just a location, not a file

                                ' When the data doesn't exist yet, the frame is read straight from
                                ' the data element so the output can still be stamped.
                                pData = m_pGPParam
                                pEnvelope = pData.Extent
                                pSpatialReference = pData.SpatialReference

                            End If

                        Case 1 ' output raster

                            Dim sName As String = String.Empty
                            Dim sFullPath As String = String.Empty
                            Dim sWork As String = String.Empty
                            Dim bIsQualifiedPathname As Boolean = False
                            Dim sDirectoryResult As String
                            Dim bRasterExists As Boolean

                            sInputRasterName = m_pGPParam.GetAsText

                            If sInputRasterName.Contains(EmbeddedResources.GetString(49799)) Then
                                sInputRasterName = WorkspaceTypeResolver.ETG_TrimStringValue(sInputRasterName)
                                pGPMessage = m_pGPParam.SetAsText(sInputRasterName)
                            End If

                            ' *** changed to allow overwrite (was False)
                            bRasterExists = True

                            ' ETG_IsValidRasterName returns a result string and fills the name,
                            ' path, workspace and flag arguments; bRasterExists starts as True
                            ' before the call.
                            sDirectoryResult = TempRasterManager.ETG_IsValidRasterName(sInputRasterName, sName, sFullPath, sWork, bIsQualifiedPathname, bRasterExists)

                            Select Case sDirectoryResult

                                ' A result equal to this resource string is accepted with no
                                ' message.
                                Case EmbeddedResources.GetString(51280)

                                Case Else

                                    ' For any other result, a qualified path fails only when
                                    ' bRasterExists comes back False, and an unqualified name
                                    ' fails with the returned text after the display name; either
                                    ' failure leaves the loop, so the second surface is not
                                    ' checked in this pass.
                                    If bIsQualifiedPathname Then
                                        If Not bRasterExists Then
                                            pMessages.ReplaceError(iLoop, 2, pTmpGPParam.DisplayName & EmbeddedResources.GetString(51285))
                                            Exit For
                                        End If
                                    Else
                                        ' sDirectoryResult will contain descriptive text.
                                        pMessages.ReplaceError(iLoop, 2, pTmpGPParam.DisplayName & sDirectoryResult)
                                        Exit For
                                    End If

                            End Select

                            ' The value is cloned and the copy given the stored extent, spatial
                            ' reference and one band, then packed back into the parameter, so
                            ' later tools see the output's frame. If the first surface was empty,
                            ' the stored extent and spatial reference are still Nothing here.
                            pClone = m_pGPParam
                            pData = pClone.Clone
                            pData.Extent = pEnvelope
                            pData.SpatialReference = pSpatialReference

                            pDERasterDataset = pData
                            pDERasterDataset.BandCount = 1
                            pDataElement = pDERasterDataset
                            pGPValue = pDataElement
                            pGPUtilities.PackGPValue(pGPValue, pGPParam)

                        Case 2 ' surface raster

                            ' Mirrors the checks for the first surface: the same marker trimming,
                            ' opening by data type and pixel type rule.
                            sInputRasterName = m_pGPParam.GetAsText

                            If pGPUtilities.Exists(m_pGPParam) Then

                                If sInputRasterName.Contains(EmbeddedResources.GetString(49799)) Then
                                    sInputRasterName = WorkspaceTypeResolver.ETG_TrimStringValue(sInputRasterName)
                                    pGPMessage = m_pGPParam.SetAsText(sInputRasterName)
                                End If

                                If m_pGPParam.DataType.Name = "GPRasterLayerType" Then

                                    pRasterLayer = pGPUtilities.OpenDataset(m_pGPParam)
                                    pRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)

                                Else

                                    Select Case m_pGPParam.DataType.Name

                                        Case "DERasterDatasetType"

                                            pRasterDataset2 = pGPUtilities.OpenDataset(m_pGPParam)
                                            pRaster = pRasterDataset2.CreateFullRaster

                                    End Select

                                End If

                                ' *** Validate the input surface pixel type

                                pGeoDataset = pRaster
                                pEnvelope = pGeoDataset.Extent
                                pSpatialReference = pGeoDataset.SpatialReference

                                sResult = RasterOperations.ETG_GetPixelType(pRaster, bPixelType)
                                bIsAcceptableSize = bPixelType <= 9 Or (bPixelType = 99)    ' 1-bit to 64-bit
                                If Not bIsAcceptableSize Then
                                    pMessages.ReplaceError(iLoop, 2, pTmpGPParam.Name & EmbeddedResources.GetString(59665))
                                End If

                            Else ' raster just a location, not a file

                                pData = m_pGPParam
                                pEnvelope = pData.Extent
                                pSpatialReference = pData.SpatialReference

                            End If

                    End Select
                End If

            Next iLoop

            IGPFunction_Validate = pMessages
        Catch
            ' Any exception during validation becomes one error wrapping Err.Description between
            ' two resource strings; messages already in pMessages stay, and they are still
            ' returned.
            pMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))
            IGPFunction_Validate = pMessages
        End Try
    End Function

    'Used to actually run the GPFunction
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pGPParam As IGPParameter
        Dim pRasterLayer1 As IRasterLayer = Nothing
        Dim prasterdataset1 As IRasterDataset2 = Nothing
        Dim pRasterLayer2 As IRasterLayer = Nothing
        Dim prasterdataset2 As IRasterDataset2 = Nothing
        Dim pVolumeDataset As IRasterDataset2
        Dim strVertUnits As String
        Dim sResult As String
        Dim pPyrVolRez As IRasterPyramid2
        Dim pPyrVolRas As IRasterPyramid

        Try
            ' Values come from the arguments, not from the cached field, and are read by the
            ' indexes fixed in ParameterInfo.
            Dim pParams As IArray = paramvalues
            'Create a new Zfactor environment
            ArcGisHelpers.ETG_SetZfactor()

            ' *** Input Surface
            pGPParam = pParams.Element(0)
            m_pGPParam = pGPParam.Value
            ' A value bound to a model variable is unpacked to its underlying value before its
            ' data type is read; the same step repeats for each of the four parameters.
            If TypeOf m_pGPParam Is IGPVariable Then
                m_pGPParam = pGPUtilities.UnpackGPValue(m_pGPParam)
            End If

            Select Case m_pGPParam.DataType.Name

                Case "GPRasterLayerType"

                    pRasterLayer1 = pGPUtilities.OpenDataset(m_pGPParam)
                    ' A layer is converted to its raster dataset, because the volume function
                    ' takes datasets for both surfaces.
                    prasterdataset1 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer1)

                Case "DERasterDatasetType"

                    prasterdataset1 = pGPUtilities.OpenDataset(m_pGPParam)

                Case Else

                    ' An unknown data type adds an error and ends the run.
                    message.AddError(2, pGPParam.Name & EmbeddedResources.GetString(50284))
                    Return

            End Select

            ' *** the output
            pGPParam = pParams.Element(1)
            m_pGPParam = pGPParam.Value
            If TypeOf m_pGPParam Is IGPVariable Then
                m_pGPParam = pGPUtilities.UnpackGPValue(m_pGPParam)
            End If
            ' The output text is read before any delete and is later passed as the name to create.
            Dim sOutputRasterName As String = m_pGPParam.GetAsText

            Dim pGPEnvironment As IGeoProcessorSettings = envMgr
            ' An existing output is deleted with a warning only when the environment's
            ' OverwriteOutput is on; otherwise the run ends with an error before the second
            ' surface is opened.
            If pGPUtilities.Exists(m_pGPParam) = True Then
                If pGPEnvironment.OverwriteOutput Then
                    message.AddWarning(sOutputRasterName & EmbeddedResources.GetString(50343))
                    pGPUtilities.Delete(m_pGPParam)
                Else
                    ' Without overwrite, an error is recorded and the run ends.
                    message.AddError(2, sOutputRasterName & EmbeddedResources.GetString(50406))
                    Return
                End If
            End If

            pGPParam = pParams.Element(2)
            m_pGPParam = pGPParam.Value
            If TypeOf m_pGPParam Is IGPVariable Then
                m_pGPParam = pGPUtilities.UnpackGPValue(m_pGPParam)
            End If

            Select Case m_pGPParam.DataType.Name

                Case "GPRasterLayerType"

                    pRasterLayer2 = pGPUtilities.OpenDataset(m_pGPParam)
                    prasterdataset2 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer2)

                Case "DERasterDatasetType"

                    prasterdataset2 = pGPUtilities.OpenDataset(m_pGPParam)

                Case Else

                    ' An unrecognised type for the second surface ends the run the same way as for
                    ' the first.
                    message.AddError(2, pGPParam.Name & EmbeddedResources.GetString(50284))
                    Return

            End Select

            pGPParam = pParams.Element(3)
            m_pGPParam = pGPParam.Value
            If TypeOf m_pGPParam Is IGPVariable Then
                m_pGPParam = pGPUtilities.UnpackGPValue(m_pGPParam)
            End If

            ' The chosen unit is lowercased, and one particular value is replaced by another
            ' resource string before it is passed on.
            strVertUnits = LCase(m_pGPParam.GetAsText)
            If strVertUnits = EmbeddedResources.GetString(63465) Then
                strVertUnits = EmbeddedResources.GetString(63492)
            End If

            ' Both guards show a user message and return without adding a geoprocessing error: the
            ' first when twice entry 5 plus entries 2 and 9 of LookupTables.SecondaryIndexes
            ' differ from 10, the second when the build named by GeoWizardsRunTime isn't
            ' installed.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim clickresult As Boolean = ArcGisHelpers.ETSUserMessage(EmbeddedResources.GetString(137))
                Return
            Else
                If Not LookupTables2.RequiredApplicationBuildIsInstalled(LookupTables2.GeoWizardsRunTime()) Then
                    Dim clickresult As Boolean = ArcGisHelpers.ETSUserMessage(EmbeddedResources.GetString(137))
                    Return
                End If
            End If

            ' sResult starts as a resource string, is handed to the volume function, and its text
            ' is read afterwards for the failure message and log entry.
            sResult = EmbeddedResources.GetString(50592)
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), IGPFunction_DisplayName, True)

            'here's the call for the actual volume calculation function
            pVolumeDataset = ModuleFlags.FenlaNiaVolumeBetweenRasters(prasterdataset1, sOutputRasterName, prasterdataset2,
                                                            strVertUnits, 0R, sResult)

            ' A Nothing result is the only failure signal checked; it adds an error and two log
            ' entries and leaves before any pyramids are built.
            If pVolumeDataset Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & IGPFunction_DisplayName & sResult)
                LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & sResult,
                            IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712),
                                             EmbeddedResources.GetString(3394), False)
                Exit Sub

            Else

                ' The first two characters of the driver short name choose the interface: a match
                ' casts to IRasterPyramid2, anything else to IRasterPyramid, and in both branches
                ' pyramids are created only when none are present.
                If Left(ArcGisHelpers.FenlaNia_strGPDriverShortName(), 2) = EmbeddedResources.GetString(51486) Then
                    'for FGDB we use Pyramid datatype
                    pPyrVolRez = pVolumeDataset
                    If Not pPyrVolRez.Present Then
                        pPyrVolRez.Create()
                    End If
                Else
                    ' we create pyramids for GRID
                    pPyrVolRas = pVolumeDataset
                    If Not pPyrVolRas.Present Then
                        pPyrVolRas.Create()
                    End If
                End If

                ' Success writes a completion entry for this tool followed by the closing entry
                ' also written on failure.
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781),
                       IGPFunction_DisplayName, True)

                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712),
                                EmbeddedResources.GetString(3394), False)

            End If
        Catch
            ' Any exception during the run, including a failed cast or open, becomes one error
            ' carrying Err.Description; nothing is logged here and an output already written is
            ' left in place.
            message.AddError(2, IGPFunction_DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
        End Try
    End Sub


    ''' <summary>
    ''' Each call returns a new instance, so each caller gets its own cached parameter array and
    ''' scratch field.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXVolumeBetweenRasters()
    End Function
End Class
End Namespace
