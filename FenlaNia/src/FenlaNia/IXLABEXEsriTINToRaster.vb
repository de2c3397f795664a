' Defines a geoprocessing tool that turns a TIN, given either as a TIN dataset or as a TIN layer,
' into a single-band raster at a chosen cell size using linear interpolation. The tool has three
' parameters: input TIN, output raster and cell size. Validate and Execute both address them by
' position 0, 1 and 2. Validate reads the extent and spatial reference of the TIN and writes them
' into the output raster's description so downstream tools see the right schema. Execute resolves
' the TIN, deletes or refuses an existing output, checks licensing, converts the TIN, then builds
' pyramids and writes log entries. The field pInValDT is scratch space that both methods overwrite
' as they walk the parameters.
Option Strict On
Option Explicit On
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.esriSystem

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto

Imports ETSCommonApp.ETS_Messages
Imports ETSCommonApp.ETS_Strings
Imports ETSCommonApp.ET_OS
Imports ETSCommonApp.ET_AE_Operations
Imports FenlaNia.ETS_Operations
Imports FenlaNia.ETS_OS
Imports RasterTools


Namespace FenlaNia
Public Class IXLABEXEsriTINToRaster : Implements IGPFunction
    Implements IGPToolBackground

    ''' <summary>
    ''' Scratch holder for the unpacked value of whichever parameter is being handled; it carries no
    ''' meaning between calls.
    ''' </summary>
    Private pInValDT As IGPValue
    ''' <summary>
    ''' Parameter definitions cached on the first Validate call, so later validations reuse the same
    ''' array instead of rebuilding it.
    ''' </summary>
    Private gpParams As IArray
    Private gpUtilities As IGPUtilities = New GPUtilitiesClass

