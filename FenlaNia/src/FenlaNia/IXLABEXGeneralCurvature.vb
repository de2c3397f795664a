' Defines a geoprocessing tool that takes one input surface raster and one output raster. It
' checks both while they are edited, and when run it creates the output raster from the input and
' builds its pyramids. The framework reads the properties for naming, help and licensing, calls
' ParameterInfo for the parameter definitions, calls Validate as values change, and calls Execute
' to run. Validate caches the definitions in m_paramvalues and walks the values in index order, so
' the input's extent and spatial reference are known before the output at index 1 is described.
' The field m_gpValueOutput is scratch space, reused by both methods for whichever value is
' currently unpacked.
Imports System.IO

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ETSCommonApp
Imports RasterTools

Namespace FenlaNia
    ''' <summary>
    ''' Both methods report failures by adding geoprocessing messages; neither rethrows exceptions
    ''' to the framework.
    ''' </summary>
    Public Class IXLABEXGeneralCurvature : Implements IGPFunction, IGPToolBackground

        ''' <summary>
        ''' Holds the parameter value most recently unpacked in Validate or Execute; it carries
        ''' nothing meaningful between calls.
        ''' </summary>
        Private m_gpValueOutput As IGPValue
        ''' <summary>
        ''' Cache of the parameter definitions from ParameterInfo, filled on the first Validate call
        ''' and matched by index against the values the framework passes in.
        ''' </summary>
        Private m_paramvalues As IArray
        ''' <summary>
        ''' Shared utility object that unpacks, packs, opens, checks and deletes geoprocessing
        ''' values for both Validate and Execute.
        ''' </summary>
        Private m_gpUtils As GPUtilities

        Public Sub New()
            m_gpUtils = New GPUtilitiesClass
        End Sub

        Public Property CanRunInBackground() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
            Get
                ' The answer comes from a shared helper, so every caller sees the same background
                ' setting whatever value was last assigned.
                Return ArcGisHelpers.RunInBackground()
            End Get
            Set(ByVal value As Boolean)
                'do nothing
            End Set
        End Property

        Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
            Get
                Return pETSDisplayName
            End Get
        End Property

        Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
            Get
                ' The full name is looked up by a fixed tool index in the shared name factory.
                Return NameFactory.ET_GetToolFullName(69)
            End Get
        End Property

        Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
            Get
                Return 850
            End Get
        End Property

        Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
            Get
                ' The help path is the application folder plus the tool reference prefix and the
                ' page name, joined without adding a separator.
                Return My.Application.Info.DirectoryPath + (pToolRefAddress + "GeneralCurvature.htm")
            End Get
        End Property

        Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
            Get
                Return "GeneralCurvature.xml"
            End Get
        End Property

        Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
            Get
                ' The tool name reuses the same reference prefix as the help file path.
                Return pToolRefAddress + "GeneralCurvature"
            End Get
        End Property

        Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
            Get
                Return Nothing
            End Get
        End Property

        Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
            Return Nothing
        End Function

        Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
            ' The tool reports itself as licensed only when the shared extension check-out helper
            ' succeeds.
            Return LookupTables2.ETSCheckOutSpatialAnalystExt()
        End Function

        Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
            Get
                Try
                    ' Order matters: Validate and Execute read the input at index 0 and the output
                    ' at index 1.
                    Dim [paramArray] As IArray = New ESRI.ArcGIS.esriSystem.Array
                    Dim param As IGPParameterEdit

                    ' input raster
                    param = New GPParameter
                    param.DataType = New DERasterDatasetType
                    param.DataType = New GPRasterLayerType
                    param.Value = New DERasterDataset
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                    param.DisplayName = pETS_LayerLabelInputSurface
                    param.Enabled = True
                    param.Name = pETS_NameInputLayer
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    ' The input is required, and its value starts as an empty raster dataset
                    ' element.
                    [paramArray].Add(param)

                    ' output raster
                    param = New GPParameter
                    param.DataType = New DERasterDatasetType
                    param.Value = New DERasterDataset
                    param.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                    param.DisplayName = pETS_LayerLabelGeneralCurvature
                    param.Enabled = True
                    param.Name = pETS_NameOutputLayer
                    param.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                    ' The output starts as an empty raster dataset element that Validate later
                    ' fills with extent, spatial reference and band count.
                    [paramArray].Add(param)

                    Return [paramArray]
                Catch
                    ' If building the definitions fails, the caller gets Nothing instead of an
                    ' exception.
                    Return Nothing
                End Try
            End Get
        End Property

        Private Function Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate
            Dim gpMessages As IGPMessages = New GPMessages
            Try
                Dim fGeoDataset As IGeoDataset = Nothing
                Dim fEnvelope As IEnvelope = Nothing
                Dim fSpatialReference As ISpatialReference = Nothing

                Dim fDEGeoDataset As IDEGeoDataset
                Dim fFeatureClass As IFeatureClass = Nothing
                Dim pGxDataset As IDataset = Nothing

                ' Parameter definitions are built once and kept.
                If m_paramvalues Is Nothing Then m_paramvalues = ParameterInfo

                'Use the ESRI implementation of the IGPFunction.Validate method.
                gpMessages = m_gpUtils.InternalValidate(m_paramvalues, paramvalues, updateValues, True, envMgr)

                Dim fParameter As IGPParameter
                Dim fGPParam As IGPParameter
                ' Loop over the parameters in index order. Case 0 must run before case 1 because
                ' it sets the envelope and spatial reference that case 1 copies. If the input is
                ' empty, case 0 is skipped and those stay Nothing.
                For i As Integer = 0 To m_paramvalues.Count - 1
                    fParameter = m_paramvalues.Element(i)
                    fGPParam = paramvalues.Element(i)
                    ' Values may arrive wrapped as variables, so each one is unpacked before it is
                    ' inspected.
                    m_gpValueOutput = m_gpUtils.UnpackGPValue(fGPParam)
                    Dim fGPMessage As IGPMessage = gpMessages.GetMessage(i)

                    'Check input parameters
                    If m_gpValueOutput.IsEmpty() Then Continue For

                    Select Case i
                        'Check input surface
                        Case 0
                            'Check if raster dataset exists
                            Dim fnewRasterPath As String = m_gpValueOutput.GetAsText

                            ' When the input exists on disk, it is opened to read its real extent,
                            ' spatial reference and pixel type.
                            If m_gpUtils.Exists(m_gpValueOutput) Then
                                ' Quoted paths are rewritten without the quotes and stored back
                                ' into the value, so later opens use the cleaned text.
                                If fnewRasterPath.Contains(pETS_RemoveQuotes) Then
                                    fnewRasterPath = WorkspaceTypeResolver.RemoveQuotes(fnewRasterPath)
                                    Dim fNewGPMessage As IGPMessage = m_gpValueOutput.SetAsText(fnewRasterPath)
                                End If

                                'Test if inraster data type
                                Dim finputRaster As IRaster

                                'Open raster dataset
                                Dim finRasterDataset As IRasterDataset2
                                Dim finRasterLayer As IRasterLayer = Nothing
                                finRasterDataset = Nothing

                                'Check which data type supplied
                                If m_gpValueOutput.DataType.Name = "GPRasterLayerType" Then
                                    finRasterLayer = m_gpUtils.OpenDataset(m_gpValueOutput)
                                    finputRaster = RasterOperations.ETG_OpenRasterFromLayer(finRasterLayer)
                                ElseIf m_gpValueOutput.DataType.Name = "DERasterDatasetType" Then
                                    finRasterDataset = m_gpUtils.OpenDataset(m_gpValueOutput)
                                    finputRaster = finRasterDataset.CreateFullRaster
                                End If

                                fGeoDataset = finputRaster
                                fEnvelope = fGeoDataset.Extent
                                fSpatialReference = fGeoDataset.SpatialReference

                                'Get the pixeltype of the input raster parameter
                                Dim pixeltype As Short
                                Dim memRasterPixelType As String = RasterOperations.ETG_GetPixelType(finputRaster, pixeltype)
                                ' Pixel type codes at or below 9, and the code 99, replace this
                                ' parameter's message with the must-be-float error at severity 2.
                                If pixeltype <= 9 Or pixeltype = 99 Then
                                    gpMessages.ReplaceError(i, 2, fParameter.Name + pETS_InputMustBeFloatError)
                                End If
                            Else
                                'If input path is feature dataset
                                fDEGeoDataset = m_gpValueOutput

                                'Get Extent and Spatial Reference
                                fEnvelope = fDEGeoDataset.Extent
                                fSpatialReference = fDEGeoDataset.SpatialReference
                            End If

                            'Check output and add band count to raster
                        Case 1
                            Dim fnewRasterPath As String = String.Empty
                            Dim fnewRasterName As String = String.Empty
                            Dim fnewDatasetName As String = String.Empty

                            Dim isInputRasterValid As Boolean = False
                            ' The output path is cleaned of quotes in the same way as the input
                            ' before its name is checked.
                            Dim fNewPath As String = m_gpValueOutput.GetAsText

                            If fNewPath.Contains(pETS_RemoveQuotes) Then
                                fNewPath = WorkspaceTypeResolver.RemoveQuotes(fNewPath)
                                Dim fNewGPMessage As IGPMessage = m_gpValueOutput.SetAsText(fNewPath)
                            End If

                            Dim noFolderExist As Boolean = True
                            ' The helper splits the path into folder, raster name and dataset
                            ' name. It also sets flags for whether the name is valid and whether
                            ' the folder exists.
                            Dim fItemCheckRes As String = TempRasterManager.ETG_IsValidRasterName(fNewPath, fnewRasterPath, fnewRasterName, fnewDatasetName, isInputRasterValid, noFolderExist)

                            ' A name the helper accepts but whose folder is missing gets the
                            ' missing-folder error. An invalid name gets the helper's own message.
                            ' A valid name with an existing folder passes even if the result is
                            ' not the no-error value. Either error stops the loop at once.
                            If fItemCheckRes <> pETS_NoError Then
                                If isInputRasterValid Then
                                    If noFolderExist = False Then
                                        gpMessages.ReplaceError(i, 2, fParameter.DisplayName + pETS_OutputFolderMissing)
                                        Exit For
                                    End If
                                Else
                                    gpMessages.ReplaceError(i, 2, fParameter.DisplayName + fItemCheckRes)
                                    Exit For
                                End If
                            End If

                            'Add output raster band count ( not raster layer)
                            Dim fdeClone As IClone = m_gpValueOutput
                            ' The output value is cloned, not edited in place, and then given the
                            ' input's extent and spatial reference. Downstream tools in a model
                            ' therefore see a one-band raster with the input's geometry before
                            ' anything runs.
                            fDEGeoDataset = fdeClone.Clone
                            fDEGeoDataset.Extent = fEnvelope
                            fDEGeoDataset.SpatialReference = fSpatialReference
                            Dim fder3 As IDERasterDataset = fDEGeoDataset
                            fder3.BandCount = 1

                            Dim fdataElement As IDataElement = fder3
                            Dim fGPValue As IGPValue = fdataElement

                            ' Packing writes the described clone back into the caller's parameter
                            ' value, replacing what was entered.
                            m_gpUtils.PackGPValue(fGPValue, fGPParam)
                    End Select
                Next

                Return gpMessages
            Catch ex As Exception
                ' Any exception becomes one severity-2 error carrying the current error
                ' description; the messages gathered so far are still returned.
                gpMessages.AddError(2, pETS_ValidateProcessError + Err.Description + pETS_ToolCancelled)
                Return gpMessages
            End Try

        End Function

        Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
            Try
                ' From here on a local holds the run's values, so the field keeps the definitions
                ' that Validate uses.
                Dim m_paramvalues As IArray = paramvalues

                'Open input surface raster
                Dim fParameter As IGPParameter
                Dim pRasterLayer As IRasterLayer = Nothing
                Dim inputRasterDataset As IRasterDataset2 = Nothing

                'InputSurface parameter code
                ArcGisHelpers.UnloadAllSurfaceTools()
                ' Surface tools are unloaded before the input is read.
                fParameter = m_paramvalues.Element(0)
                m_gpValueOutput = fParameter.Value

                ' Inputs that come from a model can be variables, so they are unpacked to the
                ' underlying value first.
                If TypeOf m_gpValueOutput Is IGPVariable Then
                    m_gpValueOutput = m_gpUtils.UnpackGPValue(m_gpValueOutput)
                End If

                ' Execute needs a raster dataset, not a raster: a layer is resolved to its
                ' dataset, and a dataset is opened directly.
                If m_gpValueOutput.DataType.Name = "GPRasterLayerType" Then
                    pRasterLayer = m_gpUtils.OpenDataset(m_gpValueOutput)
                    inputRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pRasterLayer)
                ElseIf m_gpValueOutput.DataType.Name = "DERasterDatasetType" Then
                    inputRasterDataset = m_gpUtils.OpenDataset(m_gpValueOutput)
                Else ' this should not happen
                    message.AddError(2, fParameter.Name + pETS_IsNotRasterError)
                    Exit Sub
                End If

                'Get path to output dataset
                fParameter = m_paramvalues.Element(1)
                m_gpValueOutput = fParameter.Value
                Dim fnewRasterPath As String

                If TypeOf m_gpValueOutput Is IGPVariable Then m_gpValueOutput = m_gpUtils.UnpackGPValue(m_gpValueOutput)
                fnewRasterPath = m_gpValueOutput.GetAsText
                ' The environment manager is read as processor settings to get the
                ' overwrite-output flag.
                Dim fgeoProcessorSettings As IGeoProcessorSettings = envMgr

                ' An existing output is deleted with a warning when overwriting is allowed.
                ' Otherwise the run stops with an error before anything is created.
                If m_gpUtils.Exists(m_gpValueOutput) Then
                    If fgeoProcessorSettings.OverwriteOutput Then
                        message.AddWarning(fnewRasterPath + pETS_OverwriteFile)
                        m_gpUtils.Delete(m_gpValueOutput)
                    Else
                        message.AddError(2, fnewRasterPath + pETS_FileExists)
                        Exit Sub
                    End If
                End If

                ' The run stops through the insufficient-inputs report unless this weighted sum of
                ' three lookup entries equals exactly 10.
                If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                    Dim res As Boolean = ArcGisHelpers.ET_ReportInsufficientInputs(pETS_ExtensionNotAvailable)
                    Exit Sub
                End If

                ' The extension must be checked out here as well, because passing IsLicensed
                ' earlier does not guarantee the check-out still holds at run time.
                If LookupTables2.ET_CheckOutRasterExtension(LookupTables2.SpatialAnalystExtensionCode()) = False Then
                    Dim res As Boolean = ArcGisHelpers.ET_ReportInsufficientInputs(pETS_ExtensionNotAvailable)
                    Exit Sub
                End If

                'Create the output raster dataset
                Dim fdescription As String = pETS_GeneralCurvature
                LogFile.ET_WriteLogEntry(pETS_CreatingOutputRaster, DisplayName, True)
                ' The output is created from the input dataset at the given path, with the
                ' pETS_Real32 pixel type and the tool's description; a Nothing result means
                ' creation failed.
                Dim fnewRasterDataset As IRasterDataset2 = ModuleFlags.ET_CreateOutputRaster(inputRasterDataset, fnewRasterPath, pETS_Real32, fdescription)

                ' On failure, one error goes to the framework and two entries go to the log file
                ' before the run stops.
                If fnewRasterDataset Is Nothing Then
                    message.AddError(2, pETS_OutputRasterCreationError + DisplayName + fdescription)
                    LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() + pETS_UnableToCopyValues + fdescription, DisplayName, True)
                    LogFile.ET_WriteLogEntry(pETS_ToolCancelled, pETS_Error, False)
                    Exit Sub
                End If

                ' The first two characters of the pyramid setting choose which pyramid interface
                ' builds the pyramids. In both branches pyramids are created only when none are
                ' present.
                If Left(ArcGisHelpers.IXLABEXGetOutputPyramidType(), 2) = pGP_No Then
                    Dim fpyramid As IRasterPyramid2 = fnewRasterDataset
                    If fpyramid.Present = False Then fpyramid.Create()
                Else
                    Dim fpyramid As IRasterPyramid = fnewRasterDataset
                    If fpyramid.Present = False Then fpyramid.Create()
                End If

                LogFile.ET_WriteLogEntry(pETS_ExecutionCompleted, DisplayName, True)
                LogFile.ET_WriteLogEntry(pETS_ToolCancelled, pETS_Error, False)

            Catch
                ' Any failure during the run is reported as one severity-2 error that includes the
                ' current error description.
                message.AddError(2, DisplayName + pETS_ErrorExecuteProcessCancelled + Err.Description)
            End Try

        End Sub
    ''' <summary>
    ''' Shared factory that returns a new, independent tool instance, each with its own utility
    ''' object and cache.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXGeneralCurvature()
    End Function
    End Class
End Namespace
