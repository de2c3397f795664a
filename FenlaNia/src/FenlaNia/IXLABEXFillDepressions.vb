' Exposes a raster depression-filling operation as an ArcGIS geoprocessing tool with one input
' surface parameter and one output raster parameter. The geoprocessing framework reads
' ParameterInfo to build the parameters, calls Validate as values change, then calls Execute to
' run the fill. Validate reads the input's extent and spatial reference in the same pass that
' later configures the output, so the output parameter inherits them. Execute opens the input as a
' raster dataset, clears or rejects an existing output, passes two license checks, then hands the
' work to ModuleFlags2.ETG_FillRasterSink and builds pyramids on the result. The pInputValue field
' is reassigned by both Validate and Execute.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.Geoprocessor
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices.Marshal
Imports ETSCommonApp
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Implements both IGPFunction and IGPToolBackground so the framework can query tool metadata,
''' validation, execution and background-run support from one object.
''' </summary>
Public Class IXLABEXFillDepressions
    Implements IGPFunction, IGPToolBackground
    ''' <summary>
    ''' Holds the most recently unpacked parameter value; Validate and Execute both reassign it, so
    ''' it carries nothing meaningful from one call to the next.
    ''' </summary>
    Dim pInputValue As IGPValue
    ''' <summary>
    ''' Parameter definitions used by Validate, filled from ParameterInfo on the first validation
    ''' and reused afterwards.
    ''' </summary>
    Dim geoparams As IArray
    Dim m_GPUtilities As IGPUtilities = New GPUtilities

    ''' <summary>
    ''' The setter ignores assigned values; the answer always comes from
    ''' ArcGisHelpers.CanRunInBackground.
    ''' </summary>
    Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            DisplayName = "Fill Depressions"
        End Get
    End Property

    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            ' Code 81 is passed to NameFactory.GetDomainEnvironment to produce the name object
            ' returned to the framework.
            Dim iAppCode As Integer = 81
            FullName = NameFactory.GetDomainEnvironment(iAppCode)

        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            HelpContext = 1010
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)> _
        Get
            ' Resolved relative to the running assembly's folder, so the help file must sit
            ' alongside the assembly.
            HelpFile = My.Application.Info.DirectoryPath & "\FenlaNiaToolbox.chm"
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            MetadataFile = "Fill_depressions_et_hydrology.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Name = "ETFloo.ETFillDeps"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            ' Nothing lets the framework use its default parameter dialog.
            DialogCLSID = Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        GetRenderer = Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Licensing is delegated entirely to LookupTables2; the framework treats False as
        ' unlicensed.
        IsLicensed = LookupTables2.CheckFunctionAvailability()
    End Function

    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            Try
                ' Order matters: Validate and Execute read parameters by position, 0 for the input
                ' surface and 1 for the output raster.
                Dim parameterArray As IArray = New ESRI.ArcGIS.esriSystem.Array
                'Input Sink Depth Raster Dataset
                Dim sinkdepth_in As IGPParameterEdit = New GPParameter()
                sinkdepth_in.DataType = New DERasterDatasetType
                sinkdepth_in.DataType = New GPRasterLayerType
                sinkdepth_in.Value = New DERasterDataset
                sinkdepth_in.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                sinkdepth_in.DisplayName = "Input Depression Depth Surface"
                sinkdepth_in.Enabled = True
                sinkdepth_in.Name = "Sink_Depth_Raster"
                sinkdepth_in.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(sinkdepth_in)

                'Output filled Raster Dataset
                Dim OutputFilled_Sink_Out As IGPParameterEdit = New GPParameter()
                OutputFilled_Sink_Out.DataType = New DERasterDatasetType
                OutputFilled_Sink_Out.Value = New DERasterDataset
                OutputFilled_Sink_Out.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                OutputFilled_Sink_Out.DisplayName = "Output Filled Surface"
                OutputFilled_Sink_Out.Enabled = True
                OutputFilled_Sink_Out.Name = "Output_Filled_Sink_Raster"
                OutputFilled_Sink_Out.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                parameterArray.Add(OutputFilled_Sink_Out)

                ParameterInfo = parameterArray
            Catch
                ParameterInfo = Nothing
            End Try
        End Get
    End Property

    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim GetMsgs As IGPMessages = New GPMessages
        Dim pOutVal As IDataset = Nothing
        Dim pInRasterDataset As IDEGeoDataset
        Dim pInRasterBand As IRaster = Nothing
        Dim pGeodataset As IGeoDataset
        Dim pSRef As ISpatialReference = Nothing
        Dim pEnv As IEnvelope = Nothing
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pRaster2 As IRasterDataset2 = Nothing
        Dim sName As String = String.Empty
        Dim pType As Short
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim dErr As String

        Try
            'Make sure that there is something in the parameters array before calling the validate method to Update internally
            If geoparams Is Nothing = True Then
                ' Cached so later validations reuse the same definitions instead of rebuilding
                ' them.
                geoparams = Me.ParameterInfo
            End If

            'Call the Update method of the local Utilites interface to update internally and pull out the output message
            GetMsgs = m_GPUtilities.InternalValidate(geoparams, paramvalues, updateValues, True, envMgr)
            Dim i As Integer
            Dim pGPParam As IGPParameter
            Dim pParam As IGPParameter
            Dim pError As IGPMessage

            ' Walks definitions and values together by position, so paramvalues must have at least
            ' as many elements as geoparams. Case 0 runs before case 1, which lets the output case
            ' use pEnv and pSRef captured from the input.
            For i = 0 To geoparams.Count - 1
                pGPParam = geoparams.Element(i)
                pParam = paramvalues.Element(i)
                'Get value of parameter by unpacking gp value
                pInputValue = m_GPUtilities.UnpackGPValue(pParam)
                pError = GetMsgs.GetMessage(i)
                ' Empty values are skipped; if the input is empty, pEnv and pSRef stay Nothing and
                ' the output inherits no extent or spatial reference.
                If pInputValue.IsEmpty = True Then Continue For

                Select Case i
                    Case 0
                        'Get extent and spatial reference of the input surface
                        Dim inName As String = pInputValue.GetAsText
                        ' Existing data is opened to read its real extent and pixel type;
                        ' otherwise the value is treated as a dataset element whose extent and
                        ' reference are read directly in the Else branch.
                        If m_GPUtilities.Exists(pInputValue) Then
                            ' Paths containing a particular delimiter text are normalised through
                            ' WorkspaceTypeResolver and written back, so later steps see the
                            ' corrected path.
                            If inName.Contains(EmbeddedResources.GetString(49799)) Then
                                inName = WorkspaceTypeResolver.ET_CheckDelimitedPath(inName)
                                pInputValue.SetAsText(inName)
                            End If
                            If pInputValue.DataType.Name = EmbeddedResources.GetString(51975) Then
                                pRasterLayer = m_GPUtilities.OpenDataset(pInputValue)
                                pInRasterBand = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)
                            ElseIf pInputValue.DataType.Name = EmbeddedResources.GetString(52002) Then
                                pRaster2 = m_GPUtilities.OpenDataset(pInputValue)
                                pInRasterBand = pRaster2.CreateFullRaster
                            End If
                            ' Layer and dataset inputs both end up as an IRaster, so extent,
                            ' spatial reference and pixel type are read the same way for either.
                            pGeodataset = pInRasterBand
                            pEnv = pGeodataset.Extent
                            pSRef = pGeodataset.SpatialReference
                            dErr = RasterOperations.ETG_GetPixelType(pInRasterBand, pType)

                            ' Pixel type codes of 4 or less, or equal to 99, replace this
                            ' parameter's message with an error.
                            If pType <= 4 Or pType = 99 Then
                                Call GetMsgs.ReplaceError(i, 2, pGPParam.Name + EmbeddedResources.GetString(53704))
                            End If
                        Else
                            pInRasterDataset = pInputValue
                            pEnv = pInRasterDataset.Extent
                            pSRef = pInRasterDataset.SpatialReference
                        End If
                    Case 1
                        'Check name of output raster dataset
                        Dim wksPath As String = String.Empty
                        Dim outName As String = String.Empty
                        Dim fmsg As String = String.Empty
                        Dim b_IsValid As Boolean = False
                        Dim dName As String = pInputValue.GetAsText
                        If dName.Contains(EmbeddedResources.GetString(49799)) Then
                            dName = WorkspaceTypeResolver.ET_CheckDelimitedPath(dName)
                            pInputValue.SetAsText(dName)
                        End If
                        Dim b_CheckDB As Boolean = True
                        ' After the call, b_IsValid and b_CheckDB decide which error, if any,
                        ' replaces this parameter's message.
                        dErr = TempRasterManager.ETG_IsValidRasterName(dName, wksPath, outName, fmsg, b_IsValid, b_CheckDB)
                        ' When dErr equals a particular resource string, both validity checks
                        ' below are bypassed.
                        If dErr <> EmbeddedResources.GetString(51280) Then
                            If Not b_IsValid Then
                                Call GetMsgs.ReplaceError(i, 2, pGPParam.DisplayName + dErr)
                                ' Leaving the loop here skips packing the derived value, so an
                                ' invalid name leaves the output parameter as entered.
                                Exit For
                            ElseIf Not b_CheckDB Then
                                Call GetMsgs.ReplaceError(i, 2, pGPParam.DisplayName + EmbeddedResources.GetString(51285))
                                Exit For
                            End If
                        End If

                        'Set properties of output parameter
                        Dim pOVal As IClone = pInputValue
                        ' Cloning the entered value lets the output description take the input's
                        ' extent and spatial reference and a single band, then be packed back into
                        ' the same parameter so the framework sees the derived schema.
                        pInRasterDataset = pOVal.Clone
                        pInRasterDataset.Extent = pEnv
                        pInRasterDataset.SpatialReference = pSRef
                        Dim pOutputRasterDataset As IDERasterDataset = pInRasterDataset
                        pOutputRasterDataset.BandCount = 1

                        'Add output or Derived value to the List of MapAlgebra Derived Values
                        Dim dv As IDataElement = pOutputRasterDataset
                        Dim pDerived As IGPValue = dv
                        m_GPUtilities.PackGPValue(pDerived, pParam)
                End Select
            Next i
            Validate = GetMsgs

        Catch
            ' Any exception during validation becomes one error wrapping Err.Description; messages
            ' gathered so far are still returned.
            GetMsgs.AddError(2, EmbeddedResources.GetString(50258) + Err.Description + EmbeddedResources.GetString(50265))
            Validate = GetMsgs
        End Try

    End Function

    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        'Parameter variable declarations
        Dim OutputRasterDataset As IRasterDataset2
        Dim pGPParam As IGPParameter
        Dim InputRasterDataset As IRasterDataset2 = Nothing
        Dim InputRasterLayer As IRasterLayer = Nothing
        Dim pParamVar As IGPVariable

        Try
            Dim geoparams As IArray = paramvalues
            ArcGisHelpers.InitializeToolBack()

            'Parameter 1: Open DEM as needed
            pGPParam = paramvalues.Element(0)
            pInputValue = pGPParam.Value
            ' Values that are geoprocessing variables are unpacked to their underlying value
            ' first; other values are used as given.
            pParamVar = TryCast(pInputValue, IGPVariable)
            If Not pParamVar Is Nothing Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If

            ' The input's data type name picks how it is opened: a layer goes through
            ' RasterOperations to reach its dataset, a dataset is opened directly.
            Select Case pInputValue.DataType.Name
                Case EmbeddedResources.GetString(51975)
                    InputRasterLayer = m_GPUtilities.OpenDataset(pInputValue)
                    InputRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(InputRasterLayer)
                Case EmbeddedResources.GetString(52002)
                    InputRasterDataset = m_GPUtilities.OpenDataset(pInputValue)
                Case Else
                    ' Any other type adds an error and ends the run.
                    message.AddError(2, pGPParam.Name & EmbeddedResources.GetString(50284))
                    Exit Sub
            End Select

            'Parameter 2: Check name of outputs for existence
            pGPParam = paramvalues.Element(1)
            pInputValue = pGPParam.Value
            pParamVar = TryCast(pInputValue, IGPVariable)
            If Not pParamVar Is Nothing Then
                pInputValue = m_GPUtilities.UnpackGPValue(pInputValue)
            End If
            Dim dName As String = pInputValue.GetAsText
            ' The environment manager is cast to read the OverwriteOutput setting.
            Dim gpEnv = CType(envMgr, IGeoProcessorSettings)
            If m_GPUtilities.Exists(pInputValue) = True Then
                ' An existing output is deleted only when overwrite is enabled. Otherwise an error
                ' is added and execution stops.
                If gpEnv.OverwriteOutput = True Then
                    message.AddWarning(dName + EmbeddedResources.GetString(50343))
                    m_GPUtilities.Delete(pInputValue)
                Else
                    message.AddError(2, dName + EmbeddedResources.GetString(50406))
                    Exit Sub
                End If
            End If

            'Check the license before running
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                Dim bShown As Boolean = ArcGisHelpers.ShowLicenseError(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            If Not LookupTables2.IsValidCode(LookupTables2.GetCode()) Then
                ArcGisHelpers.ShowLicenseError(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            'Run Fill Sinks method
            Dim flowname As String = EmbeddedResources.GetString(50592)
            Dim pRPyramid2 As IRasterPyramid2
            Dim pRPyramid As IRasterPyramid
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50647), Me.DisplayName, True)

            'Run the fill function for the input Raster Dataset
            OutputRasterDataset = ModuleFlags2.ETG_FillRasterSink(InputRasterDataset, dName, flowname)
            ' On failure an error is added and the log is closed with the same final entry used on
            ' success.
            If OutputRasterDataset Is Nothing Then
                message.AddError(2, EmbeddedResources.GetString(50660) & Me.DisplayName & flowname)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & flowname, Me.DisplayName, True)
                Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            'Confirm that output dataset has built pyramids....
            If Left(ArcGisHelpers.GetOSVersion(), 2) = EmbeddedResources.GetString(51486) Then
                pRPyramid2 = OutputRasterDataset
                If Not pRPyramid2.Present Then pRPyramid2.Create()
            Else
                pRPyramid = OutputRasterDataset
                If Not pRPyramid.Present Then pRPyramid.Create()
            End If

            Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50781), Me.DisplayName, True)
            Call LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

        Catch
            ' Any exception, including failures inside the fill or pyramid build, becomes one
            ' error message containing Err.Description.
            message.AddError(2, Me.DisplayName & EmbeddedResources.GetString(7839) + Err.Description)
        End Try
    End Sub


    ''' <summary>
    ''' Shared factory returning a new tool instance on each call, so pInputValue and geoparams are
    ''' never shared between instances it creates.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXFillDepressions()
    End Function
End Class

End Namespace
