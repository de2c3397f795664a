' Wraps a raster resampling routine as an ArcGIS geoprocessing tool with five parameters in fixed
' order: input raster, output raster, cell size, optional template dataset and optional processing
' extent. ParameterInfo defines them, Validate checks the values the dialog supplies and fills in
' derived ones, and Execute reads them back by the same indexes. A template's extent is copied
' into the processing extent, and that extent is copied into the output parameter's data element.
' Execute opens the input, handles an existing output, resamples through a helper, then builds
' pyramids and writes log entries.
Imports System.IO

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools

Imports ETSCommonApp
Imports RasterTools


Namespace FenlaNia
Public Class IXLABEXResampleRaster
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction, ESRI.ArcGIS.Geoprocessing.IGPToolBackground


    Public Property CanRunInBackground As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground.CanRunInBackground
        Get
            ' The answer comes entirely from the shared helper, so assigning this property has no
            ' effect on the value later read.
            Return ArcGisHelpers.ET_CanRunInBackground()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Shared by Validate and Execute as scratch for the parameter value currently being examined;
    ''' it is overwritten for each parameter.
    ''' </summary>
    Private pGPValue As IGPValue
    ''' <summary>
    ''' Parameter definitions, filled lazily by the first Validate call and reused afterwards so
    ''' indexes line up with paramvalues.
    ''' </summary>
    Private pParamInfoAr As IArray
    Private pGPUtilities As GPUtilities
    Private pDEUtilities As IDEUtilities
    ''' <summary>
    ''' Last template value seen by Validate, kept between calls so the processing extent is
    ''' refilled only when the template object changes.
    ''' </summary>
    Private pInputRGPValue As IGPValue

    Public Sub New()
        pGPUtilities = New GPUtilities
        pDEUtilities = New DEUtilities

        ' Starting from Nothing means the first non-empty template value Validate sees always
        ' counts as a change.
        pInputRGPValue = Nothing
    End Sub

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return ET_ToolDisplayName
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            ' Registered tool name obtained from the factory by its index.
            Return CType(NameFactory.ET_GetToolName(79), IName)
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 900
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath + ET_Resources.GPToolHelp
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return ET_Resources.ResampleRasterXML
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return ET_Resources.ToolResampleRaster
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' The tool reports itself licensed only when this lookup helper says so.
        Return LookupTables2.IsLicensed()
    End Function

    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                ' This local variable hides the field, so each call builds a fresh array and the
                ' field is set only by Validate.
                Dim pParamInfoAr As IArray = New ESRI.ArcGIS.esriSystem.Array

                'Input Surface Raster 
                Dim pDeEditLayer As IGPParameterEdit = New GPParameter

                pDeEditLayer.DataType = New DERasterDatasetType
                pDeEditLayer.DataType = New GPRasterLayerType
                pDeEditLayer.Value = New DERasterDataset
                pDeEditLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                ' The index of each Add below is the position Validate and Execute use, so
                ' inserting or reordering parameters would break both.
                pDeEditLayer.DisplayName = ET_Resources.I_INPUTRASTER
                pDeEditLayer.Enabled = True
                pDeEditLayer.Name = ET_Resources.P_Input_Raster
                pDeEditLayer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 0: the required input raster.
                pParamInfoAr.Add(pDeEditLayer)

                'Output Grid 
                pDeEditLayer = New GPParameter
                pDeEditLayer.DataType = New DERasterDatasetType
                pDeEditLayer.Value = New DERasterDataset
                pDeEditLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pDeEditLayer.DisplayName = ET_Resources.I_OUTRASTER
                pDeEditLayer.Enabled = True
                pDeEditLayer.Name = ET_Resources.O_Output_Raster
                pDeEditLayer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 1: the required output raster, whose value Validate later replaces with a
                ' copy carrying the processing extent.
                pParamInfoAr.Add(pDeEditLayer)

                'cell size
                pDeEditLayer = New GPParameter
                pDeEditLayer.DataType = New GPDoubleType
                ' A GPDouble value lets the user type a number, but Validate still checks the text
                ' because numeric and sign rules are enforced there.
                pDeEditLayer.Value = New GPDouble
                pDeEditLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pDeEditLayer.DisplayName = ET_Resources.I_SAMPLECELLSIZE
                pDeEditLayer.Enabled = True
                pDeEditLayer.Name = ET_Resources.P_Cell_Size
                pDeEditLayer.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 2: the required cell size for the resampled output.
                pParamInfoAr.Add(pDeEditLayer)

                'template dataset
                pDeEditLayer = New GPParameter
                pDeEditLayer.DataType = New DEGeoDatasetType
                pDeEditLayer.Value = New DELayer
                pDeEditLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pDeEditLayer.DisplayName = ET_Resources.I_TEMPLATEDATASET
                pDeEditLayer.Enabled = True
                pDeEditLayer.Name = ET_Resources.P_Template_Dataset
                pDeEditLayer.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Index 3: an optional template whose extent seeds the processing extent in
                ' Validate; Execute does not read it directly.
                pParamInfoAr.Add(pDeEditLayer)

                'processing extent as envelope
                pDeEditLayer = New GPParameter
                pDeEditLayer.DataType = New GPEnvelopeType
                pDeEditLayer.Value = New GPEnvelope
                pDeEditLayer.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pDeEditLayer.DisplayName = ET_Resources.I_PROCESSINGEXTENT
                pDeEditLayer.Enabled = True
                pDeEditLayer.Name = ET_Resources.I_PROCESSINGEXTENT
                pDeEditLayer.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                ' Ties the extent parameter to the template extent setting named by this resource.
                pDeEditLayer.AddDependency(ET_Resources.P_Template_Extent)
                ' Index 4: the optional processing extent that Execute passes to the resampling
                ' helper.
                pParamInfoAr.Add(pDeEditLayer)

                Return pParamInfoAr

            Catch ex As Exception
                ' A failure while building the definitions yields Nothing rather than a partial
                ' array.
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs each time the dialog changes; updateValues is passed through to the base validation,
    ''' and errors are attached to the message at the same index as the parameter they concern.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        'General validation of the parameters.

        Dim iCount As Integer
        Dim iPixelType As Short

        'outputs
        Dim gpMessages As IGPMessages
        gpMessages = New GPMessages

        Dim pGPParam As IGPParameter
        Dim pParam As IGPParameter
        Dim pGeoExtent As IEnvelope
        Dim pGPValue2 As IGPValue
        Dim sInputRaster As IDEGeoDataset

        'Output grid Coordinate Reference System
        Dim paramX As IGPParameter
        Dim sOutSRef As ISpatialReference
        Dim sInSRef As ISpatialReference
        sOutSRef = Nothing

        Dim pRasterDataset2 As IRasterDataset2 = Nothing
        Dim pLayer As IRasterLayer = Nothing
        Dim pOutRaster As IRaster
        pOutRaster = Nothing

        paramX = Nothing
        pGeoExtent = Nothing
        sInSRef = Nothing
        sInputRaster = Nothing


        Dim pParameter As IGPParameter

        Try
            If pParamInfoAr Is Nothing Then
                ' Built once and cached, so later calls reuse the same definitions.
                pParamInfoAr = IGPFunction_ParameterInfo
            End If

            'get the base validation results
            gpMessages = pGPUtilities.InternalValidate(pParamInfoAr, paramvalues, updateValues, True, envMgr)

            For iCount = 0 To pParamInfoAr.Count - 1

                pParam = pParamInfoAr.Element(iCount) 'general parameter information
                pParameter = paramvalues.Element(iCount) 'particular parameter in GP

                pGPValue = pGPUtilities.UnpackGPValue(pParameter)
                Dim pErrorMessage As IGPMessage = gpMessages.GetMessage(iCount)

                ' Empty optional or not-yet-entered values get no custom checks; for example, an
                ' empty template leaves the extent untouched.
                If (pGPValue.IsEmpty = True) Then
                    Continue For
                End If


                Select Case iCount
                    Case 0 ' Input image 
                        Dim sPath As String
                        sPath = pGPValue.GetAsText

                        If (pGPUtilities.Exists(pGPValue)) Then
                            ' A fully serialized reference is reduced to a plain path and written
                            ' back, so later calls see the simple form.
                            If sPath.Contains(ET_Resources.ESRI_FULL_SERIALIZED_PARAM) Then
                                sPath = WorkspaceTypeResolver.ET_GetPathFromESRISerialized(sPath)
                                pErrorMessage = pGPValue.SetAsText(sPath)
                            End If
                            If (pGPValue.DataType.Name = ET_Resources.TYPE_NAME_DERASTERLAYER) Then ' it's a raster layer
                                pLayer = CType(pGPUtilities.OpenDataset(pGPValue), IRasterLayer)
                                ' A layer is resolved to its raster through the helper, while a
                                ' dataset yields a full raster directly; both paths leave
                                ' pOutRaster ready for the pixel type check.
                                pOutRaster = RasterOperations.ETG_OpenRasterFromLayer(pLayer)
                            ElseIf (pGPValue.DataType.Name = ET_Resources.TYPE_NAME_DERASTERDATASET) Then
                                pRasterDataset2 = CType(pGPUtilities.OpenDataset(pGPValue), IRasterDataset2)
                                pOutRaster = pRasterDataset2.CreateFullRaster
                            End If

                            Dim sRasterType As String
                            sRasterType = RasterOperations.ETG_GetPixelType(pOutRaster, iPixelType)
                            ' The helper reports 99 for a pixel type the tool rejects, and the
                            ' error replaces the base message for the input parameter.
                            If iPixelType = 99 Then ' bad pixel type
                                gpMessages.ReplaceError(iCount, 2, pParam.Name + ET_Resources.GP_BAD_PIXEL_TYPE)
                                Continue For
                            End If

                        Else
                            ' When the input does not exist on disk yet, its extent and reference
                            ' are read from the value itself.
                            sInputRaster = CType(pGPValue, IDEGeoDataset)
                            pGeoExtent = sInputRaster.Extent
                            sInSRef = sInputRaster.SpatialReference
                        End If

                    Case 1 ' Output Raster name

                        ' Kept so the processing extent step can write an updated value back into
                        ' this output parameter.
                        paramX = CType(paramvalues.Element(iCount), IGPParameter)

                        Dim sProblems As String = String.Empty
                        Dim sWorkspacePath As String = String.Empty
                        Dim sRasterFullName As String = String.Empty
                        Dim bRasterAlreadyExists As Boolean = False

                        Dim sOutPath As String
                        sOutPath = pGPValue.GetAsText

                        If (sOutPath.Contains(ET_Resources.ESRI_FULL_SERIALIZED_PARAM)) Then
                            sOutPath = WorkspaceTypeResolver.ET_GetPathFromESRISerialized(sOutPath)
                            pGPValue.SetAsText(sOutPath)
                        End If


                        'validate the raster name as an object name
                        Dim bFolderExists As Boolean = True 'defined here to show that it could be considered
                        ' The helper splits the path into workspace and raster name and reports
                        ' through its ByRef flags whether the raster already exists and whether
                        ' its folder exists.
                        Dim sRes As String = TempRasterManager.ETG_IsValidRasterName(sOutPath, sWorkspacePath, sRasterFullName, sProblems, bRasterAlreadyExists, bFolderExists)

                        '2009-03-23 rewritten
                        If sRes <> ET_Resources.OK Then
                            ' A name problem on a raster that does not exist yet is reported as
                            ' is; for an existing raster only a missing folder is reported. Both
                            ' stop the loop, so the cell size, template and extent checks are
                            ' skipped for that call.
                            If bRasterAlreadyExists = False Then
                                gpMessages.ReplaceError(iCount, 2, pParam.DisplayName + sRes)
                                Exit For
                            ElseIf bFolderExists = False Then
                                gpMessages.ReplaceError(iCount, 2, pParam.DisplayName + ET_Resources.P_NOT_VALID_WORKSPACE)
                                Exit For
                            End If
                        End If

                        'we cannot use pGPUtilities.DatasetName here because the parameter value is not saved yet so must use the type Raster

                        Dim oClone As IClone = CType(pGPValue, IClone)
                        ' A clone of the output value is edited by the extent step instead of the
                        ' live parameter value, and is packed back only there.
                        sInputRaster = CType(oClone.Clone, IDEGeoDataset)
                        Exit Select


                    Case 2 'cell size
                        ' Text is checked in two stages: "abc" fails the numeric test, "-5" passes
                        ' it but fails the sign test, and "0" passes both.
                        If (Not (IsNumeric((pGPValue.GetAsText)))) Then
                            gpMessages.ReplaceError(iCount, 2, pParam.Name + ET_Resources.PLEASE_ENTER_NUMERIC)
                        ElseIf CDbl(pGPValue.GetAsText()) < 0 Then
                            gpMessages.ReplaceError(iCount, 2, pParam.DisplayName + ET_Resources.P_CELL_SIZE_NEGATIVE)
                        End If


                    Case 3 ' template dataset

                        Dim sTemplatePath As String
                        sTemplatePath = pGPValue.GetAsText()

                        If (pGPUtilities.Exists(pGPValue)) Then
                            If sTemplatePath.Contains(ET_Resources.ESRI_FULL_SERIALIZED_PARAM) Then
                                sTemplatePath = WorkspaceTypeResolver.ET_GetPathFromESRISerialized(sTemplatePath)
                                pErrorMessage = pGPValue.SetAsText(sTemplatePath)
                            End If


                            'issue a warning message
                            If (pGPValue IsNot pInputRGPValue) Then

                                pInputRGPValue = pGPValue ' remember the variable to know when user changes it

                                'Update the 'processing extent of the ET_GPResample raster tool'
                                pGPParam = CType(paramvalues.Element(4), IGPParameter)
                                ' An extent the user has edited is never overwritten by the
                                ' template.
                                If pGPParam.Altered = False Then ' user did not change it
                                    If pGPUtilities.IsDatasetType(pGPValue) = True Then

                                        Dim sDataElement As IGeoDataset = CType(pGPUtilities.OpenDataset(pGPValue), IGeoDataset)
                                        Dim pEnv As IGPEnvelope = New GPEnvelope
                                        ' The template's own extent becomes the new processing
                                        ' extent envelope.
                                        pEnv.Extent = sDataElement.Extent

                                        pGPValue2 = CType(pEnv, IGPValue)

                                        pGPUtilities.PackGPValue(pGPValue2, pGPParam)
                                        ' Validation is rerun so the newly packed extent is
                                        ' checked; this replaces the messages collected earlier in
                                        ' this call.
                                        gpMessages = pGPUtilities.InternalValidate(pParamInfoAr, paramvalues, updateValues, True, envMgr)

                                        If ArcGisHelpers.ET_CompareSrefs(sOutSRef, sDataElement.SpatialReference) = False Then
                                            gpMessages.ReplaceWarning(iCount, ET_Resources.ET_GP_INPUT_COORDINATE_SYSTEMS_ARE_DIFFERENT)
                                        End If
                                    Else
                                        ' A template value that is not a dataset type is rejected
                                        ' with an error on the template parameter.
                                        gpMessages.ReplaceError(iCount, 2, pParam.Name + ET_Resources.ET_GP_ET_ERROR_TEMPLATE)
                                    End If

                                End If


                            End If

                        Else
                            If (pGPValue IsNot pInputRGPValue) Then
                                pInputRGPValue = pGPValue ' remember the variable to know when user changes it
                                'Update the 'processing extent of the ET_GPResample raster tool'
                                pGPParam = CType(paramvalues.Element(4), IGPParameter)
                                If pGPParam.Altered = False Then ' user did not change it
                                    ' When the template does not exist on disk, its extent is
                                    ' taken from the unpacked data element instead of an opened
                                    ' dataset.
                                    Dim sInput As IDEGeoDataset = CType(pGPUtilities.UnpackGPValue(pGPValue), IDEGeoDataset)
                                    Dim pEnv As IGPEnvelope = New GPEnvelope
                                    pEnv.Extent = sInput.Extent

                                    pGPValue2 = CType(pEnv, IGPValue)

                                    pGPUtilities.PackGPValue(pGPValue2, pGPParam)
                                    gpMessages = pGPUtilities.InternalValidate(pParamInfoAr, paramvalues, updateValues, True, envMgr)
                                    If ArcGisHelpers.ET_CompareSrefs(sOutSRef, sInput.SpatialReference) = False Then
                                        gpMessages.ReplaceWarning(iCount, ET_Resources.ET_GP_INPUT_COORDINATE_SYSTEMS_ARE_DIFFERENT)
                                    End If
                                End If
                            End If

                        End If


                    Case 4 ' processing extent 
                        ' sInputRaster here normally holds the output clone from index 1, so the
                        ' extent is applied only when an output has been entered.
                        Dim IDeo As IDEGeoDataset = CType(sInputRaster, IDEGeoDataset)

                        If IDeo Is Nothing = False Then
                            Dim pExtentEnv As IGPEnvelope = CType(pGPValue, IGPEnvelope)

                            If pExtentEnv IsNot Nothing Then
                                If (pExtentEnv.Extent.IsEmpty = False) Then

                                    ' Setting the clone's extent to the processing extent, with a
                                    ' band count of 1, describes the expected output before it is
                                    ' packed into the output parameter.
                                    sInputRaster.Extent = pExtentEnv.Extent
                                    Dim deRaster As IDERasterDataset = CType(sInputRaster, IDERasterDataset)
                                    deRaster.BandCount = 1

                                    Dim initDeRaster As IDataElement = CType(deRaster, IDataElement)
                                    Dim pGPValue3 As IGPValue
                                    pGPValue3 = CType(initDeRaster, IGPValue)
                                    ' Writing the edited element back to the output parameter lets
                                    ' the dialog carry the extent and band count with the output
                                    ' value.
                                    pGPUtilities.PackGPValue(pGPValue3, paramX)

                                End If
                            End If
                        End If

                    Case Else 'target sampling cell size'
                        ' Any later parameter index is held to the same non-negative rule as the
                        ' cell size.
                        If CDbl(pGPValue.GetAsText()) < 0 Then
                            gpMessages.ReplaceError(iCount, 2, pParam.DisplayName + ET_Resources.P_CELL_SIZE_NEGATIVE)
                        End If

                End Select

            Next iCount

            Return gpMessages

        Catch ex As Exception
            ' A failure is shown in a message box and also added as an error, so both the user and
            ' the tool messages see it.
            MsgBox(Err.Description)
            gpMessages.AddError(2, ET_Resources.E_ERROR_VALIDATIONCODE + Err.Description + ET_Resources.PLEASE_CHECK_INPUT)
            Return gpMessages

        End Try

    End Function

    ''' <summary>
    ''' Reads each value by its ParameterInfo index, unpacking model variables first, and stops
    ''' early with an error message on any failure instead of throwing.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As IArray, _
                                    ByVal trackcancel As ITrackCancel, _
                                    ByVal envMgr As IGPEnvironmentManager, _
                                    ByVal message As IGPMessages) Implements IGPFunction.Execute

        Dim sInputRaster As IRasterDataset2 = Nothing
        Dim sOutputDataset As String
        Dim dCellSize As Double
        Dim sProcExtent As IEnvelope = Nothing
        Dim pParameter As IGPParameter

        Dim pLayer As IRasterLayer = Nothing


        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pParamInfoAr As IArray = paramvalues
            ArcGisHelpers.ET_InitGPExecution()


            pParameter = paramvalues.Element(0)
            pGPValue = pParameter.Value

            ' Inside a model the value can arrive as a variable, which must be unpacked before its
            ' data type or text is read.
            If TypeOf pGPValue Is IGPVariable Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If


            If (pGPValue.DataType.Name = ET_Resources.TYPE_NAME_DERASTERLAYER) Then ' it's a raster layer
                pLayer = CType(pGPUtilities.OpenDataset(pGPValue), IRasterLayer)
                ' A layer input is resolved to its underlying dataset, so the resampling helper
                ' always receives an IRasterDataset2.
                sInputRaster = RasterOperations.ETG_RasterDatasetFromLayer(pLayer)
            ElseIf (pGPValue.DataType.Name = ET_Resources.TYPE_NAME_DERASTERDATASET) Then
                sInputRaster = CType(pGPUtilities.OpenDataset(pGPValue), IRasterDataset2)
            Else
                ' Any other input type ends the run with an error on the input parameter.
                message.AddError(2, pParameter.Name + ET_Resources.FILE_OR_NAME_INPUT_RASTER)
                Exit Sub
            End If


            pParameter = paramvalues.Element(1)
            pGPValue = pParameter.Value
            If (TypeOf pGPValue Is IGPVariable) Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If


            sOutputDataset = pGPValue.GetAsText
            Dim pGPEnvT As IGeoProcessorSettings

            pGPEnvT = CType(envMgr, IGeoProcessorSettings)


            ' An existing output is deleted only when the environment allows overwriting, with a
            ' warning; otherwise the run ends with an error before any work is done.
            If (pGPUtilities.Exists(pGPValue)) Then
                If (pGPEnvT.OverwriteOutput = True) Then
                    message.AddWarning(sOutputDataset + ET_Resources.BASE_FILE_WILL_BE_OWERWRITTEN)
                    pGPUtilities.Delete(pGPValue)
                Else
                    message.AddError(2, sOutputDataset + ET_Resources.BASE_FILE_ALREADY_EXISTS)
                    Exit Sub
                End If
            End If

            'get the resample cell size
            pParameter = paramvalues.Element(2)
            pGPValue = pParameter.Value
            If (TypeOf pGPValue Is IGPVariable) Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If

            ' Validate has already checked that this text is numeric and non-negative, so the
            ' conversion is expected to succeed.
            dCellSize = CDbl(pGPValue.GetAsText)


            'get processing extents' 

            pParameter = paramvalues.Element(4)
            pGPValue = pParameter.Value
            If (TypeOf pGPValue Is IGPVariable) Then
                pGPValue = pGPUtilities.UnpackGPValue(pGPValue)
            End If

            ' With no extent entered, sProcExtent stays Nothing and that Nothing is what the
            ' resampling helper receives.
            If pGPValue.IsEmpty = False Then
                sProcExtent = CType(pGPValue, IGPEnvelope).Extent
            End If


            ' When this sum of lookup entries differs from 10, a message is shown and the tool
            ' ends without producing output.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10) Then
                Dim bAnswer As Boolean = ArcGisHelpers.SSTools(ET_Resources.VALID_ERR)
                Exit Sub
            End If

            ' A second lookup check that likewise ends the run with a message when the code is not
            ' accepted.
            If (LookupTables2.IsCodeValid(LookupTables2.GetErrorCode()) = False) Then
                ArcGisHelpers.SSTools(ET_Resources.VALID_ERR)
                Exit Sub
            End If

            Dim sTempFolder As String = ET_Resources.TEMP
            Dim pRasterDataset As IRasterDataset2
            Dim sMessage = ET_Resources.RASTER_RESAMPLING_TIME_MESSAGE
            Dim bLoggedResult As Boolean
            LogFile.ET_WriteLogEntry(sMessage, IGPFunction_DisplayName, True)
            ' The helper does the resampling with the given cell size and optional extent, using
            ' the temp folder for intermediate work, and returns the new dataset or Nothing.
            pRasterDataset = ModuleFlags.ETG_ResampleRaster(sInputRaster, sOutputDataset, dCellSize, sProcExtent, sTempFolder)

            ' On failure the error names the temp folder, and the log gets a matching entry
            ' followed by the closing entry.
            If pRasterDataset Is Nothing Then
                message.AddError(2, ET_Resources.RASTER_RESAMPLING_FAILED + IGPFunction_DisplayName + sTempFolder)
                bLoggedResult = LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString + ET_Resources.SRASTER_RESAMPLING_FAILED + sTempFolder, IGPFunction_DisplayName, True)
                LogFile.ET_WriteLogEntry(ET_Resources.DONE, ET_Resources.NEWLINE, False)
                Exit Sub
            End If


            ' The first two characters of the product code choose which pyramid interface is used;
            ' either way pyramids are built only when absent.
            If Left(ArcGisHelpers.ET_GetProductCode(), 2) = ET_Resources.ENG Then
                ' Arc Info
                Dim pRasterPyramid As IRasterPyramid2 = CType(pRasterDataset, IRasterPyramid2)
                If (pRasterPyramid.Present = False) Then
                    pRasterPyramid.Create()
                End If
            Else
                ' ArcView
                Dim pRasterPyramid As IRasterPyramid = CType(pRasterDataset, IRasterPyramid)
                If (pRasterPyramid.Present = False) Then
                    pRasterPyramid.Create()
                End If
            End If

            ' Success is logged with the tool name, then closed with the same closing entry used
            ' on failure.
            bLoggedResult = LogFile.ET_WriteLogEntry(ET_Resources.TOOL_EXECUTION_SUCCESS, IGPFunction_DisplayName, True)
            LogFile.ET_WriteLogEntry(ET_Resources.DONE, ET_Resources.NEWLINE, False)
        Catch ex As Exception
            ' Any unexpected exception becomes a tool error containing the tool name and the error
            ' description.
            message.AddError(2, IGPFunction_DisplayName + ET_Resources.UE_UNKNOWN_RUNTIME_ERROR + Err.Description)
            Exit Sub
        End Try

    End Sub

    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        ' Creates a fresh tool instance, so each caller gets its own cached definitions and
        ' remembered template value.
        Return New IXLABEXResampleRaster()
    End Function
End Class
End Namespace
