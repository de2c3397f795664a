' Wraps a geoprocessing tool that builds a single-band stream link raster from a D8 flow direction
' raster and an optional pour point raster. The framework reads ParameterInfo for the three
' parameter descriptors and calls Validate while the user edits the values. It then calls Execute,
' which reads the values in the same order: flow direction, pour point, output. The parameter
' order therefore has to match in all three places. Validate gives the output's extent and spatial
' reference from the flow direction input. Execute checks inputs, overwrite settings and licensing
' before building the dataset and adding pyramids.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Carto
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Registered through the IGPFunction and IGPToolBackground interfaces; the members are private and
''' reached only through those interfaces, except the background flag and the shared factory.
''' </summary>
Public Class IXLABEXStreamLink
    Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Working slot for whichever parameter value is being examined; Execute and Validate both
    ''' overwrite it once per parameter, so it holds no meaning between calls.
    ''' </summary>
    Private m_pInputRasterDatasetVariable As IGPValue
    ''' <summary>
    ''' Descriptor array cached by Validate from ParameterInfo on first use; Execute declares a
    ''' local of the same name and does not touch this field.
    ''' </summary>
    Private m_pInputParams As IArray
    ''' <summary>
    ''' Created once per tool instance and used by every member to unpack, open, check, delete and
    ''' pack parameter values.
    ''' </summary>
    Private m_pGPUtilities As GPUtilities

    Public Sub New()
        m_pGPUtilities = New GPUtilitiesClass

    End Sub

#Region "IGPTool Interface Implementation"
    ''' <summary>
    ''' Runs the tool: resolves each input to an IRasterDataset2, handles an existing output, checks
    ''' licensing, builds the output and adds pyramids. Each failure adds an error or license
    ''' message and returns early, and any exception is reported through the catch instead of
    ''' propagating.
    ''' </summary>
    Private Sub IGPFunction_Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements IGPFunction.Execute
        Dim pInputRasterMapLayer As IRasterLayer = Nothing
        Dim pOutputRasterDataset As IRasterDataset2
        Dim pGPParam As IGPParameter

        Dim pInputRasterDataset As IRasterDataset2 = Nothing
        Dim pInputPourDataset As IRasterDataset2 = Nothing

        Dim strProcessOutput As String


        Try
            ' Set parameters
            Dim m_pInputParams As IArray = paramvalues

            ' The extension is checked out before any parameter is read, so even runs that later
            ' fail on input type have done the checkout.
            ArcGisHelpers.ETSExtensionCheckOut()

            ' Get the input raster dataset.
            pGPParam = m_pInputParams.Element(0)

            ' Model variables are unpacked to their underlying value so that DataType.Name below
            ' reports the real raster type.
            m_pInputRasterDatasetVariable = pGPParam.Value
            ' Check for variables
            If TypeOf m_pInputRasterDatasetVariable Is IGPVariable Then
                m_pInputRasterDatasetVariable = m_pGPUtilities.UnpackGPValue(m_pInputRasterDatasetVariable)
            End If

            ' A layer needs its dataset resolved through the helper, while a dataset value opens
            ' directly. Any other type adds an error and ends the run.
            Select Case m_pInputRasterDatasetVariable.DataType.Name
                Case Is = "GPRasterLayerType"
                    pInputRasterMapLayer = m_pGPUtilities.OpenDataset(m_pInputRasterDatasetVariable)
                    pInputRasterDataset = RasterOperations.ETG_RasterDatasetFromLayer(pInputRasterMapLayer)
                Case "DERasterDatasetType"
                    ' GP passes us a raster dataset.
                    pInputRasterDataset = m_pGPUtilities.OpenDataset(m_pInputRasterDatasetVariable)
                Case Else
                    ' The parameter name is put in front of the shared message so the user can see
                    ' which input was rejected.
                    message.AddError(2, pGPParam.Name & g_msgInvalidInputType)
                    Exit Sub
            End Select

            ' The D8 test runs only when a dataset was resolved; a layer whose dataset helper
            ' returns Nothing skips it.
            If Not pInputRasterDataset Is Nothing Then
                If GridHelpers.ETG_IsFlowDirD8(pInputRasterDataset) = False Then
                    message.AddError(2, pGPParam.Name & g_msgInvalidFlowDir)
                    Exit Sub
                End If
            End If

            ' Get the pour point raster dataset.
            pGPParam = m_pInputParams.Element(1)

            ' Unlike the flow direction input, an empty pour point value is allowed: control jumps
            ' straight to reading the output, and pInputPourDataset stays Nothing when it is
            ' passed to the builder.
            m_pInputRasterDatasetVariable = pGPParam.Value
            ' Check for variables
            If m_pInputRasterDatasetVariable.IsEmpty = True Then GoTo CALCULATE
            If TypeOf m_pInputRasterDatasetVariable Is IGPVariable Then
                m_pInputRasterDatasetVariable = m_pGPUtilities.UnpackGPValue(m_pInputRasterDatasetVariable)
            End If

            Select Case m_pInputRasterDatasetVariable.DataType.Name
                Case Is = "GPRasterLayerType"
                    pInputRasterMapLayer = m_pGPUtilities.OpenDataset(m_pInputRasterDatasetVariable)
                    pInputPourDataset = RasterOperations.ETG_RasterDatasetFromLayer(pInputRasterMapLayer)
                Case "DERasterDatasetType"
                    ' GP passes us a raster dataset.
                    pInputPourDataset = m_pGPUtilities.OpenDataset(m_pInputRasterDatasetVariable)
                Case Else
                    message.AddError(2, pGPParam.Name & g_msgInvalidInputType)
                    Exit Sub
            End Select

