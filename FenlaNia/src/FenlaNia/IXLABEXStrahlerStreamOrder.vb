' Implements a geoprocessing tool that builds a Strahler stream order raster from a D8 flow
' direction raster, plus an optional flow accumulation raster. Validate runs first, while the
' dialog is being edited: it checks each input's pixel type and copies the direction raster's
' extent and spatial reference onto the output parameter, so the output describes a single-band
' raster. Execute then reopens the inputs from the parameter array, confirms that the direction
' raster is D8, refuses or deletes an existing output, and passes the lookup-table and area
' checks. It then hands both rasters and the output path to the creation routine, builds pyramids
' on the result and writes progress to the log file.
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataSourcesRaster
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.AnalysisTools
Imports ESRI.ArcGIS.DataManagementTools
Imports RasterTools

Namespace FenlaNia
''' <summary>
''' Registered through IGPFunction so the geoprocessing framework drives it: ParameterInfo defines
''' the three parameters, Validate adjusts them as the user edits, and Execute does the work with
''' the final values.
''' </summary>
Public Class IXLABEXStrahlerStreamOrder
    Implements IGPFunction, IGPToolBackground
    ''' <summary>
    ''' Parameter template used by Validate, filled from ParameterInfo on Validate's first call and
    ''' kept for later calls.
    ''' </summary>
    Private m_inArray As IArray
    ''' <summary>
    ''' Scratch holder for whichever parameter value is being examined; Execute and Validate both
    ''' overwrite it for each parameter in turn.
    ''' </summary>
    Private m_pValueTable As IGPValue
    ''' <summary>
    ''' Shared helper for unpacking, opening, testing, deleting and packing parameter values; it is
    ''' created once per tool instance.
    ''' </summary>
    Private m_gpUtilities As GPUtilities

#Region "Constructor"
    Public Sub New()
        m_gpUtilities = New GPUtilities
    End Sub
#End Region

#Region "IGPFunction Interface Implementations"

    Private Sub executeGP(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, _
      ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Try
            ' This local shadows the field of the same name, so Execute reads only the values it
            ' was given and leaves Validate's template untouched.
            Dim m_inArray As IArray = paramvalues

            ' Marks the tool as running; the early exits after the lookup and area checks pair it
            ' with ReleaseTool.
            ArcGisHelpers.StartTool()

            ' Element 0 is the flow direction input, following the order in which ParameterInfo
            ' adds the parameters.
            Dim pValueTable As IGPParameter = m_inArray.Element(0)
            m_pValueTable = pValueTable.Value

            ' A model variable wraps the real value, so it must be unpacked before its data type
            ' can be inspected.
            If TypeOf m_pValueTable Is IGPVariable Then
                ' Need to unpack this gpvariable
                '
                m_pValueTable = m_gpUtilities.UnpackGPValue(m_pValueTable)
            End If

            Dim pDirectionRaster As IRasterDataset2 = Nothing
            ' A layer is first resolved to its underlying dataset, a raster dataset is opened
            ' directly, and any other type stops the tool with an error.
            Select Case m_pValueTable.DataType.Name
                Case GP_RasterLayerDataType
                    Dim pFlowAccumLayer As IRasterLayer = m_gpUtilities.OpenDataset(m_pValueTable)
                    pDirectionRaster = RasterOperations.ETG_RasterDatasetFromLayer(pFlowAccumLayer)
                Case GP_RasterDataType
                    pDirectionRaster = m_gpUtilities.OpenDataset(m_pValueTable)
                Case Else
                    message.AddError(2, pValueTable.Name + " is not a raster input.")
                    Exit Sub
            End Select

            pValueTable = m_inArray.Element(1)
            m_pValueTable = pValueTable.Value
            Dim pAccumRaster As IRasterDataset2 = Nothing
            ' With an empty accumulation value, pAccumRaster stays Nothing and is passed as
            ' Nothing to the creation routine.
            If Not m_pValueTable.IsEmpty Then
                ' only overwrite if not empty
                ' An empty one is handled in the validate
                If TypeOf m_pValueTable Is IGPVariable Then
                    ' Need to unpack this gpvariable
                    '
                    m_pValueTable = m_gpUtilities.UnpackGPValue(m_pValueTable)
                End If

                Select Case m_pValueTable.DataType.Name
                    Case GP_RasterLayerDataType
                        Dim pFlowAccumLayer As IRasterLayer = m_gpUtilities.OpenDataset(m_pValueTable)
                        pAccumRaster = RasterOperations.ETG_RasterDatasetFromLayer(pFlowAccumLayer)
                    Case GP_RasterDataType
                        pAccumRaster = m_gpUtilities.OpenDataset(m_pValueTable)
                    Case Else
                        message.AddError(2, pValueTable.Name + " is not a raster input.")
                        Exit Sub
                End Select

            End If

            ' The D8 test runs after both inputs have been opened, so a non-D8 direction raster is
            ' rejected before the output is touched.
            If pDirectionRaster IsNot Nothing Then
                If Not GridHelpers.ETG_IsFlowDirD8(pDirectionRaster) Then
                    message.AddError(2, CType(m_inArray.Element(0), IGPParameter).Name + " is not D8 direction raster. Has to be D8 to create Strahler Order Raster.")
                    Exit Sub
                End If
            End If

            ' Element 2 is the output location; its text form becomes the path handed to the
            ' creation routine.
            pValueTable = m_inArray.Element(2)
            m_pValueTable = pValueTable.Value
            If TypeOf m_pValueTable Is IGPVariable Then
                ' Need to unpack this gpvariable
                '
                m_pValueTable = m_gpUtilities.UnpackGPValue(m_pValueTable)
            End If

            Dim sLoc As String = m_pValueTable.GetAsText
            Dim pEnvMgr As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)

            ' An existing output is an error unless the environment allows overwriting, in which
            ' case it is deleted first so that creation starts clean.
            If m_gpUtilities.Exists(m_pValueTable) Then
                If Not pEnvMgr.OverwriteOutput Then
                    message.AddError(2, sLoc + " already exists.")
                    Exit Sub
                Else
                    message.AddWarning(sLoc + " will be overwritten.")
                    m_gpUtilities.Delete(m_pValueTable)
                End If
            End If

            ' The main part of the tool here


            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ' When the lookup-table sum above is not 10, the tool releases itself and returns
                ' without adding any message.
                ArcGisHelpers.ReleaseTool("")
                Exit Sub
            End If


            ' The area check also exits silently after releasing the tool, so a failure here
            ' produces no error text in the messages.
            If Not LookupTables2.CheckArea(LookupTables2.GetAreaLimit()) Then
                ArcGisHelpers.ReleaseTool("")
                Exit Sub
            End If

            Dim s As String
            ' sTime starts as the performance-log label; it goes to the creation routine and is
            ' appended to the failure message and log line.
            Dim sTime As String = GP_WritingPerformaceLog

            s = GP_ToolLabel
            LogFile.ET_WriteLogEntry(s, Me.IGPFunction_DisplayName, True)

            'NOW create the Stream Order raster here
            Dim pStrahlerOutRaster As IRasterDataset2

            ' Both input datasets and the output path go to the shared creation routine; a Nothing
            ' result is the only failure signal checked here.
            pStrahlerOutRaster = ModuleFlags2.ETG_CreateStrahlerStreamOrderRaster(pDirectionRaster, pAccumRaster, sLoc, sTime)
            If (pStrahlerOutRaster Is Nothing) Then
                message.AddError(2, "Unable to create " + Me.IGPFunction_DisplayName + sTime)
                ' The failure log line holds the version string, a tab, the failure label and
                ' sTime, followed by the separate end-time entry.
                s = ArcGisHelpers.ET_GetVerString() + vbTab + GP_CreateFail + sTime
                LogFile.ET_WriteLogEntry(s, Me.IGPFunction_DisplayName, True)

                s = GP_TimeEnded
                LogFile.ET_WriteLogEntry(s, "", False)

                Exit Sub
            End If

            ' Build the pyramids for the output raster
            If (Left(ArcGisHelpers.GetProjectExtType(), 2) = GP_EsriGridExtType) Then
                Dim pRasterPyramid2 As IRasterPyramid2
                pRasterPyramid2 = pStrahlerOutRaster
                ' Pyramids are only built when none are present, so an existing set is left as it
                ' is.
                If pRasterPyramid2.Present = False Then
                    pRasterPyramid2.Create()
                End If
            Else
                Dim pRasterPyramid As IRasterPyramid
                pRasterPyramid = pStrahlerOutRaster
                If pRasterPyramid.Present = False Then
                    pRasterPyramid.Create()
                End If
            End If

            s = GP_ToolComplete
            LogFile.ET_WriteLogEntry(s, Me.IGPFunction_DisplayName, True)

            s = GP_TimeEnded
            LogFile.ET_WriteLogEntry(s, "", False)

        Catch ex As Exception
            ' Any exception becomes one error message built from the display name and the current
            ' Err description; no log entry is written on this path.
            message.AddError(2, Me.IGPFunction_DisplayName + " Failed. " + Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the messages from the framework's internal validation and then refines them per
    ''' parameter. The output parameter's extent and spatial reference depend on parameter 0 having
    ''' been visited earlier in the same loop.
    ''' </summary>
    Private Function IGPFunction_Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim iPixType As Short = 0

        Dim pMessages As IGPMessages = New GPMessages

        'Open Dataset if Layer
        Dim pRasterLayer As IRasterLayer = Nothing
        Dim pOutputRaster As IRaster = Nothing
        Dim pRasterDataset2 As IRasterDataset2 = Nothing
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pDataset As IGeoDataset = Nothing
        Dim pEnv As IEnvelope = Nothing
        Dim pEnv_In As IEnvelope = Nothing
        Dim pSR As ISpatialReference = Nothing
        Dim pSR_In As ISpatialReference = Nothing
        Dim sPixType As String = String.Empty

        Try
            ' The parameter array is filled from ParameterInfo on the first call.
            If m_inArray Is Nothing Then
                m_inArray = Me.IGPFunction_ParameterInfo
            End If
            ' The framework's internal validation runs first, so the per-parameter checks below
            ' replace its messages rather than build a new list.
            pMessages = m_gpUtilities.InternalValidate(m_inArray, paramvalues, updateValues, True, envMgr)


            'calculate a few parameters before validation
            Dim pParam As IGPParameter
            Dim pEditParam As IGPParameter
            Dim pDEGeoDataset As IDEGeoDataset
            Dim i As Integer = 0

            ' Indexes line up between the template, the edited values and the messages, so index i
            ' refers to the same parameter in all three.
            For i = 0 To m_inArray.Count - 1
                pParam = m_inArray.Element(i)
                pEditParam = paramvalues.Element(i)
                m_pValueTable = m_gpUtilities.UnpackGPValue(pEditParam)

                Dim pGPMSG As IGPMessage = pMessages.GetMessage(i)

                ' Empty parameters are skipped entirely, which leaves pEnv_In and pSR_In as
                ' Nothing when the direction input is empty.
                If Not (m_pValueTable.IsEmpty) Then
                    Select Case i
                        Case (0)
                            Dim s As String = m_pValueTable.GetAsText

                            ' An existing dataset is opened to read its real extent, spatial
                            ' reference and pixel type. A value that does not exist yet, such as
                            ' an upstream model output, only supplies the extent and spatial
                            ' reference recorded on its data element.
                            If m_gpUtilities.Exists(m_pValueTable) Then
                                ' Text containing '>' has its variable brackets removed and is
                                ' written back, so later steps see the plain path.
                                If s.Contains(">") = True Then
                                    s = WorkspaceTypeResolver.ETG_RemoveVariableBrackets(s)
                                    pGPMSG = m_pValueTable.SetAsText(s)
                                End If

                                Select Case m_pValueTable.DataType.Name
                                    Case GP_RasterLayerDataType
                                        pRasterLayer = m_gpUtilities.OpenDataset(m_pValueTable)
                                        pOutputRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)

                                    Case GP_RasterDataType
                                        pRasterDataset2 = m_gpUtilities.OpenDataset(m_pValueTable)
                                        pOutputRaster = pRasterDataset2.CreateFullRaster

                                    Case Else
                                        pMessages.ReplaceError(i, 2, pParam.Name + " is not a raster input.")
                                        Continue For
                                End Select

                                pDataset = pOutputRaster
                                pEnv_In = pDataset.Extent
                                pSR_In = pDataset.SpatialReference
                                sPixType = RasterOperations.ETG_GetPixelType(pOutputRaster, iPixType)
                                ' Pixel type codes of 3 or less, and of 10 or more, are rejected.
                                ' For example, a code of 5 passes, while 3 or 10 replaces the
                                ' message with the bit-depth error.
                                If (iPixType <= 3 Or iPixType >= 10) Then
                                    pMessages.ReplaceError(i, 2, pParam.Name + " cannot be 4 Bit or 1 Bit.")
                                End If

                            Else

                                ' Get geodataset element
                                pDEGeoDataset = m_pValueTable

                                pEnv_In = pDEGeoDataset.Extent
                                pSR_In = pDEGeoDataset.SpatialReference

                            End If

                        ' Same handling as the direction input, but the extent and spatial
                        ' reference go into pEnv and pSR instead of the _In pair.
                        Case (1)
                            Dim s As String = m_pValueTable.GetAsText

                            If m_gpUtilities.Exists(m_pValueTable) Then
                                If s.Contains(">") = True Then
                                    s = WorkspaceTypeResolver.ETG_RemoveVariableBrackets(s)
                                    pGPMSG = m_pValueTable.SetAsText(s)
                                End If

                                Select Case m_pValueTable.DataType.Name
                                    Case GP_RasterLayerDataType
                                        ' OK, we are dealing with the flow accumulation raster
                                        pRasterLayer = m_gpUtilities.OpenDataset(m_pValueTable)
                                        pOutputRaster = RasterOperations.ETG_OpenRasterFromLayer(pRasterLayer)

                                    Case GP_RasterDataType
                                        pRasterDataset2 = m_gpUtilities.OpenDataset(m_pValueTable)
                                        pOutputRaster = pRasterDataset2.CreateFullRaster

                                End Select

                                pDataset = pOutputRaster
                                pEnv = pDataset.Extent
                                pSR = pDataset.SpatialReference
                                sPixType = RasterOperations.ETG_GetPixelType(pOutputRaster, iPixType)
                                If (iPixType <= 3 Or iPixType >= 10) Then
                                    pMessages.ReplaceError(i, 2, pParam.Name + " cannot be 4 Bit or 1 Bit.")
                                End If

                            Else

                                ' Get geodataset element
                                pDEGeoDataset = m_pValueTable

                                pEnv = pDEGeoDataset.Extent
                                pSR = pDEGeoDataset.SpatialReference
                            End If


                        ' Validates the output name, then shapes the output's description from the
                        ' direction input.
                        Case (2)
                            'check if there's no extension
                            Dim sFilePath As String = String.Empty
                            Dim sFileName As String = String.Empty
                            Dim sExt As String = String.Empty
                            Dim bFilename As Boolean = False
                            Dim sErr As String

                            Dim s = m_pValueTable.GetAsText
                            If s.Contains(">") = True Then
                                s = WorkspaceTypeResolver.ETG_RemoveVariableBrackets(s)
                                pGPMSG = m_pValueTable.SetAsText(s)
                            End If

                            'Check a valid filename
                            Dim bExtension As Boolean = True
                            sErr = TempRasterManager.ETG_IsValidRasterName(s, sFilePath, sFileName, sExt, bFilename, bExtension)

                            ' A name that is not OK is only rejected in two cases. If a file name
                            ' was found but its extension is unsupported, the extension error is
                            ' shown. If no file name was found, the returned error text is
                            ' appended to the display name. Exit For then skips the packing below.
                            If Not (sErr = GP_RasterNameOK) Then
                                If bFilename Then
                                    If Not bExtension Then
                                        pMessages.ReplaceError(i, 2, pParam.DisplayName + " file name has an unsupported extension.")
                                        Exit For
                                    End If
                                Else
                                    pMessages.ReplaceError(i, 2, pParam.DisplayName + sErr)
                                    Exit For
                                End If
                            End If

                            ' Working on a clone keeps the extent, spatial reference and band
                            ' count changes off the value object held by the parameter until it is
                            ' packed back.
                            Dim pClone As IClone = m_pValueTable
                            pDEGeoDataset = pClone.Clone
                            ' The output takes the direction raster's extent and spatial reference
                            ' as collected in case 0, so it matches that input's grid.
                            pDEGeoDataset.Extent = pEnv_In
                            pDEGeoDataset.SpatialReference = pSR_In
                            Dim pDEDataset As IDERasterDataset = pDEGeoDataset
                            pDEDataset.BandCount = 1
                            Dim p As IDataElement = pDEDataset
                            Dim val As IGPValue = p

                            ' Packing writes the described output back into the edited parameter,
                            ' so later steps see a single-band raster with that extent.
                            m_gpUtilities.PackGPValue(val, pEditParam)
                    End Select


                End If


            Next i

            Return pMessages
        Catch ex As Exception
            ' Any exception is added as one more error to the messages gathered so far, and those
            ' messages are still returned.
            pMessages.AddError(2, "Unable to validate. " + Err.Description + ".")
            Return pMessages
        End Try
    End Function

    Private ReadOnly Property IGPFunction_DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IGPFunction_DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return GP_DisplayNameStrahlerStreamOrder
        End Get
    End Property

    Private ReadOnly Property IGPFunction_FullName() As IName Implements IGPFunction.FullName
        Get
            Dim id As Integer
            id = 88
            ' The integer identifier is handed to the name factory, and its result serves as the
            ' function's name object.
            Return CType(NameFactory.CreateFunctionName(id), IName)
        End Get
    End Property

    Private Function IGPFunction_GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private ReadOnly Property IGPFunction_HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 1080
        End Get
    End Property

    Private ReadOnly Property IGPFunction_HelpFile() As String Implements IGPFunction.HelpFile
        Get
            Return My.Application.Info.DirectoryPath + GP_HelpLink
        End Get
    End Property

    Private Function IGPFunction_IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        ' Tool availability is decided entirely by the Spatial Analyst check in the lookup helper.
        Return LookupTables2.CheckSpatialAnalyst()
    End Function

    Private ReadOnly Property IGPFunction_MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "streamdelineation.xml"
        End Get
    End Property

    Private ReadOnly Property IGPFunction_Name() As String Implements IGPFunction.Name
        Get
            Return GP_NameStrahlerStreamOrder
        End Get
    End Property

    ''' <summary>
    ''' Builds a new array of three parameters on each call, in the order Execute indexes them:
    ''' direction at 0, accumulation at 1 and output at 2. Any exception makes the property return
    ''' Nothing.
    ''' </summary>
    Private ReadOnly Property IGPFunction_ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try

                Dim pParameters As IArray = New ESRI.ArcGIS.esriSystem.Array

                Dim pParam As IGPParameterEdit
                pParam = New GPParameter

                'Flow Direction input
                pParam.DataType = New DERasterDatasetType
                ' This second assignment is the one that stays, so the direction input's data type
                ' is the raster layer type while its value starts as an empty raster dataset
                ' element.
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = GP_DisplayNameStrahlerStreamOrderInDirection
                pParam.Enabled = True
                pParam.Name = GP_NameStrahlerStreamOrderInDirection
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                'NOw Add to paramater info
                pParameters.Add(pParam)

                'Flow Accumulation input
                pParam = New GPParameter
                pParam.DataType = New DERasterDatasetType
                ' As with the direction input, the raster layer type assigned last is the one that
                ' stays.
                pParam.DataType = New GPRasterLayerType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = GP_DisplayNameStrahlerStreamOrderInAccum
                pParam.Enabled = True
                pParam.Name = GP_NameStrahlerStreamOrderinAccum
                ' Execute treats an empty value here as no accumulation raster.
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                pParameters.Add(pParam)

                'Output Strahler Stream Order Raster
                pParam = New GPParameter
                ' The output is typed only as a raster dataset, and Validate later fills in its
                ' extent, spatial reference and band count.
                pParam.DataType = New DERasterDatasetType

                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = GP_DisplayNameStrahlerStreamOrderOutput
                pParam.Enabled = True
                pParam.Name = GP_NameStrahlerStreamOrderOutput
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParameters.Add(pParam)

                Return pParameters
            Catch
                Return Nothing

            End Try
        End Get
    End Property

#End Region


#Region "IGPToolBackground Interface Implementations"

    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        ' Note: You can specifiy whether Arcmap should run the tool in the background by specifying a return value here.
        '
        '  Return True  --- run in background
        '  Return False --- run in foreground
        Get
            ' The value always comes from the shared helper; assignments through the setter are
            ' ignored.
            Return ArcGisHelpers.GetCanRunInBackground()
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Factory entry that returns a new tool instance on each call, each with its own GPUtilities
    ''' and an empty parameter template.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXStrahlerStreamOrder()
    End Function
End Class
End Namespace