#Region "Background Tool"

    ''' <summary>
    ''' Background support is decided by the helper each time it is read; assignments from the
    ''' framework are ignored by the empty setter.
    ''' </summary>
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.IsBackgroundProcessingEnabled()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
#End Region


    Private ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        Get
            Return "ETS TIN to Raster"
        End Get

    End Property


    Private ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        Get
            Return CType(NameFactory.GetFunctionFullName(21), IName)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        Get
            Return 640
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        Get
            ' The help file is looked up in the application's install directory, not in the tool's
            ' metadata folder.
            Return System.IO.Path.Combine(MyServicesModule.Application.Info.DirectoryPath, "OWS.chm")
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        Get
            Return "Metadata/ETS_Areal.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements IGPFunction.Name
        Get
            Return "ETsTINtoRaster"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        Get
            Return Nothing
        End Get
    End Property

    Private Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        Return Nothing
    End Function

    Private Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        Return LookupTables2.IsExtensionLicensed()
    End Function


    ''' <summary>
    ''' Order of the three parameters is a contract: Validate's Select Case and Execute's
    ''' Element(0..2) calls assume input TIN, output raster, then cell size. Any exception while
    ''' building the list yields Nothing.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        Get
            Try
                Dim pParams As IArray = New ArrayClass
                Dim pParam As IGPParameterEdit3
                pParam = New GPParameterClass
                pParam.DataType = New DETinTypeClass
                pParam.DataType = New GPTinLayerTypeClass
                pParam.Value = New DETinClass
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Input TIN"
                pParam.Enabled = True
                pParam.Name = "Input_TIN"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParams.Add(pParam)

                ' Output parameter; its data element is later filled in by Validate with the
                ' input's extent, spatial reference and a band count of 1.
                pParam = New GPParameterClass
                pParam.DataType = New DERasterDatasetType
                pParam.Value = New DERasterDataset
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output Raster"
                pParam.Enabled = True
                pParam.Name = "Output_Raster"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParams.Add(pParam)

                pParam = New GPParameterClass
                pParam.DataType = New GPDoubleType
                pParam.Value = New GPDouble
                pParam.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Cell Size"
                pParam.Enabled = True
                pParam.Name = "Cell_Size"
                pParam.ParameterType = esriGPParameterType.esriGPParameterTypeRequired

                pParams.Add(pParam)

                Return pParams

            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Private Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, ByVal envMgr As IGPEnvironmentManager) As IGPMessages Implements IGPFunction.Validate
        Dim pTemp As String = String.Empty
        Dim messages As IGPMessages = New GPMessagesClass
        Dim pInValDeGeoDS As IDEGeoDataset
        Dim pInGeoDS As IGeoDataset = Nothing
        Dim pInEnvelope As IEnvelope = Nothing
        Dim pInSR As ISpatialReference = Nothing
        Try
            ' Definitions are built once and reused; index i into gpParams matches index i into
            ' paramvalues and into the message list.
            If gpParams Is Nothing Then gpParams = ParameterInfo
            ' InternalValidate gives one message per parameter, so ReplaceError(i, ...) below
            ' overrides the message of parameter i only.
            messages = gpUtilities.InternalValidate(gpParams, paramvalues, updateValues, True, envMgr)


            For i As Integer = 0 To gpParams.Count - 1
                Dim pGpParam As IGPParameter = CType(gpParams.Element(i), IGPParameter)
                Dim pParam As IGPParameter = CType(paramvalues.Element(i), IGPParameter)


                ' Every pass overwrites the shared field, so after the loop it holds the last
                ' parameter that was unpacked.
                pInValDT = gpUtilities.UnpackGPValue(pParam)

                Dim pMsgs As IGPMessage = messages.GetMessage(i)
                If Not pInValDT.IsEmpty Then

                    ' Parameter 0 is always handled before parameter 1 in the same pass, which is
                    ' how the TIN's extent and spatial reference reach the output case.
                    Select Case i
                        Case 0 'Must be a TIN
                            ' An existing TIN is opened to read its real extent; a value that does
                            ' not exist yet falls to the Else branch and uses the extent stored in
                            ' its data element.
                            If gpUtilities.Exists(pInValDT) Then
                                Dim pInDT As String
                                pInDT = pInValDT.GetAsText()
                                'ESRI BUG If DT is URL that is a TIN File then it'll add it to the DT  just like feature class or RasterDataset
                                If pInDT.Contains("://") Then
                                    ' Text containing "://" is decoded and written back into the
                                    ' value, so the later Exists and Open calls see the decoded
                                    ' path.
                                    pInDT = WorkspaceTypeResolver.ET_DecodeHTML(pInDT)
                                    'replace the dataset output in the dataelement value param so that no invalid %%
                                    Dim pRet = pInValDT.SetAsText(pInDT)
                                End If
                                ' The type name decides how to open the input: a dataset is opened
                                ' through gpUtilities, a layer is decoded and its geodataset
                                ' interface is used.
                                If pInValDT.DataType.Name = "DETinType" Then
                                    If gpUtilities.Exists(pInValDT) Then
                                        Dim pDT As IDataset = CType(gpUtilities.OpenDataset(pInValDT), IDataset)
                                        pInGeoDS = CType(pDT, IGeoDataset)
                                    End If
                                ElseIf pInValDT.DataType.Name = "GPTinLayerType" Then
                                    Dim pTINLayer As ITinLayer
                                    pTINLayer = CType(gpUtilities.DecodeLayer(pInValDT), ITinLayer)
                                    pInGeoDS = CType(pTINLayer, IGeoDataset)
                                Else
                                    messages.ReplaceError(i, 2, pGpParam.Name & ": is not a TIN. Validation failed.")
                                End If
                                pInEnvelope = pInGeoDS.Extent
                                pInSR = pInGeoDS.SpatialReference
                            Else
                                pInValDeGeoDS = CType(pInValDT, IDEGeoDataset)
                                pInEnvelope = pInValDeGeoDS.Extent
                                pInSR = pInValDeGeoDS.SpatialReference
                            End If
                        Case 1 'Output raster dataset
                            Dim pInRD As String = String.Empty
                            Dim pInRD_DirPath As String = String.Empty
                            Dim pInRD_FileName As String = String.Empty
                            Dim pDirExists As Boolean = False

                            ' The output path goes through the same URL decoding as the input
                            ' before its name is checked.
                            pInRD = pInValDT.GetAsText
                            If pInRD.Contains("://") Then
                                pInRD = WorkspaceTypeResolver.ET_DecodeHTML(pInRD)
                                'replace the dataset output in the dataelement value param so that no invalid %%
                                Dim pRet = pInValDT.SetAsText(pInRD)
                            End If

                            Dim pShouldExist As Boolean = True
                            ' The helper reports whether the raster name is valid and, through its
                            ' ByRef arguments, the split directory and file name and whether the
                            ' directory exists.
                            Dim pIsValidRasterResult As String = TempRasterManager.ETG_IsValidRasterName(pInRD, pInRD_DirPath, pInRD_FileName, String.Empty, pDirExists, pShouldExist)
                            ' An invalid name produces an error only in two cases: the directory
                            ' exists but the helper cleared pShouldExist, or the directory is
                            ' missing. Either error ends the loop, so the cell size is not checked
                            ' in that pass.
                            If pIsValidRasterResult <> ETG_VALID_RASTER Then
                                If pDirExists Then
                                    If Not pShouldExist Then
                                        messages.ReplaceError(i, 2, pGpParam.DisplayName & ": Directory Path is Invalid should exist=True.")
                                        Exit For
                                    End If
                                Else
                                    messages.ReplaceError(i, 2, pGpParam.DisplayName & pIsValidRasterResult)
                                    Exit For
                                End If
                            End If

                            Dim pClone As IClone
                            Dim pInValDERD As IDERasterDataset
                            Dim pTempValueP1 As IGPValue
                            ' A clone of the output data element is edited, so the caller's
                            ' original value is not modified directly.
                            pClone = CType(pInValDT, IClone)
                            pInValDeGeoDS = CType(pClone.Clone, IDEGeoDataset)
                            ' If the input TIN was empty, pInEnvelope and pInSR are still Nothing
                            ' here and are assigned as such.
                            pInValDeGeoDS.Extent = pInEnvelope
                            pInValDeGeoDS.SpatialReference = pInSR

                            pInValDERD = CType(pInValDeGeoDS, IDERasterDataset)
                            pInValDERD.BandCount = 1
                            pTempValueP1 = CType(pInValDERD, IGPValue)
                            ' Writing the edited clone back into the parameter publishes the
                            ' derived extent, spatial reference and single band as the output's
                            ' schema.
                            gpUtilities.PackGPValue(pTempValueP1, pParam)

                        Case 2
                            ' The check only tests that the text parses as a number. A value such
                            ' as "0" or "-5" passes.
                            If Not IsNumeric(pInValDT.GetAsText) Then
                                messages.ReplaceError(i, 2, pGpParam.Name & ": must be numeric=True.")
                            End If
                        Case Else

                    End Select


                End If

            Next

            Return messages
        Catch
            ' Any exception during validation is reported as one general error, and messages
            ' collected up to that point are kept.
            messages.AddError(2, "Valfunctiontest Function Validation: " & Err.Description & "Error in Validation.")
            Return messages
        End Try
    End Function


    Private Sub Execute(ByVal paramvalues As IArray, ByVal trackcancel As ITrackCancel, ByVal envMgr As IGPEnvironmentManager, ByVal message As IGPMessages) Implements IGPFunction.Execute
        Dim pDsInp As IFeatureClass = Nothing
        Dim pDsTIN As ITin = Nothing
        Dim pDsOut As IRasterDataset2
        Dim pParam As IGPParameter
        Dim pDsCS As IFeatureClass = Nothing

        Try
            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim gpParams As IArray = paramvalues
            ' The extension is initialised before the input is opened and again after the cell
            ' size is read.
            ArcGisHelpers.ET_GPExtInit()

            pParam = CType(paramvalues.Element(0), IGPParameter)
            Dim pGPVariable As IGPVariable
            pInValDT = pParam.Value
            ' A value that is a GP variable is unpacked to its underlying value before use; a
            ' plain value is used as given.
            pGPVariable = TryCast(pInValDT, IGPVariable)
            If pGPVariable IsNot Nothing Then
                pInValDT = gpUtilities.UnpackGPValue(pInValDT)
            End If
            If pInValDT.DataType.Name = "DETinType" Then
                Dim pTIN As IDataset
                ' If the TIN dataset does not exist, pDsTIN stays Nothing and is passed that way
                ' to the conversion.
                If gpUtilities.Exists(pInValDT) Then
                    pTIN = CType(gpUtilities.OpenDataset(pInValDT), IDataset)
                    pDsTIN = CType(pTIN, ITin)
                End If
            ElseIf pInValDT.DataType.Name = "GPTinLayerType" Then
                Dim pTINLayer As ITinLayer
                pTINLayer = CType(gpUtilities.DecodeLayer(pInValDT), ITinLayer)
                pDsTIN = pTINLayer.Dataset
            Else
                message.AddError(2, pParam.Name & "Error: is not a TIN. Validation failed.")
                Exit Sub
            End If

            pParam = CType(paramvalues.Element(1), IGPParameter)
            pInValDT = pParam.Value
            pGPVariable = TryCast(pInValDT, IGPVariable)
            If pGPVariable IsNot Nothing Then
                pInValDT = gpUtilities.UnpackGPValue(pInValDT)
            End If

            Dim pRasterDT As String
            ' The environment manager is read as geoprocessor settings only to get the
            ' overwrite-output flag.
            Dim pGP As IGeoProcessorSettings = CType(envMgr, IGeoProcessorSettings)
            pRasterDT = pInValDT.GetAsText
            ' An existing output is deleted before conversion when overwriting is allowed.
            ' Otherwise the run stops with an error before any raster work starts.
            If gpUtilities.Exists(pInValDT) Then
                If pGP.OverwriteOutput Then
                    message.AddWarning(pRasterDT & " Warning: already exists! - it will be overwritten.")
                    gpUtilities.Delete(pInValDT)
                Else
                    message.AddError(2, pRasterDT & " Error: already exists! - it will not be overwritten and the ArcGIS GP Process will be terminated.")
                    Exit Sub
                End If
            End If

            pParam = CType(paramvalues.Element(2), IGPParameter)
            pInValDT = pParam.Value
            pGPVariable = TryCast(pInValDT, IGPVariable)
            If pGPVariable IsNot Nothing Then
                pInValDT = gpUtilities.UnpackGPValue(pInValDT)
            End If
            ' CDbl parses using the current culture and throws on non-numeric text; such an
            ' exception is reported by the Catch at the end.
            Dim pCellSize As Double = CDbl(pInValDT.GetAsText)
            ArcGisHelpers.ET_GPExtInit()

            ' The run continues only if twice entry 5 plus entries 2 and 9 of the table sum to
            ' exactly 10. Otherwise the extension is released and the method returns without
            ' adding any message.
            If 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9) <> 10 Then
                ArcGisHelpers.ET_GPExtRelease("extension")
                Exit Sub
            End If

            ' A failed license check also releases the extension and returns silently.
            If Not LookupTables2.IsLicenseAvailable(LookupTables2.GetLicenseStatus()) Then
                ArcGisHelpers.ET_GPExtRelease("extension")
                Exit Sub
            End If

            Dim pInterpolationMethod As String = "Linear"
            Dim pWriteLogEntryTypeMethod As String = DisplayName
            ' A start entry is logged before the conversion so that a run which fails during
            ' conversion still leaves a trace in the log.
            Dim bSuccess As Boolean = LogFile.ET_WriteLogEntry(ET_GPLogMessage.ET_GP_OK, pWriteLogEntryTypeMethod, True)
            ' The helper receives the TIN, the output path text, the parsed cell size and the
            ' fixed method "Linear", and returns the new raster dataset or Nothing.
            pDsOut = ModuleFlags.ETGP_TinConvertToRaster(pDsTIN, pRasterDT, pCellSize, pInterpolationMethod) 'Output is a Raster DS

            ' A Nothing result is reported as an error and logged as a failure with the version
            ' string and method, followed by the standard end entry.
            If pDsOut Is Nothing Then
                message.AddError(2, "Error 1: Rasterload:" & DisplayName & pInterpolationMethod)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ET_GPLogMessage.ET_GP_NOK & pInterpolationMethod, DisplayName, True)
                Call LogFile.ET_WriteLogEntry(ET_GPLogMessage.ET_GP_STD_END, "Info", False)
                Exit Sub
            End If

            Dim pRasPyramid2 As IRasterPyramid2
            Dim pRasPyramid As IRasterPyramid
            ' The first two characters of the version string pick the pyramid interface: "10.8"
            ' gives "10" and uses IRasterPyramid2; any other prefix uses IRasterPyramid.
            If Left(ArcGisHelpers.GetArcGisVersion(), 2) = "10" Then
                pRasPyramid2 = CType(pDsOut, IRasterPyramid2)
                ' Pyramids are created only when they are absent, so a raster that already has
                ' them is left as it is.
                If pRasPyramid2.Present = False Then
                    pRasPyramid2.Create()
                End If
            Else
                pRasPyramid = CType(pDsOut, IRasterPyramid)
                If pRasPyramid.Present = False Then
                    pRasPyramid.Create()
                End If
            End If
            '========================End=============================
            Call LogFile.ET_WriteLogEntry(ET_GPLogMessage.ET_GP_OK, DisplayName, True)
            ' The end entry is written on success as well as on the failure path above, so every
            ' completed run closes its log section.
            Call LogFile.ET_WriteLogEntry(ET_GPLogMessage.ET_GP_STD_END, "Info", False)

        Catch ex As Exception
            ' Errors thrown anywhere in Execute, including parse and cast failures, become a
            ' single error message that carries the error description.
            message.AddError(2, DisplayName & " Error: Geoprocessing Error " & Err.Description)

        End Try
    End Sub


    ''' <summary>
    ''' Shared factory that returns a new instance of the tool through its IGPFunction interface.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXEsriTINToRaster()
    End Function
End Class

End Namespace