CALCULATE:
            ' Reached either by falling through after the pour point is resolved or by the jump
            ' above when that value is empty.
            pGPParam = m_pInputParams.Element(2)
            ' Get the output raster variable.
            m_pInputRasterDatasetVariable = pGPParam.Value
            ' Check for variable
            If TypeOf m_pInputRasterDatasetVariable Is IGPVariable Then
                m_pInputRasterDatasetVariable = m_pGPUtilities.UnpackGPValue(m_pInputRasterDatasetVariable)
            End If

            ' The text form of the output value is used both in messages and as the name handed to
            ' the dataset builder.
            Dim pOutputName As String = m_pInputRasterDatasetVariable.GetAsText

            ' If the dataset exists already, we just delete it.
            Dim pGPSetting As IGeoProcessorSettings
            ' The environment manager is read through its IGeoProcessorSettings interface to get
            ' the overwrite flag.
            pGPSetting = envMgr

            ' An existing output is deleted with a warning only when overwrite is enabled;
            ' otherwise the run stops with an error before any licensing or processing work.
            If m_pGPUtilities.Exists(m_pInputRasterDatasetVariable) Then
                If pGPSetting.OverwriteOutput Then
                    message.AddWarning(pOutputName & g_msgSkipOverwrite)
                    m_pGPUtilities.Delete(m_pInputRasterDatasetVariable)
                Else
                    message.AddError(2, pOutputName & g_msgOverwriteFail)
                    Exit Sub
                End If
            End If

            ' Check the license before doing anything...
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' The first of two license gates; both show the same resource message and end the
                ' run without adding a geoprocessing error.
                ArcGisHelpers.ETSShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If
            ' The second gate asks whether the product code returned by the helper holds a product
            ' license.
            If Not LookupTables2.ETSHasProductLicense(LookupTables2.ETSGetProductCode()) Then
                ArcGisHelpers.ETSShowLicenseMessage(EmbeddedResources.GetString(137))
                Exit Sub
            End If

            Dim strProgDetail As String
            ' The progress detail string is passed into the builder and is also added to the
            ' failure messages if no dataset comes back.
            strProgDetail = g_msgProcessingStreamLink
            strProcessOutput = Me.IGPFunction_DisplayName
            LogFile.ET_WriteLogEntry(g_msgCreatingStreamLink, strProcessOutput, True)

            ' Flow direction and pour point datasets go in together with the output name; a
            ' Nothing result is treated as failure.
            pOutputRasterDataset = ModuleFlags2.ETG_CreateStreamLinkDataset(pInputRasterDataset, pInputPourDataset, pOutputName, strProgDetail)

            If pOutputRasterDataset Is Nothing Then
                ' Failure is recorded twice: as a geoprocessing error for the user and as a log
                ' entry carrying the version string.
                message.AddError(2, g_msgErrorOutputNotCreated & Me.IGPFunction_DisplayName & strProgDetail)
                strProcessOutput = ArcGisHelpers.ET_GetVerString() & g_msgErrorOutputNotCreated & strProgDetail
                LogFile.ET_WriteLogEntry(strProcessOutput, Me.IGPFunction_DisplayName, True)

                ' Nothing to return and build pyramids on
                LogFile.ET_WriteLogEntry(g_msgErrorExitMessage, EmbeddedResources.GetString(3394), False)
                Exit Sub
            End If

            ' The first two characters of the version string choose whether the dataset is used
            ' through IRasterPyramid2 or IRasterPyramid. Both paths build pyramids only when none
            ' are present, so rerunning on a dataset that already has them does nothing here.
            If Left(ArcGisHelpers.ETG_GetVersionString, 2) = "94" Then
                Dim pRasterPyramid As IRasterPyramid2
                pRasterPyramid = pOutputRasterDataset
                If Not pRasterPyramid.Present Then
                    pRasterPyramid.Create()
                End If
            Else
                Dim pRasterPyramid As IRasterPyramid
                pRasterPyramid = pOutputRasterDataset
                If Not pRasterPyramid.Present Then
                    pRasterPyramid.Create()
                End If
            End If

            ' The success and completion log entries are written only after pyramids are in place.
            strProcessOutput = g_msgSuccess
            LogFile.ET_WriteLogEntry(strProcessOutput, Me.IGPFunction_DisplayName, True)
            LogFile.ET_WriteLogEntry(g_msgProcessComplete, EmbeddedResources.GetString(3394), False)

        Catch ex As Exception
            ' Err.Description carries the text of the caught exception, so the tool name, the
            ' termination message and the cause end up in one error line.
            message.AddError(2, Me.IGPFunction_DisplayName + g_msgProcessTerminated & Err.Description)
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing, so the framework applies its default drawing to the output.
    ''' </summary>
    Private Function IGPFunction_GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements IGPFunction.GetRenderer
        IGPFunction_GetRenderer = Nothing
        ' There is no output symbolization in this tool
    End Function

    ''' <summary>
    ''' Licensing of the tool as a whole is left entirely to the extension helper.
    ''' </summary>
    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        IGPFunction_IsLicensed = LookupTables2.ETSExtension_IsLicensed()

    End Function

    ''' <summary>
    ''' Builds the three descriptors in the order Execute and Validate index them: 0 flow direction,
    ''' 1 pour point, 2 output. Any exception yields Nothing instead of a partial array.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim pParams As IArray = New ESRI.ArcGIS.esriSystem.Array
                ' Each input descriptor is assigned DataType twice and keeps the last type
                ' assigned.
                Dim pParam As IGPParameterEdit = New GPParameter
                ' first parameter (ET raster, ET HFA raster or grid)
                ' ET Raster or grid
                pParam.DataType = New DERasterDatasetType
                ' Arc desktop raster layer
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = g_msgFlowDirectionRaster
                pParam.Enabled = True
                pParam.Name = "inflow_direction"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 0: the required flow direction input.
                pParams.Add(pParam)

                pParam = New GPParameter
                ' ET Raster or grid
                pParam.DataType = New DERasterDatasetType
                ' Arc desktop raster layer
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = g_msgPourPointRaster
                pParam.Enabled = True
                pParam.Name = "in_pourpoint_data"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 1: the pour point is marked required here, although Execute also accepts
                ' an empty value for it.
                pParams.Add(pParam)

                pParam = New GPParameter
                pParam.DataType = New DERasterDatasetType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = g_msgStreamLinkRaster
                pParam.Enabled = True
                pParam.Name = "out_raster"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                ' Index 2: the output descriptor has only a dataset type, because it names a
                ' raster to be created.
                pParams.Add(pParam)

                Return pParams
            Catch
                Return Nothing
            End Try
        End Get

    End Property


    ''' <summary>
    ''' Runs the framework's internal validation first, then adds per-parameter checks by replacing
    ''' the message at the same index. The loop must visit the flow direction before the output,
    ''' because the extent and spatial reference taken at index 0 are written into the output value
    ''' at index 2.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements IGPFunction.Validate
        Dim pGPMessages As IGPMessages = New GPMessages
        Dim idx As Integer
        Dim pGPParam As IGPParameter
        Dim pInputPourParam As IGPParameter

        Dim pInputRasterDataset As IRasterDataset2 = Nothing
        Dim pInputRasterLayer As IRasterLayer = Nothing
        Dim pInputRaster As IRaster = Nothing
        Dim strPixelType As String = String.Empty
        Dim nPixelType As Int16
        Dim pDEDataset As IDEGeoDataset
        Dim pOutputGeoDataset As IGeoDataset

        Dim pEnv As IEnvelope = Nothing
        Dim pPourEnv As IEnvelope = Nothing
        Dim pPourSR As ISpatialReference = Nothing
        Dim pSR As ISpatialReference = Nothing

        Try
            ' The descriptors are built from ParameterInfo on the first call.
            If m_pInputParams Is Nothing Then
                m_pInputParams = IGPFunction_ParameterInfo
            End If
            ' InternalValidate returns one message per parameter, which is why the later checks
            ' can use ReplaceError with the loop index.
            pGPMessages = m_pGPUtilities.InternalValidate(m_pInputParams, paramvalues, updateValues, True, envMgr)

            For idx = 0 To m_pInputParams.Count - 1
                pGPParam = m_pInputParams.Element(idx)
                pInputPourParam = paramvalues.Element(idx)
                ' Each value is unpacked from paramvalues, while the descriptor for names comes
                ' from the cached array at the same index.
                m_pInputRasterDatasetVariable = m_pGPUtilities.UnpackGPValue(pInputPourParam)
                Dim msg As IGPMessage = pGPMessages.GetMessage(idx)

                ' Empty parameters are skipped entirely, so an empty flow direction leaves pEnv
                ' and pSR as Nothing when the output is reached.
                If Not m_pInputRasterDatasetVariable.IsEmpty Then
                    If idx = 0 Then
                        Dim strFlowDir As String = m_pInputRasterDatasetVariable.GetAsText
                        If m_pGPUtilities.Exists(m_pInputRasterDatasetVariable) Then
                            ' When the path text contains the tag, the helper strips it and the
                            ' cleaned text is written back into the value before it is opened.
                            If strFlowDir.Contains(g_strNonMemTag) Then
                                strFlowDir = WorkspaceTypeResolver.ETG_RemoveMemTagFromPath(strFlowDir)
                                m_pInputRasterDatasetVariable.SetAsText(strFlowDir)
                            End If
                            ' Get the Dataset from the theme
                            Select Case m_pInputRasterDatasetVariable.DataType.Name
                                Case Is = "GPRasterLayerType"
                                    pInputRasterLayer = m_pGPUtilities.OpenDataset(m_pInputRasterDatasetVariable)
                                    pInputRaster = RasterOperations.ETG_OpenRasterFromLayer(pInputRasterLayer)
                                Case "DERasterDatasetType"
                                    pInputRasterDataset = m_pGPUtilities.OpenDataset(m_pInputRasterDatasetVariable)
                                    pInputRaster = pInputRasterDataset.CreateFullRaster
                                Case Else
                                    ' Continue For skips the extent and pixel checks for an
                                    ' unsupported type; the error stays attached to this
                                    ' parameter.
                                    pGPMessages.ReplaceError(idx, 2, pGPParam.Name & g_msgInvalidInputType)
                                    Continue For
                            End Select
                            ' The raster is used through IGeoDataset to read the extent and
                            ' spatial reference that the output will receive.
                            pOutputGeoDataset = pInputRaster
                            pEnv = pOutputGeoDataset.Extent
                            pSR = pOutputGeoDataset.SpatialReference
                            strPixelType = RasterOperations.ETG_GetPixelType(pInputRaster, nPixelType)
                            ' Only pixel type codes 4 through 9 pass; for example, a code of 3 or
                            ' 10 replaces this parameter's message with the pixel type error.
                            If nPixelType <= 3 Or nPixelType >= 10 Then
                                pGPMessages.ReplaceError(idx, 2, pGPParam.Name + g_msgInvalidInputPixelType)
                            End If
                        Else
                            ' When the dataset does not exist yet, for example when it is the
                            ' planned output of an earlier model step, its extent and reference
                            ' are read from the data element description instead of opening it.
                            pDEDataset = m_pInputRasterDatasetVariable
                            pEnv = pDEDataset.Extent
                            pSR = pDEDataset.SpatialReference
                        End If
                    ElseIf idx = 1 Then
                        ' Check the pour point dataset
                        Dim strPourPoint As String = m_pInputRasterDatasetVariable.GetAsText
                        ' Check if the dataset exists
                        If m_pGPUtilities.Exists(m_pInputRasterDatasetVariable) Then
                            ' Same tag clean-up as for the flow direction, applied to the pour
                            ' point path.
                            If strPourPoint.Contains(g_strNonMemTag) Then
                                strPourPoint = WorkspaceTypeResolver.ETG_RemoveMemTagFromPath(strPourPoint)
                                m_pInputRasterDatasetVariable.SetAsText(strPourPoint)
                            End If
                            ' Get the Dataset from the theme
                            Select Case m_pInputRasterDatasetVariable.DataType.Name
                                Case Is = "GPRasterLayerType"
                                    pInputRasterLayer = m_pGPUtilities.OpenDataset(m_pInputRasterDatasetVariable)
                                    pInputRaster = RasterOperations.ETG_OpenRasterFromLayer(pInputRasterLayer)
                                Case "DERasterDatasetType"
                                    pInputRasterDataset = m_pGPUtilities.OpenDataset(m_pInputRasterDatasetVariable)
                                    pInputRaster = pInputRasterDataset.CreateFullRaster
                            End Select
                            pOutputGeoDataset = pInputRaster

                            ' The pour point extent and reference are gathered here but nothing in
                            ' this method compares them with the flow direction values.
                            pPourEnv = pOutputGeoDataset.Extent
                            pPourSR = pOutputGeoDataset.SpatialReference

                            strPixelType = RasterOperations.ETG_GetPixelType(pInputRaster, nPixelType)
                            ' The pour point is held to the same pixel type range, codes 4 through
                            ' 9, as the flow direction.
                            If nPixelType <= 3 Or nPixelType >= 10 Then
                                pGPMessages.ReplaceError(idx, 2, pGPParam.Name + g_msgInvalidInputPixelType)
                            End If
                        Else
                            pDEDataset = m_pInputRasterDatasetVariable
                            pPourEnv = pDEDataset.Extent
                            pPourSR = pDEDataset.SpatialReference
                        End If
                    ElseIf idx = 2 Then
                        ' Check the format for the new raster name
                        Dim strPath As String = String.Empty
                        Dim strName As String = String.Empty
                        Dim strExt As String = String.Empty
                        Dim bException As Boolean = False
                        ' The output name is checked as text, because the dataset does not exist
                        ' yet.
                        Dim strFName As String = m_pInputRasterDatasetVariable.GetAsText

                        If strFName.Contains(g_strNonMemTag) Then
                            strFName = WorkspaceTypeResolver.ETG_RemoveMemTagFromPath(strFName)
                            msg = m_pInputRasterDatasetVariable.SetAsText(strFName)
                        End If

                        Dim bAcceptAllFormats As Boolean = True
                        ' The helper returns g_strSuccess for an acceptable name, and otherwise a
                        ' message; it can also set bException and change bAcceptAllFormats through
                        ' ByRef arguments.
                        Dim strExstRaster As String = TempRasterManager.ETG_IsValidRasterName(strFName, strPath, strName, strExt, _
                         bException, bAcceptAllFormats)

                        ' A failed name is reported only in two cases: an exception with
                        ' bAcceptAllFormats cleared, or no exception at all. An exception with all
                        ' formats still accepted lets validation continue to the packing step.
                        ' Exit For ends the loop, which is harmless here because index 2 is the
                        ' last parameter.
                        If strExstRaster <> g_strSuccess Then
                            If bException Then
                                If bAcceptAllFormats = False Then
                                    ' Bad file name given
                                    pGPMessages.ReplaceError(idx, 2, pGPParam.DisplayName & g_msgInvalidRasterType)
                                    Exit For
                                End If
                            Else
                                pGPMessages.ReplaceError(idx, 2, pGPParam.DisplayName & strExstRaster)
                                Exit For
                            End If
                        End If
                        ' The output value is cloned so that the extent, spatial reference and
                        ' band count are set on a copy before it is packed back.
                        Dim pInRD As IClone = m_pInputRasterDatasetVariable
                        pDEDataset = pInRD.Clone

                        ' Set the Raster dataset
                        pDEDataset.Extent = pEnv
                        pDEDataset.SpatialReference = pSR

                        ' We only need a 1 band dataset 
                        Dim pDERD As IDERasterDataset
                        pDERD = pDEDataset
                        ' The stream link output is described as one band whatever the band count
                        ' of its inputs.
                        pDERD.BandCount = 1
                        Dim pDataElement As IDataElement = pDERD
                        Dim pGPValue As IGPValue
                        pGPValue = pDataElement
                        ' Packing writes the updated description into the caller's parameter
                        ' value, so later tools in a model see the output's extent and reference.
                        m_pGPUtilities.PackGPValue(pGPValue, pInputPourParam)
                    End If
                End If
            Next idx
            IGPFunction_Validate = pGPMessages

        Catch
            ' The catch adds one general error with the exception text and still returns the
            ' messages gathered so far.
            pGPMessages.AddError(2, g_msgCatchAllError & Err.Description & ")")
            IGPFunction_Validate = pGPMessages
        End Try

    End Function

#End Region

    Private ReadOnly Property IGPFunction_DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements IGPFunction.DialogCLSID
        Get
            ' Nothing means the framework uses its standard parameter dialog.
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            ' Execute also uses this title as the label in its log entries and error messages.
            Return g_msgCreateStreamLinkTitle
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As ESRI.ArcGIS.esriSystem.IName Implements IGPFunction.FullName
        Get
            Dim GPName As IName = Nothing
            ' The name object comes from a shared factory, keyed by a number that this class does
            ' not define.
            GPName = NameFactory.GetNameObject(89)
            Return GPName
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            ' Topic number inside the help file given by HelpFile.
            Return 1090
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help document is located relative to the application directory.
            Return My.Application.Info.DirectoryPath & msgGPHelpDoc
        End Get
    End Property

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return g_msgExtStreamLinkMetadata
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return g_msgExtStreamLinkTool
        End Get
    End Property

    ''' <summary>
    ''' The setter discards its value, so the helper alone decides whether background execution is
    ''' allowed.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ETSBackgroundGP()
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Shared factory that gives out a new tool instance, so each caller gets its own cached
    ''' descriptors and working value.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXStreamLink()
    End Function
End Class
End Namespace
