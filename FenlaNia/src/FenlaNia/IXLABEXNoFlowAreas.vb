' Exposes a two-parameter geoprocessing tool that reads a raster layer or raster dataset and
' writes a new raster through ModuleFlags2.NoFlowAreas. ParameterInfo defines the input at index 0
' and the output at index 1. Validate caches those definitions, checks the input's pixel type and
' the output name, and copies the input's extent and spatial reference onto the output value.
' Execute reopens the input and deletes or refuses an existing output according to the overwrite
' setting. It then runs two gating checks, calls the raster routine and builds pyramids on the
' result. RasterValue is a shared field that both Validate and Execute overwrite before each use,
' so neither relies on what an earlier call left in it.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase.esriWorkspaceType
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Geoprocessing function plus background-execution capability; the framework drives it through
''' ParameterInfo, then Validate (possibly many times), then Execute.
''' </summary>
Public Class IXLABEXNoFlowAreas
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Holds the unpacked value of whichever parameter is being handled; reassigned per parameter
    ''' in Validate and per step in Execute.
    ''' </summary>
    Private RasterValue As IGPValue
    ''' <summary>
    ''' Parameter definitions cached by Validate on its first call; Execute works from a local array
    ''' of the same name instead.
    ''' </summary>
    Private m_paramvalues As IArray
    ''' <summary>
    ''' Used for unpacking and packing values, opening datasets, checking existence and deleting
    ''' outputs.
    ''' </summary>
    Private m_gpUtilities As GPUtilities = New GPUtilities

    ''' <summary>
    ''' Specifies whether the tool or script will allow execution on a background thread.
    ''' </summary>
    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' Whatever ArcGisHelpers.ajo returns is reported each time the property is read.
            Return ArcGisHelpers.ajo()
        End Get
        Set(value As Boolean)
            ' Assignments are ignored, so only the getter decides the result.
            Exit Property
        End Set
    End Property

    ' The ArcToolBox display name of this GP tool.
    Private ReadOnly Property IGPFunction_DisplayName As String Implements IGPFunction.DisplayName
        Get
            ' Also reused as the title of log entries and inside error messages in Execute.
            Return EmbeddedResources.aex(41007)
        End Get
    End Property

    ' The full name of this GP tool.
    Private ReadOnly Property IGPFunction_FullName As IName Implements IGPFunction.FullName
        Get
            Return DirectCast(NameFactory.GetFullName(80), IName)
        End Get
    End Property

    ' The Help context ID to open the help URL.
    ' This can be used to direct the user to the proper location to access additional help 
    ' related to this GP tool in the ArcGIS Desktop Help system.
    Private ReadOnly Property IGPFunction_HelpContext As Integer Implements IGPFunction.HelpContext
        Get
            Return 1000
        End Get
    End Property

    ' The relative path to the help URL.
    Private ReadOnly Property IGPFunction_HelpFile As String Implements IGPFunction.HelpFile
        Get
            ' The resource string is appended directly to the application directory, with no
            ' separator inserted between them.
            Return My.Application.Info.DirectoryPath & EmbeddedResources.aex(12139)
        End Get
    End Property

    ' We won't localize the metadata file. No need.
    Private ReadOnly Property IGPFunction_MetadataFile As String Implements IGPFunction.MetadataFile
        Get
            Return EmbeddedResources.aex(54719)
        End Get
    End Property

    ' The name of this GP tool.
    Private ReadOnly Property IGPFunction_Name As String Implements IGPFunction.Name
        Get
            Return EmbeddedResources.aex(16081)
        End Get
    End Property

    ' A UID object that represents the custom GP dialog CLSID.
    Private ReadOnly Property IGPFunction_DialogCLSID As UID Implements IGPFunction.DialogCLSID
        Get
            ' Nothing makes the framework use its default dialog.
            Return Nothing
        End Get
    End Property

    ' Get the renderer object that will be used during automatic layer creation in ArcMap.
    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        ' Nothing leaves layer symbology to the framework's defaults.
        Return Nothing
    End Function

    ' Determines if this licensed tool can execute if called from this product.
    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing is decided entirely by LookupTables2.aig.
        Return LookupTables2.aig()
    End Function

    ' The parameters associated with this GP tool.
    Private ReadOnly Property IGPFunction_ParameterInfo As IArray Implements IGPFunction.ParameterInfo
        Get
            ' Any exception while building the list makes the property return Nothing instead of
            ' raising.
            Try
                Dim ipa As IArray = New Array
                Dim ipEl As IGPParameterEdit = New GPParameter

                ' Only the last DataType assignment is kept, so the input is typed as a raster
                ' layer while its default value is an empty raster dataset.
                ipEl.DataType = New DERasterDatasetType
                ipEl.DataType = New GPRasterLayerType
                ipEl.Value = New DERasterDataset

                ipEl.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                ipEl.DisplayName = (EmbeddedResources.aex(53671))
                ipEl.Enabled = True
                ipEl.Name = EmbeddedResources.aex(51888)
                ipEl.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Order of Add fixes the indices: Validate and Execute read the input at 0 and the
                ' output at 1.
                ipa.Add(ipEl)

                ipEl = New GPParameter
                ipEl.DataType = New DERasterDatasetType
                ipEl.Value = New DERasterDataset
                ipEl.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                ipEl.DisplayName = EmbeddedResources.aex(51194)
                ipEl.Enabled = True
                ipEl.Name = EmbeddedResources.aex(51221)
                ipEl.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ipa.Add(ipEl)

                Return ipa

            Catch
                Return Nothing
            End Try
        End Get
    End Property

    ' Called to perform the validity checks on the user's parameter values when requested.
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, updateValues As Boolean, _
                     ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim PixelType As Short
        Dim pMsgs As IGPMessages = New GPMessages
        Dim optFilename As String = String.Empty

        Dim i As Integer
        Dim pGeoDatasetE As IDEGeoDataset
        Dim pDatasetE As IDataset = Nothing
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pGeoDatasetC As IGeoDataset
        Dim pEnvelope As IEnvelope = Nothing
        Dim pSpatialReference As ISpatialReference = Nothing
        Dim pGPMessage As IGPMessage

        Dim pParam As IGPParameter
        Dim pValue As IGPValue
        Dim paramvar As IGPParameter
        Dim pClone As IClone

        Dim pRD2 As IRasterDataset2 = Nothing
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim pRaster2 As IRaster = Nothing
        Dim ReturnM As String
        Try
            ' Built from ParameterInfo on first use.
            If Me.m_paramvalues Is Nothing Then Me.m_paramvalues = Me.IGPFunction_ParameterInfo
            ' Standard checks run first; the custom checks below only replace the message at the
            ' matching index.
            pMsgs = m_gpUtilities.InternalValidate(Me.m_paramvalues, paramvalues, updateValues, True, envMgr)

            ' Assumes paramvalues has at least as many elements as the cached definitions.
            For i = 0 To Me.m_paramvalues.Count - 1
                pParam = Me.m_paramvalues.Element(i)
                paramvar = paramvalues.Element(i)
                RasterValue = m_gpUtilities.UnpackGPValue(paramvar)
                pGPMessage = pMsgs.GetMessage(i)

                ' Empty values are skipped, so an empty input leaves pEnvelope and
                ' pSpatialReference as Nothing when index 1 is handled.
                If (Not RasterValue.IsEmpty) Then
                    Select Case i

                        Case 0
                            optFilename = RasterValue.GetAsText
                            If (m_gpUtilities.Exists(RasterValue)) Then
                                ' check the Raster
                                If optFilename.Contains(EmbeddedResources.aex(49799)) Then
                                    ' The marked path is cleaned by ET_PlainPath and written back
                                    ' into the value, so later checks see the plain path.
                                    optFilename = WorkspaceTypeResolver.ET_PlainPath(optFilename)
                                    pGPMessage = RasterValue.SetAsText(optFilename)
                                End If
                                ' Layers are opened and then turned into a raster; datasets yield
                                ' a full raster. Any other type leaves pRaster2 as Nothing, and
                                ' the Extent read then falls to the outer Catch.
                                Select Case RasterValue.DataType.Name
                                    Case EmbeddedResources.aex(51975)
                                        pRasterLayer = m_gpUtilities.OpenDataset(RasterValue)
                                        pRaster2 = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)

                                    Case EmbeddedResources.aex(52002)
                                        pRD2 = m_gpUtilities.OpenDataset(RasterValue)
                                        pRaster2 = pRD2.CreateFullRaster
                                End Select
                                pGeoDatasetC = pRaster2
                                pEnvelope = pGeoDatasetC.Extent
                                pSpatialReference = pGeoDatasetC.SpatialReference
                                ' PixelType receives the code by reference; the returned string is
                                ' not inspected.
                                ReturnM = RasterOperations.ETG_GetPixelType(pRaster2, PixelType)
                                ' Codes above 4 are rejected except 99; for example 5 gives an
                                ' error while 4 or 99 pass.
                                If PixelType > 4 And PixelType <> 99 Then
                                    pMsgs.ReplaceError(i, 2, (pParam.Name & EmbeddedResources.aex(53704)))
                                End If
                            Else
                                ' probably deleted the database filename here and not in our list
                                pGeoDatasetE = RasterValue
                                pEnvelope = pGeoDatasetE.Extent
                                pSpatialReference = pGeoDatasetE.SpatialReference
                            End If

                        ' Relies on index 0 having been handled earlier in the same loop for
                        ' pEnvelope and pSpatialReference.
                        Case 1
                            ' check the path and filename for validity. THIS WILL HAVE TO BE THE RAW STRING
                            '  BEFORE PUTTING IT INTO A GP VALUE
                            Dim gdbname As String = String.Empty
                            Dim JustRasterName As String = String.Empty
                            Dim pathname As String = String.Empty
                            Dim exists As Boolean = False
                            Dim valid As Boolean = True

                            'the filename needs to be trimmed of the no touch char if it is there
                            Dim tempName As String = RasterValue.GetAsText
                            If tempName.Contains(EmbeddedResources.aex(49799)) Then
                                tempName = WorkspaceTypeResolver.ET_PlainPath(tempName)
                                pGPMessage = RasterValue.SetAsText(tempName)
                            End If

                            ' Splits the name into database, raster and path parts and reports
                            ' through exists and valid by reference; a return equal to resource
                            ' 51280 skips both error checks.
                            ReturnM = TempRasterManager.ETG_IsValidRasterName(tempName, gdbname, JustRasterName, pathname, exists, valid)
                            If (ReturnM <> EmbeddedResources.aex(51280)) Then

                                ' Either error leaves the loop at once, so the output value is not
                                ' repacked below.
                                If (exists = True) Then
                                    If (valid = False) Then
                                        pMsgs.ReplaceError(i, 2, (pParam.DisplayName & EmbeddedResources.aex(51285)))
                                        Exit For
                                    End If
                                Else
                                    pMsgs.ReplaceError(i, 2, (pParam.DisplayName & ReturnM))
                                    Exit For
                                End If
                            End If

                            ' The clone is edited and packed back, so the framework receives a new
                            ' description carrying the derived properties.
                            pClone = RasterValue
                            pGeoDatasetE = pClone.Clone
                            pGeoDatasetE.Extent = pEnvelope
                            pGeoDatasetE.SpatialReference = pSpatialReference

                            With DirectCast(pGeoDatasetE, IDERasterDataset)
                                ' The output is always described as having one band, whatever the
                                ' input has.
                                .BandCount = 1
                            End With

                            pValue = pGeoDatasetE
                            ' Writing the description back lets models and downstream tools see
                            ' the output's extent and spatial reference before Execute runs.
                            Call m_gpUtilities.PackGPValue(pValue, paramvar)

                    End Select
                End If
            Next
            Return pMsgs
        Catch
            ' Any exception is reported as a single error wrapping Err.Description between two
            ' resource strings.
            pMsgs.AddError(2, (EmbeddedResources.aex(50258) & Err.Description & EmbeddedResources.aex(50265)))
            Return pMsgs
        End Try
    End Function

    ' This is only called once the user has successfully provided valid input datasets and parameters.
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, _
                  ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim pRD2 As IRasterDataset2 = Nothing
        Dim pParam As IGPParameter
        Dim pRasterLayer As IRasterLayer = Nothing

        Try
            ' This local hides the cached field, so Execute always uses the values it was handed.
            Dim m_paramvalues As IArray = paramvalues
            ArcGisHelpers.StartTool()

            'get the raster 
            pParam = m_paramvalues.Element(0)
            RasterValue = pParam.Value
            Dim pVar As IGPVariable
            ' Model variables are unpacked; plain values are used as they are.
            pVar = TryCast(RasterValue, IGPVariable)
            If Not (pVar Is Nothing) Then
                RasterValue = m_gpUtilities.UnpackGPValue(RasterValue)
            End If

            ' Accepts the same two data type names as Validate; anything else adds an error and
            ' stops before the output is touched.
            Select Case RasterValue.DataType.Name
                Case EmbeddedResources.aex(51975)
                    pRasterLayer = m_gpUtilities.OpenDataset(RasterValue)
                    ' A layer is reduced to its underlying dataset so both branches end with an
                    ' IRasterDataset2.
                    pRD2 = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)

                Case EmbeddedResources.aex(52002)
                    pRD2 = m_gpUtilities.OpenDataset(RasterValue)
                Case Else
                    message.AddError(2, (pParam.Name & EmbeddedResources.aex(50284)))
                    Exit Sub
            End Select

            pParam = m_paramvalues.Element(1)
            RasterValue = pParam.Value

            If (TypeOf RasterValue Is IGPVariable) Then
                RasterValue = m_gpUtilities.UnpackGPValue(RasterValue)
            End If
            Dim OutputName As String = RasterValue.GetAsText
            ' The overwrite setting comes from the environment manager viewed as
            ' IGeoProcessorSettings.
            With DirectCast(envMgr, IGeoProcessorSettings)

                If (m_gpUtilities.Exists(RasterValue)) Then
                    If (.OverwriteOutput) Then
                        message.AddWarning(OutputName & EmbeddedResources.aex(50343))
                        ' The old output is removed only after the warning is added, and before
                        ' any processing starts.
                        m_gpUtilities.Delete(RasterValue)
                    Else
                        message.AddError(2, (OutputName & EmbeddedResources.aex(50406)))
                        Exit Sub
                    End If

                End If

            End With
            ' ----------------------------- here is where the logic of this tool goes ---------------------

            If Not (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) = 10) Then
                ArcGisHelpers.ajl(EmbeddedResources.aex(137))
                Exit Sub
            End If

            ' A second gate, handled the same way as the one above.
            If Not (LookupTables2.aiy(LookupTables2.aie())) Then
                ArcGisHelpers.ajl(EmbeddedResources.aex(137))
                Exit Sub
            End If

            ' Passed to NoFlowAreas with the input and output name, and appended to the failure
            ' messages.
            Dim DRFname As String = EmbeddedResources.aex(50592)
            Dim LogName As String
            LogName = EmbeddedResources.aex(50647)
            ' Marks the start of the run in the log under the tool's display name.
            LogFile.ET_WriteLogEntry(LogName, IGPFunction_DisplayName, True)

            Dim outputDataset As IRasterDataset2 = ModuleFlags2.NoFlowAreas(pRD2, OutputName, DRFname)
            ' Nothing means the routine failed; an error and two log entries are written and
            ' pyramids are skipped.
            If outputDataset Is Nothing Then
                message.AddError(2, (EmbeddedResources.aex(50660) & IGPFunction_DisplayName & DRFname))
                LogName = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.aex(50695) & DRFname
                LogFile.ET_WriteLogEntry(LogName, IGPFunction_DisplayName, True)
                LogName = EmbeddedResources.aex(50712)
                LogFile.ET_WriteLogEntry(LogName, EmbeddedResources.aex(3394), False)
                Exit Sub

            End If
            ' The first two characters of the version string choose between IRasterPyramid2 and
            ' IRasterPyramid; either way pyramids are built only when none are present.
            If Left(ArcGisHelpers.ET_GetArcGisVersion(), 2) = EmbeddedResources.aex(51486) Then
                Dim pPyramid As IRasterPyramid2 = outputDataset
                If (Not pPyramid.Present) Then
                    pPyramid.Create()
                End If

            Else
                Dim pPyramid As IRasterPyramid = outputDataset
                If (Not pPyramid.Present) Then
                    pPyramid.Create()
                End If
            End If

            ' The success path ends with the same closing log entry as the failure path.
            LogName = EmbeddedResources.aex(50781)
            LogFile.ET_WriteLogEntry(LogName, IGPFunction_DisplayName, True)
            LogName = EmbeddedResources.aex(50712)
            LogFile.ET_WriteLogEntry(LogName, EmbeddedResources.aex(3394), False)

        Catch
            ' Exceptions from any step, including pyramid building, become one error prefixed with
            ' the display name.
            message.AddError(2, (IGPFunction_DisplayName & EmbeddedResources.aex(7839) & Err.Description))
        End Try

    End Sub

    ''' <summary>
    ''' Returns a fresh instance on each call, so cached definitions and RasterValue are never
    ''' shared between instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXNoFlowAreas()
    End Function
End Class
End Namespace
